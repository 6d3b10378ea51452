' Generic list dialog model that picks a checked or a plain list control from ShowChecked and
' holds the items and the current Item. A double-click on an item becomes an OK. The one-argument
' constructor sizes the dialog 250 wide by 350 high. Both constructors default ShowChecked to
' True, so derived classes switch it off for single-choice lists.
Imports evriLio
Imports mivoNor

Public MustInherit Class BaseListMDIVM(Of T)
    Inherits BaseDialogVM

    Public MustOverride ReadOnly Property SummaryText As String
    Public Sub New(title As String)
        MyBase.New(title, 250, 350)
        Me.ShowChecked = True
        Me.ListItemDoubleClickCommand = New RelayCommand(AddressOf ListItemDoubleClick)
    End Sub
    Public Sub New(title As String, width As Integer, height As Integer)
        MyBase.New(title, width, height)
        Me.ShowChecked = True
        Me.ListItemDoubleClickCommand = New RelayCommand(AddressOf ListItemDoubleClick)
    End Sub

    ''' <summary>
    ''' Created once per instance, and empty unless a derived class overrides it.
    ''' </summary>
    Public Overridable ReadOnly Property MenuItems As MDIMenuOption.Collection = New MDIMenuOption.Collection

    Public Property ShowChecked As Boolean

    Public Overrides ReadOnly Property UserControl As System.Windows.Controls.UserControl
        Get
            If ShowChecked = True Then
                Return New CheckedListBoxUI With {.ShowChecked = Me.ShowChecked}
            Else
                Return New ListBoxUI
            End If

        End Get
    End Property

    Public Overridable Property Items As IEnumerable(Of T)
        Get
            Return _items
        End Get
        Protected Set(value As IEnumerable(Of T))
            _items = value
        End Set
    End Property
    Private _items As IEnumerable(Of T)

    Public Overridable Property Item As T

    Public Property ListItemDoubleClickCommand As RelayCommand

    Private Sub ListItemDoubleClick()

        ' The checks run in order: no item, then checked mode, then the derived hook. Only when
        ' all of them pass does the OK command run, and that still goes through ValidateData.
        If Item Is Nothing Then Exit Sub

        ' Generally, we don't want to double click to close if using checked boxes
        If ShowChecked = True Then Exit Sub

        If ItemDoubleClicked(Item) Then Exit Sub

        OKClickCommand.Execute(Nothing)

    End Sub

    ''' <summary>
    ''' If item is double clicked, process requred (return True). Otherwise, double clicking will generate an OK
    ''' </summary>
    Protected Overridable Function ItemDoubleClicked(item As T) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Has the PropertyChanged handler signature and reports any change as a SummaryText change.
    ''' </summary>
    Private Sub SelectionChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
        OnPropertyChanged("SummaryText")
    End Sub

End Class
