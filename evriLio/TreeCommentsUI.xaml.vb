' Keeps the comment area scrolled into view as the user works with it. A bound Comments object is
' watched for PropertyChanged, and a change named ListComments brings the bottom border into view.
' Search box focus, key and text events instead trigger a background worker. That worker finds the
' element with Uid GridComments by a recursive visual tree search and brings it into view. Focus
' on the list box switches the update trigger of its SelectedItem binding.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Data
Imports System.Windows.Media

Public Class TreeCommentsUI

    ''' <summary>
    ''' The search box handlers call TriggerWork on this worker, and its callback runs
    ''' BringCommentsIntoView.
    ''' </summary>
    Private tbwBringIntoView As New mivoNor.TimedBackgroundWorker("tbwBringIntoView", Nothing, Sub()
                                                                                             BringCommentsIntoView()
                                                                                         End Sub)

    Public Shared ReadOnly CommentsProperty As DependencyProperty = DependencyProperty.RegisterAttached("Comments", GetType(Object), GetType(TreeCommentsUI),
                                                                                                       New UIPropertyMetadata(Nothing, New PropertyChangedCallback(AddressOf CommentsChanged)))
    Public Shared ReadOnly NoItemsMessageProperty As DependencyProperty = DependencyProperty.RegisterAttached("NoItemsMessage", GetType(String), GetType(TreeCommentsUI),
                                                                                                             New UIPropertyMetadata("* No comments added - enter comment and press add *"))

    Public Property Comments As Object
        Get
            Return GetValue(CommentsProperty)
        End Get
        Set(ByVal value As Object)
            SetValue(CommentsProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Holds the delegate subscribed to the current Comments object, so that exact instance can be
    ''' detached later; it is Nothing while no subscription exists.
    ''' </summary>
    Private commentsHandler As PropertyChangedEventHandler

    ''' <summary>
    ''' The old handler is detached before a new one is attached, so only the current Comments
    ''' object notifies this control, and setting Comments to Nothing leaves no subscription. A
    ''' non-null value is cast straight to INotifyPropertyChanged, so it must implement that
    ''' interface.
    ''' </summary>
    Public Shared Sub CommentsChanged(obj As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim commentsControl As TreeCommentsUI = CType(obj, TreeCommentsUI)
        Dim oldComments As INotifyPropertyChanged = TryCast(e.OldValue, INotifyPropertyChanged)
        If oldComments IsNot Nothing AndAlso commentsControl.commentsHandler IsNot Nothing Then
            RemoveHandler oldComments.PropertyChanged, commentsControl.commentsHandler
        End If
        commentsControl.commentsHandler = Nothing
        If commentsControl.Comments Is Nothing Then Exit Sub
        Dim handler As PropertyChangedEventHandler =
            Sub(sender1 As Object, e1 As PropertyChangedEventArgs)
                If e1.PropertyName = "ListComments" Then commentsControl.BottomCommentsBorder.BringIntoView()
            End Sub
        AddHandler CType(commentsControl.Comments, INotifyPropertyChanged).PropertyChanged, handler
        commentsControl.commentsHandler = handler
    End Sub

    Public Property NoItemsMessage As Object
        Get
            Return GetValue(NoItemsMessageProperty)
        End Get
        Set(ByVal value As Object)
            SetValue(NoItemsMessageProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Depth-first pre-order search: each child is tested before its own descendants, then later
    ''' siblings, and the first match wins. For A(B(C), D) where both C and D match, C is returned.
    ''' Children that are not UIElement are skipped along with their subtrees, and Nothing means no
    ''' match.
    ''' </summary>
    Private Shared Function FindUid(parent As DependencyObject, uid As String) As UIElement
        Dim count As Integer = VisualTreeHelper.GetChildrenCount(parent)
        If count = 0 Then
            Return Nothing
        Else
            For i As Integer = 0 To count - 1
                Dim child As UIElement = TryCast(VisualTreeHelper.GetChild(parent, i), UIElement)
                If child Is Nothing Then Continue For
                If child.Uid = uid Then Return child
                child = FindUid(child, uid)
                If child IsNot Nothing Then Return child
            Next
            Return Nothing
        End If
    End Function

    Private Sub SearchTextBox_GotFocus(sender As Object, e As RoutedEventArgs)
        tbwBringIntoView.TriggerWork()
    End Sub

    Private Sub SearchTextBox_KeyUp(sender As Object, e As Input.KeyEventArgs)
        tbwBringIntoView.TriggerWork()
    End Sub

    Private Sub SearchTextBox_TextChanged(sender As Object, e As TextChangedEventArgs)
        ' Empty or Nothing text compares equal to an empty string, so clearing the box does not
        ' trigger the worker.
        If CType(sender, TextBox).Text > "" Then tbwBringIntoView.TriggerWork()
    End Sub

    ''' <summary>
    ''' While the list is focused, SelectedItem is rebound to NewItem.Comment so each selection
    ''' reaches the source at once; ListBox_LostFocus rebinds it with a LostFocus trigger.
    ''' </summary>
    Private Sub ListBox_GotFocus(sender As Object, e As RoutedEventArgs)
        Dim lb As ListBox = CType(sender, ListBox)
        Dim b As New Binding("NewItem.Comment")
        b.UpdateSourceTrigger = UpdateSourceTrigger.PropertyChanged
        lb.SetBinding(Selector.SelectedItemProperty, b)
    End Sub

    Private Sub ListBox_LostFocus(sender As Object, e As RoutedEventArgs)
        Dim lb As ListBox = CType(sender, ListBox)
        Dim b As New Binding("NewItem.Comment")
        b.UpdateSourceTrigger = UpdateSourceTrigger.LostFocus
        lb.SetBinding(Selector.SelectedItemProperty, b)
    End Sub

    Private Sub BringCommentsIntoView()
        Try
            ' Any exception from the search or the scroll is caught and ignored, so callers see no
            ' error.
            Dim grid As UIElement = FindUid(Me, "GridComments")
            If grid IsNot Nothing AndAlso TypeOf grid Is FrameworkElement Then CType(grid, FrameworkElement).BringIntoView()
        Catch ex As Exception
        End Try
    End Sub
End Class
