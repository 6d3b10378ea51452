' Binds a check box's IsChecked to DataProperty with data-error and exception validation, so bad
' values surface through the binding.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Data
Imports mivoNor
Public Class TreeCheckBoxInput
    Inherits TreeInput
    Public Sub New(dataProperty As String, requiredName As FieldKeys)
        MyBase.New(dataProperty, requiredName)
    End Sub
    Public Overrides Function UserControlFactory() As FrameworkElement
        Dim chk As New CheckBox()
        Dim bx As New Binding With {
            .Path = New PropertyPath(DataProperty),
            .ValidatesOnDataErrors = True,
            .ValidatesOnExceptions = True
        }

        chk.SetBinding(ToggleButton.IsCheckedProperty, bx)
        ' StyleName is set each time a control is built rather than in the constructor, so it
        ' holds "CheckBoxStyle" only after the first UserControlFactory call.
        StyleName = "CheckBoxStyle"

        Return chk
    End Function
End Class
