' Stores a description and key for one required-field record and maps them to and from
' mivoNor.webApi.RequiredField. It also overrides the base class's XMLGroupName, Prefix,
' Description and Key. Description and Key read and write the two specific properties rather than
' separate storage. Both specific setters validate new text, skip unchanged values and raise
' OnPropertyChanged.
Namespace DBClasses
Public MustInherit Class DBC_RequiredField
    Inherits mivoNor.IQStaticItem

#Region "Private Variables"
    Private _RequiredFieldDescription As String = ""
    Private _RequiredFieldKey As String = ""
#End Region

#Region "Standard Properties"
    Public Property RequiredFieldDescription() As String
        Get
            Return _RequiredFieldDescription
        End Get
        Set (ByVal Value As String)
            If _RequiredFieldDescription = Value Then
                Exit Property
            End If
            ' The description accepts a larger upper limit, 250, than the key's 50.
            Validation.ValidateText(Value, "Required Field Description", 0, 250)
            _RequiredFieldDescription = Value
            OnPropertyChanged("RequiredFieldDescription")
        End Set
    End Property

    Public Property RequiredFieldKey() As String
        Get
            Return _RequiredFieldKey
        End Get
        Set (ByVal Value As String)
            If _RequiredFieldKey = Value Then
                Exit Property
            End If
            Validation.ValidateText(Value, "Required Field Key", 0, 50)
            _RequiredFieldKey = Value
            OnPropertyChanged("RequiredFieldKey")
        End Set
    End Property
#End Region

#Region "Standard Methods"
        Public Function GetAPIModel() As mivoNor.webApi.RequiredField
            Dim m As New mivoNor.webApi.RequiredField
            With m
                .id = Me.ID
                .requiredFieldDescription = Me.RequiredFieldDescription
                .requiredFieldKey = Me.RequiredFieldKey
            End With
            Return m
        End Function

        Public Shared Function SetAPIModel(ByVal api As mivoNor.webApi.RequiredField) As mivoNor.RequiredField
            Dim d As New mivoNor.RequiredField
            Return SetAPIModel(api, d)
        End Function

        Public Shared Function SetAPIModel(ByVal api As mivoNor.webApi.RequiredField, ByVal itm As mivoNor.RequiredField) As mivoNor.RequiredField
            With itm
                .ID = api.id
                .RequiredFieldDescription = api.requiredFieldDescription
                .RequiredFieldKey = api.requiredFieldKey
            End With
            Return itm
        End Function
#End Region

#Region "Particular XML Methods"
    ''' <summary>
    ''' A fixed group name and a fixed prefix are exposed read-only to base-class code.
    ''' </summary>
    Public Overrides ReadOnly Property XMLGroupName() As String = "RequiredField"

    ''' <summary>
    ''' Reads and writes RequiredFieldDescription, so validation and its notification apply.
    ''' "Description" is then raised even when the inner setter exited early because nothing
    ''' changed.
    ''' </summary>
    Public Overrides Property Description() As String
        Get
            Return RequiredFieldDescription
        End Get
        Set (ByVal Value As String)
            RequiredFieldDescription = Value
            OnPropertyChanged("Description")
        End Set
    End Property

    Public Overrides ReadOnly Property Prefix() As String = "RF"

    ''' <summary>
    ''' Routes to RequiredFieldKey. Only that property's notification fires; no separate "Key"
    ''' notification is raised.
    ''' </summary>
    Public Overrides Property Key() As String
        Get
            Return RequiredFieldKey
        End Get
        Set (ByVal Value As String)
            RequiredFieldKey = Value
        End Set
    End Property
#End Region

#Region "Inherited Collection Class"
    ''' <summary>
    ''' Binds the generic base collection to the concrete mivoNor.RequiredField type and adds no
    ''' members.
    ''' </summary>
    Public MustInherit Class Collection
        Inherits IQStaticItem.Collection(Of mivoNor.RequiredField)

    End Class
#End Region

End Class
End Namespace
