' Adapts plain delegates to the WPF ICommand interface. Each constructor stores one execute
' delegate and an optional predicate, and Execute runs whichever delegate is set. A task-returning
' delegate is started and its task handed to the nested TaskHandler, which calls AsynchCompleted
' once the task finishes; that method runs the optional completion action and unwraps any fault.
' CanExecuteChanged is forwarded to CommandManager.RequerySuggested so WPF re-polls CanExecute.
Option Explicit On

Imports System.Windows.Input

Public Class RelayCommand
    Implements ICommand

    Private ReadOnly _CanExecute As Func(Of Boolean)
    Private ReadOnly _Execute As Action
    Private ReadOnly _Execute1 As Action(Of Object)
    Private ReadOnly _AExecute1 As Action(Of Object)

    Private ReadOnly _onComplete As Action
    Private ReadOnly _AExecute As Func(Of Task)

    ''' <summary>
    ''' Cleared when an asynchronous run starts and set again in AsynchCompleted.
    ''' </summary>
    Private _isReady As Boolean = True
    Public Sub New(ByVal execute As Action)
        Me.New(execute, Nothing)
    End Sub

    Public Sub New(execute As Action(Of Object))
        Me.New(execute, Nothing)
    End Sub

    Public Sub New(ByVal execute As Action, ByVal canExecute As Func(Of Boolean))
        If execute Is Nothing Then Throw New ArgumentNullException("execute")
        Me._Execute = execute
        Me._CanExecute = canExecute
    End Sub
    Public Sub New(ByVal execute As Action(Of Object), ByVal canExecute As Func(Of Boolean))
        If execute Is Nothing Then Throw New ArgumentNullException("execute")
        Me._Execute1 = execute
        Me._CanExecute = canExecute
    End Sub

    Public Sub New(execute As Func(Of Task), onComplete As Action)
        Me.New(execute, Nothing, onComplete)
    End Sub

    Public Sub New(execute As Func(Of Task), canExecute As Func(Of Boolean), onComplete As Action)
        If execute Is Nothing Then Throw New ArgumentNullException("execute")
        Me._AExecute = execute
        Me._CanExecute = canExecute
        Me._onComplete = onComplete
    End Sub


    Public Custom Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged
        AddHandler(ByVal value As EventHandler)
            ' With no predicate, CanExecute is constantly True, so there is nothing to requery and
            ' the handler is never attached.
            If Me._CanExecute IsNot Nothing Then
                AddHandler CommandManager.RequerySuggested, value
            End If
        End AddHandler
        RemoveHandler(ByVal value As EventHandler)
            If Me._CanExecute IsNot Nothing Then
                RemoveHandler CommandManager.RequerySuggested, value
            End If
        End RemoveHandler
        RaiseEvent(ByVal sender As Object, ByVal e As System.EventArgs)
            ' Raising the event invalidates every command known to CommandManager, not only this
            ' one.
            CommandManager.InvalidateRequerySuggested()
        End RaiseEvent
    End Event
    ''' <summary>
    ''' The parameter is ignored because the predicate takes no arguments.
    ''' </summary>
    Public Function CanExecute(ByVal parameter As System.Object) As Boolean Implements ICommand.CanExecute
        If Me._CanExecute Is Nothing Then
            Return True
        End If
        Return Me._CanExecute.Invoke()
    End Function

    Public Sub Execute(ByVal parameter As System.Object) Implements ICommand.Execute
        Try
            ' Delegates are checked in order and the first non-null one wins.
            If Me._Execute IsNot Nothing Then
                Me._Execute.Invoke()
            ElseIf Me._Execute1 IsNot Nothing Then
                Me._Execute1.Invoke(parameter)
            ElseIf Me._AExecute IsNot Nothing Then
                _isReady = False
                ' Returns as soon as the task is started. Completion is handled later in
                ' AsynchCompleted.
                TaskHandler.GetAwaiter(Me._AExecute.Invoke(), AddressOf AsynchCompleted)
            ElseIf Me._Execute1 IsNot Nothing Then
                Me._AExecute1.Invoke(parameter)
            End If
        Catch ex As Exception
            EH.Log(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The completion action runs before the fault check, so it runs whether the task succeeded,
    ''' failed or was cancelled.
    ''' </summary>
    Private Sub AsynchCompleted(ByVal sender As Object, t As Task)
        Try
            If Me._onComplete IsNot Nothing Then
                Me._onComplete.Invoke()
            End If
            _isReady = True
            ' A faulted task holds an AggregateException. The first inner exception is rethrown so
            ' the original error reaches the catch below.
            If t.Exception IsNot Nothing AndAlso t.Exception.InnerException IsNot Nothing Then
                Throw t.Exception.InnerException
            End If
        Catch ex As Exception
            EH.Log(ex)
        End Try
    End Sub

    Private Function IsReady() As Boolean
        Return _isReady
    End Function

    Private Class TaskHandler
        'https://blogs.msdn.microsoft.com/lucian/2011/05/29/how-to-extend-fx-with-an-await-emulator/
        Public Shared Sub GetAwaiter(t As Task, action As AsynchCompletedEventHandler)

            Dim awaiter As New TaskHandler
            awaiter.t = t
            awaiter.h = action

            ' TaskAwaiter.OnCompleted resumes on the captured synchronization context, so when
            ' Execute runs on the UI thread, the callback does too.
            t.GetAwaiter.OnCompleted(AddressOf awaiter.OnAsynchCompleted)
        End Sub

        Private t As Task
        Private h As AsynchCompletedEventHandler

        Private Sub OnAsynchCompleted()
            ' The event fires before the stored handler is invoked, and both receive the finished
            ' task.
            RaiseEvent AsynchCompleted(Me, t)
            If Me.h IsNot Nothing Then
                Me.h.Invoke(Me, t)
            End If
        End Sub

        Public Event AsynchCompleted As AsynchCompletedEventHandler
        Delegate Sub AsynchCompletedEventHandler(sender As Object, e As Task)
    End Class


End Class
