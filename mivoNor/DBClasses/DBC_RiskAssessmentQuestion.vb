' Models a risk assessment question as a static, keyed lookup item, with change-notifying
' properties, conversion to and from webApi.RiskAssessmentQuestion, and the IQStaticItem members.
' Description and Key are not stored separately: they read and write RiskAssessmentQuestion and
' RiskAssessmentQuestionKey. A change made through either name therefore passes the same setter,
' including its length check. Setters ignore assignments equal to the current value. The
' conversion methods copy every value in both directions, including the TS byte array and the
' audit fields.
Namespace DBClasses
''' <summary>
''' MustInherit with a Protected constructor; SetAPIModel creates and fills RiskAssessmentQuestion
''' instances.
''' </summary>
Public MustInherit Class DBC_RiskAssessmentQuestion
    Inherits IQStaticItem


#Region " Private Fields "
    Private _RiskAssessmentQuestion As String = ""
    Private _RiskAssessmentInformation As String = ""
    Private _RiskAssessmentQuestionKey As String = ""
    Private _QuestionTypeID As Integer
    Private _SurveyTypeFlag As Integer
    ''' <summary>
    ''' Backs the overridden IsDeleted, so code that holds the item as an IQStaticItem reads and
    ''' writes this field.
    ''' </summary>
    Private _IsDeleted As Boolean
    Private _QuestionSequence As Integer
    Private _LinkQuestionKey As String = ""
    ''' <summary>
    ''' Starts as Nothing and keeps that value until SetAPIModel or a caller assigns an array.
    ''' </summary>
    Private _TS As Byte()
    Private _CreatedDate As Date = Now
    ''' <summary>
    ''' Static items start their user IDs at 1, whereas DBC_RiskAssessment starts at 0.
    ''' </summary>
    Private _CreatedByUserID As Integer = 1
    Private _ModifiedDate As Date = Now
    Private _ModifiedByUserID As Integer = 1
#End Region

#Region " Constructors "

    Protected Sub New()
        MyBase.New()
    End Sub
#End Region

