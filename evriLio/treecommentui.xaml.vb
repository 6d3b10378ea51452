' Handles a comment editor bound to a TreeComment. Leaving the edit box tells the comment that its
' input is complete. When the bound object reports a Comment change and the text holds " 0m", the
' character after the space is selected.
Imports System.ComponentModel
Imports mivoNor


Public Class TreeCommentUI

    ''' <summary>
    ''' WithEvents wires vm_PropertyChanged to each object assigned here and unwires it from the
    ''' object it replaces.
    ''' </summary>
    Private WithEvents vm As INotifyPropertyChanged

    Public Sub New()
        InitializeComponent()
    End Sub

#Region "Event Handlers"
    Private Sub EditComment_GotFocus(sender As Object, e As System.Windows.RoutedEventArgs)


    End Sub

    Private Sub EditComment_LostFocus(sender As Object, e As System.Windows.RoutedEventArgs)
        Dim comment = TryCast(Me.DataContext, TreeComment)
        If comment Is Nothing Then Return

        'complete the comment input
        comment.CommentInputComplete()

    End Sub

    Private Sub TreeCommentUI_DataContextChanged(sender As Object, e As System.Windows.DependencyPropertyChangedEventArgs) Handles Me.DataContextChanged

        ' A cleared DataContext also clears vm, detaching it from the previous object.
        If Me.DataContext IsNot Nothing Then
            ' A DataContext that lacks INotifyPropertyChanged also leaves vm Nothing, so no change
            ' events arrive.
            vm = TryCast(Me.DataContext, INotifyPropertyChanged)
        Else
            vm = Nothing
        End If

    End Sub

    Private Sub vm_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Handles vm.PropertyChanged

        If e.PropertyName = "Comment" Then
            If EditComment.Text.Contains(" 0m") Then
                EditComment.Focus()
                ' For "Dist 0m", IndexOf gives 4, so the selection starts at 5 and covers only the
                ' "0".
                EditComment.SelectionStart = EditComment.Text.IndexOf(" 0m") + 1
                EditComment.SelectionLength = 1
                Me.Focus()

            End If

        End If
    End Sub

#End Region


End Class
