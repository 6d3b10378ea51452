' Gathers WPF data-binding trace output for EH.Log: SetTrace attaches a listener to the binding
' trace source at error level, Write buffers fragments, and WriteLine passes the assembled message
' on and clears the buffer.
Imports System.Text
Imports System.Windows

''' <summary>
''' Writes WPF binding errors to the error log file, for developers' machines.
''' </summary>
Public Class BindingErrorTraceListener
    Inherits TraceListener

    Private ReadOnly _message As New StringBuilder

    Public Shared Sub SetTrace()
        PresentationTraceSources.Refresh()
        PresentationTraceSources.DataBindingSource.Listeners.Add(New BindingErrorTraceListener)
        PresentationTraceSources.DataBindingSource.Switch.Level = SourceLevels.Error
    End Sub

    Public Overrides Sub Write(message As String)
        _message.Append(message)
    End Sub

    Public Overrides Sub WriteLine(message As String)
        _message.Append(message)
        EH.Log(New ApplicationException(_message.ToString), EH.eErrorLogging.File)
        ' Clearing here keeps each logged message apart from the next.
        _message.Clear()
    End Sub
End Class
