' Search keeps its criteria as XML text in the Search property and exposes them to binding as an
' observable collection of SearchCriteria rows. Reading SearchCriterian loads that XML on first
' use, and SaveCriteria writes the rows back into Search, so SaveCriteria has to run before the
' record is stored or edits are lost. Each row's SearchField type decides which comparators it
' offers and, for types other than String, Integer, Double and Date, a tickable list of static
' items read by reflection from arbDBStatic.Ref. A delete goes from a row's command through the
' collection to Search, which puts back a blank row whenever the list empties.
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports System.Xml
Imports System.Windows
Imports miderexData.ModelEntity

Imports miderexData
Imports miderexCommon
Public Class Search
  Inherits mivoNor.DBClasses.DBC_Search
  Public Sub New()
    ' The command only raises Selected, so opening the search is left to whoever handles that
    ' event.
    Me.OpenSearchCommand = New RelayCommand(AddressOf OpenSearch)
  End Sub
  Public Property OpenSearchCommand As RelayCommand

  Private Sub OpenSearch()
    RaiseEvent Selected(Me, New EventArgs)
  End Sub
  Public Event Selected(sender As Object, e As EventArgs)


  Public Sub LoadCriteria()
    Dim xXMLDoc As XmlDocument = New XmlDocument
    ' LoadXml throws an XmlException if Search is not well-formed XML.
    xXMLDoc.LoadXml(Me.Search)
    For Each criteriaNode As XmlNode In xXMLDoc.DocumentElement.ChildNodes
      ' Rows are added to the backing field, not to SearchCriterian, because reading
      ' SearchCriterian while it is still empty would call LoadCriteria again; existing rows are
      ' not cleared first.
      _SearchCriterian.Add(XmlDataFile.LoadSearchCriteria(arbDBStatic.Ref, criteriaNode))
    Next
  End Sub
  Public Sub SaveCriteria()
    Dim xXMLDoc As XmlDocument = New XmlDocument
    xXMLDoc.AppendChild(xXMLDoc.CreateElement("miderexSearch"))
    ' Reading SearchCriterian here can load the saved rows or add a blank row, so an empty search
    ' still passes one row to SaveSearchCriteria.
    For Each xSearchCriteria In SearchCriterian
      XmlDataFile.SaveSearchCriteria(xXMLDoc, xSearchCriteria)
    Next
    Dim xStringWriter As New System.IO.StringWriter
    xXMLDoc.Save(xStringWriter)
    ' Saving through a StringWriter gives an XML declaration that names UTF-16, the writer's
    ' encoding.
    Me.Search = xStringWriter.ToString
  End Sub

  Public Class SearchCriteria
    Inherits mivoNor.IQItem

    Public Sub New()
      Me.DeleteCriteriaCommand = New RelayCommand(AddressOf DeleteCriteria)
    End Sub
    Private _LinkJoin As String
    Public Property LinkJoin As String
      Get
        Return _LinkJoin
      End Get
      Set(value As String)
        _LinkJoin = value
        OnPropertyChanged("LinkJoin")
      End Set
    End Property
    Private _SearchField As SearchField
    Public Property SearchField As SearchField
      Get
        Return _SearchField
      End Get
      Set(value As SearchField)
        ' The check compares references, so assigning the same field again keeps the ticked items;
        ' a different field clears them so the list is rebuilt for the new type.
        If Me._SearchField Is value Then Return
        _SearchField = value
        _SearchCriteriaList.Clear()
        OnPropertyChanged("SearchField")
        OnPropertyChanged("SearchComparator")
        OnPropertyChanged("SearchComparators")
        OnPropertyChanged("SearchCriteriaList")
        OnPropertyChanged("ShowCriteriaList")
      End Set
    End Property
    Private _SearchComparator As String = "="
    Public Property SearchComparator As String
      Get
        If SearchComparators.Length > 0 Then
          ' A stored comparator that the current type does not offer reads as that type's first
          ' one; for example the default "=" reads as "In" for a list-type field, while the field
          ' itself keeps "=".
          If Not SearchComparators.Contains(_SearchComparator) Then Return SearchComparators(0)
        End If
        Return _SearchComparator
      End Get
      Set(value As String)
        _SearchComparator = value
        OnPropertyChanged("SearchComparator")
      End Set
    End Property
    Public ReadOnly Property SearchComparators As String()
      Get
        If Me.SearchField Is Nothing Then Return {"="}
        Select Case Me.SearchField.SearchFieldType
          Case "String"
            Return {"=", "<>", "Contains", "Does not contain", "Is empty", "Is not empty", "Like", "Not like"}
          Case "Integer", "Double"
            Return {"=", "<>", ">", "<", ">=", "<="}
          Case "Date"
            Return {"=", "<>", ">", "<", ">=", "<="}
          ' Any type name outside the four scalar ones counts as a list type, which
          ' SearchCriteriaList resolves by reflection.
          Case Else
            Return {"In", "Not in"}
        End Select
      End Get
    End Property
    Friend _SearchCriteriaList As New ObservableCollection(Of CriteriaItem)
    Public ReadOnly Property SearchCriteriaList As IEnumerable(Of CriteriaItem)
      Get
        If Me.SearchField Is Nothing Then Return Nothing
        ' ShowCriteriaList changes only as a side effect of this getter. The SearchField setter
        ' raises SearchCriteriaList before ShowCriteriaList, so the flag is up to date when it is
        ' read again.
        ShowCriteriaList = False
        Select Case Me.SearchField.SearchFieldType
          Case "String"
            Return Nothing
          Case "Integer", "Double"
            Return Nothing
          Case "Date"
            Return Nothing
          Case Else
            ShowCriteriaList = True
            ' The type name is used as a property name on arbDBStatic.Ref. If there is no such
            ' property, Nothing is returned while ShowCriteriaList stays True.
            Dim xPropInfo As Reflection.PropertyInfo = arbDBStatic.Ref.GetType.GetProperty(Me.SearchField.SearchFieldType)
            If xPropInfo IsNot Nothing Then
              ' The items are built once per field (the SearchField setter clears them), so the
              ' IsSelected flags ticked or loaded from a saved search are kept.
              If _SearchCriteriaList.Count = 0 Then
                ' CType throws if the property's value is not an IEnumerable(Of IQStaticItem).
                For Each xItem As IQStaticItem In CType(xPropInfo.GetValue(arbDBStatic.Ref), IEnumerable(Of IQStaticItem))
                  _SearchCriteriaList.Add(New CriteriaItem With {.Item = xItem})
                Next
              End If
              Return _SearchCriteriaList
            End If
        End Select
        Return Nothing
      End Get
    End Property
    Public Property ShowCriteriaList As Boolean
    Private _SearchCriteria As String
    Public Property SearchCriteria As String
      Get
        Return _SearchCriteria
      End Get
      Set(value As String)
        _SearchCriteria = value
        OnPropertyChanged("SearchCriteria")
      End Set
    End Property
    Public Class CriteriaItem
      Implements INotifyPropertyChanged
      ''' <summary>
      ''' Setting IsSelected raises no notification; Refresh raises one with an empty name, which
      ''' tells listeners that every property may have changed.
      ''' </summary>
      Public Property IsSelected As Boolean
      Public Property Item As IQStaticItem
      Public Overrides Function ToString() As String
        ' Throws a NullReferenceException while Item is Nothing.
        Return Item.ToString
      End Function
      Friend Sub Refresh()
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(""))
      End Sub
      Public Event PropertyChanged(obj As Object, e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged
    End Class

    Public Property DeleteCriteriaCommand As RelayCommand
    Private Sub DeleteCriteria()
      RaiseEvent Deleted(Me, New EventArgs)
    End Sub
    ''' <summary>
    ''' The event is private, but the nested Collection class can still subscribe to it.
    ''' </summary>
    Private Event Deleted(sender As Object, e As EventArgs)

    Class Collection
      Inherits ObservableCollection(Of SearchCriteria)

      Private Sub Collection_CollectionChanged(sender As Object, e As System.Collections.Specialized.NotifyCollectionChangedEventArgs) Handles MyBase.CollectionChanged
        If e.NewItems IsNot Nothing Then
          For Each xItem As SearchCriteria In e.NewItems
            AddHandler xItem.Deleted, AddressOf DeleteItem
          Next
        End If
        ' After any change the first row gets an empty LinkJoin and every other row gets "and". If
        ' the first of three rows is deleted, the old second row becomes first and its join is
        ' cleared. An empty list skips the loop, so Me(0) is never read.
        For Each xSearchCriteria In Me
          If xSearchCriteria Is Me(0) Then
            xSearchCriteria.LinkJoin = ""
          Else
            xSearchCriteria.LinkJoin = "and"
          End If
        Next
      End Sub
      Private Sub DeleteItem(sender As Object, e As EventArgs)
        ' Remove fires CollectionChanged, which renumbers the joins before AfterDelete reaches
        ' Search.
        Me.Remove(TryCast(sender, SearchCriteria))
        RaiseEvent AfterDelete(Me, New EventArgs)
      End Sub
      Public Event AfterDelete(sender As Object, e As EventArgs)
    End Class


  End Class

  Public Shadows ReadOnly Property SearchCriterian As SearchCriteria.Collection
    Get
      ' VB compares Nothing as an empty string, so a Search with no value skips loading.
      If _SearchCriterian.Count = 0 And Me.Search > "" Then LoadCriteria()
      If _SearchCriterian.Count = 0 Then
        ' BlankCriteria points at the placeholder row that is added whenever the list is empty.
        BlankCriteria = New SearchCriteria
        _SearchCriterian.Add(BlankCriteria)
      End If
      Return _SearchCriterian
    End Get
  End Property
  Private WithEvents _SearchCriterian As New SearchCriteria.Collection
  Private Sub _searchCriterian_AfterDelete(sender As Object, e As EventArgs) Handles _SearchCriterian.AfterDelete
    ' Deleting the last row leaves an empty list, and the blank row is added back so there is
    ' always a row to edit.
    If _SearchCriterian.Count = 0 Then
      BlankCriteria = New SearchCriteria
      _SearchCriterian.Add(BlankCriteria)
    End If
  End Sub

  Public Class Collection
    Inherits mivoNor.DBClasses.DBC_Search.Collection
  End Class
  Public Shadows BlankCriteria As SearchCriteria
End Class

Public Class SearchField
  Inherits mivoNor.DBClasses.DBC_SearchField
  Public Overrides Function ToString() As String
    ' The short name is the display text used in lists and combo boxes.
    Return Me.SearchFieldShortName
  End Function

  Public Overrides ReadOnly Property XMLGroupName As String = "SearchField"

  Public Overrides Property Description As String
    Get
      Return SearchFieldDescription
    End Get
    Set(value As String)
      SearchFieldDescription = value
      OnPropertyChanged("Description")
    End Set
  End Property
  Public Overrides ReadOnly Property Prefix As String
    Get
      Return "SF"
    End Get
  End Property
  Public Overrides Property Key As String
    Get
      ' Key reads and writes SqlFieldName directly, so changing Key changes the SQL field name.
      Return Me.SqlFieldName
    End Get
    Set(value As String)
      Me.SqlFieldName = value
    End Set
  End Property

  Public Class Collection
    Inherits mivoNor.DBClasses.DBC_SearchField.Collection
  End Class
End Class
