' Right-clicking a toggle button flips the IsLockEditMode flag on the current tree. The tree is
' reached by reflection: CurrentSurvey on the DataContext, then CurrentTree on the survey, looked
' up by name.
Imports System.Reflection
Imports System.Windows.Input

Public Class ToolbarUI
    Private Sub ToggleButton_MouseUp(
      ByVal sender As Object,
      ByVal e As MouseButtonEventArgs)
        If e.ChangedButton <> MouseButton.Right Then Return

        ' access CurrentSurvey
        Dim _propertyInfo As PropertyInfo

        _propertyInfo = Me.DataContext.GetType().GetProperty("CurrentSurvey")
        If _propertyInfo Is Nothing Then Return

        Dim _survey = _propertyInfo.GetValue(Me.DataContext)
        If _survey Is Nothing Then Return

        ' access CurrentTree
        _propertyInfo = _survey.GetType().GetProperty("CurrentTree")
        Dim _tree = _propertyInfo.GetValue(_survey)
        If _tree Is Nothing Then Return

        ' toggle LockEditMode
        _propertyInfo = _tree.GetType().GetProperty("IsLockEditMode")
        ' Reads and then writes the same property, so each right-click inverts the flag.
        _propertyInfo.SetValue(_tree, Not CBool(_propertyInfo.GetValue(_tree)))

    End Sub
End Class
