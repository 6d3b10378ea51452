Namespace DBClasses
Public MustInherit Class DBC_TreeWorkRiskAssessment
Inherits IQItem

#Region " Property Declarations "

    ''' <summary>
    ''' Plain Integers, not nullable, so an unset link holds 0 rather than being empty.
    ''' </summary>
    Private _TreeWorkID As Integer
    Private _WorkRiskAssessmentID As Integer

#End Region

#Region " Properties "

    Public Property TreeWorkID() As Integer
        Get
            Return _TreeWorkID
        End Get
        Set(ByVal value As Integer)
            If _TreeWorkID = value Then Exit Property
            _TreeWorkID = value
            OnPropertyChanged("TreeWorkID")
        End Set
    End Property
    Public Property WorkRiskAssessmentID() As Integer
        Get
            Return _WorkRiskAssessmentID
        End Get
        Set(ByVal value As Integer)
            If _WorkRiskAssessmentID = value Then Exit Property
            _WorkRiskAssessmentID = value
            OnPropertyChanged("WorkRiskAssessmentID")
        End Set
    End Property

#End Region

#Region " Constructors "

    Protected Sub New()
    End Sub

#End Region

#Region " Conversion Methods "

    Public Function GetAPIModel() As webApi.TreeWorkRiskAssessment
        Dim _api As New webApi.TreeWorkRiskAssessment
        _api.id = Me.ID
        _api.treeWorkID = Me.TreeWorkID
        _api.workRiskAssessmentID = Me.WorkRiskAssessmentID

        Return _api
    End Function
    Public Shared Function SetAPIModel(ByVal api As webApi.TreeWorkRiskAssessment) As TreeWorkRiskAssessment

        ' Uses a parameterless constructor, unlike the survey-bound items, and fills the new item
        ' via the overload below.
        Dim _itm As New TreeWorkRiskAssessment
        Return SetAPIModel(api, _itm)

    End Function
    Public Shared Function SetAPIModel(ByVal api As webApi.TreeWorkRiskAssessment,
                         ByVal itm As TreeWorkRiskAssessment) As TreeWorkRiskAssessment

        itm.ID = api.id
        itm.TreeWorkID = api.treeWorkID
        itm.WorkRiskAssessmentID = api.workRiskAssessmentID

        Return itm

    End Function

#End Region

    Public MustInherit Class Collection
        Inherits IQItem.Collection(Of TreeWorkRiskAssessment)

        Protected Sub New()
        End Sub

    End Class

End Class
End Namespace
