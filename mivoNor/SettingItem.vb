' SettingItem exposes one property of an aESettings object to a settings editor, reading and
' writing it by reflection through Setting. It raises a Setting change whenever that property
' changes on the settings object. A name such as "Colours[Tree]" addresses an indexed property,
' with the bracketed text as its argument. The nested Collection builds a flat list in order: a
' title overload starts a group, and each later item joins that title's ChildSettings. Subclasses,
' chosen by the SettingInput passed to Collection.Add, add typed views of Setting, colour
' conversion, path checks with commands, layer duplicate checks and dropdown sources.
Imports System.Reflection
Imports System.Windows.Media
Imports System.ComponentModel

Public Class SettingItem
    Inherits IQStaticItem


    Private pi As PropertyInfo '// The underlying property info.
    ''' <summary>
    ''' Holds the name exactly as passed, bracketed argument included, because it is assigned before
    ''' the local parameter is trimmed; change events from Settings are compared against it.
    ''' </summary>
    Protected PropertyName As String
    ''' <summary>
    ''' True when the name carried a bracketed argument; the getter then passes propertyArgument as
    ''' the index.
    ''' </summary>
    Private useProperty As Boolean
    Private propertyArgument As String

#Region "Enums"
    ''' <summary>
    ''' Selects which SettingItem subclass Collection.Add creates; CheckBox, and any value without
    ''' its own case, falls back to the base class.
    ''' </summary>
    Enum SettingInput
        CheckBox = 0
        TextBox = 1
        IntegerBox = 2
        DoubleBox = 3
        ColourPicker = 4
        FileName = 5
        CADLayer = 6
        Slider = 7
    End Enum
#End Region

#Region "Constructors"


    ''' <summary>
    ''' Parses the name before the lookup. For "Colours[Tree]", the substring from the bracket is
    ''' "[Tree]", which is stripped to "Tree", and removing "[Tree]" leaves "Colours" for
    ''' GetProperty. An empty name, as titles use, or a name not found on aESettings leaves pi as
    ''' Nothing.
    ''' </summary>
    Public Sub New(settings As aESettings, propertyName As String, description As String)
        Me.PropertyName = propertyName
        If propertyName > "" AndAlso propertyName.Contains("[") Then
            ' we have a property thats being passed an array index
            ' extract it and remove the brackets
            propertyArgument = propertyName.Substring(propertyName.IndexOf("[")).Replace("[", "").Replace("]", "")
            ' remove from property name
            propertyName = propertyName.Replace("[" & propertyArgument & "]", "")
            ' set flag to use property args
            useProperty = True
        End If

        If propertyName > "" Then pi = GetType(aESettings).GetProperty(propertyName) '// Prepare the property info.

        Me.Description = description
        ' Assigning this WithEvents field hooks Settings_PropertyChanged to the new settings
        ' object.
        Me.Settings = settings

    End Sub


#End Region

#Region "Public Properties"
    ''' <summary>
    ''' Relays a change on the settings object as a Setting change on this item, so a bound editor
    ''' refreshes when the same property is changed elsewhere.
    ''' </summary>
    Private Sub Settings_PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles Settings.PropertyChanged
        '// listen for property change in settings - if the property is this one  - update-
        If e.PropertyName = PropertyName Then
            OnPropertyChanged("Setting")
        End If
    End Sub

    Public Property ParentSetting As SettingItem

    Public Overrides ReadOnly Property XMLGroupName As String = "N/A"

    Public WithEvents Settings As aESettings

    Public Overrides Property Description As String

    ''' <summary>
    ''' The declared type of the backing property, or Nothing when no property was found;
    ''' Collection.Add checks it against Boolean.
    ''' </summary>
    Public ReadOnly Property SettingType As Type
        Get
            If pi Is Nothing Then Return Nothing
            Return pi.PropertyType
        End Get
    End Property


    ''' <summary>
    ''' Reads through the index argument when one was parsed, such as Colours with "Tree"; an item
    ''' without a backing property reads as Nothing.
    ''' </summary>
    Public Property Setting As Object
        Get
            '// Return the value if found.
            If pi Is Nothing Then Return Nothing
            If useProperty Then
                Return pi.GetValue(Settings, {propertyArgument})
            Else
                Return pi.GetValue(Settings)
            End If
        End Get
        Set(value As Object)
            '// Set the value if found.
            If propertyArgument > "" Then
                pi.SetValue(Settings, value, {propertyArgument})
            Else
                ' Integer properties get CInt first, since an editor may hand back another numeric
                ' type; CInt rounds halves to even, so a Double 2.5 stores 2 and 3.5 stores 4.
                If pi.PropertyType Is GetType(Integer) Then
                    pi.SetValue(Settings, CInt(value))
                Else
                    pi.SetValue(Settings, value)
                End If
            End If
            ' Raised directly, so bindings update even where the settings object raises no change
            ' of its own.
            OnPropertyChanged("Setting")
        End Set
    End Property

