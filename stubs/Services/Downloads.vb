' Stand-in for the vendor's download server: GET serves the files of the data folder's downloads/ subfolder
' (names matched ignoring case), 404 when missing.
Imports System.IO
Imports System.Net

Module Downloads
    Sub Handle(c As HttpListenerContext)
        Dim f = Path.Combine(Data, "downloads")
        For Each part In Uri.UnescapeDataString(c.Request.Url.AbsolutePath).Split({"/"c}, StringSplitOptions.RemoveEmptyEntries)
            f = If(Directory.Exists(f), Directory.GetFileSystemEntries(f).FirstOrDefault(Function(e) String.Equals(Path.GetFileName(e), part, StringComparison.OrdinalIgnoreCase)), Nothing)
            If f Is Nothing Then Exit For
        Next
        If c.Request.HttpMethod <> "GET" OrElse f Is Nothing OrElse Not File.Exists(f) Then
            Send(c, 404, "text/plain", "Not found")
        Else
            Send(c, 200, "application/octet-stream", File.ReadAllBytes(f))
        End If
    End Sub
End Module
