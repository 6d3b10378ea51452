' Runs a one-off action on a background worker, with optional pre-work and completion callbacks,
' as soon as Start is called. If this instance's worker is still busy, Start arms a 100 ms timer
' whose tick calls Start again, repeating until the worker is free. A failure while starting is
' logged and handed to the completion callback on the Dispatcher, as a failed run would be.
Imports System.Timers

Public Class InstantBackgroundWorker
    Inherits CommonBackgroundWorker
    Protected Sub New(name As String)
        MyBase.New(name)
    End Sub
    Public Sub New(name As String, work As Action)
        MyBase.New(name)
        doWork = work
    End Sub
    Public Sub New(name As String, work As Action, completed As dsDoWorkComplete)
        MyBase.New(name)
        doWork = work
        doWorkCompleted = completed
    End Sub
    Public Sub New(name As String, preWork As Action, work As Action, completed As dsDoWorkComplete)
        MyBase.New(name)
        Me.doPreWork = preWork
        doWork = work
        doWorkCompleted = completed
    End Sub
    ''' <summary>
    ''' Fire-and-forget: there is no completion callback, so errors are only logged.
    ''' </summary>
    Public Shared Sub Run(name As String, work As Action)
        Dim ibw As InstantBackgroundWorker
        ibw = New InstantBackgroundWorker(name, work)
        ibw.Start()
    End Sub
    Public Sub Start()
        Try
            DebugLog("StartWork")
            InitialiseBGW()
            If bgwApply.IsBusy Then
                timerBusy.Enabled = True
            Else
                DoWorkNow()
            End If
        Catch ex As Exception
            LogException(ex, EH.eErrorLogging.Everywhere)
            bgwException = ex
            Try
                If doWorkCompleted IsNot Nothing Then
                    Dispatcher.Invoke(Sub()
                                          Try
                                              doWorkCompleted.Invoke(bgwException)
                                          Catch ex1 As Exception
                                              LogException(ex1)
                                          End Try
                                      End Sub)
                End If
            Catch exLogging As Exception
                LogException(exLogging)
            End Try
        End Try
    End Sub
    Private WithEvents timerBusy As New Timers.Timer With {.Interval = 100, .Enabled = False, .AutoReset = True}
    Private Sub timerBusy_Elapsed(sender As Object, e As ElapsedEventArgs) Handles timerBusy.Elapsed
        ' Disabling first stops AutoReset from firing again while Start runs, and Start re-enables
        ' the timer if the worker is still busy. Elapsed is raised on a thread-pool thread, so the
        ' retried Start runs off the UI thread.
        timerBusy.Enabled = False
        Start()
    End Sub

    Public Shared Sub RunTaskAsync(ByVal work As Action, ByVal completed As dsDoWorkComplete)
        Dim ibw As New InstantBackgroundWorker("RunTaskAsync", work, completed)
        ibw.Start()
    End Sub
End Class
