' Defines the shared base for a species attribute record that holds one text value plus the
' inherited ID. GetAPIModel copies the value out to a webApi.SpeciesAttribute. SetAPIModel copies
' it back through the property setter, so the validation and change notification still run.
Namespace DBClasses
Public MustInherit Class DBC_SpeciesAttribute
    Inherits IQItem

#Region " Constructors "


#End Region

#Region " Propeties "
    Private _SpeciesAttribute As String = ""
    ''' <summary>
    ''' Setting the same value returns before validation, so no change event fires. VB string
    ''' equality treats Nothing and "" alike, so assigning Nothing over "" is ignored.
    ''' </summary>
    Public Property SpeciesAttribute() As String
        Get
            Return Me._SpeciesAttribute
        End Get
        Set(ByVal value As String)
            If _SpeciesAttribute = value Then Exit Property
            Validation.ValidateText(value, "Species Attribute", 0, 200)
            _SpeciesAttribute = value
            OnPropertyChanged("SpeciesAttribute")
        End Set
    End Property


#End Region ' " Properties "

#Region " API "

    Public Function GetAPIModel() As webApi.SpeciesAttribute
        Dim api As New webApi.SpeciesAttribute()
        api.id = ID
        ' Me. makes SpeciesAttribute resolve to the property here rather than to the
        ' SpeciesAttribute type that the shared methods construct.
        api.speciesAttribute = Me.SpeciesAttribute

        Return api
    End Function

    Public Shared Function SetAPIModel(api As webApi.SpeciesAttribute) As SpeciesAttribute
        Dim itm As New SpeciesAttribute()

        Return SetAPIModel(api, itm)
    End Function

    Public Shared Function SetAPIModel(api As webApi.SpeciesAttribute, itm As SpeciesAttribute) As SpeciesAttribute
        itm.ID = api.id
        itm.SpeciesAttribute = api.speciesAttribute

        Return itm
    End Function

#End Region

#Region " Collection "

    Public MustInherit Class Collection
        Inherits IQItem.Collection(Of SpeciesAttribute)

    End Class

#End Region

End Class

End Namespace
