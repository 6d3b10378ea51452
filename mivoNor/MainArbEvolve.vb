''' <summary>
''' Holds one program-wide IViewModel reference, which stays Nothing until some code assigns it.
''' </summary>
Public Module MainArbEvolve
  Public ViewModel As IViewModel
End Module
