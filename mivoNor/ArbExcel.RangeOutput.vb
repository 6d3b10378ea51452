' Writes values into Excel cells for one output column and registers cells as named-range outputs
' for that column. SetValue loops over every RangeOutput in RangeOutputs, uses GetOutputRow to
' turn a data row into a sheet row, and formats the value by its type. The three AddActiveCell
' methods turn the user's active Excel cell into a workbook name, wrap it as a NamedRange and
' RangeOutput, and append it to RangeOutputs. RangeOutput must go through Initialise before
' SetValue or GetOutputRow use it, because both read its RangeAddress and Worksheet.
Imports System.Runtime.InteropServices
Imports System.Windows
Partial Public Class ArbExcel
    Partial Class ArbEvolveExcelOutput


        Partial Class wsColumns
            Partial Class OutputColumn
                Inherits BaseItem

                Public Sub SetValue(ro As RangeOutput, row As Integer, value As Object)
                    ' A column that does not exist writes nothing and reports nothing.
                    If Not Exists Then
                        Exit Sub
                    End If
                    ' The loop variable reuses the ro parameter, so every RangeOutput of this
                    ' column gets the same value.
                    For Each ro In RangeOutputs
                        ' The Try sits inside the loop, so one failing cell is logged and the
                        ' other outputs still get written.
                        Try
                            With ro.Worksheet.Worksheet
                                Dim r = GetOutputRow(ro, row)
                                ' Nothing clears the cell to an empty string. A boxed empty
                                ' Boolean? or Date? also arrives as Nothing and takes this branch.
                                If value Is Nothing Then
                                    With .Range(ro.RangeAddress.ColumnLetter & r)
                                        .Value = ""
                                    End With
                                Else
                                    If TypeOf (value) Is ExcelHyperlink Then
                                        Dim v As ExcelHyperlink = value
                                        ' When the hyperlink text is empty the cell is left as it
                                        ' was, neither cleared nor linked.
                                        If Not String.IsNullOrEmpty(v.Text) Then
                                            .Range(ro.RangeAddress.ColumnLetter & r).Value = v.Text
                                            ' The text is written first, then a hyperlink is added
                                            ' over the same cell, with the fixed string as its
                                            ' screen tip.
                                            .Hyperlinks.Add(.Range(ro.RangeAddress.ColumnLetter & r), v.Address, "What3Words", v.Text)
                                        End If
                                    ElseIf TypeOf (value) Is IQStaticItem Then
                                        With .Range(ro.RangeAddress.ColumnLetter & r)
                                            ' The leading apostrophe makes Excel store the
                                            ' description as text rather than parse it as a
                                            ' formula or number. XLDesc is preferred; an empty or
                                            ' Nothing XLDesc falls back to Description.
                                            If CType(value, IQStaticItem).XLDesc > "" Then
                                                .Formula = "'" & CType(value, IQStaticItem).XLDesc
                                            Else
                                                .Formula = "'" & CType(value, IQStaticItem).Description
                                            End If
                                        End With
                                    ElseIf TypeOf (value) Is Date Or TypeOf (value) Is Date? Then
                                        With .Range(ro.RangeAddress.ColumnLetter & r)
                                            .Value = value
                                        End With
                                    ElseIf TypeOf (value) Is Boolean Or TypeOf (value) Is Boolean? Then
                                        ' Booleans are shown as Yes or No rather than Excel's
                                        ' TRUE/FALSE.
                                        If value = True Then
                                            With .Range(ro.RangeAddress.ColumnLetter & r)
                                                .Value = "Yes"
                                            End With
                                        Else
                                            With .Range(ro.RangeAddress.ColumnLetter & r)
                                                .Value = "No"
                                            End With
                                        End If
                                    Else
                                        ' Any other type is written as its ToString text.
                                        With .Range(ro.RangeAddress.ColumnLetter & r)
                                            .Value = value.ToString
                                        End With
                                    End If
                                End If
                            End With
                        Catch ex As Exception
                            ' The message uses the data row, not the sheet row computed by
                            ' GetOutputRow.
                            EH.Log(New ApplicationException("Could not write value to cell " & ro.RangeAddress.ColumnLetter & row, ex))
                        End Try
                    Next
                End Sub
                ''' <summary>
                ''' Adds the named cell's offset below the worksheet's FirstRow to the first sheet
                ''' row for this data row. For example, if GetOutputFirstRow returns 20, the named
                ''' cell is on row 6 and FirstRow is 5, the result is 21.
                ''' </summary>
                Public Function GetOutputRow(ro As RangeOutput, row As Integer) As Integer
                    Return ro.Worksheet.GetOutputFirstRow(row) + (ro.RangeAddress.Row - ro.Worksheet.FirstRow)
                End Function
                ''' <summary>
                ''' Reads the sheet from RangeAddress.wkst, not from Worksheet, and returns an
                ''' untyped late-bound Range.
                ''' </summary>
                Public Function GetCell(ro As RangeOutput, row As Integer)
                    Dim r = GetOutputRow(ro, row)
                    Return ro.RangeAddress.wkst.Range(ro.RangeAddress.ColumnLetter & r)
                End Function

                Private Sub AddActiveCellAsNamedRange()
                    ' Both null checks throw ValidationException before any Excel call is made.
                    If Workbook Is Nothing Then Throw New ValidationException("Could not connect to Excel - try restarting the template edit process")
                    Dim app = Workbook.Application
                    If app Is Nothing Then Throw New ValidationException("Could not connect to Excel - try restarting the template edit process")
                    Dim cell = app.ActiveCell
                    Dim sheet = cell.Parent
                    Dim sheetName As String = cell.Parent.Name.ToString
                    Dim address As String = cell.Address.ToString
                    ' Asks for confirmation and shows the column description, sheet, address and
                    ' the cell's current value. Answering No leaves the workbook and RangeOutputs
                    ' unchanged.
                    If EH.MsgBox("Output " & Description & vbCrLf & "To Excel " & sheetName & "." & address & vbCrLf & cell.Value, MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.No Then
                        Exit Sub
                    End If
                    ' The sheet name is quoted in the reference so names with spaces or
                    ' punctuation still resolve.
                    sheet.Names.Add(Me.NamedRange, "='" & sheetName & "'!" & address)
                    ' The name is read back from the sheet so the NamedRange wraps the Excel name
                    ' object itself.
                    Dim nameObject = sheet.Names(Me.NamedRange)
                    Dim newRange As New NamedRange(nameObject, AllNamedRanges)
                    Dim output As New RangeOutput(Me.NamedRange)
                    ' Each new output gets its own OutputWorksheet, built around the sheet of the
                    ' new range.
                    output.Initialise(newRange, New OutputWorksheet With {.Worksheet = newRange.wkst})
                    RangeOutputs.Add(output)
                    ' Raises the change notification so anything bound to RangeOutputs refreshes.
                    OnPropertyChanged("RangeOutputs")
                End Sub

                ''' <summary>
                ''' Follows the same steps as AddActiveCellAsNamedRange: check the connection,
                ''' confirm with the user, create the name, wrap it and append it to RangeOutputs.
                ''' </summary>
                Private Sub AddActiveCellAsOutput()
                    If Workbook Is Nothing Then Throw New ValidationException("Could not connect to Excel - try restarting the template edit process")
                    Dim app = Workbook.Application
                    If app Is Nothing Then Throw New ValidationException("Could not connect to Excel - try restarting the template edit process")
                    Dim cell = app.ActiveCell
                    Dim sheet = cell.Parent
                    Dim sheetName As String = cell.Parent.Name.ToString
                    Dim address As String = cell.Address.ToString
                    If EH.MsgBox("Output " & Description & vbCrLf & "To Excel " & sheetName & "." & address & vbCrLf & cell.Value, MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.No Then
                        Exit Sub
                    End If
                    sheet.Names.Add(Me.NamedRange, "='" & sheetName & "'!" & address)
                    Dim nameObject = sheet.Names(Me.NamedRange)
                    Dim newRange As New NamedRange(nameObject, AllNamedRanges)
                    Dim output As New RangeOutput(Me.NamedRange)
                    output.Initialise(newRange, New OutputWorksheet With {.Worksheet = newRange.wkst})
                    RangeOutputs.Add(output)
                    OnPropertyChanged("RangeOutputs")
                End Sub

                ''' <summary>
                ''' Follows the same steps again, with the same confirmation, naming and change
                ''' notification.
                ''' </summary>
                Private Sub AddActiveCellAsRangeOutput()
                    If Workbook Is Nothing Then Throw New ValidationException("Could not connect to Excel - try restarting the template edit process")
                    Dim app = Workbook.Application
                    If app Is Nothing Then Throw New ValidationException("Could not connect to Excel - try restarting the template edit process")
                    Dim cell = app.ActiveCell
                    Dim sheet = cell.Parent
                    Dim sheetName As String = cell.Parent.Name.ToString
                    Dim address As String = cell.Address.ToString
                    If EH.MsgBox("Output " & Description & vbCrLf & "To Excel " & sheetName & "." & address & vbCrLf & cell.Value, MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.No Then
                        Exit Sub
                    End If
                    sheet.Names.Add(Me.NamedRange, "='" & sheetName & "'!" & address)
                    Dim nameObject = sheet.Names(Me.NamedRange)
                    Dim newRange As New NamedRange(nameObject, AllNamedRanges)
                    Dim output As New RangeOutput(Me.NamedRange)
                    output.Initialise(newRange, New OutputWorksheet With {.Worksheet = newRange.wkst})
                    RangeOutputs.Add(output)
                    OnPropertyChanged("RangeOutputs")
                End Sub


                ''' <summary>
                ''' Links one named cell to the output worksheet it belongs to. The name string is
                ''' set when it is built, and the address and worksheet are set later by Initialise.
                ''' </summary>
                Public Class RangeOutput
                    Sub New(namedRange As String)
                        Me._NamedRange = namedRange
                    End Sub

                    Public Sub Initialise(namedRange As NamedRange, wkst As OutputWorksheet)
                        Me.RangeAddress = namedRange
                        Me.Worksheet = wkst
                    End Sub
                    ReadOnly Property NamedRange As String
                    Public Property RangeAddress As NamedRange
                    Public Property IsNotSingleOutput As Boolean
                    Public Property Worksheet As OutputWorksheet
                    ''' <summary>
                    ''' True only when the worksheet spans more than three rows past FirstRow and
                    ''' the named cell lies more than three rows below FirstRow. With FirstRow 5 and
                    ''' LastRow 10, a cell on row 9 gives true and row 8 gives false. With LastRow 7
                    ''' the result is always false.
                    ''' </summary>
                    Public ReadOnly Property IsOutOfRange As Boolean
                        Get
                            If Me.Worksheet Is Nothing Then
                                Return False
                            ElseIf Me.Worksheet.LastRow - Me.Worksheet.FirstRow <= 3 Then
                                Return False
                            Else
                                Return Me.RangeAddress.Row > Me.Worksheet.FirstRow + 3
                            End If
                        End Get
                    End Property
                End Class
                Class Collection
                    Inherits List(Of OutputColumn)
                    Sub New()
                    End Sub

                    ''' <summary>
                    ''' For each key in Field.AllKeys that no column's FieldKey matches, builds an
                    ''' OutputColumn from that key, passing this collection and the key definition's
                    ''' Description.
                    ''' </summary>
                    Public Sub AddMissingFields()
                        For Each k In Field.AllKeys.Keys
                            Dim IsMissing As Boolean = False
                            For Each c In Me
                                If c.FieldKey = k Then
                                    IsMissing = True
                                    Exit For
                                End If
                            Next
                            If Not IsMissing Then
                                Dim fd As Field.FieldKeyDefinition = Field.AllKeys(k)
                                Dim n As New OutputColumn(k, k.ToString, Me, True, fd.Description)
                            End If
                        Next
                    End Sub
                    ''' <summary>
                    ''' Builds a two-column table of instructions for the template. The first row is
                    ''' fixed guidance text, followed by one row per column with its NamedRange and
                    ''' Description.
                    ''' </summary>
                    Public Function Table() As DataTable
                        Dim dt As New DataTable
                        dt.Columns.Add("Named Range", GetType(String))
                        dt.Columns.Add("Details", GetType(String))
                        dt.Rows.Add("Define each column heading in your Excel template as a named range using the relevant names below. See", "https://support.office.com/en-us/article/define-and-use-names-in-formulas-4d0f13ac-53b7-422e-afd2-abd7ff379c64")
                        For Each c In Me
                            dt.Rows.Add(c.NamedRange, c.Description)
                        Next
                        Return dt
                    End Function
                End Class

                ''' <summary>
                ''' Signature for a parameterless callback that returns a value as Object.
                ''' </summary>
                Public Delegate Function GetValue() As Object
            End Class
        End Class
    End Class

End Class
