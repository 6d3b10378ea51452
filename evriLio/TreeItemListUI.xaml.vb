' Displays a list of tree items with a header, an optional footer and a per-item edit mode.
' Dependency properties carry the items, header and footer content, labels, messages and edit
' flags. Clicking a text block or button puts the clicked item into edit mode only when Edit is
' set and CanEdit is True, and the save button takes it out again. Edit mode is switched by
' setting an IsEditMode property, found by reflection, on the clicked element's DataContext. Items
' of any type therefore work as long as they expose that property.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup
Imports mivoNor

Public Class TreePhotosUI

End Class

Public Class TreeLocationsUI

End Class

Public Class TreeRiskScoreUI

End Class

Public Class TreeLocationUI

End Class

''' <summary>
''' Content written between this element's tags in XAML is assigned to Header.
''' </summary>
<ContentProperty("Header")>
Public Class TreeItemListUI
    ''' <summary>
    ''' Typed as Object with a default of True, so it accepts any value rather than only a Boolean.
    ''' </summary>
    Public Shared ReadOnly ShowLabelProperty As DependencyProperty = DependencyProperty.Register("ShowLabel", GetType(Object), GetType(TreeItemListUI),
                                                                                                      New PropertyMetadata(True, Nothing))
    Public Shared ReadOnly EditProperty As DependencyProperty = DependencyProperty.Register("Edit", GetType(Object), GetType(TreeItemListUI),
        New PropertyMetadata(Nothing))
    Public Shared ReadOnly CanEditProperty As DependencyProperty = DependencyProperty.Register("CanEdit", GetType(Boolean), GetType(TreeItemListUI),
                                                                                               New PropertyMetadata(Nothing))
    Public Shared ReadOnly NoItemsMessageProperty As DependencyProperty = DependencyProperty.Register("NoItemsMessage", GetType(String), GetType(TreeItemListUI),
                                                                                         New PropertyMetadata(Nothing))

    ''' <summary>
    ''' Defaults to True; the change callback does nothing, so a change only reaches whatever binds
    ''' to this property.
    ''' </summary>
    Public Shared ReadOnly ShowListProperty As DependencyProperty = DependencyProperty.Register("ShowList", GetType(Boolean), GetType(TreeItemListUI),
                                        New PropertyMetadata(True, New PropertyChangedCallback(Sub()

                                                                                               End Sub
                                                                                                    )))

    Public Shared ReadOnly WrapDisplayProperty As DependencyProperty = DependencyProperty.Register("WrapDisplay", GetType(Boolean), GetType(TreeItemListUI),
                                                                                               New PropertyMetadata(False, Nothing))
    Public Shared ReadOnly HeaderProperty As DependencyProperty = DependencyProperty.Register("Header", GetType(Object), GetType(TreeItemListUI),
                                                                                               New PropertyMetadata(Nothing))
    Public Shared ReadOnly FooterProperty As DependencyProperty = DependencyProperty.Register("Footer", GetType(Object), GetType(TreeItemListUI),
                                                                                             New PropertyMetadata(Nothing))
    Public Shared ReadOnly ItemsSourceProperty As DependencyProperty = DependencyProperty.Register("ItemsSource", GetType(Object), GetType(TreeItemListUI),
                                                                                               New PropertyMetadata(Nothing))

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub

    Public Property ShowLabel As Object
        Get
            Return GetValue(ShowLabelProperty)
        End Get
        Set(ByVal value As Object)
            SetValue(ShowLabelProperty, value)
        End Set
    End Property

    Public Property Edit As Object
        Get
            Return GetValue(EditProperty)
        End Get
        Set(ByVal value As Object)
            SetValue(EditProperty, value)
        End Set
    End Property

    Public Property CanEdit As Boolean
        Get
            Return GetValue(CanEditProperty)
        End Get
        Set(ByVal value As Boolean)
            SetValue(CanEditProperty, value)
        End Set
    End Property

    Public Property NoItemsMessage As String
        Get
            Return GetValue(NoItemsMessageProperty)
        End Get
        Set(ByVal value As String)
            SetValue(NoItemsMessageProperty, value)
        End Set
    End Property
    Public Property ShowList As Boolean
        Get
            Return GetValue(ShowListProperty)
        End Get
        Set(ByVal value As Boolean)
            SetValue(ShowListProperty, value)
        End Set
    End Property

    Public Property WrapDisplay As Boolean
        Get
            Return GetValue(WrapDisplayProperty)
        End Get
        Set(ByVal value As Boolean)
            SetValue(WrapDisplayProperty, value)
        End Set
    End Property
    Public Property Header As Object
        Get
            Return GetValue(HeaderProperty)
        End Get
        Set(ByVal value As Object)
            SetValue(HeaderProperty, value)
        End Set
    End Property

    Public Property Footer As Object
        Get
            Return GetValue(FooterProperty)
        End Get
        Set(ByVal value As Object)
            SetValue(FooterProperty, value)
        End Set
    End Property

    Public Property ItemsSource As Object
        Get
            Return GetValue(ItemsSourceProperty)
        End Get
        Set(ByVal value As Object)
            SetValue(ItemsSourceProperty, value)
        End Set
    End Property

    Private LastSetFocus As Date
    ''' <summary>
    ''' Both guards must pass before editing starts: Edit must be non-null and CanEdit must be True,
    ''' otherwise the click is ignored. Errors from the reflection call go to EH.Log instead of
    ''' propagating to the input system.
    ''' </summary>
    Private Sub TextBlock_MouseUp(sender As Object, e As Input.MouseButtonEventArgs)
        Try
            If Edit Is Nothing Then Exit Sub
            If CanEdit = False Then Exit Sub
            SetEditMode(sender, True)

            LastSetFocus = Now
        Catch ex As Exception
            EH.Log(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the sender's DataContext and sets its public IsEditMode property to value through
    ''' reflection. A null sender, a null DataContext, or a DataContext type without that property
    ''' ends the call silently. A sender that is not a FrameworkElement, or an IsEditMode that
    ''' cannot take a Boolean, throws; both callers catch and log this.
    ''' </summary>
    Private Sub SetEditMode(sender As Object, value As Boolean)
        If sender Is Nothing Then Exit Sub

        Dim pi As System.Reflection.PropertyInfo
        Dim o As Object = Nothing

        o = CType(sender, FrameworkElement).DataContext
        If o Is Nothing Then Exit Sub
        pi = o.GetType.GetProperty("IsEditMode")
        If pi Is Nothing Then Exit Sub
        pi.SetValue(o, value)
    End Sub

    ''' <summary>
    ''' Passes Nothing for the event args, which TextBlock_MouseUp does not read, so a button click
    ''' runs the same Edit and CanEdit checks as a text block click.
    ''' </summary>
    Private Sub Button_MouseUp(sender As Object, e As RoutedEventArgs)
        TextBlock_MouseUp(sender, Nothing)
    End Sub
    Private currentContentControl As ContentControl
    Private Sub ContentControl_GotFocus(sender As Object, e As RoutedEventArgs)

    End Sub
    Private Sub AdornerDecorator_LostFocus(sender As Object, e As RoutedEventArgs)
    End Sub
    Private Sub AdornerDecorator_GotFocus(sender As Object, e As RoutedEventArgs)
    End Sub

    Private Sub EditBlock_LostFocus(sender As Object, e As RoutedEventArgs)
        Try

        Catch ex As Exception
            EH.Log(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Leaving edit mode checks neither Edit nor CanEdit, so an item can still be taken out of edit
    ''' mode after editing has been disabled.
    ''' </summary>
    Private Sub SaveButton_Click(sender As Object, e As RoutedEventArgs)
        Try
            SetEditMode(sender, False)
        Catch ex As Exception
            EH.Log(ex)
        End Try
    End Sub
End Class
