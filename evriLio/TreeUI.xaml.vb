' Shows a tree and returns its scroll viewer to the top whenever the shown tree changes. This
' happens through the Tree property setter or through a CurrentTree notification from the data
' context's view model. Clicking an image shows the bound item's Notes and Label. Mouse down and
' mouse up on text blocks set and clear isDragging.
Imports mivoNor
Imports System.Windows
Imports System.Windows.Controls
Imports System.ComponentModel
Imports System.Windows.Input
Imports mivoNor.EH


Partial Public Class TreeUI
    Inherits UserControl
    Implements INotifyPropertyChanged
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Shared ReadOnly SurveyProperty As DependencyProperty = DependencyProperty.Register("Survey", GetType(Object), GetType(TreeUI), New PropertyMetadata(Nothing))

    Public Shared ReadOnly TreeProperty As DependencyProperty = DependencyProperty.Register("Tree", GetType(Tree), GetType(TreeUI), New PropertyMetadata(Nothing, AddressOf Tree_Changed))

    Public Property Tree() As Tree
        Get
            Return DirectCast(GetValue(TreeProperty), Tree)
        End Get
        Set(ByVal value As Tree)
            SetValue(TreeProperty, value)
            ' Bindings and styles set TreeProperty through SetValue without calling this setter,
            ' so the scroll only happens when code assigns Tree.
            mainScrollViewer.ScrollToVerticalOffset(0)
        End Set
    End Property

    Private Shared Sub Tree_Changed(obj As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim changedTree As Tree = DirectCast(obj, TreeUI).Tree

    End Sub

    Private Sub TreeUI_DataContextChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Me.DataContextChanged
        ' Reassigning the WithEvents field moves the handler to the new context. A context that
        ' does not notify leaves vm as Nothing and unhooked.
        vm = TryCast(Me.DataContext, INotifyPropertyChanged)
    End Sub

    Private WithEvents vm As INotifyPropertyChanged

    Private Sub vm_PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs) Handles vm.PropertyChanged
        Try
            ' Offset 0 is the top of the content, so each newly current tree is shown from its
            ' first field.
            If e.PropertyName = "CurrentTree" Then
                mainScrollViewer.ScrollToVerticalOffset(0)
            End If
        Catch ex As Exception

        End Try

    End Sub

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Private isDragging As Boolean
    Private Sub TextBlock_MouseDown(sender As Object, e As MouseButtonEventArgs)

        isDragging = True
    End Sub

    Private Sub TextBlock_MouseMove(sender As Object, e As MouseEventArgs)


    End Sub
    Private Sub TextBlock_MouseUp(sender As Object, e As MouseButtonEventArgs)
        isDragging = False
    End Sub
    Private Sub Image_MouseUp(sender As Object, e As MouseButtonEventArgs)
        Dim img As Image = TryCast(sender, Image)
        ' The image's DataContext is the item whose Notes and Label are shown.
        Dim dc As Object = img.DataContext
        ' Notes and Label are read by name, so any item type works if it has both properties.
        ' A value that is Nothing is shown as an empty string.
        Dim Notestring As String = Convert.ToString(dc.GetType().GetProperty("Notes").GetValue(dc))
        Dim Titlestring As String = Convert.ToString(dc.GetType().GetProperty("Label").GetValue(dc))
        MsgBox(Notestring, MessageBoxButton.OK, MessageBoxImage.Information, Titlestring)
    End Sub

    Private Sub LastItem_DataContextChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        Dim i As Integer = 3

    End Sub

End Class
