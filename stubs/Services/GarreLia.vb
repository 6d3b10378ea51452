' Stand-in for the GarreLia web service (ASMX, SOAP 1.1) at the mivoNor_GarreLia_wsGarreLia address:
' LogError appends to errors.log in the data folder; CheckLicenseVersion always refuses the licence.
Imports System.IO
Imports System.Net

Module GarreLia
    Private ReadOnly T As XNamespace = "http://tempuri.org/"

    Sub Handle(c As HttpListenerContext)
        Dim op = SoapOperation(c)
        Dim arg = Function(n As String) If(op.Element(T + n)?.Value, "")
        Dim result As Object
        Select Case op.Name.LocalName
            Case "LogError"
                Dim log = Path.Combine(Data, "errors.log")
                Const Sep = "------------------------------------------------------------"
                File.AppendAllLines(log, {Sep, Now.ToString("yyyy-MM-dd HH:mm:ss")}.Concat({"application", "userName", "pcID", "errorMessage", "stackTrace", "otherData"}.Select(Function(n) n & ": " & arg(n))))
                result = ""
            Case "CheckLicenseVersion"
                result = {New XElement(T + "LicenseResponse", "*No licence can be granted by this service."), New XElement(T + "Versions")}
            Case Else
                SendFault(c, op.Name.LocalName & " is not provided by this service")
                Return
        End Select
        SendSoap(c, New XElement(T + (op.Name.LocalName & "Response"), New XElement(T + (op.Name.LocalName & "Result"), result)))
    End Sub
End Module
