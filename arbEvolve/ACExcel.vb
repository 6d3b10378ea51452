''' <summary>
''' Moves data between DataTables, Excel workbooks and Word documents, driving Excel and Word
''' through late-bound COM objects and reading sheet names through OLE DB. On the import side,
''' GetSheets lists a file's sheets, GetWorkSheet picks one and ACWorksheet reads its cells into a
''' DataTable. On the export side, the public ExportTableToExcel overloads set options and reset the
''' shared DataCutOff flag, then hand over to instance overloads that build one sheet per table plus
''' an optional Criteria sheet. MailMerge saves a table as a data workbook and either opens its
''' folder or runs WordMailMerge, which fills [[name]] markers in a Word template, pastes Excel
''' report tables and executes the merge against the sheet named MailMerge.
''' </summary>
Public Class ACExcel
    ''' <summary>
    ''' Uses the only sheet when the file has a single sheet, whatever its name, and otherwise the
    ''' sheet named MailMerge. The header row is scanned for "Letter Type", and every row from 2 to
    ''' NumRows becomes one output row marked for inclusion.
    ''' </summary>
    Public Shared Function ImportMailMerge(ByVal fileName As String) As DataTable
        Dim wkst As ACWorksheet = Nothing
        ' Declared outside the Try so the Catch can report the row that failed; it is still 0 when
        ' the failure happens before the row loop starts.
        Dim iRowNum As Integer
        Try
            Dim sheetList As List(Of String) = GetSheets(fileName)
            wkst = GetWorkSheet(sheetList, fileName, "MailMerge")
            If wkst Is Nothing Then Return Nothing

            Dim nAllocColumn As Integer
            Dim nLetterTypeColumn As Integer

            ' Header matching is exact and case-sensitive, and the scan ends at the first blank
            ' header cell, so headings to the right of a gap are never seen.
            For nColumnNum As Integer = 1 To wkst.NumColumns
                Dim value As String = wkst.GetValue(1, nColumnNum)
                If value = "Allocation" Then nAllocColumn = nColumnNum
                If value = "Letter Type" Then nLetterTypeColumn = nColumnNum
                If value = "" Then Exit For
            Next
            Dim dt As New DataTable
            dt.Columns.Add("LetterType", GetType(String))
            dt.Columns.Add("Include", GetType(Boolean))

            ' Row 1 holds the headings, so data starts at row 2; blank rows up to NumRows are
            ' still added.
            For iRowNum = 2 To wkst.NumRows
                Dim row As DataRow = dt.NewRow
                row("LetterType") = wkst.GetValue(iRowNum, nLetterTypeColumn)
                ' Every letter type starts out included, leaving the choice to whoever edits the
                ' table afterwards.
                row("Include") = True
                dt.Rows.Add(row)
            Next
            Return dt
        Catch ex As Exception
            ' Any failure, including an OLE DB connection that GetSheets cannot open, is rethrown
            ' with the file name and the current row number.
            Throw New ApplicationException("Failed to import file '" & fileName & "' error occurred in row " & iRowNum, ex)
        Finally
            wkst = Nothing
        End Try
    End Function
    ''' <summary>
    ''' A null value, a blank or whitespace-only value, a lone "-" and anything IsNumeric rejects
    ''' all return ifNot. For example, " 12.5 " gives 12.5, while "-" gives ifNot.
    ''' </summary>
    Private Shared Function GetNumber(ByVal value As Object, ByVal ifNot As Double) As Double
        If value Is Nothing Then
            Return ifNot
        ElseIf value.ToString.Trim = "" Then
            Return ifNot
        ElseIf value.ToString.Trim = "-" Then
            Return ifNot
        ElseIf Not IsNumeric(value) Then
            Return ifNot
        Else
            Return CDbl(value)
        End If
    End Function
    Private Shared Function GetColumn(ByVal wkst As Object, headerRow As Integer, ByVal columnName As String) As Integer
        Return GetColumn(wkst, headerRow, New String() {columnName})
    End Function
    ''' <summary>
    ''' Checks columns 1 to 18 of headerRow and of the row below it, trying both rows for each
    ''' column before moving right. The first case-insensitive match against any of the names wins,
    ''' and 0 means none was found. For example, with headerRow 1 and the heading "Total" only in
    ''' row 2 of column C, it returns 3.
    ''' </summary>
    Private Shared Function GetColumn(ByVal wkst As Object, headerRow As Integer, ByVal columnNames As String()) As Integer
        For nColumn As Integer = 1 To 18
            Dim xl As Object = wkst.Cells(headerRow, nColumn)
            Dim value As String = xl.Value
            ' A Nothing cell value compares as an empty string here, so empty header cells are
            ' skipped.
            If value > "" Then
                For Each columnName As String In columnNames
                    If value.ToString.ToLower = columnName.ToLower Then Return nColumn
                Next
            End If
            xl = wkst.Cells(headerRow + 1, nColumn)
            value = xl.Value
            If value > "" Then
                For Each columnName As String In columnNames
                    If value.ToString.ToLower = columnName.ToLower Then Return nColumn
                Next
            End If

        Next
        Return 0
    End Function
    Private Shared Function GetColumn(ByVal dt As DataTable, ByVal columnName As String) As String
        Return GetColumn(dt, New String() {columnName})
    End Function
    ''' <summary>
    ''' Returns the table's own spelling of the column name, or "" when none matches. Table columns
    ''' form the outer loop, so the table column that comes first wins: with names {"Postcode",
    ''' "Zip"} and a table whose Zip column comes before Postcode, the result is "Zip".
    ''' </summary>
    Private Shared Function GetColumn(ByVal dt As DataTable, ByVal columnNames As String()) As String
        For Each column As DataColumn In dt.Columns
            For Each columnName As String In columnNames
                If column.ColumnName.ToLower = columnName.ToLower Then Return column.ColumnName
            Next
        Next
        Return ""
    End Function

    ''' <summary>
    ''' The whole import is done by ACWorksheet.ReadWorksheet on the sheet named DataImport; any
    ''' failure is wrapped with the file name.
    ''' </summary>
    Public Shared Function ImportHistoric(ByVal fileName As String) As DataTable
        Dim wkst As ACWorksheet = Nothing
        Dim iRowNum As Integer
        Try
            Return ACWorksheet.ReadWorksheet("DataImport", fileName)
        Catch ex As Exception
            Throw New ApplicationException("Failed to import file '" & fileName & "' error occurred in row " & iRowNum, ex)
        Finally
            wkst = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Saves dt into a new workbook under the user's Documents folder, named from the report title,
    ''' a timestamp and the row count (a 25-row table ends in "_25.xls"). It then runs the Word
    ''' merge or opens the folder, and returns the data file's final name.
    ''' </summary>
    Public Shared Function MailMerge(ByVal dt As DataTable, ByVal report As mivoNor.Report, ByVal mergeTo As MergeTos, ByVal saveAsFileName As String, survey As mivoNor.Survey, reports As mivoNor.Report.Collection, runReport As dfRunReport) As String
        If dt.Rows.Count = 0 Then Throw New mivoNor.ValidationException("There are no records to merge")

        Dim template As mivoNor.Report = report
        Dim path As String = System.Environment.GetFolderPath(Environment.SpecialFolder.Personal)
        ' GetFolderPath may return the path without a trailing separator, so one is added before
        ' the subfolder name is appended.
        If path.EndsWith("\") = False Then path = path & "\"
        path = path & "arbEvolve Mail Merges\"
        If IO.Directory.Exists(path) = False Then IO.Directory.CreateDirectory(path)

        Dim FileName As String = path & "MailMerge_" & report.ReportTitle & "_" & Now.ToString("yyMMddHHmmss") & "_" & dt.Rows.Count.ToString & ".xls"
        ' The name is reassigned because the export appends "x" when Excel is version 12 or later,
        ' so the caller and Word both receive the name that was actually saved.
        FileName = ExportMailMerge(dt, FileName)

        ' Dont, NewDocument and Print all go through Word; only DataFile skips Word and opens the
        ' folder in the shell instead.
        If mergeTo <> MergeTos.DataFile Then
            ACExcel.WordMailMerge(FileName, template, mergeTo, saveAsFileName, survey, reports, runReport)
        Else
            Process.Start(path)
        End If

        Return FileName
    End Function

    ''' <summary>
    ''' Dont still opens the template, fills its markers and attaches the data source in Word, but
    ''' executes no merge.
    ''' </summary>
    Public Enum MergeTos
        Dont
        NewDocument
        Print
        DataFile
    End Enum
    ''' <summary>
    ''' Any existing file is deleted first so SaveAs does not stop on it. The sheet is named
    ''' MailMerge to match the SQL statement in WordMailMerge, and column names are turned into
    ''' English headings, which become the merge field names. Because keepOpen is False, the
    ''' workbook is closed and Excel quits once the file is saved.
    ''' </summary>
    Private Shared Function ExportMailMerge(ByVal dt As DataTable, ByRef fileName As String) As String
        Dim xl As New ACExcel

        If IO.File.Exists(fileName) Then IO.File.Delete(fileName)

        xl.ExportTableToExcel("MailMerge", dt, fileName, Nothing, False, True, Nothing)
        Return fileName
    End Function
    ''' <summary>
    ''' Opens the template, records whether it contains TOC or MERGEFIELD fields, and replaces
    ''' survey markers through the WordReplaceData callback. It then pastes the first visible sheet
    ''' of each Excel report at its [[name]] marker, merges when merge fields exist, refreshes the
    ''' tables of contents, and in Finally closes the document unless a save-as name was given.
    ''' </summary>
    Public Shared Sub WordMailMerge(ByVal dataFile As String, ByVal template As mivoNor.Report, ByVal mergeTo As MergeTos, ByVal saveAsFileName As String, survey As mivoNor.Survey, reports As mivoNor.Report.Collection, runReport As dfRunReport)
        If dataFile = "" Then Exit Sub
        Dim wordApp As Object

        Try
            ' Falls back to CreateObject when GetObject cannot supply a Word instance.
            wordApp = GetObject("", "Word.Application")
        Catch
            wordApp = CreateObject("Word.Application")
        End Try
        wordApp.Visible = True
        Dim isWord2007OrLater As Boolean = False
        Try
            ' A Version that cannot be parsed leaves the flag False, so no extension change is
            ' made.
            If CDbl(wordApp.version) >= 12 Then isWord2007OrLater = True
        Catch
        End Try
        ' For Word 12 or later a non-empty name gets an "x" appended unless it already ends in
        ' one, so "Letters.doc" becomes "Letters.docx".
        If isWord2007OrLater And saveAsFileName > "" And saveAsFileName.ToLower.EndsWith("x") = False Then saveAsFileName &= "x"
        ' TrimEnd removes every trailing "x", so "Letters.docx" returns to "Letters.doc" when
        ' Word's default save format is Doc.
        If isWord2007OrLater And wordApp.DefaultSaveFormat = "Doc" Then saveAsFileName = saveAsFileName.TrimEnd("x")

        Dim doc As Object = Nothing
        ' This one setting decides both whether the template opens writable and whether closing it
        ' saves the changes.
        Dim saveWordTemplateAfterExport As Boolean = mivoNor.arbDBStatic.Settings.SaveWordTemplateAfterExport
        Try
            Dim template2 As String = template.TemplateFile
            Dim hasTOC, hasMailMergeFields As Boolean
            doc = wordApp.Documents.Open(template2, ReadOnly:=Not saveWordTemplateAfterExport)
            ' Each field is classified once: a code starting with TOC is not checked for
            ' MERGEFIELD.
            For Each field In doc.Fields
                If field.Code.ToString.StartsWith("TOC") Then
                    hasTOC = True
                ElseIf field.Code.ToString.Contains("MERGEFIELD") Then
                    hasMailMergeFields = True
                End If
            Next
            Dim arbExcel As New mivoNor.ArbExcel.ArbEvolveExcelOutput
            ' Both calls receive WordReplaceData as the routine that substitutes a value for each
            ' [[name]] marker in doc.
            arbExcel.WriteSurveyFields(doc, AddressOf WordReplaceData, survey)
            arbExcel.WriteSurveyToWorkbook(doc, survey, survey.Trees, AddressOf WordReplaceData)
            ' Only Excel reports are considered. The marker is the template file name without its
            ' extension, so a report whose template is "Costs.xlsx" is looked for as "[[Costs]]".
            For Each template3 As mivoNor.Report In reports
                If template3.IsExcel Then
                    Dim content = doc.Content
                    Dim finder = content.Find
                    finder.ClearFormatting()
                    finder.Text = "[[" & IO.Path.GetFileNameWithoutExtension(template3.TemplateFile) & "]]"
                    ' A successful Find.Execute on a Range moves that range onto the matched text,
                    ' so the paste below replaces the marker itself; only the first occurrence is
                    ' handled.
                    finder.Execute()
                    If finder.Found Then
                        ' runReport builds the report workbook. Only its first visible sheet is
                        ' copied, through a whole-sheet selection and the clipboard.
                        Dim report2 As Object = runReport.Invoke(template3)
                        For Each sheet In report2.Sheets
                            If sheet.Visible Then
                                sheet.Cells.Select()
                                report2.Application.Selection.Copy()
                                content.PasteExcelTable(False, False, False)
                                Exit For
                            End If
                        Next
                    End If
                    finder = Nothing
                End If
            Next


            ' Without MERGEFIELD codes the data file is never attached, and the merge settings and
            ' execution are skipped entirely.
            If hasMailMergeFields Then
                Try
                    ' The SQL statement reads the sheet named MailMerge, the same name
                    ' ExportMailMerge gives the data sheet; renaming either one breaks the merge.
                    doc.MailMerge.OpenDataSource(Name:=dataFile, _
                                   ConfirmConversions:=False, _
                                   ReadOnly:=False, _
                                   LinkToSource:=True, _
                                   AddToRecentFiles:=False, _
                                   PasswordDocument:="", _
                                   PasswordTemplate:="", _
                                   WritePasswordDocument:="", _
                                   WritePasswordTemplate:="", _
                                   Revert:=False, _
                                   Format:=0, _
                                   SQLStatement:="SELECT * FROM `MailMerge$`")
                    doc.MailMerge.MainDocumentType = 3
                Catch ex As Exception
                    Throw New ApplicationException("Unable to merge '" & dataFile & "' into '" & template2 & "'." & vbCrLf & "Check that you are able to access both of these files.", ex)
                End Try
                With doc.MailMerge
                    .SuppressBlankLines = True
                    .DataSource.FirstRecord = 1
                    .DataSource.LastRecord = -16
                    ' The merge result becomes Word's active document. The template is closed,
                    ' saved according to the setting, and doc is repointed to the result, so the
                    ' save-as, the TOC refresh and the Finally block all act on the merged
                    ' document.
                    If mergeTo = MergeTos.NewDocument Then
                        .Destination = 0
                        .Execute(Pause:=False)

                        If Not doc Is Nothing Then
                            doc.Close(saveWordTemplateAfterExport)
                        End If
                        doc = Nothing
                        doc = wordApp.ActiveDocument

                        If saveAsFileName > "" And My.Computer.Name <> "devpc.example" Then
                            Try
                                doc.SaveAs(saveAsFileName)
                            Catch ex As Exception
                                Throw New ApplicationException("Could not save document as '" & saveAsFileName & "'" & vbCrLf & "Check that a file with the same name is not already open." & vbCrLf & ex.Message, ex)
                            End Try
                        End If
                    ElseIf mergeTo = MergeTos.Print Then
                        .Destination = 1
                        .Execute(Pause:=False)

                        ' A print merge makes no result document, so doc stays the main document:
                        ' it takes the save-as name, or the Finally below closes it.
                        If saveAsFileName > "" And My.Computer.Name <> "devpc.example" Then
                            Try
                                doc.SaveAs(saveAsFileName)
                            Catch ex As Exception
                                Throw New ApplicationException("Could not save document as '" & saveAsFileName & "'" & vbCrLf & "Check that a file with the same name is not already open." & vbCrLf & ex.Message, ex)
                            End Try
                        End If
                    End If
                End With
            End If

            ' Tables of contents are refreshed last, after the pasted tables and the merge, so
            ' their entries reflect the final content.
            If hasTOC Then
                For Each field In doc.Fields
                    If field.Code.ToString.StartsWith("TOC") Then
                        field.Update()
                    End If
                Next
            End If

        Finally
            Try
                If Not doc Is Nothing Then
                    ' A document saved under a name stays open in Word for the user; otherwise it
                    ' is closed, saved only if the setting allows. Errors here are swallowed so
                    ' they cannot replace an exception raised in the Try.
                    If saveAsFileName = "" Then doc.Close(saveWordTemplateAfterExport)
                End If
                If Not wordApp Is Nothing Then wordApp.Visible = True
            Catch ex As Exception
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Runs two replacement passes for the same [[rangeName]] marker: one through the application
    ''' selection after selecting the whole document range, and one through the document's Content
    ''' range. Exceptions go to mivoNor.EH.Log and are not rethrown, so one failed marker does not
    ''' stop the callers' remaining replacements.
    ''' </summary>
    Private Shared Sub WordReplaceData(ByVal doc As Object, ByVal rangeName As String, ByVal output As String)
        Try
            doc.Range.Select()
            With doc.Application.Selection.Find
                .Text = "[[" & rangeName & "]]"
                .Replacement.Text = output
                .execute(Replace:=2, Wrap:=1)
            End With
            With doc.Content.Find
                .Execute(FindText:="[[" & rangeName & "]]", ReplaceWith:=output, Replace:=2, Wrap:=1)
            End With
        Catch ex As Exception
            mivoNor.EH.Log(ex)
        End Try
    End Sub
    ''' <summary>
    ''' A Nothing value becomes "", so callers can use string operations on the result directly.
    ''' </summary>
    Private Shared Function GetValue(ByVal range As Object) As String
        Dim o As Object = range.Value
        If o Is Nothing Then Return ""
        Return o.ToString
    End Function
    ''' <summary>
    ''' With ignoreInvalidRef, a row or column below 1, such as the 0 a failed column lookup
    ''' returns, yields "" without reading the sheet.
    ''' </summary>
    Private Shared Function GetCellValue(ByVal wkst As ACWorksheet, ByVal row As Integer, ByVal column As Integer, ByVal ignoreInvalidRef As Boolean) As String
        If ignoreInvalidRef And (row < 1 Or column < 1) Then Return ""
        Dim s As String = wkst.GetValue(row, column)
        If s Is Nothing Then Return ""
        Return s.ToString
    End Function
    ''' <summary>
    ''' Reads header row 1 up to column 255 and stops at the first empty cell. Case and spaces are
    ''' ignored, so the heading "Letter Type" matches the argument "lettertype".
    ''' </summary>
    Private Shared Function GetColumn(ByVal wkst As ACWorksheet, ByVal ParamArray headings() As String) As Integer
        For nColumnNum = 1 To 255
            Dim value As Object = wkst.GetValue(1, nColumnNum)
            If value Is Nothing Then Exit For
            For Each heading As String In headings
                If value IsNot Nothing AndAlso value.ToString.ToLower.Replace(" ", "") = heading.ToLower.Replace(" ", "") Then Return nColumnNum
            Next
        Next
        Return 0
    End Function
    ''' <summary>
    ''' Creates a new workbook from excelFile as a template and scans each sheet from A1 to its
    ''' SpecialCells(11) cell for bracketed markers. "[TableName]" is replaced by a Questionnaire
    ''' layout of that table, and "[ColumnName]" is filled downwards with the column's values,
    ''' inserting rows as it goes. Excel stays hidden with screen updating off while it works, and
    ''' the workbook is not saved here.
    ''' </summary>
    Public Shared Sub ReportToExcel(ByVal excelFile As String, ByVal dts() As DataTable)
        Dim to1 As Integer
        Dim xl As Object
        Try
            xl = GetObject("", "Excel.Application")
        Catch
            xl = CreateObject("Excel.Application")
        End Try
        xl.Visible = False
        xl.ScreenUpdating = False
        Try
            Dim wkbk As Object = xl.Workbooks.Add(excelFile)

            For Each wkst In wkbk.Sheets
                Dim endR, endC, iRow, iCol As Integer
                endR = wkst.Cells(1, 1).SpecialCells(11).Row
                For iRow = 1 To endR
                    ' The column bound is read again on every row, after any insertions made by
                    ' earlier markers.
                    endC = wkst.Cells(1, 1).SpecialCells(11).Column
                    For iCol = 1 To endC
                        If wkst.Cells(iRow, iCol).value IsNot Nothing AndAlso wkst.Cells(iRow, iCol).value.ToString.StartsWith("[") AndAlso wkst.Cells(iRow, iCol).value.ToString.EndsWith("]") Then
                            Dim done As Boolean = False
                            For Each dt As DataTable In dts
                                Dim this As String = "[" & dt.TableName & "]"
                                If this = wkst.Cells(iRow, iCol).value Then
                                    Questionnaire(wkst, dt, iRow)
                                    Exit For
                                End If
                                For Each column As DataColumn In dt.Columns
                                    Dim thisColumn As String = "[" & column.ColumnName & "]"
                                    If thisColumn = wkst.Cells(iRow, iCol).value Then
                                        Dim from As Integer = 0
                                        to1 = 0
                                        For Each row As DataRow In dt.Rows

                                            ' The first value overwrites the marker cell; each
                                            ' later value first inserts a row at its position, so
                                            ' the cells below move down. With three rows, values
                                            ' go to iRow, iRow+1 and iRow+2, and two rows are
                                            ' inserted.
                                            If from > 0 And from > to1 Then
                                                to1 = from
                                                wkst.Cells(iRow + from, iCol).Rows.Insert()
                                            End If
                                            ' Nz turns DBNull into an empty cell value.
                                            wkst.Cells(iRow + from, iCol).value = Nz(row(column.ColumnName), "")

                                            from += 1
                                        Next
                                        done = True
                                        Exit For
                                    End If
                                Next
                                ' The first table that has a matching column fills the marker;
                                ' later tables are not checked.
                                If done Then Exit For
                            Next
                        End If
                    Next
                Next
            Next

        Finally
            xl.Visible = True
            xl.ScreenUpdating = True
        End Try
    End Sub
    ''' <summary>
    ''' Only DBNull is mapped to defaultValue; any other value is returned through ToString.
    ''' </summary>
    Friend Shared Function Nz(ByVal data As Object, ByVal defaultValue As String) As String
        If IsDBNull(data) Then Return defaultValue
        Return data.ToString
    End Function
    Friend Shared Function Nz(ByVal data As Object, ByVal defaultValue As Date) As Date
        If IsDBNull(data) Then Return defaultValue
        Return data
    End Function
    ''' <summary>
    ''' Adding the span to a default Date and formatting it as HH:mm drops whole days, so 90 minutes
    ''' gives "01:30" and 1 day 2 hours 30 minutes gives "02:30". A zero span gives "".
    ''' </summary>
    Friend Function TimeSpanText(ByVal span As TimeSpan) As String
        If span.TotalMinutes = 0 Then Return ""
        Dim d As Date = Nothing
        d = d.Add(span)
        Return d.ToString("HH:mm")
    End Function
    ''' <summary>
    ''' Lays out question rows at the marker row using the InputType, Question, MailMergeName,
    ''' Response and Columns fields. A Line row only opens a new row, a Title row opens one with a
    ''' 14-point heading in column A, and questions take one of up to 1, 3 or 4 slots across the row
    ''' depending on Columns. nCol carries the last used slot; once it passes the slot limit a new
    ''' row is started.
    ''' </summary>
    Private Shared Sub Questionnaire(ByVal wkst As Object, ByVal dt As DataTable, ByVal startRow As Integer)
        Dim nRow As Integer = startRow - 1
        Dim nCol As Integer = 0
        ' Clears the marker cell, which is the row below nRow's starting value.
        wkst.Cells(nRow + 1, 1) = ""

        For Each row As Object In dt.Rows
            If row("InputType") = "Line" Then
                RowGap(wkst, nRow, nCol)
            ElseIf row("InputType") = "Title" Then
                RowGap(wkst, nRow, nCol)
                wkst.Cells(nRow, 1) = row("Question")
                wkst.Cells(nRow, 1).Font.Size = 14
                ' Setting the slot to 4 makes the next 2- or 4-column question start a new row
                ' rather than share the title's row.
                nCol = 4
            ElseIf row("Columns") = 1 Then
                RowGap(wkst, nRow, nCol)
                CreateQuestion(wkst, nRow, nCol, 10, row("Question"), row("MailMergeName"), Nz(row("Response"), ""))
            ElseIf row("Columns") = 2 Then
                nCol += 1
                If nCol > 3 Then
                    RowGap(wkst, nRow, nCol)
                End If
                CreateQuestion(wkst, nRow, nCol, 4, row("Question"), row("MailMergeName"), Nz(row("Response"), ""))
            ElseIf row("Columns") = 4 Then
                nCol += 1
                If nCol > 4 Then
                    RowGap(wkst, nRow, nCol)
                End If
                CreateQuestion(wkst, nRow, nCol, 1, row("Question"), row("MailMergeName"), Nz(row("Response"), ""))
            End If


        Next
    End Sub
    ''' <summary>
    ''' Each slot is three columns wide: the question goes in column col*3-2, and the answer is
    ''' merged from col*3-1 to col*3-2+width. For slot 2 with width 4, the question is in column 4
    ''' and the answer spans columns 5 to 8; for slot 1 with width 10, the answer spans columns 2 to
    ''' 11.
    ''' </summary>
    Private Shared Sub CreateQuestion(ByVal wkst As Object, ByVal row As Long, ByVal col As Long, ByVal width As Long, ByVal question As String, ByVal name As String, ByVal answer As String)
        wkst.Cells(row, col * 3 - 2) = question
        wkst.Cells(row, col * 3 - 2).Font.Size = 9
        wkst.Cells(row, col * 3 - 2).WrapText = True
        wkst.Cells(row, col * 3 - 2).VerticalAlignment = -4160
        wkst.Cells(row, col * 3 - 1) = answer
        With wkst.Cells(row, col * 3 - 1)
            .VerticalAlignment = -4108
        End With

        With wkst.Range(wkst.Cells(row, col * 3 - 1).Address & ":" & wkst.Cells(row, col * 3 - 2 + width).Address)
            .Merge()
            ' Only border indices 7 to 10 are given a drawn line; indices 5, 6, 11 and 12 all
            ' receive LineStyle -4142.
            With .Borders(5)
                .LineStyle = -4142
            End With
            With .Borders(6)
                .LineStyle = -4142
            End With
            With .Borders(7)
                .LineStyle = 1
                .ThemeColor = 3
                .TintAndShade = -0.499984740745262
                .Weight = 2
            End With
            With .Borders(8)
                .LineStyle = 1
                .ThemeColor = 3
                .TintAndShade = -0.499984740745262
                .Weight = 2
            End With
            With .Borders(9)
                .LineStyle = 1
                .ThemeColor = 3
                .TintAndShade = -0.499984740745262
                .Weight = 2
            End With
            With .Borders(10)
                .LineStyle = 1
                .ThemeColor = 3
                .TintAndShade = -0.499984740745262
                .Weight = 2
            End With
            With .Borders(11)
                .LineStyle = -4142
            End With
            With .Borders(12)
                .LineStyle = -4142
            End With

        End With
    End Sub
    ''' <summary>
    ''' Inserts a 7-point spacer row and then a 25-point content row. row is left on the content row
    ''' and col is reset to slot 1, both ByRef so Questionnaire continues from there.
    ''' </summary>
    Private Shared Sub RowGap(ByVal wkst As Object, ByRef row As Long, ByRef col As Integer)
        row += 1
        wkst.Rows(row).Rows.Insert()
        wkst.Rows(row).RowHeight = 7
        row += 1
        wkst.Rows(row).Rows.Insert()
        wkst.Rows(row).RowHeight = 25
        col = 1
    End Sub
    ''' <summary>
    ''' Tries the ACE 14, then ACE 12, then Jet 4 providers; if the last one fails too, its
    ''' exception reaches the caller. The connection is used only to read the table schema and is
    ''' closed at once.
    ''' </summary>
    Private Shared Function GetSheets(ByVal fileName As String) As List(Of String)
        Dim xlReader As New System.Data.OleDb.OleDbConnection("Provider=Microsoft.ACE.OLEDB.14.0;Data Source=" & fileName & ";Extended Properties=Excel 12.0;")
        Try
            xlReader.Open()
        Catch ex As Exception
            Try
                xlReader = New System.Data.OleDb.OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & fileName & ";Extended Properties=Excel 12.0;")
                xlReader.Open()
            Catch ex2 As Exception
                xlReader = New System.Data.OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & fileName & ";Extended Properties=""Excel 8.0;HDR=Yes;IMEX=1""")
                xlReader.Open()
            End Try
        End Try
        Dim dt As DataTable = xlReader.GetOleDbSchemaTable(System.Data.OleDb.OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"})
        xlReader.Close()

        Dim l As New List(Of String)

        For Each row As DataRow In dt.Rows
            ' Quotes and every "$" are removed, so "'My Sheet$'" becomes "My Sheet"; a sheet and a
            ' defined name that reduce to the same text are listed once.
            Dim sheet As String = row("TABLE_NAME").ToString.TrimEnd("'").TrimStart("'").Replace("$", "")
            If l.Contains(sheet) = False Then l.Add(sheet)
        Next

        Return l
    End Function
    Private Shared Function GetWorkSheet(ByVal sheets As List(Of String), ByVal fileName As String) As ACWorksheet
        Return GetWorkSheet(sheets, fileName, "")
    End Function
    ''' <summary>
    ''' A single-sheet file always uses that sheet, ignoring sheetName. With several sheets a name
    ''' is required and is not checked against the list; with no name the result is Nothing.
    ''' </summary>
    Private Shared Function GetWorkSheet(ByVal sheets As List(Of String), ByVal fileName As String, sheetName As String) As ACWorksheet
        If sheets.Count = 1 Then
            Dim s As New ACWorksheet
            s.Initialise(sheets(0), fileName)
            Return s
        ElseIf sheetName > "" Then
            Dim s As New ACWorksheet
            s.Initialise(sheetName, fileName)
            Return s
        Else
            Return Nothing
        End If
    End Function

#Region "Export"
    ''' <summary>
    ''' When cleanIDs is set, removes the CampaignID column and supplies GenericFormatSheet as the
    ''' formatter. No file name is passed, so the workbook is left open and unsaved in Excel.
    ''' </summary>
    Public Shared Sub ExportTableToExcel(ByVal sheetName As String, ByVal dt As DataTable, ByVal cleanIDs As Boolean, ByVal columnNamesToEnglish As Boolean, ByVal criteria() As Criteria)
        Dim xl As New ACExcel
        Dim dsFormat As FormatSheet = Nothing

        If cleanIDs Then
            If dt.Columns.Contains("CampaignID") Then
                dt.Columns.Remove("CampaignID")
            End If
            dsFormat = New FormatSheet(AddressOf GenericFormatSheet)
        End If
        DataCutOff = False
        xl.ExportTableToExcel(sheetName, dt, "", dsFormat, True, columnNamesToEnglish, criteria)
    End Sub
    ''' <summary>
    ''' Sheets take their names from each table's TableName, and headings are always converted to
    ''' English. The formatter is set once any table is processed with cleanIDs.
    ''' </summary>
    Public Shared Sub ExportTableToExcel(ByVal dts() As DataTable, ByVal cleanIDs As Boolean, ByVal criteria() As Criteria)
        Dim xl As New ACExcel
        Dim dsFormat As FormatSheet = Nothing
        For Each dt As DataTable In dts
            If cleanIDs Then
                If dt.Columns.Contains("CampaignID") Then
                    dt.Columns.Remove("CampaignID")
                End If
                dsFormat = New FormatSheet(AddressOf GenericFormatSheet)
            End If
        Next
        DataCutOff = False
        xl.ExportTableToExcel("", dts, "", dsFormat, True, True, criteria)
    End Sub
    ''' <summary>
    ''' Same as the five-argument overload, with column names always converted to English.
    ''' </summary>
    Public Shared Sub ExportTableToExcel(ByVal sheetName As String, ByVal dt As DataTable, ByVal cleanIDs As Boolean, ByVal criteria() As Criteria)
        Dim xl As New ACExcel
        Dim dsFormat As FormatSheet = Nothing

        If cleanIDs Then
            If dt.Columns.Contains("CampaignID") Then
                dt.Columns.Remove("CampaignID")
            End If
            dsFormat = New FormatSheet(AddressOf GenericFormatSheet)
        End If
        DataCutOff = False
        xl.ExportTableToExcel(sheetName, dt, "", dsFormat, True, True, criteria)
    End Sub
    ''' <summary>
    ''' Reset by each public export before it starts and set to True when a text cell is cut to 900
    ''' characters for Excel versions below 12, so after the call it tells whether any cell was cut.
    ''' </summary>
    Public Shared Property DataCutOff As Boolean


    Private Shared Sub GenericFormatSheet(ByVal wkst As Object, ByVal rows As Integer)
    End Sub
    ''' <summary>
    ''' A name and value pair written as "Name:" and value on the Criteria sheet.
    ''' </summary>
    Public Class Criteria
        Public Property FieldName As String
        Public Property FieldValue As String
        Public Sub New(ByVal fieldName As String, fieldValue As String)
            Me.FieldName = fieldName
            Me.FieldValue = fieldValue
        End Sub
    End Class
    ''' <summary>
    ''' Called once a sheet is filled, with the sheet and its last used row; the header counts as
    ''' row 1.
    ''' </summary>
    Private Delegate Sub FormatSheet(ByVal wkst As Object, ByVal rows As Integer)
    ''' <summary>
    ''' Given an Excel report, returns an object used as a workbook: WordMailMerge reads its Sheets
    ''' and Application.
    ''' </summary>
    Public Delegate Function dfRunReport(ByVal report As mivoNor.Report) As Object
    Private Sub ExportTableToExcel(ByVal sheetName As String, ByVal dt As DataTable, ByRef fileName As String, ByVal dsFormat As FormatSheet, ByVal keepOpen As Boolean, ByVal columnNamesToEnglish As Boolean, criteria() As Criteria)
        ExportTableToExcel(sheetName, New DataTable() {dt}, fileName, dsFormat, keepOpen, columnNamesToEnglish, criteria)
    End Sub
    ''' <summary>
    ''' Returns with a message, before starting Excel, unless at least one table has both columns
    ''' and rows. Otherwise it fills one sheet per table in a new workbook and adds a Criteria sheet
    ''' when criteria are given. With a file name it saves the file, and ByRef lets the caller see
    ''' any added "x". The calculation mode is saved, changed while sheets are filled, and restored
    ''' both before saving and in Finally.
    ''' </summary>
    Private Sub ExportTableToExcel(ByVal sheetName As String, ByVal dts() As DataTable, ByRef fileName As String, ByVal dsFormat As FormatSheet, ByVal keepOpen As Boolean, ByVal columnNamesToEnglish As Boolean, criteria() As Criteria)
        Dim FoundData As Boolean
        For Each dt As DataTable In dts
            If dt.Columns.Count > 0 And dt.Rows.Count > 0 Then FoundData = True
        Next
        If FoundData = False Then
            MsgBox("There are no matching records for this report", vbOKOnly + MsgBoxStyle.Information)
            Exit Sub
        End If
        Dim xl As Object
        Dim wkbk As Object = Nothing
        Dim iCaluation As Integer

        Try
            xl = GetObject("", "Excel.Application")
        Catch
            xl = CreateObject("Excel.Application")
        End Try

        Try
            xl.Application.ScreenUpdating = False

            wkbk = xl.Workbooks.Add

            iCaluation = xl.Application.Calculation

            xl.Application.Calculation = -4135

            Dim i As Integer = 0
            For Each o As DataTable In dts
                i += 1
                ' A new workbook's starting sheet count depends on Excel's settings, so a sheet is
                ' added only when the index runs past the sheets that exist.
                If i > wkbk.Sheets.Count Then
                    wkbk.Sheets.Add(After:=wkbk.Sheets(wkbk.Sheets.Count))
                End If
                Dim s As Object = wkbk.Sheets(i)
                ' Renaming fails on duplicate or invalid names, such as two tables with the same
                ' TableName; the sheet then keeps Excel's default name.
                Try
                    If sheetName = "" Then
                        s.Name = o.TableName
                    Else
                        s.Name = sheetName
                    End If

                Catch ex As Exception
                End Try
                ExportTableToExcel(xl, s, o, dsFormat, columnNamesToEnglish)
            Next
            ' Row 1 holds the run time, then one row per criterion, then a "Version:" label. With
            ' two criteria the sheet uses rows 1 to 4; an empty but non-null array still produces
            ' the sheet.
            If Not criteria Is Nothing Then
                i += 1
                If i > wkbk.Sheets.Count Then
                    wkbk.Sheets.Add(After:=wkbk.Sheets(wkbk.Sheets.Count))
                End If
                Dim s As Object = wkbk.Sheets(i)
                Dim t As Integer = 1
                s.Cells(t, 1) = "Report Run:"
                s.Cells(t, 2) = Now.ToString
                For Each criterium As Criteria In criteria
                    t += 1
                    s.Cells(t, 1) = criterium.FieldName & ":"
                    s.Cells(t, 2) = criterium.FieldValue
                Next
                t += 1
                s.Cells(t, 1) = "Version:"
                s.Name = "Criteria"
                s.Range("A:B").Columns.AutoFit()
            End If
            wkbk.Sheets(1).Select()
            If xl IsNot Nothing AndAlso xl.Application.Calculation <> iCaluation Then
                xl.Application.Calculation = iCaluation
            End If

            If fileName > "" Then
                Dim toExcel2007 As Boolean = False
                Try
                    If CDbl(xl.version) >= 12 Then toExcel2007 = True
                    ' For Excel 12 or later a ".xls" name becomes ".xlsx", matching the format
                    ' SaveAs uses by default there.
                    If fileName.ToLower.EndsWith(".xls") And toExcel2007 Then fileName &= "x"
                Catch
                End Try
                Try
                    wkbk.SaveAs(fileName)
                Catch ex As Exception
                    ' The two messages differ only in whether the target directory exists.
                    If IO.Directory.Exists(IO.Path.GetDirectoryName(fileName)) = False Then
                        Throw New ApplicationException("Could not save Excel data file to '" & fileName & "'. Check that the directory exists and that you have read/write access to it", ex)
                    Else
                        Throw New ApplicationException("Could not save Excel data file to '" & fileName & "'. Check that you have read/write access to the directory", ex)
                    End If
                End Try
            Else
                ' Without a file name nothing is saved, so the workbook is forced to stay open
                ' rather than be closed and lost.
                keepOpen = True
            End If
        Finally
            If xl IsNot Nothing AndAlso xl.Application.Calculation <> iCaluation Then
                xl.Application.Calculation = iCaluation
            End If
            If xl IsNot Nothing Then xl.Application.ScreenUpdating = True
            If Not wkbk Is Nothing AndAlso keepOpen = False Then wkbk.Close()
            If Not xl Is Nothing Then xl.Visible = True
            ' The workbook is closed and Excel quit only after a save with keepOpen False, as
            ' ExportMailMerge requests.
            If keepOpen = False And Not xl Is Nothing Then xl.Quit()
        End Try
    End Sub

    ''' <summary>
    ''' Writes the headings in row 1 and builds every data value into one array, then assigns the
    ''' array to the sheet in a single call. Column number formats are chosen from name prefixes and
    ''' data types, the sheet is autofitted, filtered and frozen below the header, and dsFormat is
    ''' called last.
    ''' </summary>
    Private Sub ExportTableToExcel(ByVal xl As Object, ByVal wkst As Object, ByVal dt As DataTable, ByVal dsFormat As FormatSheet, ByVal columnNamesToEnglish As Boolean)
        If dt.Columns.Count = 0 Then Exit Sub
        Dim startTime As Date = Now

        Dim nrow As Integer = 1
        For n As Integer = 1 To dt.Columns.Count
            If columnNamesToEnglish Then
                wkst.Cells(nrow, n) = ColumnNameEnglish(dt.Columns(n - 1).ColumnName)
            Else
                wkst.Cells(nrow, n) = dt.Columns(n - 1).ColumnName
            End If
        Next

        ' Version text such as "12.0" converts to 12; the result decides whether long text is
        ' truncated.
        Dim is2007 As Boolean = CInt(xl.Application.Version) >= 12

        Dim sb As New System.Text.StringBuilder

        ' The bounds are upper indices, so the array has one spare row and column; the target
        ' range is data-sized, and Excel fills it from the top-left of the array.
        Dim lines(dt.Rows.Count, dt.Columns.Count) As Object

        For Each dr As DataRow In dt.Rows

            nrow += 1

            For nCell = 1 To dt.Columns.Count

                ' A leading apostrophe keeps numeric-looking or date-looking text as text, so
                ' "00123" keeps its leading zeros instead of becoming 123.
                If TypeOf (dr(nCell - 1)) Is String AndAlso IsNumeric(Nz(dr(nCell - 1), "")) Then
                    lines(nrow - 2, nCell - 1) = "'" & Nz(dr(nCell - 1), "")
                ElseIf TypeOf (dr(nCell - 1)) Is String AndAlso IsDate(Nz(dr(nCell - 1), "")) Then
                    lines(nrow - 2, nCell - 1) = "'" & Nz(dr(nCell - 1), "")
                ElseIf TypeOf (dr(nCell - 1)) Is String AndAlso Nz(dr(nCell - 1), "").Contains(vbCrLf) Then
                    ' Excel breaks lines inside a cell on a line feed alone, so CRLF pairs are
                    ' reduced to LF.
                    Dim txt As String = Nz(dr(nCell - 1), "").Replace(vbCrLf, vbLf)

                    If Not is2007 Then
                        ' Applies only below version 12: text over 900 characters is cut to 900
                        ' and "..." is appended.
                        If txt.Length > 900 Then
                            txt = txt.Substring(0, 900) & "..."
                            DataCutOff = True
                        End If

                    End If

                    lines(nrow - 2, nCell - 1) = txt
                ElseIf TypeOf (dr(nCell - 1)) Is Byte() Then
                    lines(nrow - 2, nCell - 1) = ""
                ElseIf TypeOf (dr(nCell - 1)) Is String Then
                    Dim cellText As String = Nz(dr(nCell - 1), "").Replace(vbCrLf, vbLf)
                    If is2007 = False Then
                        If cellText.Length > 900 Then
                            cellText = cellText.Substring(0, 900) & "..."
                            DataCutOff = True
                        End If
                    End If
                    lines(nrow - 2, nCell - 1) = cellText
                ElseIf TypeOf (dr(nCell - 1)) Is Date Then
                    lines(nrow - 2, nCell - 1) = Nz(dr(nCell - 1), Date.MinValue)
                ElseIf TypeOf (dr(nCell - 1)) Is TimeSpan Then
                    ' Durations are written as HH:mm text through TimeSpanText, not as Excel time
                    ' values.
                    lines(nrow - 2, nCell - 1) = TimeSpanText(dr(nCell - 1))
                Else
                    lines(nrow - 2, nCell - 1) = dr(nCell - 1)
                End If
            Next
            sb.Append(vbCrLf)
        Next

        ' Name prefixes are tested before data types, so a Double column named "M_Total" gets the
        ' currency format, not "#,##0.00". The Address test comes after the numeric and date type
        ' tests, so only a column outside those types is treated as an address.
        Dim addressColumnRange As String = ""
        For nCol As Integer = 1 To dt.Columns.Count
            If dt.Columns(nCol - 1).ColumnName.StartsWith("I_") Then
                ' An address such as "$C$1" splits into "", "C", "1", giving the column letter,
                ' which becomes the whole-column range "C:C".
                Dim columnRange As String = wkst.Cells(1, nCol).Address.split("$")(1)
                columnRange &= ":" & columnRange

                wkst.columns(columnRange).NumberFormat = "#,##0"
            ElseIf dt.Columns(nCol - 1).ColumnName.StartsWith("D2_") Then
                Dim columnRange As String = wkst.Cells(1, nCol).Address.split("$")(1)
                columnRange &= ":" & columnRange

                wkst.columns(columnRange).NumberFormat = "#,##0.00"
            ElseIf dt.Columns(nCol - 1).ColumnName.StartsWith("D4_") Then
                Dim columnRange As String = wkst.Cells(1, nCol).Address.split("$")(1)
                columnRange &= ":" & columnRange

                wkst.columns(columnRange).NumberFormat = "#,##0.0000"
            ElseIf dt.Columns(nCol - 1).ColumnName.StartsWith("M_") Then
                Dim columnRange As String = wkst.Cells(1, nCol).Address.split("$")(1)
                columnRange &= ":" & columnRange

                wkst.columns(columnRange).NumberFormat = "_-£* #,##0.00_-;-£* #,##0.00_-;_-£* ""-""??_-;_-@_-"
            ElseIf dt.Columns(nCol - 1).ColumnName.StartsWith("M0_") Then
                Dim columnRange As String = wkst.Cells(1, nCol).Address.split("$")(1)
                columnRange &= ":" & columnRange

                wkst.columns(columnRange).NumberFormat = "_-£* #,##0_-;-£* #,##0_-;_-£* ""-""??_-;_-@_-"
            ElseIf dt.Columns(nCol - 1).ColumnName.StartsWith("MC_") Then
                Dim columnRange As String = wkst.Cells(1, nCol).Address.split("$")(1)
                columnRange &= ":" & columnRange

                wkst.columns(columnRange).NumberFormat = "[Blue]_-£* #,##0.00_-;[Red]-£* #,##0.00_-;_-£* ""-""??_-;_-@_-"
            ElseIf dt.Columns(nCol - 1).ColumnName.StartsWith("MC0_") Then
                Dim columnRange As String = wkst.Cells(1, nCol).Address.split("$")(1)
                columnRange &= ":" & columnRange

                wkst.columns(columnRange).NumberFormat = "[Blue]_-£* #,##0_-;[Red]-£* #,##0_-;_-£* ""-""??_-;_-@_-"
            ElseIf dt.Columns(nCol - 1).ColumnName.StartsWith("P_") Then
                Dim columnRange As String = wkst.Cells(1, nCol).Address.split("$")(1)
                columnRange &= ":" & columnRange

                wkst.columns(columnRange).NumberFormat = "#,##0.0#%"

            ElseIf dt.Columns(nCol - 1).ColumnName.StartsWith("P0_") Then
                Dim columnRange As String = wkst.Cells(1, nCol).Address.split("$")(1)
                columnRange &= ":" & columnRange

                wkst.columns(columnRange).NumberFormat = "#,##0%"

            ElseIf dt.Columns(nCol - 1).DataType Is GetType(Int32) Then
                Dim columnRange As String = wkst.Cells(1, nCol).Address.split("$")(1)
                columnRange &= ":" & columnRange

                wkst.columns(columnRange).NumberFormat = "#,##0"
            ElseIf dt.Columns(nCol - 1).DataType Is GetType(Date) Then
                Dim columnRange As String = wkst.Cells(1, nCol).Address.split("$")(1)
                columnRange &= ":" & columnRange

                wkst.columns(columnRange).NumberFormat = "dd/mm/yyyy"


            ElseIf dt.Columns(nCol - 1).DataType Is GetType(Double) Then
                Dim columnRange As String = wkst.Cells(1, nCol).Address.split("$")(1)
                columnRange &= ":" & columnRange

                wkst.columns(columnRange).NumberFormat = "#,##0.00"
            ElseIf dt.Columns(nCol - 1).DataType Is GetType(Decimal) Then
                Dim columnRange As String = wkst.Cells(1, nCol).Address.split("$")(1)
                columnRange &= ":" & columnRange

                wkst.columns(columnRange).NumberFormat = "#,##0.00"
            ElseIf dt.Columns(nCol - 1).ColumnName = "Address" Then
                addressColumnRange = wkst.Cells(1, nCol).Address.split("$")(1)
                addressColumnRange &= ":" & addressColumnRange
            ElseIf dt.Columns(nCol - 1).DataType Is GetType(String) Then
                Dim columnRange As String = wkst.Cells(1, nCol).Address.split("$")(1)
                columnRange &= ":" & columnRange

                wkst.columns(columnRange).NumberFormat = "@"
            End If
        Next

        ' nrow is 1 when there are no rows, so the array is written only when at least one data
        ' row exists.
        If nrow > 1 Then
            With wkst.Range(wkst.Cells(2, 1), wkst.Cells(nrow, dt.Columns.Count))
                .Value = lines
            End With
        End If

        Dim endRange As Object = wkst.Columns("A:" & wkst.Cells(1, dt.Columns.Count).Address.split("$")(1))
        endRange.Columns.AutoFit()
        ' Set after the autofit, so the fixed width of 30 overrides it for the Address column.
        If addressColumnRange > "" Then wkst.Range(addressColumnRange).ColumnWidth = 30
        endRange.VerticalAlignment = -4160

        ' FreezePanes freezes above the active cell, so the sheet is selected and A2 activated
        ' first to keep header row 1 visible; AutoFilter on A2 covers the surrounding data block,
        ' including the header.
        wkst.Select()
        wkst.Range("A2").Select()
        wkst.Range("A2").AutoFilter()

        xl.ActiveWindow.FreezePanes = True

        If Not dsFormat Is Nothing Then dsFormat(wkst, nrow)
        Debug.WriteLine(Now.Subtract(startTime))
    End Sub
#End Region
    ''' <summary>
    ''' Drops a trailing "ID" and then splits camel case. "CustomerID" gives "Customer",
    ''' "LetterType" gives "Letter Type", "VATNumber" gives "VAT Number", and "ID" alone gives "".
    ''' Names containing a space are already English and are returned as they are, so "Tree ID"
    ''' stays "Tree ID".
    ''' </summary>
    Public Overloads Shared Function ColumnNameEnglish(ByVal columnName As String) As String

        If columnName.Contains(" ") Then Return columnName
        If columnName.EndsWith("ID") Then
            columnName = Left(columnName, columnName.Length - 2)
        End If
        Dim sb As New Text.StringBuilder
        Dim lastC As String = ""
        Dim chars As Char() = columnName.ToCharArray
        For i As Integer = 0 To chars.Length - 1
            Dim c As Char = chars(i)

            ' The first two characters never get a space in front of them.
            If sb.Length > 1 Then
                ' Any character equal to its upper-case form and not a digit counts as a capital,
                ' punctuation included.
                If c = c.ToString.ToUpper AndAlso Not IsNumeric(c) Then
                    ' This reads as (lastC = lastC.ToLower) = False, so it is True when the
                    ' previous character was a capital.
                    If lastC = lastC.ToLower = False Then
                        ' Inside a run of capitals, a space is added only before the capital that
                        ' begins a lower-case word.
                        If i < columnName.ToCharArray.Length - 1 AndAlso chars(i + 1) = chars(i + 1).ToString.ToLower AndAlso Not IsNumeric(chars(i + 1)) Then
                            sb.Append(" ")
                        End If
                    Else
                        ' After a lower-case letter or a digit, every capital starts a new word,
                        ' so "Tree2Name" gives "Tree2 Name".
                        sb.Append(" ")
                    End If
                End If
            End If
            sb.Append(c)

            lastC = c
        Next
        Return sb.ToString.Trim
    End Function
End Class
