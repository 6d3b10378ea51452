' Runs a configured action on a BackgroundWorker and delivers its outcome on a shared Dispatcher.
' Subclasses set doPreWork, doWork and doWorkCompleted, then call DoWorkNow. Pre-work runs on the
' caller's thread and the work runs on the worker thread, with any exception kept in bgwException.
' The completion callback receives that exception on the Dispatcher's thread, and isRunning stays
' True from DoWorkNow until that callback returns.
Imports System.ComponentModel
Imports System.Windows.Threading

Public Class CommonBackgroundWorker

    Public Shared Dispatcher As Dispatcher
    Public Event ProgressChanged(sender As Object, e As ProgressChangedEventArgs)
    Public Delegate Sub dsDoWorkComplete(ex As Exception)
    Protected doPreWork As Action
    Protected doWork As Action
    Protected doWorkCompleted As dsDoWorkComplete
    Public Property Name As String
    Public Property DebugKey As String
    Public IsSTA As Boolean
    Public Property IgnoreError As Boolean = False
    Protected WithEvents bgwApply As BackgroundWorker
    Protected isRunning As Boolean
    Protected bgwException As Exception

    Protected Sub New(name As String)
        Me.Name = name
    End Sub

    Protected Sub DebugLog(ByVal message As String)
        ' In VB a Nothing key also equals "", so logging stays off until DebugKey is set; each
        ' line is the HH:mm:ss time followed directly by the key.
        If DebugKey = "" Then Exit Sub
        Debug.Print(Now.ToString("HH:mm:ss") & DebugKey & " " & message)
    End Sub

    Protected Sub LogException(ex As Exception)
        ' Validation failures are logged as they are; other exceptions are wrapped so the log
        ' names this worker.
        If TypeOf ex Is ValidationException Then
            EH.Log(ex)
        Else
            EH.Log(New ApplicationException("Background process '" & Name & "' failed", ex))
        End If
    End Sub
    Protected Sub LogException(ex As Exception, eLogging As EH.eErrorLogging)
        EH.Log(New ApplicationException("Background process '" & Name & "' failed", ex), eLogging)
    End Sub

    Public ReadOnly Property IsBusy As Boolean
        Get
            Return bgwApply IsNot Nothing AndAlso bgwApply.IsBusy
        End Get
    End Property
    Protected Sub InitialiseBGW()
        If bgwApply Is Nothing Then
            ' Created once per instance and reused; WorkerReportsProgress must be True or
            ' ReportProgress throws.
            bgwApply = New BackgroundWorker With {.WorkerReportsProgress = True}
        End If
    End Sub
    Private Sub bgwApply_DoWork(sender As Object, e As EventArgs) Handles bgwApply.DoWork
        Try
            DebugLog("DoWork")
            bgwException = Nothing
            If doWork IsNot Nothing Then
                If IsSTA Then
                    DoWorkSTA()
                Else
                    doWork.Invoke()
                End If

            End If

            DebugLog("DoWork Complete")
        Catch ex As Exception
            ' Caught here so the exception never reaches the BackgroundWorker itself; the
            ' completion handler passes bgwException on rather than reading e.Error.
            bgwException = ex

            ' IgnoreError only suppresses logging; the exception still reaches the completion
            ' callback.
            If Not IgnoreError Then
                LogException(ex, EH.eErrorLogging.Everywhere)
            End If
        End Try
    End Sub
    Public Sub DoWorkNow()
        isRunning = True
        InitialiseBGW()
        bgwException = Nothing
        ' Pre-work runs synchronously on the calling thread before the worker starts, so it can
        ' prepare state the work reads.
        If doPreWork IsNot Nothing Then doPreWork.Invoke()
        bgwApply.RunWorkerAsync()
    End Sub
    Public Shared Sub DispatchWork(work As Action)
        Dispatcher.Invoke(Sub() work.Invoke())
    End Sub
    <STAThread>
    Private Sub DoWorkSTA()
        If doWork IsNot Nothing Then doWork.Invoke()
    End Sub
    Private Sub bgwApply_ProgressChanged(sender As Object, e As ProgressChangedEventArgs) Handles bgwApply.ProgressChanged
        RaiseEvent ProgressChanged(Me, e)
    End Sub
    Private Sub bgwApply_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles bgwApply.RunWorkerCompleted
        Try
            DebugLog("Task Finished - trigger method")
            If doWorkCompleted IsNot Nothing Then
                DebugLog("Task Finished - trigger method")
                ' Invoke waits for the callback on the Dispatcher thread, so isRunning clears only
                ' afterwards; a Nothing Dispatcher throws here and the outer Catch logs it.
                Dispatcher.Invoke(Sub()
                                      Try
                                          doWorkCompleted.Invoke(bgwException)
                                      Catch ex As Exception
                                          LogException(ex)
                                      End Try
                                  End Sub)
            End If
            DebugLog("CompletedWork")
        Catch ex As Exception
            LogException(ex)
        End Try
        isRunning = False
    End Sub

    ''' <summary>
    ''' Both overloads make the same call with the arguments in either order; the message travels as
    ''' the event's UserState.
    ''' </summary>
    Public Sub ReportProgress(ByVal percentComplete As Integer, ByVal message As String)
        InitialiseBGW()
        bgwApply.ReportProgress(percentComplete, message)
    End Sub
    Public Sub ReportProgress(ByVal message As String, ByVal percentComplete As Integer)
        InitialiseBGW()
        bgwApply.ReportProgress(percentComplete, message)
    End Sub
End Class