#End Region

#Region "IQStaticItem"

    Public Overrides ReadOnly Property Prefix As String
        Get
            Return ""
        End Get
    End Property

    Public Overrides Property Key As String
        Get
            ' The key is the resolved property name without any bracketed argument; assignments to
            ' Key are ignored.
            If pi IsNot Nothing Then Return pi.Name
            Return ""
        End Get
        Set(value As String)
        End Set
    End Property

    Public Class Collection
        Inherits List(Of SettingItem)

        ''' <summary>
        ''' Shared, so the current title carries across every Collection instance. A title must be
        ''' added before any child item, or the parent link in the other overloads meets Nothing.
        ''' </summary>
        Private Shared currentParent As TitleSettingItem

        ''' <summary>
        ''' Adds a group title and makes it the parent of every item added after it, until the next
        ''' title.
        ''' </summary>
        Public Overloads Sub Add(settings As aESettings, description As String)
            Dim newTitle As New TitleSettingItem(settings, description)
            MyBase.Add(newTitle)
            currentParent = newTitle
        End Sub

        Public Overloads Sub Add(settings As aESettings, propertyName As String, description As String)
            Dim newSetting As New SettingItem(settings, propertyName, description)
            MyBase.Add(newSetting)

            ' Under this condition, a non-Boolean setting added through this overload reaches a
            ' Stop statement, which breaks into an attached debugger.
            If EH.IsAccordPC AndAlso newSetting.SettingType IsNot GetType(Boolean) Then
                Stop
            End If

            newSetting.ParentSetting = currentParent
            currentParent.ChildSettings.Add(newSetting)
        End Sub

        Public Overloads Sub Add(settings As aESettings, description As String, buttonCommand As RelayCommand, buttonText As String)
            Dim newSetting As New GPSSettingItem(settings, Nothing, description, buttonCommand, buttonText)
            MyBase.Add(newSetting)
            newSetting.ParentSetting = currentParent
            currentParent.ChildSettings.Add(newSetting)
        End Sub

        ''' <summary>
        ''' Maps the SettingInput to its subclass and returns the new item. The caller can then set
        ''' extra members, such as the actions on a FileSettingItem, after the item is attached to
        ''' the current title.
        ''' </summary>
        Public Overloads Function Add(settings As aESettings, propertyName As String, description As String, controlType As SettingItem.SettingInput) As SettingItem
            Dim newSetting As SettingItem
            Select Case controlType
                Case SettingInput.TextBox
                    newSetting = New TextSettingItem(settings, propertyName, description)
                Case SettingInput.IntegerBox
                    newSetting = New IntegerSettingItem(settings, propertyName, description)
                Case SettingInput.DoubleBox
                    newSetting = New DoubleSettingItem(settings, propertyName, description)
                Case SettingInput.ColourPicker
                    newSetting = New ColourSettingItem(settings, propertyName, description)
                Case SettingInput.CADLayer
                    newSetting = New CADLayerSettingItem(settings, propertyName, description)
                Case SettingInput.FileName
                    newSetting = New FileSettingItem(settings, propertyName, description)
                Case SettingInput.Slider
                    newSetting = New SliderSettingItem(settings, propertyName, description)
                Case Else
                    newSetting = New SettingItem(settings, propertyName, description)
            End Select
            MyBase.Add(newSetting)
            newSetting.ParentSetting = currentParent
            currentParent.ChildSettings.Add(newSetting)
            Return newSetting
        End Function

        ''' <summary>
        ''' Adds a dropdown whose choices come from itemsSource, attached to the current title like
        ''' the other overloads.
        ''' </summary>
        Public Overloads Sub Add(settings As aESettings, propertyName As String, description As String, itemsSource As IEnumerable)
            Dim newSetting As New DropdownSettingItem(settings, propertyName, description, itemsSource)
            MyBase.Add(newSetting)
            newSetting.ParentSetting = currentParent
            currentParent.ChildSettings.Add(newSetting)
        End Sub

    End Class

#End Region

#Region "Web Settings"

    ''' <summary>
    ''' Passes through the layout scale limits from arbDBStatic.Ref, exposed on every item.
    ''' </summary>
    Public ReadOnly Property LayoutTransformMinimum As Double
        Get
            Return arbDBStatic.Ref.LayoutTransformMinimum
        End Get
    End Property

    Public ReadOnly Property LayoutTransformMaximum As Double
        Get
            Return arbDBStatic.Ref.LayoutTransformMaximum
        End Get
    End Property

