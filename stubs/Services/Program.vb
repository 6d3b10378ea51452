' Stand-in for the outside services of the tree-survey program: one HttpListener serving the web API (/api/...),
' GarreLia (/wsGarreLia.asmx), WebDB (/WebDB.svc) and the download server (any other path).
' Start: mono ArbServices.exe [port, default 5080] [data folder, default ./data]
Imports System.IO
Imports System.Net
Imports System.Text

Module Program
    Public Data As String
    Public ReadOnly Soap As XNamespace = "http://schemas.xmlsoap.org/soap/envelope/"

    Sub Main(args As String())
        Dim port = If(args.Length > 0, args(0), "5080")
        Data = Path.GetFullPath(If(args.Length > 1, args(1), "data"))
        Directory.CreateDirectory(Data)
        Dim listener As New HttpListener
        ' Only the loopback address is bound, so unlike the real remote services this answers
        ' callers on this machine alone.
        listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
        listener.Start()
        Console.WriteLine("Listening on http://127.0.0.1:" & port & "/, data in " & Data)
        Do
            Dim c = listener.GetContext()
            Dim p = c.Request.Url.AbsolutePath.ToLower
            Try
                If p.StartsWith("/api/") Then
                    WebApi.Handle(c)
                ElseIf p = "/wsgarrelia.asmx" Then
                    GarreLia.Handle(c)
                ElseIf p = "/webdb.svc" Then
                    WebDB.Handle(c)
                Else
                    Downloads.Handle(c)
                End If
            Catch ex As Exception
                Console.WriteLine(ex)
                Try
                    ' Errors on every route, the SOAP ones included, come back here as plain-text
                    ' 500 replies, whereas ASMX and WCF services answer with a SOAP fault.
                    Send(c, 500, "text/plain", ex.Message)
                Catch
                End Try
            End Try
        Loop
    End Sub

    Sub Send(c As HttpListenerContext, status As Integer, type As String, body As Object)
        Dim b As Byte() = If(TypeOf body Is Byte(), body, Encoding.UTF8.GetBytes(body.ToString))
        c.Response.StatusCode = status
        c.Response.ContentType = type
        c.Response.ContentLength64 = b.Length
        c.Response.OutputStream.Write(b, 0, b.Length)
        c.Response.Close()
    End Sub

    ''' <summary>The operation element of a SOAP 1.1 request body.</summary>
    Function SoapOperation(c As HttpListenerContext) As XElement
        Return XDocument.Load(c.Request.InputStream).Root.Element(Soap + "Body").Elements.First
    End Function

    Sub SendSoap(c As HttpListenerContext, content As XElement, Optional status As Integer = 200)
        Send(c, status, "text/xml; charset=utf-8", New XElement(Soap + "Envelope", New XAttribute(XNamespace.Xmlns + "s", Soap), New XElement(Soap + "Body", content)).ToString(SaveOptions.DisableFormatting))
    End Sub

    Sub SendFault(c As HttpListenerContext, message As String)
        SendSoap(c, New XElement(Soap + "Fault", New XElement("faultcode", "s:Client"), New XElement("faultstring", message)), 500)
    End Sub
End Module
