' Models a work priority whose time scale, a quantity plus a unit letter, converts to approximate
' days. CompareTo and Collection.Sort both order entries by that day count. Running totals are
' cleared with ResetTotals and then built up one TreeWork at a time through AddTotal.
' Collection.ItemByName matches by description or short name, ignoring case, and creates a new
' entry when nothing matches.
Imports System.Collections.ObjectModel
Imports System.Linq.Enumerable
Imports System.ComponentModel
Imports System.Collections.Generic
Imports System.Linq

Public Class WorkPriority
    Inherits DBClasses.DBC_WorkPriority
    Implements IComparable, IUniqueKey

    ''' <summary>
    ''' A single shared instance for all callers, so any change made to it is visible everywhere.
    ''' </summary>
    Public Shared UnPrioritised As New WorkPriority() With {.WorkPriorityDescription = "Not Prioritised"}

    Public Overrides ReadOnly Property XMLGroupName As String = "WorksPriorities"
    Public Overrides Property Description As String
        Get
            Return WorkPriorityDescription
        End Get
        Set(value As String)
            WorkPriorityDescription = value
            OnPropertyChanged("Description")
        End Set
    End Property

    Public Overrides ReadOnly Property Prefix As String = "WPr"
    Public Overrides Property Key As String
        Get
            Return WorkPriorityKey
        End Get
        Set(value As String)
            WorkPriorityKey = value
        End Set
    End Property
    Public Property FrequencyUnitInput As String
        Get
            ' Unknown or missing unit letters read as "Months", matching the default the setter
            ' stores for empty input.
            Select Case WorkPriorityTimeUnit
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
            If String.IsNullOrEmpty(value) Then
                WorkPriorityTimeUnit = "M"
            Else
                ' Keeps only the first letter, case-sensitively: "Days" stores "D", but "days"
                ' stores "d", which the getter then shows as "Months".
                WorkPriorityTimeUnit = value.Substring(0, 1)
            End If
            OnPropertyChanged("FrequencyUnitInput")
        End Set
    End Property

    Public ReadOnly Property FrequencyUnits As String()
        Get
            Return {"Days", "Months", "Years"}
        End Get
    End Property

    Property Total As Integer
    Property TotalOS As Integer
    Property TotalTime As TimeSpan
    Property TotalTimeOS As TimeSpan
    ReadOnly Property UniqueKey As String Implements IUniqueKey.UniqueKey
        Get
            Return Description
        End Get
    End Property

    Public Sub ResetTotals()
        Total = 0
        TotalOS = 0
        ' Nothing for a TimeSpan is its default value, zero.
        TotalTime = Nothing
        TotalTimeOS = Nothing
    End Sub

    Public Sub AddTotal(tw As TreeWork)
        With Me
            .Total += 1
            .TotalTime = .TotalTime + tw.EstimatedTimeHours
            ' Work without a completion date counts as outstanding and is also added to the OS
            ' totals.
            If Not tw.WorkCompletedDate.HasValue Then
                .TotalOS += 1
                .TotalTimeOS = .TotalTimeOS + tw.EstimatedTimeHours
            End If
        End With
    End Sub

    Public Class Collection
        Inherits DBClasses.DBC_WorkPriority.Collection


        Public Function ItemByName(name As String) As WorkPriority

            If name = "" Then Return Nothing

            For Each wp In Me
                If wp.WorkPriorityDescription.ToLower = name.ToLower OrElse wp.WorkPriorityShortName.ToLower = name.ToLower Then Return wp
            Next

            ' On a miss the name becomes a new entry added to this collection, so the function
            ' returns Nothing only for an empty name.
            Dim res As New WorkPriority With {.WorkPriorityShortName = name, .WorkPriorityDescription = name}
            Add(res)
            Return res

        End Function
        Public Sub Sort()
            ' Order By is stable, so entries with equal day counts keep their current relative
            ' order. Each misplaced item is then moved with Remove and Insert, so this same
            ' collection instance ends up sorted.
            Dim sorted As ObservableCollection(Of WorkPriority) = New ObservableCollection(Of WorkPriority)(From WorkPriority In Me Order By WorkPriority.TimeScaleDays)
            For i = 0 To sorted.Count - 1
                Dim c = sorted.Item(i)
                ' Example: day counts 60, 7, 99999 sort to 7, 60, 99999. At i = 0 the 7-day item
                ' is moved to the front, and the later positions already match.
                If Me.Item(i) IsNot c Then
                    Me.Remove(c)
                    Me.Insert(i, c)
                End If
            Next
        End Sub

    End Class

    Public Function CompareTo(obj As Object) As Integer Implements IComparable.CompareTo
        Return TimeScaleDays.CompareTo(DirectCast(obj, WorkPriority).TimeScaleDays)
    End Function

    Public ReadOnly Property TotalTimeText As String
        Get
            Return TimeToStringConverter.ToText(TotalTime)
        End Get
    End Property

    Public ReadOnly Property TimeScaleDays As Integer
        Get
            ' Returning 99999 places these entries after any time scale shorter than 99999 days
            ' when sorting.
            If StrComp(Description, "Unspecified", CompareMethod.Text) = 0 Then Return 99999
            If Key = "-" Then Return 99999
            If Key = "1" Then Return 99999
            Select Case WorkPriorityTimeUnit
                Case "D"
                    Return WorkPriorityTimeQuantity
                Case "M"
                    Return WorkPriorityTimeQuantity * 30
                Case "Y"
                    Return WorkPriorityTimeQuantity * 365
                Case Else
                    ' Example: a quantity of 3 gives 3 for "D", 90 for "M", 1095 for "Y" and 93
                    ' for any other letter.
                    Return WorkPriorityTimeQuantity * 31
            End Select
        End Get
    End Property

End Class
