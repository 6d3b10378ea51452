Namespace DBClasses
''' <summary>
''' Abstract base for a check combining physiology, structural, landscape value and quality IDs; the
''' factories build the concrete mivoNor.PSVCheck.
''' </summary>
Public MustInherit Class DBC_PSVCheck
    Inherits mivoNor.IQStaticItem

#Region "Private Variables"
    ''' <summary>
    ''' The four IDs start at 0, the Integer default, until a setter or SetAPIModel assigns them.
    ''' </summary>
    Private _PhysiologyID As Integer
    Private _StructuralID As Integer
    Private _LandscapeValueID As Integer
    Private _QualityID As Integer
#End Region

#Region "Standard Properties"
    Public Property PhysiologyID() As Integer
        Get
            Return _PhysiologyID
        End Get
        Set (ByVal Value As Integer)
            ' Assigning the value already held returns early, so no OnPropertyChanged is raised;
            ' every setter in this class uses the same guard.
            If _PhysiologyID = Value Then
                Exit Property
            End If
            _PhysiologyID = Value
            OnPropertyChanged("PhysiologyID")
        End Set
    End Property

    Public Property StructuralID() As Integer
        Get
            Return _StructuralID
        End Get
        Set (ByVal Value As Integer)
            If _StructuralID = Value Then
                Exit Property
            End If
            _StructuralID = Value
            OnPropertyChanged("StructuralID")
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

    Public Property QualityID() As Integer
        Get
            Return _QualityID
        End Get
        Set (ByVal Value As Integer)
            If _QualityID = Value Then
                Exit Property
            End If
            _QualityID = Value
            OnPropertyChanged("QualityID")
        End Set
    End Property
#End Region

#Region "Standard Methods"
        ''' <summary>
        ''' ID comes from the inherited base. Each call returns a new model that holds copies of
        ''' these integer values, so later edits to it do not reach this item.
        ''' </summary>
        Public Function GetAPIModel() As mivoNor.webApi.PSVCheck
            Dim m As New mivoNor.webApi.PSVCheck
            With m
                .id = Me.ID
                .physiologyID = Me.PhysiologyID
                .structuralID = Me.StructuralID
                .landscapeValueID = Me.LandscapeValueID
                .qualityID = Me.QualityID
            End With
            Return m
        End Function

        Public Shared Function SetAPIModel(ByVal api As mivoNor.webApi.PSVCheck) As mivoNor.PSVCheck
            Dim d As New mivoNor.PSVCheck
            Return SetAPIModel(api, d)
        End Function

        ''' <summary>
        ''' Fills an existing item in place and returns that same instance. A Nothing api throws
        ''' NullReferenceException at the first member access, before any field is written.
        ''' </summary>
        Public Shared Function SetAPIModel(ByVal api As mivoNor.webApi.PSVCheck, ByVal itm As mivoNor.PSVCheck) As mivoNor.PSVCheck
            With itm
                .ID = api.id
                .PhysiologyID = api.physiologyID
                .StructuralID = api.structuralID
                .LandscapeValueID = api.landscapeValueID
                .QualityID = api.qualityID
            End With
            Return itm
        End Function
#End Region

#Region "Inherited Collection Class"
    ''' <summary>
    ''' Binds the generic base collection to the concrete mivoNor.PSVCheck type and adds no members
    ''' of its own.
    ''' </summary>
    Public MustInherit Class Collection
        Inherits IQStaticItem.Collection(Of mivoNor.PSVCheck)

    End Class
#End Region

End Class
End Namespace
