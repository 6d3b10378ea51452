' Debounces an action: each TriggerWork call restarts a quiet period of TimerDelay milliseconds,
' and the work runs once no trigger has arrived for that long. A timer ticking at its default 100
' ms interval checks the quiet period and skips while the worker is busy or isRunning is set. Once
' those checks pass, the timer stops itself and calls DoWorkNow.
Imports System.Timers

Public Class TimedBackgroundWorker
    Inherits CommonBackgroundWorker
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
    Private timeLastChange As DateTime
    Public Sub TriggerWork()
        tmrLastChange.Enabled = True
        timeLastChange = Now
        DebugLog("TriggerWork")
    End Sub
    Public Sub CancelTrigger()
        tmrLastChange.Enabled = False
    End Sub
    Public Property TimerDelay As Integer = 500
    Private WithEvents tmrLastChange As New Timers.Timer
    Private Sub tmrLastChange_Tick(sender As Object, e As EventArgs) Handles tmrLastChange.Elapsed
        DebugLog("Tick")
        ' Example: with TimerDelay 500 and triggers at 0 and 300 ms, ticks up to 700 ms exit here
        ' and the first tick at or after 800 ms proceeds.
        If timeLastChange > Now.AddMilliseconds(-TimerDelay) Then
            DebugLog("Tick not ready")
            Exit Sub
        End If
        InitialiseBGW()
        If bgwApply.IsBusy Then
            DebugLog("Tick but busy")
            Exit Sub
        End If

        ' The timer stays enabled on these early exits, so the run is retried on the next tick.
        If isRunning Then Exit Sub

        tmrLastChange.Enabled = False

        DoWorkNow()

        DebugLog("Ticked")

    End Sub
    Public Shared Sub RunTaskAsync(name As String, work As Action)
        Dim tbw As New TimedBackgroundWorker(name, work)
        ' A 10 ms delay means the run starts on the first tick, about one timer interval after the
        ' trigger.
        tbw.TimerDelay = 10
        tbw.TriggerWork()
    End Sub

    Public Shared Sub RunTaskAsync(name As String, work As Action, ByVal completed As dsDoWorkComplete, Optional delay As Integer = 10)
        Dim tbw As New TimedBackgroundWorker(name, work, completed)
        tbw.TimerDelay = delay
        tbw.TriggerWork()
    End Sub

    Public Shared Sub RunTaskAsync(name As String, preWork As Action, work As Action, ByVal completed As dsDoWorkComplete, Optional delay As Integer = 10)
        Dim tbw As New TimedBackgroundWorker(name, preWork, work, completed)
        tbw.TimerDelay = delay
        tbw.TriggerWork()
    End Sub
End Class