#End Region

End Class

Public Class DropdownSettingItem
    Inherits SettingItem

    Public Sub New(settings As aESettings, propertyName As String, description As String, itemsSource As IEnumerable)
        MyBase.New(settings, propertyName, description)
        Me.ItemsSource = itemsSource
    End Sub

    Public Property ItemsSource As IEnumerable


End Class

Public Class TextSettingItem
    Inherits SettingItem

    Public Sub New(settings As aESettings, propertyName As String, description As String)
        MyBase.New(settings, propertyName, description)
    End Sub

End Class
Public Class DoubleSettingItem
    Inherits SettingItem

    Public Sub New(settings As aESettings, propertyName As String, description As String)
        MyBase.New(settings, propertyName, description)
    End Sub

    ''' <summary>
    ''' Shadows Setting with a Double view; CDbl of Nothing gives 0, so an item with no backing
    ''' property reads 0.
    ''' </summary>
    Public Overloads Property Setting As Double
        Get
            Return CDbl(MyBase.Setting)
        End Get
        Set(value As Double)
            MyBase.Setting = value
        End Set
    End Property

End Class
Public Class IntegerSettingItem
    Inherits SettingItem

    Public Sub New(settings As aESettings, propertyName As String, description As String)
        MyBase.New(settings, propertyName, description)
    End Sub

    ''' <summary>
    ''' Shadows Setting with an Integer view; CInt of Nothing gives 0, and the setter passes through
    ''' the base setter, which converts again for Integer properties.
    ''' </summary>
    Public Overloads Property Setting As Integer
        Get
            Return CInt(MyBase.Setting)
        End Get
        Set(value As Integer)
            MyBase.Setting = value
        End Set
    End Property

