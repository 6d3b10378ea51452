''' <summary>
''' Contract for a scored risk entry: a methodology key, a numeric score and a description.
''' </summary>
Public Interface IQStatisRiskItem
  Property MethodologyKey As String
  Property Score As Double
  Property Description As String
End Interface
