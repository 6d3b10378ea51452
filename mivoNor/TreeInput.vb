' Base for field input controls bound to a Tree. Each instance takes its label, description and
' notes from the field key metadata, lazily builds an editor through the subclass factory, and
' builds a read-only display element bound to DataProperty. Setting Tree pushes the new object as
' DataContext into whichever of those elements already exist and raises change notifications.
' Label and Notes can instead read a dotted property path on the tree, resolved once to
' PropertyInfo arrays when LabelProperty or NotesProperty is set. Colour comes from the static
' field list, matched by field key ID.
Imports System.Reflection
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Media

Public MustInherit Class TreeInput
  Inherits ACBaseObject


  ''' <summary>
  ''' Abstract class for a tree input control factory
  ''' </summary>
  Public MustOverride Function UserControlFactory() As FrameworkElement
  Public Sub New(ByVal dataProperty As String, ByVal requiredName As FieldKeys)
    Me.Label = Field.AllKeys(requiredName).Label
    Me._Description = Field.AllKeys(requiredName).Description
    Me._Notes = Field.AllKeys(requiredName).Notes
    Me.RequiredNames = {requiredName}
    Me.DataProperty = dataProperty
  End Sub
  ''' <summary>
  ''' Description and notes of all keys are joined with spaces and trimmed; the label survives only
  ''' if every key shares the first key's label, so labels "Cost","Cost" give "Cost" but
  ''' "Cost","Date" give "".
  ''' </summary>
  Public Sub New(ByVal dataProperty As String, ByVal requiredNames() As FieldKeys)

    Me.RequiredNames = requiredNames
    Me.DataProperty = dataProperty

    Me._label = Field.AllKeys(requiredNames(0)).Label
    For Each rn In requiredNames
      _Description &= " " & Field.AllKeys(rn).Description
      _Notes &= " " & Field.AllKeys(rn).Notes
    Next
    _Description = _Description.Trim
    _Notes = _Notes.Trim

    ' This loop must stay last because Exit Sub leaves the constructor at the first mismatch.
    For Each rn In requiredNames
      If _label <> Field.AllKeys(rn).Label Then
        _label = ""
        Exit Sub
      End If
    Next
  End Sub

  Private piLabel() As PropertyInfo
  Private _label As String
  ''' <summary>
  ''' Label as set in FieldKey. Overrides are provided by the LabelProperty; see <see cref="label"></see>
  ''' </summary>
  Public Property Label() As String
    Get
      ' Precedence is UserLabel, then the value at the LabelProperty path, then the stored label;
      ' a Nothing or empty string from the path falls back to the stored label.
      If Not String.IsNullOrEmpty(UserLabel) Then Return UserLabel
      If piLabel Is Nothing Then
        Return _label
      Else
        If Me.Tree Is Nothing Then Return _label
        Dim v As Object = Me.Tree
        ' Each PropertyInfo is applied to the result of the previous one, walking the path from
        ' the tree downward.
        For Each pi In piLabel
          v = pi.GetValue(v)
        Next
        If v Is Nothing OrElse (TypeOf (v) Is String And v.ToString = "") Then Return _label Else Return v.ToString
      End If
    End Get
    Set(ByVal value As String)
      ' Only the fallback is written, so the getter still returns UserLabel or a path value when
      ' those are non-empty.
      _label = value
      Me.OnPropertyChanged("Label")
    End Set
  End Property
  Public Property UserLabel() As String
  Private _LabelProperty As String = ""
  Public Property LabelProperty() As String
    Get
      Return _LabelProperty
    End Get
    Set(value As String)
      ' A path such as "A.B" resolves A on the Tree type, then B on A's declared property type;
      ' lookups happen here once, not on each read.
      _LabelProperty = value
      Dim piList As New List(Of PropertyInfo)
      Dim t As Type = GetType(Tree) 'Note that if LabelProperty can be on a child of the tree, the Type calls should still work
      For Each s In value.Split("."c)
        Dim pi = t.GetProperty(s)
        t = pi.PropertyType
        piList.Add(pi)
      Next
      piLabel = piList.ToArray
    End Set
  End Property

  Public ReadOnly Property Description() As String

  Private piNotes() As PropertyInfo
  Private _Notes As String
  ''' <summary>
  ''' Same lookup rules as Label, but without a user override.
  ''' </summary>
  Public ReadOnly Property Notes() As String
    Get
      If piNotes Is Nothing Then
        Return _Notes
      Else
        If Me.Tree Is Nothing Then Return _Notes
        Dim v As Object = Me.Tree
        For Each pi In piNotes
          v = pi.GetValue(v)
        Next
        If v Is Nothing OrElse (TypeOf (v) Is String And v.ToString = "") Then Return _Notes Else Return v.ToString
      End If
    End Get
  End Property
  Private _NotesProperty As String = ""
  Public Property NotesProperty() As String
    Get
      Return _NotesProperty
    End Get
    Set(value As String)
      _NotesProperty = value
      Dim piList As New List(Of PropertyInfo)
      Dim t As Type = GetType(Tree) 'Note that if NotesProperty can be on a child of the tree, the Type calls should still work
      For Each s In value.Split("."c)
        Dim pi = t.GetProperty(s)
        t = pi.PropertyType
        piList.Add(pi)
      Next
      piNotes = piList.ToArray
    End Set
  End Property

  Public Property IsComboContainer() As Boolean = False
  Public Property IsMandatory() As Boolean
  Public Property IsFullWidth() As Boolean = False
  Public Property IsWorks As Boolean = False
  Public Property IsRAG As Boolean = False
  Public Property WrapDisplay As Boolean = False


  ''' <summary>
  ''' Shared by all instances; it holds the time of the most recent KeyboardEditKeyPressed call.
  ''' </summary>
  Protected Shared KeyboardEditKeyLastPressed As DateTime

  Public Shared Sub KeyboardEditKeyPressed()
    KeyboardEditKeyLastPressed = Now()
  End Sub

  ReadOnly Property Settings As aESettings
    Get
      Return arbDBStatic.Settings
    End Get
  End Property
  Private _DataLabel As TextBlock
  Private _DataItems As ItemsControl
  ''' <summary>
  ''' Provides access to the Tree data, presented in a data label
  ''' </summary>
  Public ReadOnly Property DataLabel() As FrameworkElement
    Get
      ' RAG fields show a list via ItemsSource; others show text. Either element is built once and
      ' cached, so format and converter settings are read only on first access.
      If IsRAG Then
        If _DataItems Is Nothing Then
          _DataItems = New ItemsControl
          _DataItems.DataContext = Me.Tree
          Dim b As New Binding(DataProperty) With {.Mode = BindingMode.OneWay}
          If DataPropertyStringFormat > "" Then b.StringFormat = DataPropertyStringFormat
          _DataItems.SetBinding(ItemsControl.ItemsSourceProperty, b)
        End If
        Return _DataItems
      Else
        If _DataLabel Is Nothing Then
          _DataLabel = New TextBlock
          _DataLabel.DataContext = Me.Tree
          Dim b As New Binding(DataProperty) With {.Mode = BindingMode.OneWay}
          ' When a converter path is given, it replaces DataProperty entirely as the binding path.
          If Not String.IsNullOrEmpty(DataPropertyConverter) Then b = New Binding(DataPropertyConverter) With {.Mode = BindingMode.OneWay}
          If DataPropertyStringFormat > "" Then b.StringFormat = DataPropertyStringFormat
          _DataLabel.SetBinding(TextBlock.TextProperty, b)
        End If
        Return _DataLabel
      End If
    End Get
  End Property
  Private bindings As New Dictionary(Of Object, PropertyInfo)

  Public WithEvents _tree As Tree
  Public Property Tree() As Tree
    Get
      Return _tree
    End Get
    Set(ByVal value As Tree)
      ' A reference comparison, so reassigning the same tree raises no notifications.
      If _tree Is value Then Exit Property
      _tree = value
      Me.TreeUpdated()
    End Set
  End Property
  Public Sub TreeUpdated()
    If _UserControl IsNot Nothing Then
      ' Clearing first forces bindings to re-evaluate even when TreeUpdated is called with an
      ' unchanged tree.
      _UserControl.DataContext = Nothing
      _UserControl.DataContext = Me.Tree
    End If
    Me.OnPropertyChanged("Tree")
    If _DataLabel IsNot Nothing Then _DataLabel.DataContext = Me.Tree
    If _DataItems IsNot Nothing Then _DataItems.DataContext = Me.Tree
    Me.OnPropertyChanged("Data")
    ' Label and Notes only depend on the tree when a property path is set.
    If Not piLabel Is Nothing Then Me.OnPropertyChanged("Label")
    If Not piNotes Is Nothing Then Me.OnPropertyChanged("Notes")
  End Sub
  Public Property ShowTreesOnly As Boolean = True

  Public ReadOnly Property IsColourSet() As Boolean
    Get
      ' True if any required key has a matching field entry with a colour set.
      For Each rn In RequiredNames
        For Each info In aEStatic.ArbStaticData.Fields
          If info.FieldKeyID = Field.AllKeys(rn).ID Then
            If info.IsColourSet() Then Return True
          End If
        Next
      Next
      Return False
    End Get
  End Property
  Public ReadOnly Property Colour() As Brush
    Get
      ' Returns a new brush for the first required key, in array order, whose field entry has a
      ' colour; returns Nothing if none does.
      For Each rn In RequiredNames
        For Each info In aEStatic.ArbStaticData.Fields
          If info.FieldKeyID = Field.AllKeys(rn).ID Then
            If info.IsColourSet() Then Return New SolidColorBrush(info.Colour)
          End If
        Next
      Next
      Return Nothing
    End Get
  End Property

  Public Property DataProperty() As String
  Public Property DataPropertyStringFormat() As String
  Public Property DataPropertyConverter() As String

  Private Sub _tree_PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Handles _tree.PropertyChanged
    ' This matches when LabelProperty names a single property of the tree, since the event carries
    ' one property name.
    If e.PropertyName = LabelProperty Then Me.OnPropertyChanged("Label")

    ' In edit mode, Works fields hide their display label; reading DataLabel here creates it if it
    ' does not exist yet.
    If e.PropertyName = "IsEditMode" Then
      If Me.Tree IsNot Nothing AndAlso Me.Tree.IsEditMode AndAlso Me.IsWorks Then
        Me.DataLabel.Visibility = Windows.Visibility.Collapsed
      Else
        Me.DataLabel.Visibility = Windows.Visibility.Visible
      End If
    End If
  End Sub

  Public Property RequiredNames() As FieldKeys()
  Public Property StyleName() As String

  Protected WithEvents _UserControl As FrameworkElement
  Public ReadOnly Property UserControl() As FrameworkElement
    Get
      ' The factory runs once on success; if it throws, the error is logged, Nothing is returned,
      ' and the next access tries again.
      If _UserControl Is Nothing Then
        Try
          _UserControl = UserControlFactory()
          _UserControl.DataContext = Me.Tree
        Catch ex As Exception
          EH.Log(ex)
        End Try
      End If
      Return _UserControl
    End Get
  End Property

  Public Overrides Function ToString() As String
    ' The key names are joined with single spaces in the function's implicit return variable.
    For Each requiredName In RequiredNames
      If Not String.IsNullOrEmpty(ToString) Then ToString &= " "
      ToString &= requiredName.ToString
    Next
  End Function

  Protected Overridable Sub SetStyle()
    If StyleName > "" Then _UserControl.Style = _UserControl.FindResource(StyleName)
  End Sub

  ''' <summary>
  ''' The style is applied on Loaded, once the control is in the element tree, so FindResource can
  ''' search its ancestors' resources.
  ''' </summary>
  Private Sub _UserControl_Loaded(sender As Object, e As RoutedEventArgs) Handles _UserControl.Loaded
    SetStyle()
  End Sub
End Class
