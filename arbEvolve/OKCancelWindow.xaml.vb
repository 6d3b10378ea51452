Imports System.ComponentModel

Public Class OKCancelWindow

    Private WithEvents vm As BaseDialogVM

    Private Sub OKCancelWindow_DataContextChanged(sender As Object, e As System.Windows.DependencyPropertyChangedEventArgs) Handles Me.DataContextChanged
        vm = TryCast(DataContext, BaseDialogVM)
    End Sub

    ''' <summary>
    ''' OK and Cancel set the view model's DialogResult, which closes the window: a modal one
    ''' returns it from ShowDialog.
    ''' </summary>
    Private Sub vm_PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles vm.PropertyChanged
        If e.PropertyName <> "DialogResult" Then Exit Sub
        Try
            DialogResult = vm.DialogResult
        Catch ex As InvalidOperationException
            Close()
        End Try
    End Sub

End Class
