' Builds a left-aligned text box whose Text binds, with validation, to a text path, which is the
' data property unless a constructor gives another. The box can also take a minimum width and show
' null as empty text. The Modify hook runs last on the finished box.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports mivoNor
Public Class TreeTextBoxInput
    Inherits TreeInput
    Dim textPath As String
    Public Delegate Sub dsModify(ctl As TextBox)
    Public Property Modify As dsModify
    Public Property MinWidth As Integer?
    Public Sub New(dataProperty As String, requiredName As FieldKeys)
        MyBase.New(dataProperty, requiredName)
        textPath = dataProperty
        StyleName = "AlphaNumericTextBoxStyle"
    End Sub
    ''' <summary>
    ''' Lets the box edit a different path from DataProperty while keeping the alphanumeric style.
    ''' </summary>
    Public Sub New(dataProperty As String, requiredName As FieldKeys, textProperty As String)
        MyBase.New(dataProperty, requiredName)
        textPath = textProperty
        StyleName = "AlphaNumericTextBoxStyle"
    End Sub

    Public Sub New(dataProperty As String, requiredName As FieldKeys, textProperty As String, styleKey As String)
        MyBase.New(dataProperty, requiredName)
        textPath = textProperty
        StyleName = styleKey
    End Sub
    ''' <summary>
    ''' When True, a null source value shows as an empty box.
    ''' </summary>
    Public Property TargetNullValue As Boolean
    Public Overrides Function UserControlFactory() As FrameworkElement

        Dim bx As New TextBox With {
            .HorizontalAlignment = HorizontalAlignment.Left
        }
        If Not MinWidth Is Nothing Then
            bx.MinWidth = MinWidth.Value
        End If
        Dim b As New Binding With {
            .Path = New PropertyPath(textPath),
            .ValidatesOnDataErrors = True,
            .ValidatesOnExceptions = True
        }
        If TargetNullValue Then
            b.TargetNullValue = ""
        End If
        bx.SetBinding(TextBox.TextProperty, b)
        Required.SetName(bx, RequiredNames(0))
        InputPrompt.SetPrompt(bx, Label)
        ' Runs after the binding and MinWidth, so a hook's settings win.
        If Not Modify Is Nothing Then
            Modify.Invoke(bx)
        End If
        Return bx
    End Function
End Class
