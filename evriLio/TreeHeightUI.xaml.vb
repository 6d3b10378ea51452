' Forwards each edit of the height box as a HeightChanged event, except when the box becomes
' empty.
Imports System.Windows.Controls

Partial Public Class TreeHeightUI

    Public Event HeightChanged(sender As Object, e As EventArgs)

    Private Sub EditHeight_TextChanged(sender As Object, e As TextChangedEventArgs)
        If EditHeight.Text = "" Then
            Return
        End If
        RaiseEvent HeightChanged(EditHeight, New EventArgs)
    End Sub

End Class
