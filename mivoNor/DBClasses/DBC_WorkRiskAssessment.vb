' Holds a work risk assessment's short name and description on top of IQItem rather than
' IQStaticItem. It declares no default or deleted flags, TS or audit members of its own. Setters
' skip unchanged text, run Validation.ValidateText, then store and notify. GetAPIModel and
' SetAPIModel map the two strings and the inherited ID to and from webApi.WorkRiskAssessment.
Namespace DBClasses

    Public MustInherit Class DBC_WorkRiskAssessment
        Inherits IQItem

#Region " Members "

        Private _WorkRiskAssessmentShortName As String = ""
        Private _WorkRiskAssessmentDescription As String = ""

#End Region

#Region " Properties "

        Public Property WorkRiskAssessmentShortName() As String
            Get
                Return _WorkRiskAssessmentShortName
            End Get
            Set(ByVal value As String)
                ' Equal text returns before validation; otherwise the bounds 0 and 50 are checked
                ' before the field changes.
                If _WorkRiskAssessmentShortName = value Then Return
                Validation.ValidateText(value, "Work Risk Assessment Short Name", 0, 50)
                _WorkRiskAssessmentShortName = value
                OnPropertyChanged("WorkRiskAssessmentShortName")
            End Set
        End Property

        Public Property WorkRiskAssessmentDescription() As String
            Get
                Return _WorkRiskAssessmentDescription
            End Get
            Set(ByVal value As String)
                If _WorkRiskAssessmentDescription = value Then Return
                Validation.ValidateText(value, "Work Risk Assessment Description", 0, 100)
                _WorkRiskAssessmentDescription = value
                OnPropertyChanged("WorkRiskAssessmentDescription")
            End Set
        End Property

#End Region

#Region " API Methods "
        Function GetAPIModel() As webApi.WorkRiskAssessment
            Dim p As New webApi.WorkRiskAssessment

            p.id = Me.ID
            p.workRiskAssessmentShortName = Me.WorkRiskAssessmentShortName
            p.workRiskAssessmentDescription = Me.WorkRiskAssessmentDescription

            Return p
        End Function

        Shared Function SetAPIModel(ByVal api As webApi.WorkRiskAssessment) As WorkRiskAssessment
            Return DBC_WorkRiskAssessment.SetAPIModel(api, New WorkRiskAssessment)
        End Function

        ''' <summary>
        ''' Writes into and returns the supplied item. A description that fails validation raises
        ''' after the ID and short name are already set.
        ''' </summary>
        Shared Function SetAPIModel(ByVal api As webApi.WorkRiskAssessment, itm As WorkRiskAssessment) As WorkRiskAssessment
            Dim p As WorkRiskAssessment = itm

            p.ID = api.id
            p.WorkRiskAssessmentShortName = api.workRiskAssessmentShortName
            p.WorkRiskAssessmentDescription = api.workRiskAssessmentDescription

            Return p
        End Function
#End Region


#Region " Collection "
        ''' <summary>
        ''' Built on IQItem.Collection, not the static-item collection used by the other types here.
        ''' </summary>
        Public MustInherit Class Collection
            Inherits IQItem.Collection(Of WorkRiskAssessment)

            Protected Sub New()

            End Sub

        End Class
#End Region

    End Class

End Namespace
