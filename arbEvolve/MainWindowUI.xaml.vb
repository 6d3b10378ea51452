Public Class MainWindowUI

    ''' <summary>
    ''' While the UseKeyboard setting is on, the on-screen keyboard shows for the text box or the
    ''' editable combo box taking the focus (an editable combo box gives it to its template text
    ''' box), and hides when the focus goes to anything else. The keys themselves take no focus.
    ''' </summary>
    Private Sub MainWindowUI_PreviewGotKeyboardFocus(sender As Object, e As System.Windows.Input.KeyboardFocusChangedEventArgs) Handles Me.PreviewGotKeyboardFocus
        Dim box As System.Windows.Controls.TextBox = TryCast(e.NewFocus, System.Windows.Controls.TextBox)
        Dim target As System.Windows.UIElement = box
        If TypeOf box?.TemplatedParent Is System.Windows.Controls.ComboBox Then target = box.TemplatedParent
        Dim show As evriLio.KeyboardUI.KeyboardStyles = evriLio.KeyboardUI.KeyboardStyles.Hide
        If target IsNot Nothing AndAlso mivoNor.aESettings.Settings.UseKeyboard Then show = evriLio.KeyboardUI.KeyboardStyles.Full
        evriLio.KeyboardUI.GlobalShowKeyboard(New evriLio.KeyboardUI.KeyboardEventArgs With {.Control = target, .Show = show})
    End Sub
End Class
