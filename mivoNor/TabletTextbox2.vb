''' <summary>
''' A text box that takes its input on the tablet itself, so the on-screen keyboard is hidden while
''' it has focus (see Tree.CurrentControl).
''' </summary>
Public Class TabletTextbox2
    Inherits System.Windows.Controls.TextBox
End Class
