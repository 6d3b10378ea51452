' Base view model for OK/Cancel dialogs: a derived class supplies the UserControl, and Show or
' ShowDialog sets this instance as the DataContext of a new OKCancelWindow. The OK and Cancel
' commands end the dialog by setting DialogResult and raising its change. OK first asks
' ValidateData, which a derived class can override to keep the window open. Modal dialogs opened
' through ShowDialog are tracked in a shared list, so each nested dialog is owned by the most
' recent one. Unless a constructor passes other values, size defaults to 600 high by 400 wide.
Imports evriLio
Imports mivoNor

Public MustInherit Class BaseDialogVM
    Inherits BaseVM

    Public MustOverride ReadOnly Property UserControl As System.Windows.Controls.UserControl

    ''' <summary>
    ''' Shared by every dialog: the stack of modal windows that are currently open, with the
    ''' innermost as the last entry.
    ''' </summary>
    Private Shared owners As New List(Of System.Windows.Window)

    Public Sub New(title As String)
        MyBase.New()
        _Title = title
        Initialise()
    End Sub

    Public Sub New(title As String, width As Integer, height As Integer)
        MyBase.New()
        _Title = title
        _height = height
        _width = width
        Initialise()
    End Sub

    Public ReadOnly Property Title As String

    Private _initialised As Boolean

    Private Sub Initialise()

        _initialised = True

        ' A comma-separated pair is split as height then width, so "300,200" gives _height 300 and
        ' _width 200.
        Dim [dim] As String = ""

        If [dim] > "" Then
            _height = [dim].Split(",")(0)
            _width = [dim].Split(",")(1)
        End If
    End Sub

    Public Overridable Property SummaryText As String

    Public ReadOnly Property OKIsDefaultButton As Boolean = True

    Protected _height As Integer = 600
    ''' <summary>
    ''' Can be overridden if want to change shape
    ''' </summary>
    Public Overridable Property Height As Integer
        Get
            If _initialised = False Then Initialise()
            Return _height
        End Get
        Set(ByVal value As Integer)
            _height = value
        End Set
    End Property

    Protected _width As Integer = 400
    ''' <summary>
    ''' Can be overridden if want to change shape
    ''' </summary>
    Public Overridable Property Width As Integer
        Get
            If _initialised = False Then Initialise()
            Return _width
        End Get
        Set(ByVal value As Integer)
            _width = value
        End Set
    End Property

    Public Shared Property OwnerWindow As System.Windows.Window

    Public Property CancelClickCommand As RelayCommand = New RelayCommand(AddressOf CancelClick)

    Private Sub CancelClick()

        Me.DialogResult = False

        ' This is required to correctly cancel
        OnPropertyChanged("DialogResult")

    End Sub

    Public Property OKClickCommand As RelayCommand = New RelayCommand(AddressOf OKClick)

    Private Sub OKClick()

        ' A failed validation leaves DialogResult untouched and raises nothing, so the window
        ' stays open.
        Dim r As Boolean = ValidateData()


        ' This is required to correctly cancel
        If r = False Then Exit Sub

        Me.DialogResult = True
        OnPropertyChanged("DialogResult")
    End Sub

    Public Property DialogResult As Nullable(Of Boolean)

    Public Overridable Sub Show()
        Dim c As New OKCancelWindow
        c.DataContext = Me
        c.Owner = OwnerWindow
        PositionScreen(c)
        c.Show()
    End Sub

    Protected Overridable Sub PositionScreen(w As OKCancelWindow)
        ' Left and Top come only from the owner's size: an owner 1200 wide with Width 400 gives
        ' Left 400, and an owner 900 high with Height 600 gives Top 100. OwnerWindow must be set
        ' first.
        w.Left = (OwnerWindow.ActualWidth - Width) / 2
        w.Top = (OwnerWindow.ActualHeight - Height) / 3
    End Sub

    Public Function ShowDialog() As Nullable(Of Boolean)
        Dim w As New OKCancelWindow

        ' The new window is nested under the innermost open modal dialog if there is one,
        ' otherwise under the shared OwnerWindow.
        If owners.Count > 0 Then
            w.Owner = owners(owners.Count - 1)
        Else
            w.Owner = OwnerWindow
        End If
        owners.Add(w)

        w.DataContext = Me
        ' The position is computed here directly, so overriding PositionScreen affects only Show.
        w.Left = (OwnerWindow.ActualWidth - Width) / 2
        w.Top = (OwnerWindow.ActualHeight - Height) / 3

        Dim x As Nullable(Of Boolean) = w.ShowDialog()
        ' The window is popped after the modal loop returns, so the next dialog is owned by the
        ' previous level.
        owners.Remove(w)
        Return x
    End Function

    ''' <summary>
    ''' For when show is used rather than showdialog
    ''' </summary>
    Public Overridable Function ValidateData() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Validates the model passed in, not Me; any exception is logged and treated as invalid.
    ''' </summary>
    Public Function DoValidateData(vm As BaseDialogVM) As Boolean
        Try
            Return vm.ValidateData
        Catch ex As Exception
            EH.Log(ex)
            Return False
        End Try

    End Function
End Class
