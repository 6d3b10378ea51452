' Builds a combo box wrapped in a Border, with the selection bound to DataProperty and the item
' list to a separate path; SetStyle styles both the border and the inner combo. SetAutoTab adds
' auto-advance through two shared fields. When focus enters a combo, its list opens and the combo
' becomes ActiveControl. A selection change, or closing the list after a mouse or touch release on
' it, moves focus to the next control. The handlers check the AutoTab settings, the tree's edit
' mode or a tree move before acting.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Data
Imports System.Windows.Input
Imports mivoNor
Public Class TreeComboBoxInput
    Inherits TreeInput
    Public Property ItemsSourceBindingPath As String
    ''' <summary>
    ''' The items path is bound later against the same data context as the selection;
    ''' IsComboContainer is the base-class flag marking this input.
    ''' </summary>
    Public Sub New(dataProperty As String, requiredName As FieldKeys, itemsSourcePath As String)
        MyBase.New(dataProperty, requiredName)
        ItemsSourceBindingPath = itemsSourcePath
        IsComboContainer = True
    End Sub

    Public Delegate Sub dsModify(ctl As ComboBox)
    Public Property Modify As dsModify
    ''' <summary>
    ''' Modify runs first, so a hook can make the box editable or add bindings before the standard
    ''' ones are set; the returned Border carries the required-field name, while the prompt goes on
    ''' the combo.
    ''' </summary>
    Public Overrides Function UserControlFactory() As FrameworkElement
        Dim combo As New ComboBox
        If Not Modify Is Nothing Then
            Modify.Invoke(combo)
        End If
        combo.SetBinding(Selector.SelectedItemProperty, New Binding() With {
            .Path = New PropertyPath(DataProperty)
        })
        combo.SetBinding(ItemsControl.ItemsSourceProperty, New Binding() With {
            .Path = New PropertyPath(ItemsSourceBindingPath)
        })
        SetAutoTab(combo)

        Dim frame As New Border With {
          .Child = combo
        }
        Required.SetName(frame, RequiredNames(0))
        InputPrompt.SetPrompt(combo, Label)
        Return frame
    End Function

    ''' <summary>
    ''' Adds new handlers on every call; UserControlFactory calls it once per new combo.
    ''' </summary>
    Public Shared Sub SetAutoTab(ctl As ComboBox)
        AddHandler ctl.IsKeyboardFocusWithinChanged, Sub()
                                                         If Not aESettings.Settings.AutoTab Then Exit Sub
                                                         If Not aESettings.Settings.AutoTabTemp Then Exit Sub
                                                         If TypeOf ctl.DataContext Is Tree Then
                                                             If Not DirectCast(ctl.DataContext, Tree).IsEditMode Then Exit Sub
                                                         End If
                                                         If ctl.IsKeyboardFocusWithin Then
                                                             Try
                                                                 ' A failure to open the list is swallowed, and
                                                                 ' ActiveControl is still set so the later handlers
                                                                 ' recognise this combo.
                                                                 ctl.IsDropDownOpen = True
                                                             Catch ex As Exception
                                                             End Try
                                                             ActiveControl = ctl
                                                         End If

                                                     End Sub

        AddHandler ctl.DropDownClosed, Sub()
                                           If Survey.IsMovingTree Then Exit Sub
                                           ' Advances only when this combo is both ActiveControl
                                           ' and PreviewControl, meaning focus opened its list and
                                           ' a mouse or touch release came before the close;
                                           ' PreviewControl is then cleared so a later close does
                                           ' not advance again.
                                           If ActiveControl IsNot ctl Then Exit Sub
                                           If PreviewControl IsNot ctl Then Exit Sub
                                           ctl.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
                                           PreviewControl = Nothing

                                       End Sub

        AddHandler ctl.PreviewMouseUp, Sub()
                                           If Survey.IsMovingTree Then Exit Sub
                                           If Not aESettings.Settings.AutoTab Then Exit Sub
                                           If Not aESettings.Settings.AutoTabTemp Then Exit Sub
                                           ' A release is recorded only while the list is open and
                                           ' this combo is active; DropDownClosed acts on it.
                                           If ctl.IsDropDownOpen Then
                                               If Not ActiveControl Is ctl Then Exit Sub
                                               PreviewControl = ctl
                                           End If
                                       End Sub

        AddHandler ctl.PreviewTouchUp, Sub()
                                           If Survey.IsMovingTree Then Exit Sub
                                           If Not aESettings.Settings.AutoTab Then Exit Sub
                                           If Not aESettings.Settings.AutoTabTemp Then Exit Sub
                                           If ctl.IsDropDownOpen Then
                                               If Not ActiveControl Is ctl Then Exit Sub
                                               PreviewControl = ctl
                                           End If
                                       End Sub

        AddHandler ctl.SelectionChanged, Sub()
                                             If Survey.IsMovingTree Then Exit Sub
                                             If Not aESettings.Settings.AutoTab Then Exit Sub
                                             If Not aESettings.Settings.AutoTabTemp Then Exit Sub
                                             If Not ctl.IsKeyboardFocusWithin Then Exit Sub
                                             If TypeOf ctl.DataContext Is Tree Then
                                                 If Not DirectCast(ctl.DataContext, Tree).IsEditMode Then Exit Sub
                                             End If
                                             ' Clearing ActiveControl first makes the
                                             ' DropDownClosed check fail for this combo, so a
                                             ' later close does not move focus a second time.
                                             ActiveControl = Nothing
                                             ctl.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
                                         End Sub
    End Sub
    ''' <summary>
    ''' Shared by every combo: ActiveControl is the combo whose focus opened its list, and
    ''' PreviewControl is the one with a pending release.
    ''' </summary>
    Private Shared ActiveControl As ComboBox
    Private Shared PreviewControl As ComboBox

    Protected Overrides Sub SetStyle()
        _UserControl.Style = _UserControl.FindResource("BorderContainerStyle")
        Dim container = DirectCast(_UserControl, Border)
        ' Any non-empty StyleName replaces ComboBoxFieldStyle on the inner combo; the cast
        ' requires _UserControl to be the Border built by UserControlFactory.
        If StyleName > "" Then
            DirectCast(container.Child, ComboBox).Style = _UserControl.FindResource(StyleName)
            Exit Sub
        End If
        DirectCast(container.Child, ComboBox).Style = _UserControl.FindResource("ComboBoxFieldStyle")
    End Sub
End Class
