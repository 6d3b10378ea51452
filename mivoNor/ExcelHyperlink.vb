''' <summary>
''' A value written to Excel as a hyperlink: Text is shown and Address is the link.
''' </summary>
Public Class ExcelHyperlink
    Public Property Text As String
    Public Property Address As String
End Class