#Region " Public Properties "

    Public Property RiskAssessmentQuestion() As String
        Get
            Return _RiskAssessmentQuestion
        End Get
        Set(ByVal Value As String)
            ' Unlike the key fields, the question text is stored without any ValidateText call, so
            ' no length bound applies to it or to Description.
            If _RiskAssessmentQuestion = Value Then Return
            _RiskAssessmentQuestion = Value
            OnPropertyChanged("RiskAssessmentQuestion")
        End Set
    End Property

    Public Property RiskAssessmentInformation() As String
        Get
            Return _RiskAssessmentInformation
        End Get
        Set(ByVal Value As String)
            If _RiskAssessmentInformation = Value Then Return
            _RiskAssessmentInformation = Value
            OnPropertyChanged("RiskAssessmentInformation")
        End Set
    End Property

    Public Property RiskAssessmentQuestionKey() As String
        Get
            Return _RiskAssessmentQuestionKey
        End Get
        Set(ByVal Value As String)
            If _RiskAssessmentQuestionKey = Value Then Return
            ' Called with bounds 0 and 50. The Key override below writes through this property, so
            ' a key assigned by that name gets the same check.
            Validation.ValidateText(Value, "Risk Assessment Question Key", 0, 50)
            _RiskAssessmentQuestionKey = Value
            OnPropertyChanged("RiskAssessmentQuestionKey")
        End Set
    End Property

    Public Property QuestionTypeID() As Integer
        Get
            Return _QuestionTypeID
        End Get
        Set(ByVal Value As Integer)
            If _QuestionTypeID = Value Then Return
            _QuestionTypeID = Value
            OnPropertyChanged("QuestionTypeID")
        End Set
    End Property

    Public Property SurveyTypeFlag() As Integer
        Get
            Return _SurveyTypeFlag
        End Get
        Set(ByVal Value As Integer)
            If _SurveyTypeFlag = Value Then Return
            _SurveyTypeFlag = Value
            OnPropertyChanged("SurveyTypeFlag")
        End Set
    End Property

    Public Overrides Property IsDeleted() As Boolean
        Get
            Return _IsDeleted
        End Get
        Set(ByVal Value As Boolean)
            If _IsDeleted = Value Then Return
            _IsDeleted = Value
            OnPropertyChanged("IsDeleted")
        End Set
    End Property

    Public Property QuestionSequence() As Integer
        Get
            Return _QuestionSequence
        End Get
        Set(ByVal Value As Integer)
            If _QuestionSequence = Value Then Return
            _QuestionSequence = Value
            OnPropertyChanged("QuestionSequence")
        End Set
    End Property

    Public Property LinkQuestionKey() As String
        Get
            Return _LinkQuestionKey
        End Get
        Set(ByVal Value As String)
            If _LinkQuestionKey = Value Then Return
            ' Same bounds as the question key. The value is checked before the field changes, so a
            ' rejected value leaves the old link key in place.
            Validation.ValidateText(Value, "Link Question Key", 0, 50)
            _LinkQuestionKey = Value
            OnPropertyChanged("LinkQuestionKey")
        End Set
    End Property

    Public Property TS() As Byte()
        Get
            Return _TS
        End Get
        Set(ByVal Value As Byte())
            ' The assignment is skipped only when CompareByteArray returns 0. Any other result
            ' stores the incoming array reference and raises "TS".
            If Validation.CompareByteArray(_TS, Value) = 0 Then Return
            _TS = Value
            OnPropertyChanged("TS")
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
    Public Function GetAPIModel() As webApi.RiskAssessmentQuestion
        Dim ret As New webApi.RiskAssessmentQuestion()

        ret.id = Me.ID
        ret.riskAssessmentQuestion = Me.RiskAssessmentQuestion
        ret.riskAssessmentInformation = Me.RiskAssessmentInformation
        ret.riskAssessmentQuestionKey = Me.RiskAssessmentQuestionKey
        ret.questionTypeID = Me.QuestionTypeID
        ret.surveyTypeFlag = Me.SurveyTypeFlag
        ret.isDeleted = Me.IsDeleted
        ret.questionSequence = Me.QuestionSequence
        ret.linkQuestionKey = Me.LinkQuestionKey
        ret.tS = Me.TS
        ret.createdDate = Me.CreatedDate
        ret.createdByUserID = Me.CreatedByUserID
        ret.modifiedDate = Me.ModifiedDate
        ret.modifiedByUserID = Me.ModifiedByUserID

        Return ret
    End Function

    ''' <summary>
    ''' Creates a fresh item whose defaults (Now dates, user IDs of 1) are then all overwritten.
    ''' Values equal to those defaults raise no notification.
    ''' </summary>
    Public Overloads Shared Function SetAPIModel(ByVal api As webApi.RiskAssessmentQuestion) As RiskAssessmentQuestion
        Dim ret As New RiskAssessmentQuestion()
        Return SetAPIModel(api, ret)
    End Function

    ''' <summary>
    ''' Fills itm in place and returns it. ID is set first, then each property through its setter.
    ''' If the key's validation throws, ID and the question text already hold the new values, while
    ''' the fields after it keep their old ones.
    ''' </summary>
    Public Overloads Shared Function SetAPIModel(ByVal api As webApi.RiskAssessmentQuestion, ByVal itm As RiskAssessmentQuestion) As RiskAssessmentQuestion
        itm.ID = api.id
        itm.RiskAssessmentQuestion = api.riskAssessmentQuestion
        itm.RiskAssessmentInformation = api.riskAssessmentInformation
        itm.RiskAssessmentQuestionKey = api.riskAssessmentQuestionKey
        itm.QuestionTypeID = api.questionTypeID
        itm.SurveyTypeFlag = api.surveyTypeFlag
        itm.IsDeleted = api.isDeleted
        itm.QuestionSequence = api.questionSequence
        itm.LinkQuestionKey = api.linkQuestionKey
        itm.TS = api.tS
        itm.CreatedDate = api.createdDate
        itm.CreatedByUserID = api.createdByUserID
        itm.ModifiedDate = api.modifiedDate
        itm.ModifiedByUserID = api.modifiedByUserID

        Return itm
    End Function
#End Region

#Region " Helper Classes "

#Region " IQStaticItem Implementation "

    ''' <summary>
    ''' Reads and writes RiskAssessmentQuestion. "Description" is raised on every assignment, even
    ''' when the inner setter returns early on an equal value. A real change raises
    ''' "RiskAssessmentQuestion" first and then "Description".
    ''' </summary>
    Public Overrides Property Description() As String
        Get
            Return Me.RiskAssessmentQuestion
        End Get
        Set(ByVal Value As String)
            Me.RiskAssessmentQuestion = Value
            OnPropertyChanged("Description")
        End Set
    End Property

    ''' <summary>
    ''' Maps onto RiskAssessmentQuestionKey and raises no "Key" notification of its own. Only
    ''' "RiskAssessmentQuestionKey" is raised, and only on a real change.
    ''' </summary>
    Public Overrides Property Key() As String
        Get
            Return Me.RiskAssessmentQuestionKey
        End Get
        Set(ByVal Value As String)
            Me.RiskAssessmentQuestionKey = Value
        End Set
    End Property

    ''' <summary>
    ''' Read-only auto-properties initialized once per instance with fixed strings; every instance
    ''' returns the same two values.
    ''' </summary>
    Public Overrides ReadOnly Property XMLGroupName As String = "HandS"
    Public Overrides ReadOnly Property Prefix As String = "HS"

#End Region

    ''' <summary>
    ''' Adds no members of its own; it only fixes the element type of the inherited static-item
    ''' collection to RiskAssessmentQuestion.
    ''' </summary>
    Public MustInherit Class Collection
        Inherits IQStaticItem.Collection(Of RiskAssessmentQuestion)

    End Class

#End Region

End Class
End Namespace
