' Loads a value in the background the first time a bound property reads it, then raises a
' property-changed notification so the reader fetches the loaded value. Work is an Action, so it
' must store its result through the Value setter itself. The property name comes from
' CallerMemberName on the first read and is reused by every later notification.
Imports System.Runtime.CompilerServices

Public Class LazyBackgroundLoader(Of T)
    Private CallingObject As ISharePropertyChanged
    Private Work As Action
    Private AfterWork As Action
    Private _propertyName As String = ""
    Private ibw As InstantBackgroundWorker
    Private hasRun As Boolean
    Private _value As T
    Public Sub New(ByVal callingObject As ISharePropertyChanged, work As Action)
        Me.CallingObject = callingObject
        Me.Work = work
    End Sub
    Public Sub New(ByVal callingObject As ISharePropertyChanged, work As Action, ByVal afterWork As Action)
        Me.CallingObject = callingObject
        Me.Work = work
        Me.AfterWork = afterWork
    End Sub
    Public Property Initialised As Boolean
    Public Property Value(<CallerMemberName()> Optional propertyName As String = Nothing) As T
        Get
            ' An empty name means the value has not been requested since creation or Reset; any
            ' other read just returns the stored value, which stays default(T) until Work sets it.
            If _propertyName = "" Then
                ' Load the Item in the background
                _propertyName = propertyName
                ibw = New InstantBackgroundWorker("ibwLazyBackgroundLoader_" & propertyName, Work, AddressOf Completed)
                ibw.Start()

            End If
            Return _value
        End Get
        Set(value As T)
            _value = value
        End Set
    End Property
    Public Sub LoadNow()
        Work.Invoke()
        Initialised = True
        CallingObject.OnPropertyChanged(_propertyName)
    End Sub
    Public Sub Reset()
        ' Clearing the name makes the next read start a new load; Initialised and the stored value
        ' are left as they are.
        Dim propertyName As String = _propertyName
        _propertyName = ""
        CallingObject.OnPropertyChanged(propertyName)
    End Sub
    Public Sub Refresh()
        ibw = New InstantBackgroundWorker("ibwLazyBackgroundLoader_" & _propertyName, Work, AddressOf Completed)
        ibw.Start()
    End Sub
    Private Sub Completed(ex As Exception)
        If ex Is Nothing Then Initialised = True
        CallingObject.OnPropertyChanged(_propertyName)
        If ex IsNot Nothing Then EH.Log(ex)
        If AfterWork IsNot Nothing Then
            AfterWork.Invoke()
        End If
    End Sub

End Class
