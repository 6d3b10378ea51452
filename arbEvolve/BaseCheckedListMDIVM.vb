' Checked-list dialog model whose rows are SelectableObject wrappers, each carrying its own
' IsSelected flag. The control it builds binds directly to the wrapper collection. Its two menu
' options set or clear every flag, then announce SummaryText once so that a summary bound to it is
' read again.
Imports mivoNor
Imports evriLio

Public MustInherit Class BaseCheckedListMDIVM(Of T As IQItem)
    Inherits BaseListMDIVM(Of T)

    Public Sub New(title As String)
        MyBase.New(title)
    End Sub

    Public Sub New(title As String, width As Integer, height As Integer)
        MyBase.New(title, width, height)
    End Sub

    ''' <summary>
    ''' A new control is built on each read, and it is bound to the shadowed wrapper collection
    ''' rather than to the base Items.
    ''' </summary>
    Public Overrides ReadOnly Property UserControl As System.Windows.Controls.UserControl
        Get
            Dim c As CheckedListBoxUI = New CheckedListBoxUI()
            c.ItemsSource = Me.Items
            Return c
        End Get
    End Property

    ''' <summary>
    ''' Shadows the base Items and Item, so code holding a BaseListMDIVM reference reads the base
    ''' properties, not these.
    ''' </summary>
    Public Shadows Property Items As SelectableObject(Of T).Collection
        Get
            Return _items
        End Get
        Protected Set(value As SelectableObject(Of T).Collection)
            _items = value
        End Set
    End Property
    Private _items As SelectableObject(Of T).Collection

    Public Overloads Property Item As SelectableObject(Of T)

    Public Overrides ReadOnly Property MenuItems As MDIMenuOption.Collection
        Get
            Dim c As New MDIMenuOption.Collection
            c.Add(New MDIMenuOption("Select all", Nothing, "Select all", AddressOf SelectAll))
            c.Add(New MDIMenuOption("Clear all", Nothing, "Clear all", AddressOf ClearAll))

            Return c
        End Get
    End Property

    Private Sub SelectAll(sender As Object, e As EventArgs)

        ' Items must be assigned before either menu action runs, because For Each over Nothing
        ' throws.
        For Each o As SelectableObject(Of T) In Me.Items
            o.IsSelected = True
        Next

        OnPropertyChanged("SummaryText")

    End Sub

    Private Sub ClearAll(sender As Object, e As EventArgs)

        For Each o As SelectableObject(Of T) In Me.Items
            o.IsSelected = False
        Next

        OnPropertyChanged("SummaryText")

    End Sub

End Class
