' Bindable menu entry: text, tooltip, icon, enabled state and visible state each raise
' PropertyChanged when set, and ClickCommand runs the attached Action. OnClick ignores clicks
' while the option is disabled or hidden. It logs, rather than rethrows, any exception the Action
' throws, so a failing handler never reaches the caller. The nested Collection is an observable
' list of options.
Imports System.Drawing
Imports mivoNor

Public Class MDIMenuOption
    Inherits IACNotifyPropertyChanged

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Any handler taking (Object, EventArgs) can be passed with AddressOf as the action, and icon
    ''' may be Nothing.
    ''' </summary>
    Public Sub New(text As String, icon As Drawing.Bitmap, tooltip As String, action As dsMenuAction)
        Me.Text = text
        Me.Icon = icon
        Me.Tooltip = tooltip
        Me.Action = action
    End Sub

    ''' <summary>
    ''' A plain auto-property which, unlike the others, raises no change notification.
    ''' </summary>
    Public Property IsAccessible As Boolean

    Public Shadows Property Text As String
        Get
            Return _text
        End Get
        Set(value As String)
            _text = value
            OnPropertyChanged("Text")
        End Set
    End Property
    Private _text As String

    Public Property Tooltip As String
        Get
            Return _tooltip
        End Get
        Set(value As String)
            _tooltip = value
            OnPropertyChanged("Tooltip")
        End Set
    End Property
    Private _tooltip As String

    Public Shadows Property Icon As System.Drawing.Bitmap
        Get
            Return _Icon
        End Get
        Set(value As System.Drawing.Bitmap)
            _Icon = value
            OnPropertyChanged("Icon")
        End Set
    End Property
    Private _Icon As Bitmap

    Public Property Action As dsMenuAction

    Public Delegate Sub dsMenuAction(ByVal sender As Object, e As System.EventArgs)

    Public Class Collection
        Inherits System.Collections.ObjectModel.ObservableCollection(Of MDIMenuOption)

        Public Sub New()
            MyBase.New()
        End Sub

    End Class

    Public Property IsEnabled As Boolean
        Get
            Return _isEnabled
        End Get
        Set(value As Boolean)
            _isEnabled = value
            OnPropertyChanged("IsEnabled")
        End Set
    End Property
    ''' <summary>
    ''' Options start out both enabled and visible.
    ''' </summary>
    Private _isEnabled As Boolean = True

    Public Property IsVisible As Boolean
        Get
            Return _isVisible
        End Get
        Set(value As Boolean)
            _isVisible = value
            OnPropertyChanged("IsVisible")
        End Set
    End Property
    Private _isVisible As Boolean = True

    Public Property ClickCommand As RelayCommand = New RelayCommand(AddressOf OnClick)

    Private Sub OnClick()

        If IsEnabled = False Then Exit Sub
        If IsVisible = False Then Exit Sub

        Try
            ' The option itself is passed as sender, together with a new empty EventArgs.
            If Me.Action IsNot Nothing Then
                Me.Action.Invoke(Me, New EventArgs())
            End If
        Catch ex As Exception
            EH.Log(ex)
        End Try


    End Sub
End Class
