' An on-screen keyboard for WPF that edits whichever control it was last shown for. Callers pass a
' KeyboardStyles value and a target control to GlobalShowKeyboard, which raises the shared
' DoShowKeyboard event. Each instance's OnShowKeyboard then records the style, shows or collapses
' keyboardGrid, and sets Boolean attached properties on itself that pick the key groups. Button
' clicks reach KeyPressEvent, which turns a key label into an edit of activeControl's TextBox
' (directly or inside an editable ComboBox) or a date shift on a DatePicker. Letter case lives in
' IsUpperCase and IsCapsLock, and SetKeysCase pushes it onto the single-character key labels,
' which typed text copies.
Imports System.Windows
Imports System.Windows.Controls
Imports mivoNor.EH

Public Class KeyboardUI
    Inherits UserControl

    Public Sub New()
        InitializeComponent()
        ' Starts collapsed; SetKeysCase then applies IsUpperCase's initial True, so letter keys
        ' first show as capitals.
        HideKeyboard()
        SetKeysCase()
    End Sub

#Region "EventRoutines"

    ''' <summary handles a static (with the class
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Public Shared Sub GlobalShowKeyboard(e As KeyboardEventArgs)
        ' The sender passed on is the target control, not a keyboard. The event is Shared and each
        ' KeyboardUI subscribes through Handles Me.DoShowKeyboard, so one call reaches every
        ' instance.
        RaiseEvent DoShowKeyboard(e.Control, e)
    End Sub
    ''' <summary handles a static (with the class
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Public Shared Sub GlobalShowKeyboard2(e As KeyboardEventArgs)
        ' Raises the same event with the same arguments as GlobalShowKeyboard.
        RaiseEvent DoShowKeyboard(e.Control, e)
    End Sub

    ''' <summary>
    ''' Shared, so code with no reference to a KeyboardUI can still open one. Protected, so outside
    ''' code must go through the Global methods.
    ''' </summary>
    Protected Shared Event DoShowKeyboard(ByVal sender As Object, e As KeyboardEventArgs)


    ''' <summary>
    ''' Event payload: the layout to apply (Show) and the control that key presses will edit
    ''' (Control).
    ''' </summary>
    Public Class KeyboardEventArgs
        Property Show As KeyboardStyles
        Property Control As UIElement
    End Class
    ''' <summary>
    ''' The style last applied, with Hide meaning not showing. OnShowKeyboard compares against it to
    ''' detect a fresh show, and the "123@" key reuses it to rebuild the same layout.
    ''' </summary>
    Private Show As KeyboardStyles = KeyboardStyles.Hide
    Private Sub OnShowKeyboard(sender As Object, e As KeyboardEventArgs) Handles Me.DoShowKeyboard
        ' Read before Show is overwritten below, so it reflects the previous request and not this
        ' one.
        Dim wasShowing As Boolean = Show <> KeyboardStyles.Hide

        Show = e.Show
        If e.Show <> KeyboardStyles.Hide Then
            ' ShowKeyboard may return early when UseKeyboard is False on this instance. The flags
            ' below are still set either way.
            ShowKeyboard(e.Control)

            'letters
            'Numbers
            'SpecialCharacters

            If e.Show = KeyboardStyles.Comments Then
                ' In Comments the "123@" toggle swaps groups. With IsSpecialCharacters False only
                ' letters show; with it True, numbers and special characters show and letters
                ' hide.
                SetShowLetters(Me, Not GetIsSpecialCharacters(Me))
                SetShowNumbers(Me, GetIsSpecialCharacters(Me))
                SetShowSpecialCharacters(Me, GetIsSpecialCharacters(Me))
            Else
                ' Address, for example, gets both letters (here) and numbers (next line), and no
                ' special characters.
                SetShowLetters(Me, (e.Show = KeyboardStyles.Full) Or (e.Show = KeyboardStyles.Letters) Or (e.Show = KeyboardStyles.Comments) Or (e.Show = KeyboardStyles.Address))
                ' Times, for example, gives numbers without letters, plus the time keys switched
                ' on by SetShowTimes below.
                SetShowNumbers(Me, (e.Show = KeyboardStyles.Full) Or (e.Show = KeyboardStyles.Numbers) Or (e.Show = KeyboardStyles.NumbersOnly) Or (e.Show = KeyboardStyles.Diameters) Or (e.Show = KeyboardStyles.Heights) Or (e.Show = KeyboardStyles.Times) Or (e.Show = KeyboardStyles.Address) Or (e.Show = KeyboardStyles.XY))

                SetShowSpecialCharacters(Me, e.Show = KeyboardStyles.SpecialCharacters)
            End If


            ' Each of these per-style flags is True only for its own style, so at most one extra
            ' key group is on at a time.
            SetShowNumbersPlus(Me, e.Show = KeyboardStyles.Numbers)
            SetShowDiameters(Me, e.Show = KeyboardStyles.Diameters)
            SetShowHeights(Me, e.Show = KeyboardStyles.Heights)
            SetShowLiveCrownRatios(Me, e.Show = KeyboardStyles.LiveCrownRatio)
            SetShowTimes(Me, e.Show = KeyboardStyles.Times)
            SetShowDates(Me, e.Show = KeyboardStyles.Dates)
            SetShowXY(Me, e.Show = KeyboardStyles.XY)

            ' Enter inserts a newline only for Comments and Address; for other styles
            ' KeyPressEvent just moves the caret. The "123@" key is enabled only for Comments.
            SetIsEnterEnabled(Me, (e.Show = KeyboardStyles.Comments) Or (e.Show = KeyboardStyles.Address))
            SetIsSpecialCharactersEnabled(Me, (e.Show = KeyboardStyles.Comments))
            ' Case is left alone when the keyboard was already showing, such as when moving
            ' between fields or re-showing after "123@". A fresh Comments or Address show starts
            ' with a capital.
            If wasShowing Then
                'no need to reset case...
            ElseIf (e.Show = KeyboardStyles.Comments) Or (e.Show = KeyboardStyles.Address) Then
                IsUpperCase = True
                SetKeysCase()
            End If
        Else
            HideKeyboard()
        End If
    End Sub

    Private Sub HideKeyboard()
        ' Collapsing leaves activeControl set, so it still names the last target after the
        ' keyboard hides.
        control = Nothing
        keyboardGrid.Visibility = System.Windows.Visibility.Collapsed
    End Sub


    ''' <summary>
    ''' The control every key press edits. Only ShowKeyboard assigns it.
    ''' </summary>
    Private activeControl As UIElement
    ''' <summary>Show the keyboard for the specific control
    ''' </summary>
    ''' <param name="setControl">The control wishing to display the computer</param>
    ''' <remarks></remarks>
    Private Sub ShowKeyboard(setControl As UIElement)

        ' Reads UseKeyboard from this KeyboardUI (default True). When it is False, the grid is not
        ' made visible, activeControl keeps its old target and the labels are not refreshed.
        If Me.GetValue(UseKeyboardProperty) = False Then Exit Sub

        activeControl = setControl

        '-----check if we have to adjust them

        keyboardGrid.Visibility = System.Windows.Visibility.Visible

        Try
            ' The labels also serve as values, because KeyPressEvent parses "+5" or "-10" as
            ' numbers to add or subtract. In centimetre mode "+1" adds 1; otherwise the same
            ' button shows "+5" and adds 5.
            If mivoNor.arbDBStatic.Settings.InputDiameterCms Then
                dbh100.Content = "10"
                dbh200.Content = "20"
                dbh300.Content = "30"
                dbh400.Content = "40"
                dbh500.Content = "50"
                dbh600.Content = "60"
                dbh5m.Content = "-1"
                dbh5p.Content = "+1"
                dbh10m.Content = "-5"
                dbh10p.Content = "+5"
                dbh100m.Content = "-10"
                dbh100p.Content = "+10"
            Else
                dbh100.Content = "100"
                dbh200.Content = "200"
                dbh300.Content = "300"
                dbh400.Content = "400"
                dbh500.Content = "500"
                dbh600.Content = "600"
                dbh5m.Content = "-5"
                dbh5p.Content = "+5"
                dbh10m.Content = "-10"
                dbh10p.Content = "+10"
                dbh100m.Content = "-100"
                dbh100p.Content = "+100"
            End If
        Catch ex As Exception

        End Try


        Dim txtb As TextBox = TryCast(setControl, TextBox)
        ' Selecting all the text means the first ordinary key replaces the old value, since
        ' ordinary keys write to SelectedText.
        If mivoNor.aESettings.Settings.SelectAllText Then
            If txtb IsNot Nothing AndAlso txtb.Text > "" Then
                txtb.SelectionStart = 0
                txtb.SelectionLength = txtb.Text.Length()
            End If
        End If


    End Sub


    ''' <summary>
    ''' Starts True so the first letter typed is a capital. IsCapsLock is separate and only decides
    ''' whether that capital persists.
    ''' </summary>
    Private Property IsUpperCase As Boolean = True


    ''' <summary>
    ''' The key's text is its command. Image keys need a ToolTip naming the action, for example
    ''' "Move left", or their Content's ToString is used instead.
    ''' </summary>
    Public Sub KeyPressEvent(sender As Object, e As System.Windows.RoutedEventArgs)
        Dim button As Button = TryCast(sender, Button)
        If TypeOf button.Content Is Image AndAlso button.ToolTip IsNot Nothing Then
            KeyPressEvent(button.ToolTip.ToString)
        Else
            KeyPressEvent(button.Content.ToString)
        End If
    End Sub


    ''' <summary>
    ''' Called by Double clicking when user wants to use CAPs Lock.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Public Sub KeyDoublePressEvent(sender As Object, e As System.Windows.RoutedEventArgs)
        Dim button As Button = TryCast(sender, Button)
        ' "cap" is the caps-lock toggle; a single press of the shift key sends "↑" instead.
        KeyPressEvent("cap")
    End Sub

    ''' <summary>
    ''' Handles key presses
    ''' </summary>
    ''' <param name="letter"></param>
    ''' <remarks></remarks>
    Private Sub KeyPressEvent(letter As String)
        ' Collects the key and, below, the text and selection state, so a logged exception shows
        ' what was being edited.
        Dim s As String = ""
        Try
            s = "letter:=" & letter


            ' "↑" is a one-shot shift and clears caps lock; so does "Caps", the key shown in its
            ' place while caps lock is on. "cap" toggles caps lock and sets the case to match it.
            If (letter = "↑") Or (letter = "Caps") Or (letter = "cap") Then
                'toggle upper case
                If letter = "cap" Then
                    ' Toggles caps lock and makes the case follow it: off to on gives IsUpperCase
                    ' True, on to off gives False.
                    SetIsCapsLock(Me, Not GetIsCapsLock(Me))
                    IsUpperCase = GetIsCapsLock(Me)
                Else
                    SetIsCapsLock(Me, False)
                    ' Shift flips the case once. Exit Sub below skips the auto-lowercase at the
                    ' end, so the capital holds until the next key.
                    IsUpperCase = Not IsUpperCase
                End If
                SetKeysCase()
                Exit Sub
            ElseIf letter = "123@" Then
                ' IsSpecialCharacters is not reset when the keyboard is shown or hidden, so the
                ' chosen half of the Comments layout carries over.
                SetIsSpecialCharacters(Me, Not GetIsSpecialCharacters(Me))
                SetShowSpecialCharacters(Me, (Show = KeyboardStyles.SpecialCharacters Or Show = KeyboardStyles.Comments) And GetIsSpecialCharacters(Me))
                ' Re-running OnShowKeyboard with the unchanged Show re-splits the Comments layout
                ' by the new toggle. Because Show is still set, wasShowing is True and the case is
                ' kept.
                OnShowKeyboard(control, New KeyboardEventArgs() With {.Control = activeControl, .Show = Show})
                Exit Sub
            Else
                control?.Focus()

                Dim txt As TextBox = Nothing
                If TypeOf activeControl Is TextBox Then
                    txt = activeControl
                ElseIf TypeOf activeControl Is ComboBox Then
                    Dim cb As ComboBox = activeControl
                    ' PART_EditableTextBox is the WPF template part name for an editable
                    ' ComboBox's text box, so typing edits the combo's text.
                    txt = cb.Template.FindName("PART_EditableTextBox", cb)
                End If

                If txt IsNot Nothing Then

                    s &= vbNewLine & txt.Text & vbNewLine & txt.SelectedText & vbNewLine & CStr(txt.SelectionStart) & vbNewLine & CStr(txt.SelectionLength)

                    ' With the live crown ratio keys, the value is cleared before every key, so
                    ' the field holds only the last key pressed.
                    If GetShowLiveCrownRatios(Me) Then txt.Text = ""

                    If letter = "space" Then
                        ' Sentence-style capitals: a space after "." makes the next letter upper
                        ' case. In Address, every space does.
                        If txt.Text.EndsWith(".") Or Show = KeyboardStyles.Address Then
                            IsUpperCase = True
                            SetKeysCase()
                        End If
                        ' i counts the characters after the caret. For "ab|cd" with no selection,
                        ' i = 2; after the space the text is "ab cd" (length 5) and the caret goes
                        ' to 5 - 2 = 3, the same as SelectionStart + 1.
                        Dim i As Integer = txt.Text.Length - txt.SelectionStart
                        ' The &= keeps any selected text and appends the space after it, rather
                        ' than replacing the selection.
                        txt.SelectedText &= " "
                        If mivoNor.arbDBStatic.Settings.DyslexiaSpellChecking Then
                            txt.SelectionStart = txt.Text.Length - i
                        Else
                            txt.SelectionStart += 1
                        End If
                        txt.SelectionLength = 0
                        ' TreeInput is told about the space, arrow, del and backspace keys, but
                        ' not about ordinary character insertion.
                        mivoNor.TreeInput.KeyboardEditKeyPressed()
                    ElseIf letter = "Move left" Then
                        txt.SelectionStart -= 1
                        mivoNor.TreeInput.KeyboardEditKeyPressed()
                    ElseIf letter = "Move right" Then
                        txt.SelectionStart += 1
                        mivoNor.TreeInput.KeyboardEditKeyPressed()
                    ElseIf letter = "enter" Then
                        If Me.GetValue(IsEnterEnabledProperty) Then
                            txt.SelectedText = vbNewLine
                            ' vbNewLine is two characters, so the caret moves past both.
                            txt.SelectionStart += vbNewLine.Length
                            txt.SelectionLength = 0
                        Else
                            txt.SelectionStart += 1
                            txt.SelectionLength = 0
                        End If
                    ElseIf letter = "del" Then
                        'delete key
                        Dim start As Integer = txt.SelectionStart
                        ' Forward delete. It removes the selection if there is one, otherwise the
                        ' character after the caret, and does nothing at the end of the text.
                        If txt.SelectionLength > 0 Then
                            txt.SelectedText = ""
                        ElseIf txt.SelectionStart > 0 And txt.SelectionStart < txt.Text.Length Then
                            txt.Text = txt.Text.Substring(0, txt.SelectionStart) + txt.Text.Substring(txt.SelectionStart + 1)
                        ElseIf (txt.SelectionStart = 0) AndAlso txt.Text.Length > 0 Then
                            txt.Text = txt.Text.Substring(1)
                        End If
                        ' Assigning Text moves the caret, so the original position is put back.
                        txt.SelectionStart = start
                        mivoNor.TreeInput.KeyboardEditKeyPressed()
                    ElseIf letter = "<X" Then
                        'delete key
                        Dim start As Integer = txt.SelectionStart
                        If txt.SelectionLength > 0 Then
                            txt.SelectedText = ""
                        ElseIf txt.SelectionStart > 0 Then
                            ' Backspace: "abc|" becomes "ab|" with the caret at 2. When there is a
                            ' selection, the selection is removed instead.
                            txt.Text = txt.Text.Substring(0, txt.SelectionStart - 1) + txt.Text.Substring(txt.SelectionStart)
                        End If
                        If start > 0 Then start -= 1
                        txt.SelectionStart = start
                        mivoNor.TreeInput.KeyboardEditKeyPressed()
                    ElseIf letter = ".5" Then
                        ' A second ".5" press adds a half numerically, so "12" becomes "12.5" and
                        ' then "13". The caret then goes to the end.
                        If txt.Text.Contains(".5") Then
                            txt.Text = (CDbl(txt.Text) + 0.5).ToString
                        Else
                            txt.SelectedText = letter
                        End If
                        txt.SelectionStart = txt.Text.Length
                        txt.SelectionLength = 0
                    ElseIf letter.StartsWith("-") AndAlso letter.Length > 1 AndAlso (letter.Contains(":") Or letter.ToLower.Contains(" day")) Then
                        Dim t As TimeSpan
                        ' Turns the displayed "2 days 03:30" into TimeSpan's "2.03:30". Empty text
                        ' leaves t at zero.
                        If txt.Text > "" Then t = TimeSpan.Parse(txt.Text.Replace(" days ", ".").Replace(" day ", "."))
                        ' "-1 day" becomes "1.0:00" (one day), and "-:30" becomes ":30", padded
                        ' below to "0:30" (thirty minutes).
                        Dim timeToRemove As String = letter.Substring(1).Replace(" day", ".0:00")
                        If timeToRemove.StartsWith(":") Then timeToRemove = "0" & timeToRemove
                        t -= TimeSpan.Parse(timeToRemove)
                        ' Results below zero are clamped, so "00:15" minus ":30" shows "00:00".
                        If t.TotalMinutes < 0 Then t = New TimeSpan(0, 0, 0)
                        ' Formats as "N days HH:MM", "1 day HH:MM" or "HH:MM", the same shapes the
                        ' parse above accepts back.
                        If t.Days > 1 Then
                            txt.Text = t.Days.ToString("#,##0") & " days " & t.Hours.ToString("00") & ":" & t.Minutes.ToString("00")
                        ElseIf t.Days = 1 Then
                            txt.Text = t.Days.ToString("#,##0") & " day " & t.Hours.ToString("00") & ":" & t.Minutes.ToString("00")
                        Else
                            txt.Text = t.Hours.ToString("00") & ":" & t.Minutes.ToString("00")
                        End If
                        txt.SelectionStart = txt.Text.Length
                        txt.SelectionLength = 0

                    ElseIf letter.StartsWith("+") AndAlso letter.Length > 1 AndAlso (letter.Contains(":") Or letter.ToLower.Contains(" day")) Then
                        Dim t As TimeSpan
                        If txt.Text > "" Then t = TimeSpan.Parse(txt.Text.Replace(" days ", ".").Replace(" day ", "."))
                        Dim timeToAdd As String = letter.Substring(1).Replace(" day", ".0:00")
                        If timeToAdd.StartsWith(":") Then timeToAdd = "0" & timeToAdd
                        t += TimeSpan.Parse(timeToAdd)
                        If t.Days > 1 Then
                            txt.Text = t.Days.ToString("#,##0") & " days " & t.Hours.ToString("00") & ":" & t.Minutes.ToString("00")
                        ElseIf t.Days = 1 Then
                            txt.Text = t.Days.ToString("#,##0") & " day " & t.Hours.ToString("00") & ":" & t.Minutes.ToString("00")
                        Else
                            txt.Text = t.Hours.ToString("00") & ":" & t.Minutes.ToString("00")
                        End If
                        txt.SelectionStart = txt.Text.Length
                        txt.SelectionLength = 0
                    ElseIf letter.StartsWith("+") And letter.Length > 1 Then
                        Dim val As Double = 0
                        ' Non-numeric or empty text counts as 0. "120" with "+10" becomes "130".
                        If txt.Text > "" AndAlso IsNumeric(txt.Text) Then val = CDbl(txt.Text)
                        val += CDbl(letter.Substring(1))
                        txt.Text = val.ToString
                        txt.SelectionStart = txt.Text.Length
                        txt.SelectionLength = 0
                    ElseIf letter.StartsWith("-") And letter.Length > 1 Then
                        Dim val As Double = 0
                        If txt.Text > "" AndAlso IsNumeric(txt.Text) Then val = CDbl(txt.Text)
                        val -= CDbl(letter.Substring(1))
                        ' Subtraction stops at zero, so "3" with "-5" gives "0".
                        If val < 0 Then val = 0
                        txt.Text = val.ToString
                        txt.SelectionStart = txt.Text.Length
                        txt.SelectionLength = 0
                    ElseIf letter.Contains(":00") Then
                        txt.Text = letter
                        txt.SelectionStart = txt.Text.Length
                        txt.SelectionLength = 0
                    Else
                        ' Ordinary key: it replaces the selection, and the caret lands after it.
                        ' The inserted case comes from the button label that SetKeysCase set.
                        txt.SelectedText = letter
                        txt.SelectionStart += letter.Length
                        txt.SelectionLength = 0
                    End If
                ElseIf TypeOf activeControl Is DatePicker Then
                    Dim dp As DatePicker = activeControl
                    ' Offsets count from the selected date, or from today when none is selected.
                    Dim t As Date = Today
                    If dp.SelectedDate.HasValue Then t = dp.SelectedDate.Value
                    If letter = "today" Then
                        dp.SelectedDate = Today
                    ElseIf letter.StartsWith("+") Then
                        If letter.ToLower.Contains("week") Then
                            ' The count is the text between the sign and the unit. "+2 weeks"
                            ' gives IndexOf = 3 and Substring(1, 2) = "2 ", which CInt reads as 2,
                            ' so 14 days are added. Labels matching none of week, wk, mth, year or
                            ' yr leave the date unchanged.
                            Dim i As String = letter.Substring(1, letter.ToLower.IndexOf("week") - 1)
                            dp.SelectedDate = t.AddDays(CInt(i) * 7)
                        ElseIf letter.ToLower.Contains("wk") Then
                            Dim i As String = letter.Substring(1, letter.ToLower.IndexOf("wk") - 1)
                            dp.SelectedDate = t.AddDays(CInt(i) * 7)
                        ElseIf letter.ToLower.Contains("mth") Then
                            Dim i As String = letter.Substring(1, letter.ToLower.IndexOf("mth") - 1)
                            dp.SelectedDate = t.AddMonths(CInt(i))
                        ElseIf letter.ToLower.Contains("year") Then
                            Dim i As String = letter.Substring(1, letter.ToLower.IndexOf("year") - 1)
                            dp.SelectedDate = t.AddYears(CInt(i))
                        ElseIf letter.ToLower.Contains("yr") Then
                            Dim i As String = letter.Substring(1, letter.ToLower.IndexOf("yr") - 1)
                            dp.SelectedDate = t.AddYears(CInt(i))
                        End If
                    ElseIf letter.StartsWith("-") Then
                        If letter.ToLower.Contains("week") Then
                            Dim i As String = letter.Substring(1, letter.ToLower.IndexOf("week") - 1)
                            dp.SelectedDate = t.AddDays(-CInt(i) * 7)
                        ElseIf letter.ToLower.Contains("wk") Then
                            Dim i As String = letter.Substring(1, letter.ToLower.IndexOf("wk") - 1)
                            dp.SelectedDate = t.AddDays(-CInt(i) * 7)
                        ElseIf letter.ToLower.Contains("mth") Then
                            Dim i As String = letter.Substring(1, letter.ToLower.IndexOf("mth") - 1)
                            dp.SelectedDate = t.AddMonths(-CInt(i))
                        ElseIf letter.ToLower.Contains("year") Then
                            Dim i As String = letter.Substring(1, letter.ToLower.IndexOf("year") - 1)
                            dp.SelectedDate = t.AddYears(-CInt(i))
                        ElseIf letter.ToLower.Contains("yr") Then
                            Dim i As String = letter.Substring(1, letter.ToLower.IndexOf("yr") - 1)
                            dp.SelectedDate = t.AddYears(-CInt(i))
                        End If
                    End If

                End If
            End If
            ' Releases a one-shot capital after any key except space, so in Comments "Hello" is
            ' capitalised only at the start. Space is exempt so the capital it set after "."
            ' survives.
            If (GetIsCapsLock(Me) = False) And IsUpperCase And (letter <> "space") Then
                IsUpperCase = False
                SetKeysCase()
            End If

        Catch ex As Exception
            ' Any failure in handling a key ends up here and is logged with the context in s.
            Log(ex, eErrorLogging.LogAccord, s)
        End Try
    End Sub

    ''' <summary>
    ''' If setting caps the uppercase is set as default but is over ridden by setting the IsCapsLock property
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetKeysCase()
        ' Starts the label walk at the root grid.
        SetKeysCase(keyboardGrid)
    End Sub
    ''' <summary>
    ''' The keys sit in StackPanels inside Grids inside each panel's Grid, so every panel under
    ''' keyboardGrid is looked through. Buttons whose label is only set on show (dbh100...) have
    ''' no content yet and are passed over.
    ''' </summary>
    Private Sub SetKeysCase(panel As Panel)
        For Each e As UIElement In panel.Children
            If TypeOf e Is Panel Then SetKeysCase(DirectCast(e, Panel))
            Dim this As Button = TryCast(e, Button)
            If this Is Nothing OrElse this.Content Is Nothing Then Continue For
            ' Only one-character labels change, so "space", "+5" and "123@" keep their text. "↑"
            ' is unchanged by ToUpper and ToLower.
            If this.Content.ToString.Length = 1 Then
                If IsUpperCase Then
                    this.Content = this.Content.ToString.ToUpper
                Else
                    this.Content = this.Content.ToString.ToLower
                End If
            End If
        Next
    End Sub


    ''' <summary>controls the property of the control (single or multi card)
    ''' </summary>
    ''' <remarks></remarks>
    Public Overloads Property CurrentControl() As Object
        Get
            ' Wrapper over the non-attached CurrentControlProperty, so it can be set or bound from
            ' XAML.
            Return Me.GetValue(CurrentControlProperty)
        End Get
        Set(ByVal Value As Object)
            Me.SetValue(CurrentControlProperty, Value)
        End Set
    End Property

#End Region
#Region "DependancyProperties"


    ''' <summary>
    ''' Default True. ShowKeyboard reads it from the KeyboardUI itself.
    ''' </summary>
    Public Shared ReadOnly UseKeyboardProperty As DependencyProperty =
    DependencyProperty.RegisterAttached(
    "UseKeyboard", GetType(Boolean), GetType(KeyboardUI), New UIPropertyMetadata(True))

    Public Shared Function GetUseKeyboard(obj As DependencyObject) As Boolean
        ' GetValue returns Object; the Boolean return relies on the implicit conversion that
        ' Option Strict Off allows, as do the other getters here.
        Return obj.GetValue(UseKeyboardProperty)
    End Function
    Public Shared Sub SetUseKeyboard(obj As DependencyObject, value As Boolean)
        obj.SetValue(UseKeyboardProperty, value)
    End Sub


    ''' <summary>
    ''' Attached KeyboardStyles value with a default of Hide.
    ''' </summary>
    Public Shared ReadOnly DisplayProperty As DependencyProperty =
    DependencyProperty.RegisterAttached(
    "Display", GetType(KeyboardStyles), GetType(KeyboardUI), New UIPropertyMetadata(KeyboardStyles.Hide))

    Public Shared Function GetDisplay(obj As DependencyObject) As KeyboardStyles
        Return obj.GetValue(DisplayProperty)
    End Function
    Public Shared Sub SetDisplay(obj As DependencyObject, value As KeyboardStyles)
        obj.SetValue(DisplayProperty, value)
    End Sub

    ''' <summary>
    ''' Hide is the first member, so it is the default for the Show field and for the Display
    ''' property.
    ''' </summary>
    Public Enum KeyboardStyles
        Hide
        Full
        Letters
        Numbers
        NumbersOnly
        Diameters
        Heights
        ''' <summary>
        ''' LiveCrownRatio makes each key press replace the field's value.
        ''' </summary>
        LiveCrownRatio
        Times
        Dates
        ''' <summary>
        ''' Comments gets the most behaviour: Enter inserts newlines, "123@" swaps letters for
        ''' numbers and special characters, and capitals come after ".".
        ''' </summary>
        Comments
        ''' <summary>
        ''' Address shows letters and numbers, allows Enter, and capitalises after every space.
        ''' </summary>
        Address
        XY
        SpecialCharacters
    End Enum


    ''' <summary gets or sets if we're using numbers
    ''' </summary>
    ''' <remarks></remarks>

    Public Shared ReadOnly ShowNumbersProperty As DependencyProperty =
DependencyProperty.RegisterAttached(
"ShowNumbers", GetType(Boolean), GetType(KeyboardUI), New UIPropertyMetadata(False))

    ''' <summary>
    ''' OnShowKeyboard sets it on the KeyboardUI for each style, as it does the other Show flags.
    ''' </summary>
    Public Shared Function GetShowNumbers(obj As DependencyObject) As Boolean
        Return obj.GetValue(ShowNumbersProperty)
    End Function
    Public Shared Sub SetShowNumbers(obj As DependencyObject, value As Boolean)
        obj.SetValue(ShowNumbersProperty, value)
    End Sub

    Public Shared ReadOnly ShowSpecialCharactersProperty As DependencyProperty =
DependencyProperty.RegisterAttached(
"ShowSpecialCharacters", GetType(Boolean), GetType(KeyboardUI), New UIPropertyMetadata(False))

    ''' <summary>
    ''' Set by OnShowKeyboard and again by the "123@" key, which also requires the SpecialCharacters
    ''' or Comments style.
    ''' </summary>
    Public Shared Function GetShowSpecialCharacters(obj As DependencyObject) As Boolean
        Return obj.GetValue(ShowSpecialCharactersProperty)
    End Function
    Public Shared Sub SetShowSpecialCharacters(obj As DependencyObject, value As Boolean)
        obj.SetValue(ShowSpecialCharactersProperty, value)
    End Sub

    Public Shared ReadOnly ShowNumbersPlusProperty As DependencyProperty =
    DependencyProperty.RegisterAttached(
    "ShowNumbersPlus", GetType(Boolean), GetType(KeyboardUI), New UIPropertyMetadata(False))

    ''' <summary>
    ''' True only for the Numbers style.
    ''' </summary>
    Public Shared Function GetShowNumbersPlus(obj As DependencyObject) As Boolean
        Return obj.GetValue(ShowNumbersPlusProperty)
    End Function
    Public Shared Sub SetShowNumbersPlus(obj As DependencyObject, value As Boolean)
        obj.SetValue(ShowNumbersPlusProperty, value)
    End Sub


    ''' <summary>Sets the equivalent keys to the parent
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared ReadOnly ShowDiametersProperty As DependencyProperty =
        DependencyProperty.RegisterAttached(
        "ShowDiameters", GetType(Boolean), GetType(KeyboardUI), New UIPropertyMetadata(False))

    ''' <summary>
    ''' True only for the Diameters style, whose labels ShowKeyboard sets from the centimetre
    ''' setting.
    ''' </summary>
    Public Shared Function GetShowDiameters(obj As DependencyObject) As Boolean
        Return obj.GetValue(ShowDiametersProperty)
    End Function
    Public Shared Sub SetShowDiameters(obj As DependencyObject, value As Boolean)
        obj.SetValue(ShowDiametersProperty, value)
    End Sub

    Public Shared ReadOnly ShowHeightsProperty As DependencyProperty =
        DependencyProperty.RegisterAttached(
        "ShowHeights", GetType(Boolean), GetType(KeyboardUI), New UIPropertyMetadata(False))

    Public Shared Function GetShowHeights(obj As DependencyObject) As Boolean
        Return obj.GetValue(ShowHeightsProperty)
    End Function
    Public Shared Sub SetShowHeights(obj As DependencyObject, value As Boolean)
        obj.SetValue(ShowHeightsProperty, value)
    End Sub

    Public Shared ReadOnly ShowLiveCrownRatiosProperty As DependencyProperty =
        DependencyProperty.RegisterAttached(
        "ShowLiveCrownRatios", GetType(Boolean), GetType(KeyboardUI), New UIPropertyMetadata(False))

    ''' <summary>
    ''' Besides choosing keys, KeyPressEvent reads it back to clear the text before each key.
    ''' </summary>
    Public Shared Function GetShowLiveCrownRatios(obj As DependencyObject) As Boolean
        Return obj.GetValue(ShowLiveCrownRatiosProperty)
    End Function
    Public Shared Sub SetShowLiveCrownRatios(obj As DependencyObject, value As Boolean)
        obj.SetValue(ShowLiveCrownRatiosProperty, value)
    End Sub

    Public Shared ReadOnly ShowTimesProperty As DependencyProperty =
        DependencyProperty.RegisterAttached(
        "ShowTimes", GetType(Boolean), GetType(KeyboardUI), New UIPropertyMetadata(False))

    Public Shared Function GetShowTimes(obj As DependencyObject) As Boolean
        Return obj.GetValue(ShowTimesProperty)
    End Function
    Public Shared Sub SetShowTimes(obj As DependencyObject, value As Boolean)
        obj.SetValue(ShowTimesProperty, value)
    End Sub

    Public Shared ReadOnly ShowCommentsProperty As DependencyProperty =
        DependencyProperty.RegisterAttached(
        "ShowComments", GetType(Boolean), GetType(KeyboardUI), New UIPropertyMetadata(False))

    Public Shared Function GetShowComments(obj As DependencyObject) As Boolean
        Return obj.GetValue(ShowCommentsProperty)
    End Function
    Public Shared Sub SetShowComments(obj As DependencyObject, value As Boolean)
        obj.SetValue(ShowCommentsProperty, value)
    End Sub

    Public Shared ReadOnly ShowXYProperty As DependencyProperty =
        DependencyProperty.RegisterAttached(
        "ShowXY", GetType(Boolean), GetType(KeyboardUI), New UIPropertyMetadata(False))

    Public Shared Function GetShowXY(obj As DependencyObject) As Boolean
        Return obj.GetValue(ShowXYProperty)
    End Function
    Public Shared Sub SetShowXY(obj As DependencyObject, value As Boolean)
        obj.SetValue(ShowXYProperty, value)
    End Sub

    Public Shared ReadOnly ShowDatesProperty As DependencyProperty =
        DependencyProperty.RegisterAttached(
        "ShowDates", GetType(Boolean), GetType(KeyboardUI), New UIPropertyMetadata(False))

    Public Shared Function GetShowDates(obj As DependencyObject) As Boolean
        Return obj.GetValue(ShowDatesProperty)
    End Function
    Public Shared Sub SetShowDates(obj As DependencyObject, value As Boolean)
        obj.SetValue(ShowDatesProperty, value)
    End Sub


    ''' <summary>Sets the equivalent keys to the parent
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared ReadOnly ShowLettersProperty As DependencyProperty =
        DependencyProperty.RegisterAttached(
        "ShowLetters", GetType(Boolean), GetType(KeyboardUI), New UIPropertyMetadata(False))


    Public Shared Function GetShowLetters(obj As DependencyObject) As Boolean
        Return obj.GetValue(ShowLettersProperty)
    End Function
    Public Shared Sub SetShowLetters(obj As DependencyObject, value As Boolean)
        obj.SetValue(ShowLettersProperty, value)
    End Sub

    Public Shared ReadOnly IsCapsLockProperty As DependencyProperty =
DependencyProperty.RegisterAttached(
"IsCapsLock", GetType(Boolean), GetType(KeyboardUI), New UIPropertyMetadata(False))

    ''' <summary>
    ''' Set by "cap", cleared by "↑" and "Caps". While it is True, the end of KeyPressEvent never
    ''' lowers the case.
    ''' </summary>
    Public Shared Function GetIsCapsLock(obj As DependencyObject) As Boolean
        Return obj.GetValue(IsCapsLockProperty)
    End Function
    Public Shared Sub SetIsCapsLock(obj As DependencyObject, value As Boolean)
        obj.SetValue(IsCapsLockProperty, value)
    End Sub

    Public Shared ReadOnly IsSpecialCharactersProperty As DependencyProperty =
DependencyProperty.RegisterAttached(
"IsSpecialCharacters", GetType(Boolean), GetType(KeyboardUI), New UIPropertyMetadata(False))

    ''' <summary>
    ''' Toggled only by "123@"; it splits the Comments layout.
    ''' </summary>
    Public Shared Function GetIsSpecialCharacters(obj As DependencyObject) As Boolean
        Return obj.GetValue(IsSpecialCharactersProperty)
    End Function
    Public Shared Sub SetIsSpecialCharacters(obj As DependencyObject, value As Boolean)
        obj.SetValue(IsSpecialCharactersProperty, value)
    End Sub

    Public Shared ReadOnly IsEnterEnabledProperty As DependencyProperty =
    DependencyProperty.RegisterAttached(
"IsEnterEnabled", GetType(Boolean), GetType(KeyboardUI), New UIPropertyMetadata(False))

    ''' <summary>
    ''' KeyPressEvent reads it on the "enter" key to choose between a newline and a caret move.
    ''' </summary>
    Public Shared Function GetIsEnterEnabled(obj As DependencyObject) As Boolean
        Return obj.GetValue(IsEnterEnabledProperty)
    End Function
    Public Shared Sub SetIsEnterEnabled(obj As DependencyObject, value As Boolean)
        obj.SetValue(IsEnterEnabledProperty, value)
    End Sub

    Public Shared ReadOnly IsSpecialCharactersEnabledProperty As DependencyProperty =
    DependencyProperty.RegisterAttached(
"IsSpecialCharactersEnabled", GetType(Boolean), GetType(KeyboardUI), New UIPropertyMetadata(False))

    ''' <summary>
    ''' True only in the Comments style.
    ''' </summary>
    Public Shared Function GetIsSpecialCharactersEnabled(obj As DependencyObject) As Boolean
        Return obj.GetValue(IsSpecialCharactersEnabledProperty)
    End Function
    Public Shared Sub SetIsSpecialCharactersEnabled(obj As DependencyObject, value As Boolean)
        obj.SetValue(IsSpecialCharactersEnabledProperty, value)
    End Sub

    ''' <summary>
    ''' Registered as a normal, non-attached property of KeyboardUI, with a default of Nothing.
    ''' </summary>
    Public Shared ReadOnly CurrentControlProperty As DependencyProperty =
   DependencyProperty.Register(
   "CurrentControl",
   GetType(Object),
   GetType(KeyboardUI),
   New PropertyMetadata(Nothing))


#End Region


End Class
