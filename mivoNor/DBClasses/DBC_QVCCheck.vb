' Carries quality, landscape value, cultural value and subcategory IDs for one record and maps
' them to and from mivoNor.webApi.QVCCheck. GetAPIModel copies the values out into a new model.
' SetAPIModel copies them back in through the setters, so unchanged values raise nothing and
' changed ones raise OnPropertyChanged. The single-argument overload creates the target and passes
' it to the two-argument overload.
Namespace DBClasses
''' <summary>
''' Abstract base combining quality, landscape value, cultural value and subcategory IDs; the
''' factories return the concrete mivoNor.QVCCheck.
''' </summary>
Public MustInherit Class DBC_QVCCheck
    Inherits mivoNor.IQStaticItem

#Region "Private Variables"
    ''' <summary>
    ''' All four IDs default to 0. None of the setters checks a range, so any Integer is accepted.
    ''' </summary>
    Private _QualityID As Integer
    Private _LandscapeValueID As Integer
    Private _CulturalValueID As Integer
    Private _SubCategoryID As Integer
#End Region

#Region "Standard Properties"
    Public Property QualityID() As Integer
        Get
            Return _QualityID
        End Get
        Set (ByVal Value As Integer)
            ' The early exit keeps repeated assignments from raising OnPropertyChanged; the other
            ' three setters follow the same pattern.
            If _QualityID = Value Then
                Exit Property
            End If
            _QualityID = Value
            OnPropertyChanged("QualityID")
        End Set
    End Property

    Public Property LandscapeValueID() As Integer
        Get
            Return _LandscapeValueID
        End Get
        Set (ByVal Value As Integer)
            If _LandscapeValueID = Value Then
                Exit Property
            End If
            _LandscapeValueID = Value
            OnPropertyChanged("LandscapeValueID")
        End Set
    End Property

    Public Property CulturalValueID() As Integer
        Get
            Return _CulturalValueID
        End Get
        Set (ByVal Value As Integer)
            If _CulturalValueID = Value Then
                Exit Property
            End If
            _CulturalValueID = Value
            OnPropertyChanged("CulturalValueID")
        End Set
    End Property

    Public Property SubCategoryID() As Integer
        Get
            Return _SubCategoryID
        End Get
        Set (ByVal Value As Integer)
            If _SubCategoryID = Value Then
                Exit Property
            End If
            _SubCategoryID = Value
            OnPropertyChanged("SubCategoryID")
        End Set
    End Property
#End Region

#Region "Standard Methods"
        ''' <summary>
        ''' ID is inherited. The model is newly created on every call and holds value copies of the
        ''' integers.
        ''' </summary>
        Public Function GetAPIModel() As mivoNor.webApi.QVCCheck
            Dim m As New mivoNor.webApi.QVCCheck
            With m
                .id = Me.ID
                .qualityID = Me.QualityID
                .landscapeValueID = Me.LandscapeValueID
                .culturalValueID = Me.CulturalValueID
                .subCategoryID = Me.SubCategoryID
            End With
            Return m
        End Function

        Public Shared Function SetAPIModel(ByVal api As mivoNor.webApi.QVCCheck) As mivoNor.QVCCheck
            Dim d As New mivoNor.QVCCheck
            Return SetAPIModel(api, d)
        End Function

        ''' <summary>
        ''' Updates the passed item in place and returns that same reference, so callers may ignore
        ''' the return value when they already hold the item.
        ''' </summary>
        Public Shared Function SetAPIModel(ByVal api As mivoNor.webApi.QVCCheck, ByVal itm As mivoNor.QVCCheck) As mivoNor.QVCCheck
            With itm
                .ID = api.id
                .QualityID = api.qualityID
                .LandscapeValueID = api.landscapeValueID
                .CulturalValueID = api.culturalValueID
                .SubCategoryID = api.subCategoryID
            End With
            Return itm
        End Function
#End Region

#Region "Inherited Collection Class"
    ''' <summary>
    ''' Specializes the generic base collection for mivoNor.QVCCheck and adds no members.
    ''' </summary>
    Public MustInherit Class Collection
        Inherits IQStaticItem.Collection(Of mivoNor.QVCCheck)

    End Class
#End Region

End Class
End Namespace
