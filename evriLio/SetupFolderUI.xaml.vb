' A user control describing one folder setting: a path in Folder, a caption in Label, extra text
' in Notes, a read-only switch and a Toolbar slot. Each value lives in a registered dependency
' property, so markup can bind to it and change it without code. Whatever is placed between the
' control's XAML tags lands in Toolbar through the ContentProperty attribute.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup

''' <summary>
''' Interaction logic for SetupFolderUI.xaml
''' </summary>
<ContentProperty("Toolbar")> Public Class SetupFolderUI
    Inherits UserControl

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' GetValue returns Object, which is converted to String on return; a folder never set reads as
    ''' Nothing.
    ''' </summary>
    Public Property Folder() As String
        Get
            Return Me.GetValue(FolderProperty)
        End Get
        Set(ByVal value As String)
            Me.SetValue(FolderProperty, value)
        End Set
    End Property

    Public Shared ReadOnly FolderProperty As DependencyProperty = DependencyProperty.Register("Folder", GetType(String), GetType(SetupFolderUI), New PropertyMetadata(Nothing))

    ''' <summary>
    ''' The stored Object is converted to Boolean on return; bindings in markup read and write the
    ''' same dependency property.
    ''' </summary>
    Public Property IsReadOnly() As Boolean
        Get
            Return Me.GetValue(IsReadOnlyProperty)
        End Get
        Set(ByVal value As Boolean)
            Me.SetValue(IsReadOnlyProperty, value)
        End Set
    End Property

    Public Shared ReadOnly IsReadOnlyProperty As DependencyProperty = DependencyProperty.Register("IsReadOnly", GetType(Boolean), GetType(SetupFolderUI), New PropertyMetadata(Nothing))

    Public Property Label() As String
        Get
            Return Me.GetValue(LabelProperty)
        End Get
        Set(ByVal value As String)
            Me.SetValue(LabelProperty, value)
        End Set
    End Property

    Public Shared ReadOnly LabelProperty As DependencyProperty = DependencyProperty.Register("Label", GetType(String), GetType(SetupFolderUI), New PropertyMetadata(Nothing))

    Public Property Notes() As String
        Get
            Return Me.GetValue(NotesProperty)
        End Get
        Set(ByVal value As String)
            Me.SetValue(NotesProperty, value)
        End Set
    End Property

    Public Shared ReadOnly NotesProperty As DependencyProperty = DependencyProperty.Register("Notes", GetType(String), GetType(SetupFolderUI), New PropertyMetadata(Nothing))

    ''' <summary>
    ''' Takes any object, and child content written in markup is assigned here.
    ''' </summary>
    Public Property Toolbar() As Object
        Get
            Return Me.GetValue(ToolbarProperty)
        End Get
        Set(ByVal value As Object)
            Me.SetValue(ToolbarProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ToolbarProperty As DependencyProperty = DependencyProperty.Register("Toolbar", GetType(Object), GetType(SetupFolderUI), New PropertyMetadata(Nothing))

End Class
