''' <summary>
''' Gives each question type a readable label for display, taken from its short QuestionType code.
''' </summary>
Public Class QuestionType
  Inherits mivoNor.DBClasses.DBC_QuestionType

  Public Overrides Function ToString() As String
    ' Codes are matched exactly and case-sensitively, so an unknown code, or "yn" in lower case,
    ' shows as an empty label.
    Select Case QuestionType
      Case "H"
        Return "Heading"
      Case "HA"
        Return "Heading (auto)"
      Case "YN"
        Return "Check box"
      Case "NDD"
        Return "Dropdown box"
      Case "TB"
        Return "Text box"
      Case Else
        Return ""
    End Select
  End Function

  Class Collection
    Inherits mivoNor.DBClasses.DBC_QuestionType.Collection
  End Class
End Class
