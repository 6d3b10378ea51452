''' <summary>
''' Links a risk-assessment question to its question type by QuestionTypeID, which is resolved
''' against arbDBStatic.Ref.QuestionTypes. Type reads and writes that link as a short code. The
''' collection turns its questions into a new RiskAssessment collection.
''' </summary>
Public Class RiskAssessmentQuestion
  Inherits mivoNor.DBClasses.DBC_RiskAssessmentQuestion

  ''' <summary>
  ''' A question counts as empty only when it has no question type ID. Other fields do not affect
  ''' this.
  ''' </summary>
  Public Overrides ReadOnly Property IsEmpty As Boolean
    Get
      Return QuestionTypeID = 0
    End Get
  End Property

  Public Property QuestionType As QuestionType
    Get
      Dim rtn = arbDBStatic.Ref.QuestionTypes.ItemByID(QuestionTypeID)
      ' A blank QuestionType is returned instead of Nothing, so callers such as Type can always
      ' read .QuestionType without a null check.
      If rtn Is Nothing Then Return New QuestionType
      Return rtn
    End Get
    Set(value As QuestionType)
      If value Is Nothing Then
        QuestionTypeID = 0
      Else
        QuestionTypeID = value.ID
      End If
      OnPropertyChanged("QuestionType")
    End Set
  End Property

  Public Property Link As String

  Public Property Type As String
    Get
      Return QuestionType.QuestionType
    End Get
    Set(value As String)
      ' An empty code defaults to "YN", the check-box type.
      If value = "" Then
        value = "YN"
      End If
      ' The code is matched against the static list without regard to case, and the first match
      ' sets the ID. A code with no match throws, and the ID is left as it was.
      For Each row In arbDBStatic.Ref.QuestionTypes
        If row.QuestionType.ToLower = value.ToLower Then
          QuestionTypeID = row.ID
          Return
        End If
      Next
      Throw New ArgumentException("Unknown question type: " & value, "value")
    End Set
  End Property

  Public Class Collection
    Inherits mivoNor.DBClasses.DBC_RiskAssessmentQuestion.Collection


    ''' <summary>
    ''' Each question is wrapped in a new RiskAssessment that is also given the collection being
    ''' built, and the result keeps the order of the questions.
    ''' </summary>
    Function Initialise() As RiskAssessment.Collection
      Dim rtn As New RiskAssessment.Collection
      For Each obj In Me
        rtn.Add(New RiskAssessment(obj, rtn))
      Next
      Return rtn
    End Function

  End Class
End Class
