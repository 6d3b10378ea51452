' A user control that raises CentralValueChanged when a TextBox inside it, while focused, ends up
' with non-empty text. It registers four properties with CompassUI as owner. ShowDrawing and
' RequiredName are read and written through static Get/Set pairs. IsMandatory and Data are exposed
' as instance properties. CompassValueConverter maps -1 and Nothing to empty text for display, and
' maps empty text back to -1.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup
Imports System.Windows.Data
Imports mivoNor
Partial Public Class CompassUI
    Inherits UserControl

    Public Event CentralValueChanged(sender As Object, e As EventArgs)

    ''' <summary>
    ''' Attached Boolean with default False. It can be placed on any DependencyObject and is
    ''' accessed only through GetShowDrawing and SetShowDrawing.
    ''' </summary>
    Public Shared ReadOnly ShowDrawingProperty As DependencyProperty = DependencyProperty.RegisterAttached(
        "ShowDrawing",
        GetType(Boolean),
        GetType(CompassUI),
        New UIPropertyMetadata(False))
    Public Shared Function GetShowDrawing(obj As DependencyObject) As Boolean
        Return DirectCast(obj.GetValue(ShowDrawingProperty), Boolean)
    End Function
    Public Shared Sub SetShowDrawing(obj As DependencyObject, value As Boolean)
        obj.SetValue(ShowDrawingProperty, value)
    End Sub
    ''' <summary>
    ''' Registered as attached but wrapped by an instance property, so the same key works on a
    ''' CompassUI directly or on other elements; default False.
    ''' </summary>
    Public Shared ReadOnly IsMandatoryProperty As DependencyProperty = DependencyProperty.RegisterAttached(
        "IsMandatory", GetType(Boolean), GetType(CompassUI), New UIPropertyMetadata(False))
    Public Property IsMandatory As Boolean
        Set(value As Boolean)
            SetValue(IsMandatoryProperty, value)
        End Set
        Get
            ' GetValue returns Object, and VB's implicit conversion turns it into the Boolean
            ' result.
            Return GetValue(IsMandatoryProperty)
        End Get
    End Property
    ''' <summary>
    ''' Holds any object, default Nothing; the instance property below reads and writes it as
    ''' Object.
    ''' </summary>
    Public Shared ReadOnly DataProperty As DependencyProperty = DependencyProperty.RegisterAttached(
        "Data", GetType(Object), GetType(CompassUI), New UIPropertyMetadata(Nothing))
    Public Shared Function GetData(obj As DependencyObject) As Boolean
        Return DirectCast(obj.GetValue(DataProperty), Boolean)
    End Function
    Public Shared Sub SetData(obj As DependencyObject, value As Boolean)
        obj.SetValue(DataProperty, value)
    End Sub
    Public Property Data As Object
        Set(value As Object)
            SetValue(DataProperty, value)
        End Set
        Get
            Return GetValue(DataProperty)
        End Get
    End Property
    ''' <summary>
    ''' Defaults to FieldKeys.Unknown until a key is assigned.
    ''' </summary>
    Public Shared ReadOnly RequiredNameProperty As DependencyProperty = DependencyProperty.RegisterAttached(
        "RequiredName",
        GetType(FieldKeys),
        GetType(CompassUI),
        New UIPropertyMetadata(FieldKeys.Unknown))
    Public Shared Function GetRequiredName(obj As DependencyObject) As FieldKeys
        Return DirectCast(obj.GetValue(RequiredNameProperty), FieldKeys)
    End Function
    Public Shared Sub SetRequiredName(obj As DependencyObject, value As FieldKeys)
        obj.SetValue(RequiredNameProperty, value)
    End Sub
    ''' <summary>
    ''' Changes made while the box lacks focus do not raise the event, and a change that leaves the
    ''' box empty raises nothing either, so clearing a field never signals. The TextBox, not the
    ''' CompassUI, is passed as the sender.
    ''' </summary>
    Private Sub TextBox_TextChanged(sender As Object, e As TextChangedEventArgs)
        Dim t As TextBox = TryCast(sender, TextBox)
        If t IsNot Nothing Then
            If t.IsFocused Then
                If t.Text = "" Then
                    'nothing
                Else
                    RaiseEvent CentralValueChanged(t, New EventArgs())
                End If
            End If
        End If
    End Sub
End Class
Public Class CompassValueConverter
    Implements IValueConverter
    ''' <summary>
    ''' Nothing and any numeric value equal to -1, such as the Integer -1 or the string "-1"
    ''' (IsNumeric is true and CDbl gives -1.0), display as empty text; a value such as 5 passes
    ''' through unchanged.
    ''' </summary>
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        If value Is Nothing Then
            Return ""
        ElseIf IsNumeric(value) AndAlso CDbl(value) = -1.0 Then
            Return ""
        Else
            Return value
        End If
    End Function
    ''' <summary>
    ''' Empty text becomes -1, the value Convert hides, so -1 survives a round trip as -1 → "" → -1.
    ''' CStr(Nothing) also compares equal to "" in VB, so Nothing gives -1 as well; other text is
    ''' returned as is.
    ''' </summary>
    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        If CStr(value) = "" Then
            Return -1
        Else
            Return value
        End If
    End Function
End Class
