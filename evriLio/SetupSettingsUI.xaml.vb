Imports System.Windows
Imports System.Windows.Controls

''' <summary>
''' Interaction logic for SetupSettingsUI.xaml
''' </summary>
Public Class SetupSettingsUI
    Inherits UserControl

    Public Sub New()
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Each SettingItem is drawn by the XAML row template, which shows its Description and binds
    ''' its Setting to a "Yes" check box.
    ''' </summary>
    Public Property SettingsList() As Object
        Get
            Return Me.GetValue(SettingsListProperty)
        End Get
        Set(ByVal value As Object)
            Me.SetValue(SettingsListProperty, value)
        End Set
    End Property

    Public Shared ReadOnly SettingsListProperty As DependencyProperty = DependencyProperty.Register("SettingsList", GetType(Object), GetType(SetupSettingsUI), New PropertyMetadata(Nothing))

End Class
