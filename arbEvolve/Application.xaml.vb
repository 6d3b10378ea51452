' Handles exceptions that reach the WPF dispatcher by logging them through EH.Log and marking them
' handled, while suppressing repeats of the same message within a minute. Also exposes metadata
' for the executing assembly.
Imports System.Collections.Generic
Imports System.Linq
Imports System.Reflection
Imports System.Windows.Threading
Imports Microsoft.VisualBasic
Imports System.Windows
Imports mivoNor
Public Class Application
    Inherits System.Windows.Application
    Private Class RecentError
        Public Property ErrorTime As DateTime = Now
        Public Property Exception As Exception
        Public Property Count As Integer = 1
    End Class
    Private Sub Application_DispatcherUnhandledException(sender As Object, e As DispatcherUnhandledExceptionEventArgs) Handles Me.DispatcherUnhandledException
        Try
            ' Exceptions whose stack trace passes through these stylus routines return without
            ' being logged or marked handled.
            If e.Exception.StackTrace.Contains("GetTabletToElementTransform") Then Return
            If e.Exception.StackTrace.Contains("StylusLogic.IsValidStylusAction") Then Return
            ' Static keeps the list across calls, holding one entry per distinct message seen
            ' within the last minute.
            Static RecentErrors As List(Of RecentError) = New List(Of RecentError)()
            ' Looping backwards lets RemoveAt run without skipping entries. A repeat refreshes its
            ' timestamp, so a message that recurs every 30 seconds is logged only once.
            For i As Integer = RecentErrors.Count - 1 To 0 Step -1
                If RecentErrors(i).ErrorTime < Now.AddMinutes(-1) Then
                    RecentErrors.RemoveAt(i)
                ElseIf RecentErrors(i).Exception.Message = e.Exception.Message Then
                    RecentErrors(i).ErrorTime = Now : RecentErrors(i).Count += 1 : e.Handled = True : Return
                End If
            Next
            RecentErrors.Add(New RecentError With {.Exception = e.Exception})
            EH.Log(New ApplicationException("Unhandled exception", e.Exception))
            e.Handled = True
        Catch ex As Exception
            EH.Log(ex)
        End Try
    End Sub
    Friend ReadOnly Property Info As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
        Get
            ' A new AssemblyInfo is built on each access.
            Return New Microsoft.VisualBasic.ApplicationServices.AssemblyInfo([Assembly].GetExecutingAssembly)
        End Get
    End Property
End Class
