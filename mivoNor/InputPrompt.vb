Imports System.Globalization
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Documents
Imports System.Windows.Media

''' <summary>
''' Shows a prompt in grey inside a text box or drop-down while it is empty.
''' </summary>
Public Class InputPrompt
    Public Shared Sub SetPrompt(input As Control, prompt As String)
        Dim show As RoutedEventHandler = Nothing
        show = Sub()
                   ' The handler removes itself, so a later Loaded, for instance after the control
                   ' is moved, does not add a second adorner; it is declared as Nothing first so
                   ' the lambda can refer to itself.
                   RemoveHandler input.Loaded, show
                   Dim layer = AdornerLayer.GetAdornerLayer(input)
                   If layer IsNot Nothing Then layer.Add(New PromptAdorner(input, prompt))
               End Sub
        ' The adorner layer is found only once the control sits in a loaded visual tree, so an
        ' unloaded control waits for Loaded; without a layer no prompt is shown.
        If input.IsLoaded Then show(input, Nothing) Else AddHandler input.Loaded, show
    End Sub

    Private Class PromptAdorner
        Inherits Adorner
        Private ReadOnly _prompt As String

        Public Sub New(input As Control, prompt As String)
            MyBase.New(input)
            _prompt = prompt
            ' Clicks pass through the prompt to the input beneath.
            IsHitTestVisible = False
            ' OnRender decides whether the prompt shows, so each text or selection change forces a
            ' redraw.
            input.AddHandler(TextBoxBase.TextChangedEvent, New TextChangedEventHandler(Sub() InvalidateVisual()))
            input.AddHandler(Selector.SelectionChangedEvent, New SelectionChangedEventHandler(Sub() InvalidateVisual()))
        End Sub

        Protected Overrides Sub OnRender(dc As DrawingContext)
            Dim input = CType(AdornedElement, Control)
            If TypeOf input Is TextBox AndAlso CType(input, TextBox).Text > "" Then Exit Sub
            ' A control that is neither a TextBox nor a Selector always shows the prompt.
            If TypeOf input Is Selector AndAlso CType(input, Selector).SelectedItem IsNot Nothing Then Exit Sub
            Dim text As New FormattedText(_prompt, CultureInfo.CurrentCulture, FlowDirection.LeftToRight, New Typeface(input.FontFamily, FontStyles.Italic, input.FontWeight, input.FontStretch), input.FontSize, Brushes.Gray, VisualTreeHelper.GetDpi(input).PixelsPerDip)
            dc.DrawText(text, New Point(input.Padding.Left + 4, input.Padding.Top + 2))
        End Sub
    End Class
End Class
