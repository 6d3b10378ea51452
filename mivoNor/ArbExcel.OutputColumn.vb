' Holds the sheet layout and the per-column output targets used to export values into Excel named
' ranges. OutputWorksheet keeps a block of rows and turns a block index into a sheet row.
' OutputColumn links a field key to a named range and keeps a list of RangeOutput targets. Its
' command binds the active Excel cell as a new target, and SetValue computes a value once and
' writes it to each target. SetValue also records failures and accumulated timings in shared
' members used by all columns.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports mivoNor.ArbExcel.ArbEvolveExcelOutput
Imports what3words.dotnet.wrapper

Partial Public Class ArbExcel

   Partial Public Class ArbEvolveExcelOutput


      Partial Public Class wsColumns
         Partial Public Class OutputWorksheet
            Private _LastColumn As String
            Private _FirstRow As Integer
            Private _LastRow As Integer
            ''' <summary>
            ''' These flags are stored separately from the row values, so setting FirstRow or
            ''' LastRow does not change them.
            ''' </summary>
            Private _FirstRowInitialised As Boolean
            Private _LastRowInitialised As Boolean

            Public Property LastColumn As String
               Get
                  Return _LastColumn
               End Get
               Set(value As String)
                  _LastColumn = value
               End Set
            End Property

            Public Property FirstRow As Integer
               Get
                  Return _FirstRow
               End Get
               Set(value As Integer)
                  _FirstRow = value
               End Set
            End Property

            Public Property LastRow As Integer
               Get
                  Return _LastRow
               End Get
               Set(value As Integer)
                  _LastRow = value
               End Set
            End Property

            Public Property FirstRowInitialised As Boolean
               Get
                  Return _FirstRowInitialised
               End Get
               Set(value As Boolean)
                  _FirstRowInitialised = value
               End Set
            End Property

            Public Property LastRowInitialised As Boolean
               Get
                  Return _LastRowInitialised
               End Get
               Set(value As Boolean)
                  _LastRowInitialised = value
               End Set
            End Property

            ''' <summary>
            ''' The count includes both end rows, so FirstRow 5 and LastRow 7 give 3; a LastRow
            ''' below FirstRow gives zero or a negative count.
            ''' </summary>
            Public ReadOnly Property NumberOfRows As Integer
               Get
                  Return Me.LastRow - Me.FirstRow + 1
               End Get
            End Property

            ''' <summary>
            ''' Treats row as a zero-based block index, with each block NumberOfRows tall. With
            ''' FirstRow 5, LastRow 7 and HeadingsAdjustment 1, row 0 maps to 0*3+5 = 5 and row 2
            ''' maps to 2*3+5 = 11.
            ''' </summary>
            Public Function GetOutputFirstRow(ByVal row As Integer) As Integer
               Return row * NumberOfRows + (FirstRow + HeadingsAdjustment - 1)
            End Function

         End Class


         Partial Public Class OutputColumn
            Inherits BaseItem

            Public Property FieldKey As FieldKeys
            Public Property NamedRange As String
            Public Property Description As String
            ''' <summary>
            ''' Wraps the name in square brackets, so a NamedRange of "Total" gives "[Total]".
            ''' </summary>
            Public ReadOnly Property NamedRangeReplace As String
               Get
                  Return "[" & Me.NamedRange & "]"
               End Get
            End Property
            ''' <summary>
            ''' Only one output can exist for this column (Project or Report based data) - this was implemented before
            ''' multiple output options for each column were possible
            ''' </summary>
            ''' <returns></returns>
            Public Property IsDesignedForSingleOutput As Boolean

            ''' <summary>
            ''' Designed for single output columns where there are more than one row of output also - replacing each row with multiple calls to summaries
            ''' </summary>
            ''' <value></value>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public ReadOnly Property RangeOutputs As New List(Of RangeOutput)
            ''' <summary>
            ''' Collects the text after the last underscore of each target's named range, without
            ''' duplicates and in first-seen order. For example, "Cost_A", "Cost_B" and "Total_A"
            ''' give {"A","B"}. Names without an underscore add nothing, and a name ending in "_"
            ''' adds an empty string.
            ''' </summary>
            Public ReadOnly Property RangeOutputSuffixes As List(Of String)
               Get
                  Dim RV As New List(Of String)
                  For Each i In Me.RangeOutputs
                     If i.NamedRange.Contains("_") Then
                        Dim s As String = i.NamedRange.Substring(i.NamedRange.LastIndexOf("_") + 1)
                        If Not RV.Contains(s) Then
                           RV.Add(s)
                        End If
                     End If
                  Next
                  Return RV
               End Get
            End Property

            ''' <summary>
            ''' SetValue checks this first, so a column with no targets never calls its value
            ''' delegate.
            ''' </summary>
            Public ReadOnly Property Exists As Boolean
               Get
                  Return RangeOutputs.Count > 0
               End Get
            End Property

            ''' <summary>
            ''' Late-bound, because the command reaches Application and ActiveCell through it; it
            ''' must be set before the command runs, or the command throws a ValidationException.
            ''' </summary>
            Public Workbook As Object

            ''' <summary>
            ''' Passed to each NamedRange that the command creates.
            ''' </summary>
            Public AllNamedRanges As New List(Of NamedRange)

            ''' <summary>
            ''' Binds the currently active Excel cell to this column. It fails with a
            ''' ValidationException if the workbook or its application is missing. It then asks the
            ''' user to confirm, showing the description, the sheet and address, and the cell's
            ''' current value; answering No leaves the workbook unchanged.
            ''' </summary>
            Private ReadOnly Property _AddActiveCellCommand As New RelayCommand(Sub()

                                                                                   If Me.Workbook Is Nothing Then
                                                                                      Throw New ValidationException("Could not connect to Excel - try restarting the template edit process")
                                                                                   End If

                                                                                   Dim app = Me.Workbook.Application
                                                                                   If app Is Nothing Then
                                                                                      Throw New ValidationException("Could not connect to Excel - try restarting the template edit process")
                                                                                   End If

                                                                                   Dim ac = app.ActiveCell
                                                                                   Dim parentws = ac.Parent
                                                                                   Dim ws As String = ac.Parent.Name.ToString
                                                                                   Dim rng As String = ac.Address.ToString


                                                                                   If EH.MsgBox("Output " & Me.Description & vbCrLf & "To Excel " & ws & "." & rng & vbCrLf & ac.Value, MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.No Then
                                                                                      Exit Sub
                                                                                   End If

                                                                                   ' Adds the name to the worksheet's own Names
                                                                                   ' collection and quotes the sheet name in the
                                                                                   ' formula, so a sheet called Data with address $B$4
                                                                                   ' gives ='Data'!$B$4. The name must be added before
                                                                                   ' it is looked up on the next line.
                                                                                   parentws.Names.Add(Me.NamedRange, "='" & ws & "'!" & rng)
                                                                                   Dim n = parentws.Names(Me.NamedRange)
                                                                                   Dim nm As New NamedRange(n, Me.AllNamedRanges)

                                                                                   ' The new target uses the column's own NamedRange,
                                                                                   ' and the OutputWorksheet is built from the sheet of
                                                                                   ' the newly created name.
                                                                                   Dim ro As New RangeOutput(Me.NamedRange)
                                                                                   ro.Initialise(nm, New OutputWorksheet With {.Worksheet = nm.wkst})
                                                                                   RangeOutputs.Add(ro)
                                                                                   ' The change is raised by hand because RangeOutputs
                                                                                   ' is a plain List and does not report additions
                                                                                   ' itself.
                                                                                   OnPropertyChanged("RangeOutputs")
                                                                                End Sub)

            ''' <summary>
            ''' When col is not Nothing, the new column adds itself to that collection;
            ''' IsDesignedForSingleOutput stays False.
            ''' </summary>
            Public Sub New(ByVal fieldKey As FieldKeys, ByVal namedRange As String, ByVal col As Collection, ByVal description As String)
               Me.FieldKey = fieldKey
               Me.NamedRange = namedRange
               If col IsNot Nothing Then col.Add(Me)
               Me.Description = description
            End Sub

            ''' <summary>
            ''' Leaves Description as Nothing, so Summary also returns Nothing for columns built
            ''' this way.
            ''' </summary>
            Public Sub New(ByVal fieldKey As FieldKeys, ByVal namedRange As String, ByVal col As Collection)
               Me.FieldKey = fieldKey
               Me.NamedRange = namedRange
               If col IsNot Nothing Then col.Add(Me)
            End Sub

            Public Sub New(ByVal fieldKey As FieldKeys, ByVal namedRange As String, Optional ByVal col As Collection = Nothing, Optional ByVal isSingle As Boolean = False, Optional ByVal description As String = Nothing)
               Me.FieldKey = fieldKey
               Me.NamedRange = namedRange
               If col IsNot Nothing Then col.Add(Me)
               Me.IsDesignedForSingleOutput = isSingle
               Me.Description = description
            End Sub

            Public ReadOnly Property AddActiveCellCommand As RelayCommand
               Get
                  Return _AddActiveCellCommand
               End Get
            End Property

            ''' <summary>
            ''' True as soon as any target reports it; with no targets the result is False.
            ''' </summary>
            Public ReadOnly Property IsNotSingleOutput As Boolean
               Get
                  For Each i In Me.RangeOutputs
                     If i.IsNotSingleOutput Then
                        Return True
                     End If
                  Next
                  Return False
               End Get
            End Property

            Public Overrides ReadOnly Property Summary As String
               Get
                  Return Me.Description
               End Get
            End Property

            ''' <summary>
            ''' Calls dfValue once and writes the same value to each target in order. Because the
            ''' loop is inside the Try, a failure in the delegate or in any write skips the
            ''' remaining targets. The failure is added to ExportExceptions, with ExportLog and the
            ''' range name in its message, and is logged. The Finally block still adds the elapsed
            ''' time to dicTimes when the column has no targets and exits early.
            ''' </summary>
            Public Sub SetValue(ByVal row As Integer, ByVal dfValue As GetValue)
               Dim sw As New Stopwatch
               sw.Start()
               Try
                  If Not Me.Exists Then Exit Sub
                  Dim v As Object = dfValue()
                  For Each i In Me.RangeOutputs
                     SetValue(i, row, v)
                  Next
               Catch ex As Exception
                  OutputColumn.ExportExceptions.Add(New ApplicationException("Could not export " & OutputColumn.ExportLog & " " & Me.NamedRange & " value; " & ex.Message, ex))
                  EH.Log(ex, EH.eErrorLogging.LogAccord)
               Finally
                  sw.Stop()
                  ' Totals are keyed by NamedRange, so columns that share a name add into one
                  ' entry.
                  If Not OutputColumn.dicTimes.ContainsKey(NamedRange) Then
                     OutputColumn.dicTimes.Add(NamedRange, sw.ElapsedMilliseconds)
                  Else
                     OutputColumn.dicTimes(NamedRange) += sw.ElapsedMilliseconds
                  End If
               End Try
            End Sub


            ''' <summary>
            ''' Shared by every OutputColumn and added to each failure message; set it before an
            ''' export run.
            ''' </summary>
            Public Shared Property ExportLog As String
            ''' <summary>
            ''' Shared by all columns and only ever added to here, so failures build up until other
            ''' code clears the list.
            ''' </summary>
            Public Shared Property ExportExceptions As New List(Of Exception)
            ''' <summary>
            ''' Holds the total milliseconds spent in SetValue for each named range across all
            ''' columns.
            ''' </summary>
            Public Shared dicTimes As New Dictionary(Of String, Integer)


         End Class

      End Class

   End Class

End Class
