' Trunk text boxes treat "1" as a placeholder. It is cleared when the box gains focus and written
' back when the box loses focus while empty, so a skipped field reads "1" rather than blank.
Imports mivoNor
Imports System.Windows
Imports System.Windows.Controls


Partial Public Class TreeTrunkUI
    Inherits UserControl
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
    Private Sub TextBox_GotFocus(sender As Object, e As RoutedEventArgs)
        Dim txtBox As TextBox = TryCast(sender, TextBox)
        If txtBox IsNot Nothing AndAlso Not String.IsNullOrEmpty(txtBox.Text) Then
            If txtBox.Text = "1" Then
                txtBox.Text = ""
                txtBox.Focus()
            End If

        End If
    End Sub

    Private Sub TextBox_LostFocus(sender As Object, e As RoutedEventArgs)
        Dim txtBox As TextBox = TryCast(sender, TextBox)
        If txtBox IsNot Nothing AndAlso String.IsNullOrEmpty(txtBox.Text) Then
            txtBox.Text = "1"
        End If
    End Sub

End Class
