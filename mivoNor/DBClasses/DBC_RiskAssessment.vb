' Holds one risk assessment answer as change-notifying properties and converts it to and from the
' webApi.RiskAssessment transfer model. Each setter ignores an assignment equal to the current
' value and calls OnPropertyChanged only when the value really changes, so listeners see only real
' edits. GetAPIModel copies every value out. SetAPIModel copies every value back in through those
' same setters, either into a new RiskAssessment or into one the caller supplies.
Namespace DBClasses
''' <summary>
''' MustInherit with a Protected constructor, so it cannot be created directly; SetAPIModel creates
''' and fills RiskAssessment instances instead.
''' </summary>
Public MustInherit Class DBC_RiskAssessment
    Inherits IQItem

#Region " Private Fields "
    Private _SurveyID As Integer
    Private _RiskAssessmentQuestionID As Integer
    Private _RiskAssessmentAnswer As String = ""
    ''' <summary>
    ''' Audit dates start at the local time of construction (Now) and the user IDs at 0, until
    ''' SetAPIModel or a caller overwrites them.
    ''' </summary>
    Private _CreatedDate As Date = Now
    Private _CreatedByUserID As Integer
    Private _ModifiedDate As Date = Now
    Private _ModifiedByUserID As Integer
#End Region

#Region " Constructors "

    Protected Sub New()
        MyBase.New()
    End Sub
#End Region

#Region " Public Properties "

    Public Property SurveyID() As Integer
        Get
            Return _SurveyID
        End Get
        Set(ByVal Value As Integer)
            If _SurveyID = Value Then Return
            _SurveyID = Value
            OnPropertyChanged("SurveyID")
        End Set
    End Property

    Public Property RiskAssessmentQuestionID() As Integer
        Get
            Return _RiskAssessmentQuestionID
        End Get
        Set(ByVal Value As Integer)
            If _RiskAssessmentQuestionID = Value Then Return
            _RiskAssessmentQuestionID = Value
            OnPropertyChanged("RiskAssessmentQuestionID")
        End Set
    End Property

    Public Property RiskAssessmentAnswer() As String
        Get
            Return _RiskAssessmentAnswer
        End Get
        Set(ByVal Value As String)
            ' VB string = treats Nothing and "" as equal, so assigning Nothing while the answer is
            ' empty returns here and the field stays "".
            If _RiskAssessmentAnswer = Value Then Return
            ' Runs before the field is assigned, so if ValidateText throws, the old answer is kept
            ' and no notification is raised.
            Validation.ValidateText(Value, "Risk Assessment Answer", 0, 200)
            _RiskAssessmentAnswer = Value
            OnPropertyChanged("RiskAssessmentAnswer")
        End Set
    End Property

    Public Property CreatedDate() As Date
        Get
            Return _CreatedDate
        End Get
        Set(ByVal Value As Date)
            If _CreatedDate = Value Then Return
            _CreatedDate = Value
            OnPropertyChanged("CreatedDate")
        End Set
    End Property

    Public Property CreatedByUserID() As Integer
        Get
            Return _CreatedByUserID
        End Get
        Set(ByVal Value As Integer)
            If _CreatedByUserID = Value Then Return
            _CreatedByUserID = Value
            OnPropertyChanged("CreatedByUserID")
        End Set
    End Property

    Public Property ModifiedDate() As Date
        Get
            Return _ModifiedDate
        End Get
        Set(ByVal Value As Date)
            If _ModifiedDate = Value Then Return
            _ModifiedDate = Value
            OnPropertyChanged("ModifiedDate")
        End Set
    End Property

    Public Property ModifiedByUserID() As Integer
        Get
            Return _ModifiedByUserID
        End Get
        Set(ByVal Value As Integer)
            If _ModifiedByUserID = Value Then Return
            _ModifiedByUserID = Value
            OnPropertyChanged("ModifiedByUserID")
        End Set
    End Property

#End Region

#Region " WebApi Conversion "
    Public Function GetAPIModel() As webApi.RiskAssessment
        Dim ret As New webApi.RiskAssessment()

        ret.id = Me.ID
        ret.surveyID = Me.SurveyID
        ret.riskAssessmentQuestionID = Me.RiskAssessmentQuestionID
        ret.riskAssessmentAnswer = Me.RiskAssessmentAnswer
        ret.createdDate = Me.CreatedDate
        ret.createdByUserID = Me.CreatedByUserID
        ret.modifiedDate = Me.ModifiedDate
        ret.modifiedByUserID = Me.ModifiedByUserID

        Return ret
    End Function

    ''' <summary>
    ''' Starts from a fresh item and overwrites all its constructor defaults. A value that matches
    ''' its default, such as a CreatedByUserID of 0, raises no change notification.
    ''' </summary>
    Public Overloads Shared Function SetAPIModel(ByVal api As webApi.RiskAssessment) As RiskAssessment
        Dim ret As New RiskAssessment()
        Return SetAPIModel(api, ret)
    End Function

    ''' <summary>
    ''' Fills itm in place and returns that same object. Each value passes through its setter, so
    ''' validation and notifications apply. If a setter throws partway through, the properties
    ''' assigned before it keep their new values.
    ''' </summary>
    Public Overloads Shared Function SetAPIModel(ByVal api As webApi.RiskAssessment, ByVal itm As RiskAssessment) As RiskAssessment
        itm.ID = api.id
        itm.SurveyID = api.surveyID
        itm.RiskAssessmentQuestionID = api.riskAssessmentQuestionID
        itm.RiskAssessmentAnswer = api.riskAssessmentAnswer
        itm.CreatedDate = api.createdDate
        itm.CreatedByUserID = api.createdByUserID
        itm.ModifiedDate = api.modifiedDate
        itm.ModifiedByUserID = api.modifiedByUserID

        Return itm
    End Function
#End Region

#Region " Helper Classes "

    ''' <summary>
    ''' Adds no members of its own; it only fixes the element type of the inherited collection to
    ''' RiskAssessment.
    ''' </summary>
    Public MustInherit Class Collection
        Inherits IQItem.Collection(Of RiskAssessment)

    End Class

#End Region

End Class
End Namespace