End Class
Public Class ColourSettingItem
    Inherits SettingItem

    Public Sub New(settings As aESettings, propertyName As String, description As String)
        MyBase.New(settings, propertyName, description)
    End Sub

    ''' <summary>
    ''' Converts between the System.Drawing.Color stored in settings and the WPF Color used by the
    ''' editor, copying only red, green and blue. Both directions yield opaque colours, so a WPF
    ''' colour with alpha 128 is stored with alpha 255.
    ''' </summary>
    Public Property ColourValue As Color
        Get
            With CType(MyBase.Setting, System.Drawing.Color)
                Return Color.FromRgb(.R, .G, .B)
            End With
        End Get
        Set(value As Color)
            MyBase.Setting = System.Drawing.Color.FromArgb(value.R, value.G, value.B)
        End Set
    End Property

End Class

Public Class SliderSettingItem
    Inherits SettingItem

    Public Sub New(settings As aESettings, propertyName As String, description As String)
        MyBase.New(settings, propertyName, description)
    End Sub


End Class
Public Class FileSettingItem
    Inherits SettingItem

    Public Sub New(settings As aESettings, propertyName As String, description As String)
        MyBase.New(settings, propertyName, description)
        Me.IsReadOnly = False
    End Sub

    ''' <summary>
    ''' Any Setting change, whether set here or relayed from Settings, also refreshes
    ''' IsDirectoryExists.
    ''' </summary>
    Private Sub FileSettingItem_PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles Me.PropertyChanged
        If e.PropertyName = "Setting" Then
            OnPropertyChanged("IsDirectoryExists")

        End If
    End Sub


    Public Property IsReadOnly As Boolean

    ''' <summary>
    ''' True when the path is empty or names an existing directory or file, so a blank setting is
    ''' not flagged; a path to a deleted folder gives False.
    ''' </summary>
    Public ReadOnly Property IsDirectoryExists As Boolean
        Get
            Dim pathString As String

            If Setting Is Nothing Then Return True

            pathString = Setting.ToString
            If String.IsNullOrEmpty(pathString) Then Return True

            If System.IO.Directory.Exists(pathString) OrElse System.IO.File.Exists(pathString) Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public Property DropboxAction As Action
    ''' <summary>
    ''' Each command calls the matching Action property when executed, so the action can be assigned
    ''' after the item is built.
    ''' </summary>
    Private WithEvents _DropboxCommand As New RelayCommand(AddressOf DropboxAction_Invoke)
    Public ReadOnly Property DropboxCommand As RelayCommand
        Get
            Return _DropboxCommand
        End Get
    End Property
    Private Sub DropboxAction_Invoke()
        DropboxAction.Invoke()
    End Sub
    Public Property DropboxTooltip As String

    Public Property SelectAction As Action
    Private WithEvents _SelectFileCommand As New RelayCommand(AddressOf SelectAction_Invoke)
    Private Sub SelectAction_Invoke()
        SelectAction.Invoke()
    End Sub

    Public ReadOnly Property SelectFileCommand As RelayCommand
        Get
            Return _SelectFileCommand
        End Get
    End Property
    Public Property SelectTooltip As String = "Select File"

    Public Property OpenAction As Action
    Private WithEvents _OpenCommand As New RelayCommand(AddressOf OpenAction_Invoke)
    Private Sub OpenAction_Invoke()
        OpenAction.Invoke()
    End Sub
    Public ReadOnly Property OpenCommand As RelayCommand
        Get
            Return _OpenCommand
        End Get
    End Property
    Public Property OpenTooltip As String

    Public Property EditAction As Action
    Private WithEvents _EditCommand As New RelayCommand(AddressOf EditAction_Invoke)
    Private Sub EditAction_Invoke()
        EditAction.Invoke()
    End Sub
    Public ReadOnly Property EditCommand As RelayCommand
        Get
            Return _EditCommand
        End Get
    End Property
    Public Property EditTooltip As String

    Public Property Notes As String

End Class
Public Class CADLayerSettingItem
    Inherits SettingItem

    Public Sub New(settings As aESettings, propertyName As String, description As String)
        MyBase.New(settings, propertyName, description)
    End Sub

    ''' <summary>
    ''' Any Setting change reruns CheckDuplicates on the static layer translations.
    ''' </summary>
    Private Sub MyBase_PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles MyBase.PropertyChanged
        If e.PropertyName = "Setting" Then
            aEStatic.ArbStaticData.LayerTranslations.CheckDuplicates()
        End If
    End Sub

    Public ReadOnly Property DuplicateLayerWarning As Boolean

End Class

Public Class TitleSettingItem
    Inherits SettingItem

    ''' <summary>
    ''' Passes an empty property name, so a title has no backing property and its Setting reads
    ''' Nothing.
    ''' </summary>
    Public Sub New(settings As aESettings, description As String)
        MyBase.New(settings, "", description)

    End Sub
    ''' <summary>
    ''' Filled by Collection.Add with each item added while this title is the current parent.
    ''' </summary>
    Public ReadOnly Property ChildSettings As New List(Of SettingItem)

End Class
