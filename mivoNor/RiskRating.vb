' Each risk rating holds an inspection frequency, given as a unit code and a quantity. The rating
' uses it to compute next inspection dates and a sort order, measured in days until the next
' inspection from today. RAGColour and StatusKey turn a due date into a red/amber/green status and
' then a one-letter code, using warning settings from arbDBStatic.Settings. The collection sorts
' itself in place by SortOrder and exposes a sorted view for binding.
Imports System.Windows.Data

Public Class RiskRating
  Inherits mivoNor.DBClasses.DBC_RiskRating
  Implements IUniqueKey

  Public ReadOnly Property UniqueKey As String Implements IUniqueKey.UniqueKey
    Get
      Return Description
    End Get
  End Property
  ''' <summary>
  ''' A next-inspection date set on the tree itself always wins over the computed one. Without it
  ''' and without a last survey date, the result is Nothing. Otherwise the quantity is added in the
  ''' unit's steps, so unit "M" with quantity 6 gives six months after the last survey.
  ''' </summary>
  Function NextInspection(lastSurveyDate As Date?, treeNextInspectionDate As Date?) As Date?
    If treeNextInspectionDate.HasValue Then Return treeNextInspectionDate
    If lastSurveyDate Is Nothing Then Return Nothing
    Select Case InspectionFrequencyTimeUnit
      Case "M"
        Return lastSurveyDate.Value.AddMonths(InspectionFrequencyTimeQuantity)
      Case "D"
        Return lastSurveyDate.Value.AddDays(InspectionFrequencyTimeQuantity)
      Case "Y"
        Return lastSurveyDate.Value.AddYears(InspectionFrequencyTimeQuantity)
      ' Any unit code other than M, D or Y is treated as months.
      Case Else
        Return lastSurveyDate.Value.AddMonths(InspectionFrequencyTimeQuantity)
    End Select
  End Function

  Public Overrides Property SortOrder As Integer?
    Get
      ' Keys "-" and "1" sort last at 99999. A zero frequency sorts at 9999, just before them. Any
      ' other rating gives its days from today to the next inspection, so unit "D" with quantity
      ' 30 gives 30, and "Y" with 1 gives 365 or 366.
      If Key = "-" Then
        Return 99999
      ElseIf Key = "1" Then
        Return 99999
      ElseIf InspectionFrequencyTimeQuantity = 0 Then
        Return 9999
      Else
        Dim nextdue = NextInspection(Today, Nothing)
        Return (nextdue.Value - Today).Days
      End If
    End Get
    Set(value As Integer?)
    End Set
  End Property

  ''' <summary>
  ''' Nothing gives Blank. In days-before mode, a due date of today or earlier is red, one within
  ''' AmberWarningDaysAbs days ahead is amber, and a later one is green. Otherwise, a date of today
  ''' or later is green, one on or after today plus AmberWarningDays is amber, and an earlier one is
  ''' red; with AmberWarningDays set to -14, a date 10 days past is amber and one 20 days past is
  ''' red.
  ''' </summary>
  Shared Function RAGColour(dueDate As Date?) As Statuses
    If dueDate Is Nothing Then Return Statuses.Blank
    If arbDBStatic.Settings.AmberWarningDaysBefore Then
      If dueDate <= Today Then Return Statuses.Red
      If dueDate <= Today.AddDays(arbDBStatic.Settings.AmberWarningDaysAbs) Then Return Statuses.Amber
      Return Statuses.Green
    Else
      If dueDate >= Today Then Return Statuses.Green
      If dueDate >= Today.AddDays(arbDBStatic.Settings.AmberWarningDays) Then Return Statuses.Amber
    End If
    Return Statuses.Red
  End Function

  ''' <summary>
  ''' Blank, or any value without a case here, gives an empty string.
  ''' </summary>
  Shared Function StatusKey(status As Statuses) As String
    Select Case status
      Case Statuses.Red : Return "R"
      Case Statuses.Amber : Return "A"
      Case Statuses.Yellow : Return "Y"
      Case Statuses.Green : Return "G"
      Case Else : Return ""
    End Select
  End Function

  ''' <summary>
  ''' The values rise with severity from Blank to Red.
  ''' </summary>
  Enum Statuses
    Blank = 0
    Green = 1
    Yellow = 2
    Amber = 3
    Red = 4
  End Enum

  Property FrequencyUnitInput As String
    Get
      Select Case InspectionFrequencyTimeUnit
        Case "M"
          Return "Months"
        Case "D"
          Return "Days"
        Case "Y"
          Return "Years"
        Case Else
          Return "Months"
      End Select
    End Get
    Set(value As String)
      ' An empty input defaults to months. Otherwise only the first character is stored as typed,
      ' so "Days" becomes "D", and "days" becomes "d", which the getter and NextInspection both
      ' treat as months.
      If String.IsNullOrEmpty(value) Then
        InspectionFrequencyTimeUnit = "M"
      Else
        InspectionFrequencyTimeUnit = value.Substring(0, 1)
      End If
      OnPropertyChanged("FrequencyUnitInput")
    End Set
  End Property
  ''' <summary>
  ''' These are the choices offered for input, and their first letters match the unit codes above.
  ''' </summary>
  ReadOnly Property FrequencyUnits As String()
    Get
      Return {"Days", "Months", "Years"}
    End Get
  End Property

  Class Collection
    Inherits mivoNor.DBClasses.DBC_RiskRating.Collection

    Sub Sort()
      ' A sorted copy is built first. Any item not yet at its sorted position is then removed and
      ' reinserted there, which reorders this collection in place.
      Dim temp As New ObjectModel.ObservableCollection(Of RiskRating)(From item In Me Order By item.SortOrder)
      For i = 0 To temp.Count - 1
        Dim item = temp.Item(i)
        If Not item Is Me(i) Then
          Remove(item)
          Insert(i, item)
        End If
      Next
    End Sub

    ReadOnly Property View As ComponentModel.ICollectionView
      Get
        ' GetDefaultView returns the same view each time for this collection, so every read of
        ' View adds another identical sort description.
        Dim rtn = CollectionViewSource.GetDefaultView(Me)
        rtn.SortDescriptions.Add(New ComponentModel.SortDescription("SortOrder", ComponentModel.ListSortDirection.Ascending))
        Return rtn
      End Get
    End Property


  End Class
End Class
