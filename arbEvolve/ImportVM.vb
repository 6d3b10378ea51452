' Imports tree survey data from Excel workbooks and CSV files into the current survey.
' ImportSurvey picks a format from the open-file dialog and reads one sheet into a DataTable
' through ImportFile. It then walks the rows, creating a tree per non-empty row or merging the row
' into an existing tree with the same number and type. The PEAR path goes through Import instead,
' which reads fixed column names straight from each row. Both paths hand the current row, row
' number and tree to an ImportSource, which finds columns by normalised or translated header
' names, applies XML value translations, writes tree properties by reflection and gathers per-row
' failures for OutputExceptions to report at the end.
Imports System.Reflection
Imports System.IO
Imports System.Data.OleDb
Imports System.Windows
Imports mivoNor

''' <summary>
''' ImportFile and IsEmpty are Shared helpers with no state. Per-file state (translations, cached
''' answers, collected failures) lives in the ImportSource that each import creates, so nothing
''' carries over between imports except OverwriteWorks.
''' </summary>
Public Class ImportVM
    Inherits BaseVM


    ''' <summary>
    ''' Tri-state answer to the overwrite-works question. It is Nothing until ImportWork first meets
    ''' a works column, then holds the Yes/No answer for every later row. Being Shared, it would
    ''' outlive one import, which is why ImportSurvey sets it back to Nothing before reading rows.
    ''' </summary>
    Private Shared OverwriteWorks As Boolean?

    ' Import data from other sources

    Sub ImportSurvey()
        ' Import spreadsheet
        Dim ofd As New Microsoft.Win32.OpenFileDialog
        ofd.Title = "Select survey data to import"
        ' FilterIndex is 1-based and follows the order of these pairs: 1 is the general Excel
        ' survey, 2 the PEAR CSV, 3 the OTIS workbook. Reordering the entries changes which import
        ' branch runs below.
        ofd.Filter = "Excel survey data (*.xls;*.xlsx;*.xlsm;*.xltm)|*.xls;*.xlsx;*.xlsm;*.xltm|PEAR Survey file (*.csv)|*.csv|OTIS Survey file (*.xlsx)|*.xlsx"
        ' ShowDialog returns a nullable Boolean, so both False and Nothing count as a cancel.
        If ofd.ShowDialog <> True Then Exit Sub

        ' Row numbers match what the user sees in the sheet. Row 1 holds the headers, so the first
        ' data row is 2. StartingRow is only used in failure messages and advances once per
        ' DataTable row.
        Const StartingRowDefault = 2
        Dim StartingRow = StartingRowDefault
        Dim fileName = ofd.FileName

        Dim otis = False
        ' The PEAR branch never reaches the OverwriteWorks reset or the merge logic below; Import
        ' handles that format on its own.
        If ofd.FilterIndex = 2 Then
            ' PEAR survey
            Import(fileName)
        Else
            Dim dt As DataTable
            If ofd.FilterIndex = 3 Then
                ' OTIS survey
                otis = True
                ' OTIS headers sit on sheet row 3, so ImportFile reads from A3 and that row
                ' becomes the header; the first data row is therefore 4.
                StartingRow = 4
                ' Read headers from row 3
                dt = ImportFile(fileName, "Survey Data", 3)
            Else
                ' arb survey
                dt = ImportFile(fileName)
            End If
            ' Nothing when the user cancels the sheet choice.
            If dt Is Nothing Then Exit Sub
            ' Check for OTIS survey
            If dt.Columns.Count > 10 Then
                If dt.Columns(0).ColumnName = "Recommendations" Then
                    ' Recommendations is the first column
                    ' Possibly is an OTIS survey
                    If EH.MsgBox("Is this an OTIS file where the data starts on row 3?", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
                        otis = True
                        StartingRow = 4
                        ' Read headers from row 3
                        dt = ImportFile(fileName, "Survey Data", 3)
                    End If
                End If
            End If

            OverwriteWorks = Nothing

            ' Loads the XML field and value translations once for the whole file; the same
            ' instance is reused for every row by resetting its tree, row and rowNo.
            Dim si As New ImportSource(fileName)
            Dim importedCount = 0
            ' Existing trees already merged in this run. Each existing tree can be the merge
            ' target of one row only, so a second row with the same number and type becomes a new
            ' tree.
            Dim done As New List(Of Tree)
            ' Nothing until the first number clash is answered. True merges every later clash
            ' without asking; False makes the outer check skip clash detection for all remaining
            ' rows.
            Dim overwrite As Boolean?

            With MainControllerVM.ViewModel.CurrentSurvey

                ' if we have a valid date (parse it) assign to CurrentTreeSurvey.SurveyDate
                ' if date different from survey, then create new survey

                .SuspendSaving = True
                ' Saving and auto-numbering stay suspended for the whole row loop and are switched
                ' back on only after it ends.
                Survey.SuspendAutoNumbering = True
                ' Looks only for the first non-empty row, so the survey data is reloaded once, and
                ' only when there is at least one tree to import, before any tree is created.
                For Each row As DataRow In dt.Rows
                    If Not IsEmpty(row) Then
                        ' Reload if we have a tree to import
                        .LoadSurveyDataNow()
                        Exit For
                    End If
                Next

                For Each row As DataRow In dt.Rows
                    If Not IsEmpty(row) Then
                        si.tree = .GetNewTree(False)
                        ' turn off autocalculation of conditions
                        si.tree.IsLoading = True
                        si.row = row
                        ' Set per row so every failure logged while importing this row carries the
                        ' sheet row number.
                        si.rowNo = StartingRow

                        ' Check for existing trees / merge data or create new tree
                        If Not overwrite.HasValue OrElse overwrite.Value Then
                            ' The tree number is read into the new tree only so it can be compared
                            ' with existing trees; after a merge it is read again into the tree
                            ' actually kept.
                            si.ImportColumn({"Tree No", "Ref", "Reference", "No.", "No#", "Tree ID"}, "TreeNoExport")
                            For Each tr In .Trees
                                ' A clash needs the same TreeNo and the same TreeTypeID, so tree 5
                                ' and group 5 are different trees.
                                If tr.TreeNo = si.tree.TreeNo AndAlso tr.TreeTypeID = si.tree.TreeTypeID AndAlso Not done.Contains(tr) Then
                                    ' With overwrite still Nothing, the OrElse falls through to
                                    ' the question; once overwrite is True the question is skipped
                                    ' for every later clash.
                                    If overwrite OrElse EH.MsgBox("Do you want to overwrite/merge existing tree data with the same tree numbers?", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
                                        ' Drop the new tree and use the existing tree
                                        If .Trees.Contains(si.tree) Then .Trees.Remove(si.tree)
                                        ' The discarded new tree has its pending save trigger
                                        ' cancelled and its Survey link cleared before si.tree is
                                        ' repointed, so every column read below goes into the
                                        ' existing tree.
                                        si.tree.CancelSaveTreeTrigger()
                                        si.tree.Survey = Nothing
                                        ' Swap the new tree with the existing tree
                                        si.tree = tr
                                        done.Add(tr)
                                        ' Set overwrite flag
                                        overwrite = True
                                        Exit For
                                    Else
                                        ' A No answer sets overwrite to False, and the outer If
                                        ' then stops looking for clashes, so all later rows become
                                        ' new trees even when their numbers match.
                                        overwrite = False
                                    End If
                                End If
                            Next
                        End If

                        .TreesAdd(si.tree)
                        ' Site name and address come only from the first DataTable row, and only
                        ' fill fields that are still blank.
                        If row Is dt.Rows(0) Then
                            ' First row - import site details
                            If .Site.SiteName = "" Then .Site.SiteName = si.ImportColumnToString({"Site"})
                            If .Site.Address1 = "" Then .Site.Address1 = si.ImportColumnToString({"Address1"})
                        End If
                        ' The Inspected date picks the survey the reading belongs to. The first
                        ' dated row fills a missing survey date. A date more than 7 days away
                        ' moves the tree to a site survey less than 7 days from it, or to a new
                        ' survey. Example: survey on day 1, inspected on day 10 is 9 days, so the
                        ' site's surveys are searched; inspected on day 8 is exactly 7, not over
                        ' 7, so the tree stays here.
                        Dim inspectedDate = si.ImportColumnToDate({"Inspected"})
                        Dim movedToSurvey = False
                        If inspectedDate IsNot Nothing Then
                            If .SurveyDate Is Nothing Then .SurveyDate = inspectedDate
                            If Math.Abs((inspectedDate.Value - .SurveyDate.Value).Days) > 7 Then
                                ' New survey
                                For Each ts In .Site.Surveys
                                    If Math.Abs((inspectedDate.Value - ts.SurveyDate.Value).Days) < 7 Then
                                        ' Set survey to new appropriate survey
                                        si.tree.CurrentTreeSurvey = New TreeSurvey(si.tree) With {.Survey = ts}
                                        movedToSurvey = True
                                        Exit For
                                    End If
                                Next
                                ' A new dated survey is created only when no survey of the site
                                ' was close enough and the tree still has no current tree survey.
                                If si.tree.CurrentTreeSurvey Is Nothing Then
                                    ' Import recorded date
                                    Dim surv As New Survey(True) With {.SurveyDate = inspectedDate.Value}
                                    surv.Site.Surveys.Add(surv)
                                    si.tree.CurrentTreeSurvey = New TreeSurvey(si.tree) With {.Survey = surv}
                                End If
                            End If
                        End If

                        ' Attach tree to Survey if this is a new tree
                        If si.tree.CurrentTreeSurvey Is Nothing Then si.tree.CurrentTreeSurvey = New TreeSurvey(si.tree) With {.Survey = MainControllerVM.ViewModel.CurrentSurvey}
                        ' Covers a merged tree whose current reading belongs to a survey with
                        ' another date. A fresh TreeSurvey on the current survey keeps the
                        ' imported values out of that older reading. Trees moved to another survey
                        ' above are left as they are.
                        If Not movedToSurvey AndAlso si.tree.CurrentTreeSurvey.SurveyDate <> .SurveyDate Then si.tree.CurrentTreeSurvey = New TreeSurvey(si.tree) With {.Survey = MainControllerVM.ViewModel.CurrentSurvey}
                        ' Keeps the current reading listed once in the tree's TreeSurveys
                        ' whichever branch above produced it.
                        If Not si.tree.TreeSurveys.Contains(si.tree.CurrentTreeSurvey) Then si.tree.TreeSurveys.Add(si.tree.CurrentTreeSurvey)

                        ' Tree details
                        If Not si.ImportColumn({"Tree No", "Ref", "Reference", "No.", "No#", "Tree ID"}, "TreeNoExport") Then si.tree.NextTreeNoCommand.Execute(Nothing)
                        si.ImportColumn({"Tag No.", "Tag_Number", "Tag No"}, "TagNo")
                        si.ImportColumn({"Tree Ref", "Global ID", "Accession Number"}, "TreeReference")
                        ' Other Reference writes the same property after Tree Ref, so when both
                        ' columns hold values the Other Reference value is kept.
                        si.ImportColumn({"Other Reference"}, "TreeReference")
                        si.ImportColumn({"TPO"}, "TPO")

                        ' Tree species
                        si.ImportSpecies(si.ImportColumn(Of String)({"Botanical Name", "Latin Name", "Common Name", "Species"}), si.ImportColumn(Of String)({"Latin"}))

                        si.ImportColumn(Of Age)({"Life Stage", "Life _Stage", "Age", "Age Class"}, "CurrentTreeSurvey.Age", ArbStaticData.Ages)
                        'CurrentTreeSurvey.Age must be set prior to calculating expected remaining life expectancy
                        si.ImportColumn(Of SafeRemainingLifeExpectancy)({"Life Expectancy (est)"}, "CurrentTreeSurvey.SafeRemainingLifeExpectancy", ArbStaticData.SafeRemainingLifeExpectancies)

                        ' Tree trunks
                        si.ImportTrunk({"DBH", "Trunk Dia#", "Trunk Dia.", "Trunk Diameter", "Stem diameter (cm)", "Stem_diameter mm", "Stem Dia (mm)"}, {"Num. Stems"})

                        ' Tree detail, risk info
                        si.ImportHeight({"Height", "Height (m)"})
                        ' A single crown radius fills RadialCrownSpreadO, while the per-direction
                        ' columns fill N, E, S and W separately, so a file may supply either form.
                        si.ImportColumn({"Crown Radius", "Spread Radius (m)"}, "CurrentTreeSurvey.RadialCrownSpreadO")
                        si.ImportColumn({"Crown_spread_N m"}, "CurrentTreeSurvey.RadialCrownSpreadN")
                        si.ImportColumn({"Crown_spread_E m"}, "CurrentTreeSurvey.RadialCrownSpreadE")
                        si.ImportColumn({"Crown_spread_S m"}, "CurrentTreeSurvey.RadialCrownSpreadS")
                        si.ImportColumn({"Crown_spread_W m"}, "CurrentTreeSurvey.RadialCrownSpreadW")
                        si.ImportColumn({"Radial Crown Spread"}, "CurrentTreeSurvey.RadialCrownSpreadImport")
                        si.ImportColumn({"Crown Clearance"}, "CurrentTreeSurvey.CrownClearanceImport")
                        si.ImportColumn({"Height to 1st Branch"}, "CurrentTreeSurvey.CrownBreakImport")

                        ' When several aliases exist in the sheet, the alias listed first here
                        ' wins, because ImportColumn loops over the names outside the loop over
                        ' sheet columns. For example, a sheet with both Condition and Physiology
                        ' columns uses Physiology.
                        si.ImportColumn(Of Physiology)({"Physiology", "Condition", "Vigour", "Overall"}, "CurrentTreeSurvey.Physiology", ArbStaticData.Physiologies)
                        si.ImportColumn(Of Potential)({"Potential", "Est Years"}, "CurrentTreeSurvey.Potential", ArbStaticData.Potentials)
                        ' In OTIS files the Structure column carries a tree type rather than a
                        ' structural rating. Only "group", in any case, changes anything here,
                        ' setting the type with key "G"; other values leave the type alone.
                        If Not otis Then
                            si.ImportColumn(Of Structural)({"Structure"}, "CurrentTreeSurvey.Structural", ArbStaticData.Structurals)
                        Else
                            ' Tree type from structure
                            Dim structureValue = si.ImportColumnToString({"Structure"})
                            Select Case structureValue?.ToLower
                                Case "group"
                                    si.tree.TreeType = ArbStaticData.TreeTypes.ItemByKey("G")
                            End Select
                        End If
                        si.ImportColumn({"Categoryrating", "Category"}, "CurrentTreeSurvey.CategoryImport")
                        ' Each risk column is matched by description against its static list. An
                        ' unmatched value may be added to that list, as ImportColumn(Of T)
                        ' explains.
                        si.ImportColumn(Of FailurePotential)({"Likelihood of Tree/Part failure", "Likelihood of failure"}, "CurrentTreeSurvey.RiskFailure", ArbStaticData.FailurePotentials)
                        si.ImportColumn(Of RiskSize)({"Likelihood of Impact/Harm", "Likelihood of impacting target"}, "CurrentTreeSurvey.RiskSize", ArbStaticData.RiskSizes)
                        si.ImportColumn(Of RiskTarget)({"Consequences", "Consequences of failure"}, "CurrentTreeSurvey.RiskTarget", ArbStaticData.RiskTargets)
                        si.ImportColumn({"Inspection Due", "Re-inspection date"}, "CurrentTreeSurvey.ReInspectionDate")

                        ' Lat/Lon runs after Easting/Northing and clears the locations again, so
                        ' when a row has both kinds of position the converted Lat/Lon wins.
                        si.ImportLocation({"Easting", "GPS_Easting"}, {"Northing", "GPS_Northing"})
                        si.ImportLocationLatLon({"Lon", "Long"}, {"Lat"})
                        ' Each General comment call clears the tree's comments before adding its
                        ' own. Of the General columns below, the last non-empty one in this call
                        ' order is the only general comment left on the tree.
                        si.ImportComment({"Comments", "Description"}, Comment.CommentAreas.General)
                        si.ImportComment({"Branches"}, Comment.CommentAreas.General)
                        si.ImportComment({"Leaf/Buds"}, Comment.CommentAreas.General)
                        si.ImportComment({"Roots"}, Comment.CommentAreas.General)
                        si.ImportComment({"Stem"}, Comment.CommentAreas.General)
                        si.ImportComment({"Pruning history"}, Comment.CommentAreas.General)
                        si.ImportComment({"P+D", "P&D"}, Comment.CommentAreas.General)
                        si.ImportComment({"Survey Notes"}, Comment.CommentAreas.Inspection)
                        si.ImportComment({"Risk Comments"}, Comment.CommentAreas.Risk)

                        si.ImportColumn({"Target"}, "Target")
                        si.ImportColumn(Of GroundCover)({"Ground Cover", "Soil Conditions"}, "CurrentTreeSurvey.GroundCover", ArbStaticData.GroundCovers)

                        ' Only the first matching alias is read: a sheet with both "Recommended
                        ' works" and "Work Category 1" imports only the recommended works.
                        ' Trailing * lets headers such as "Proposed works (2)" match.
                        si.ImportWork({"Proposed works*", "Recommended works*", "Recommendations", "Work Category 1", "Work Category 2", "Work Category 3", "Work Category 4"})
                        si.ImportWorkPurpose({"Works Purpose"})
                        si.ImportWorkPriorioty({"Tree Works Timescale"})
                        ' Every work on the tree is tied to the current survey, including works
                        ' the tree already had when nothing was overwritten.
                        For Each tw In si.tree.TreeWorks
                            tw.Survey = MainControllerVM.ViewModel.CurrentSurvey
                        Next
                        ' The FirstTreeWorks path is resolved by reflection against the tree, so
                        ' it is attempted only when at least one work exists to receive the
                        ' priority.
                        If si.tree.TreeWorks.Count > 0 Then
                            ' Work priority
                            si.ImportColumn(Of WorkPriority)({"Timescale For works*"}, "FirstTreeWorks.WorkPriority", ArbStaticData.WorkPriorities)
                        End If

                        ' OTIS
                        si.ImportColumn({"Date Surveyed"}, "CurrentTreeSurvey.CreatedDate")
                        ' One OTIS "Date Surveyed" cell fills both the created and modified dates
                        ' of the reading.
                        si.ImportColumn({"Date Surveyed"}, "CurrentTreeSurvey.ModifiedDate")
                        ' Runs after "Inspection Due", so an OTIS "Next inspection" value replaces
                        ' any earlier re-inspection date.
                        si.ImportColumn({"Next inspection"}, "CurrentTreeSurvey.ReInspectionDate")
                        si.ImportColumn(Of RiskRating)({"Time scale"}, "RiskRating", ArbStaticData.RiskRatings)
                        si.ImportComment({"Notes For Next inspection"}, Comment.CommentAreas.Inspection)

                        ' Only trees that end up non-empty are kept and counted; an empty tree is
                        ' not added a second time.
                        If Not si.tree.IsEmpty Then
                            If Not .Trees.Contains(si.tree) Then .TreesAdd(si.tree)
                            .DataImportedSavePending = True
                            importedCount += 1
                        ElseIf EH.IsAccordPC Then
                            Debugger.Break()
                        End If
                        si.tree.IsLoading = False
                    End If
                    ' Advances for empty rows too, keeping row numbers in failure messages aligned
                    ' with the sheet.
                    StartingRow += 1
                Next
                .SuspendSaving = False
                Survey.SuspendAutoNumbering = False

                MainControllerVM.ViewModel.SetupSaveCommand.Execute(Nothing)
                ' Drops a leading tree numbered 0 once the survey holds other trees.
                If .Trees.Count > 1 Then If .Trees(0).TreeNo = 0 Then .Trees.RemoveAt(0)

                ' Reports the imported count, or writes the collected failures to a text file.
                si.OutputExceptions(importedCount)

            End With

        End If
    End Sub

    ''' <summary>
    ''' Opens the file through OLE DB and fills a DataTable from one sheet. With no sheetName, a
    ''' lone sheet is used directly and several are offered in a picker; cancelling returns Nothing,
    ''' which callers must check. A startingRow above 1 reads a range beginning there, so that row
    ''' becomes the header. A passed dtImport is filled instead of a new table.
    ''' </summary>
    Private Shared Function ImportFile(fileName As String, Optional sheetName As String = "", Optional startingRow As Integer = 1, Optional dtImport As DataTable = Nothing) As DataTable

        ' HDR=Yes makes the first row read the column names; IMEX=1 puts the driver in import
        ' mode, where columns of mixed types come back as text. The Jet string serves only legacy
        ' .xls files, while ACE also opens .xlsx and .xlsm.
        Dim strCon = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + fileName + ";Extended Properties=""Excel 8.0;HDR=Yes;IMEX=1"""
        Dim strCon2 = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" + fileName + ";Extended Properties=""Excel 12.0;HDR=Yes;IMEX=1;"""
        ' For CSV the text driver opens the folder as the database, and each file in it is a table
        ' named after the file.
        If Path.GetExtension(fileName).ToLower = ".csv" Then
            ' MAXSCANROWS=0 forces ACE to look at every row to determine column data types
            strCon2 = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & Path.GetDirectoryName(fileName) & ";Extended Properties=""Text;HDR=Yes;IMEX=1;MAXSCANROWS=0;FMT=Delimited;"""
        End If

        ' Tries ACE, then Jet, then ACE again. The last attempt's exception is the one that
        ' reaches the outer handlers, so a failed import reports the ACE error.
        Dim cn As New OleDb.OleDbConnection(strCon2)
        Try
            Try
                cn.Open()
            Catch ex As Exception
                ' Fall back to the Jet provider
                Try
                    cn = New OleDb.OleDbConnection(strCon)
                    cn.Open()
                Catch ex2 As Exception
                    ' Retry the ACE provider
                    cn = New OleDb.OleDbConnection(strCon2)
                    cn.Open()
                End Try
            End Try
        Catch ioEx As InvalidOperationException
            ' An InvalidOperationException naming the ACE provider means the engine is not
            ' installed, and becomes a ValidationException with install directions. Any other
            ' InvalidOperationException gets the 32/64-bit Office message.
            If ioEx.Message.Contains("Microsoft.ACE.OLEDB") Then Throw New ValidationException("arbEvolve cannot open Excel spreadsheets because you are missing the Microsoft Access Database Engine from your Windows system" & vbCrLf & "Download and install this from Microsoft by searching for ""Download Microsoft Access Database Engine 2010 Redistributable"" or look in the arbEvolve help for the latest Microsoft download link")
            Throw New ApplicationException("Could Not open the Excel spreadsheet To import the data. If you are running 64-bit Microsoft Office Then arbEvolve will Not be able To import the data. You will need To import the data On a PC running 32-bit Microsoft Office", ioEx)
        Catch openEx As Exception
            ' Every other open failure is rethrown as an ApplicationException with the Jet engine
            ' name in its text replaced; the original stays as the inner exception.
            Throw New ApplicationException(openEx.Message.Replace("The Microsoft Jet database engine", "Rallatec"), openEx)
        End Try

        ' Lists the workbook's tables; worksheets come back named like Sheet1$, and names with
        ' spaces come back in single quotes.
        Dim dtSchema = cn.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"})
        Dim sheets As New List(Of String)
        For Each row As DataRow In dtSchema.Rows
            Dim s = row("TABLE_NAME").ToString
            ' Strips the quotes Excel adds around names with spaces, so 'My Sheet$' becomes My
            ' Sheet$ before the $ test.
            s = s.TrimEnd("'"c)
            s = s.TrimStart("'"c)
            ' A worksheet ends in $. A CSV table shows "#" where the file name has ".", so
            ' "trees#csv" is kept because the path contains "\trees.csv".
            If s.EndsWith("$") Or fileName.Contains("\" & s.Replace("#", ".")) Then
                s = s.Replace("$", "")
                ' Filters out internal objects: a name that contains an already-listed sheet and
                ' either starts with "_" and holds "#", or holds "FilterDatabase". This only works
                ' when the real sheet was listed earlier in the schema.
                Dim notFwd As Boolean = False
                For Each i In sheets
                    If s.Contains(i) And s.StartsWith("_") And s.Contains("#") Then
                        notFwd = True
                    End If
                    ' Forward and other internal sheet names
                    If s.Contains(i) And s.Contains("FilterDatabase") Then notFwd = True
                Next
                If Not sheets.Contains(s) And Not notFwd Then sheets.Add(s)
            End If
        Next

        If dtImport Is Nothing Then dtImport = New System.Data.DataTable

        If sheetName = "" Then
            ' A single usable sheet is taken without asking; with several, or none, the picker
            ' below decides.
            If sheets.Count = 1 Then
                sheetName = sheets(0)
            End If
        End If
        If sheetName = "" Then
            Dim ssvm As New SelectSheetVM("Select Excel Sheet wtih Data to Import", sheets)
            ' A cancelled picker returns Nothing instead of a table.
            If ssvm.ShowDialog <> True Then Return Nothing
            sheetName = ssvm.Item
        End If

        Dim adapter As OleDb.OleDbDataAdapter
        If Path.GetExtension(fileName).ToLower = ".csv" Then
            ' The CSV table is the file name itself, since the connection points at its folder.
            adapter = New OleDbDataAdapter("select * from [" & Path.GetFileName(fileName) & "]", cn)
        Else
            If startingRow > 1 Then
                ' The range A{startingRow}:ZZ has no end row, so it runs to the last used row;
                ' columns beyond ZZ are not read.
                adapter = New OleDbDataAdapter("select * from [" & sheetName & "$A" & startingRow & ":ZZ]", cn)
            Else
                adapter = New OleDbDataAdapter("select * from [" & sheetName & "$]", cn)
            End If
        End If
        adapter.Fill(dtImport)
        adapter.Dispose()

        Return dtImport

    End Function

    ''' <summary>
    ''' A row counts as empty when every cell is DBNull or an empty string. Whitespace is not
    ''' trimmed, so a cell holding a space makes the row non-empty.
    ''' </summary>
    Private Shared Function IsEmpty(row As DataRow) As Boolean
        For Each v In row.ItemArray
            If Not IsDBNull(v) Then
                If v.ToString > "" Then Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Imports a PEAR CSV with fixed column names, reading each field straight from the row.
    ''' ImportSource is used only for species, height and failure reporting. Every column named here
    ''' must exist in the file, since dr("name") throws otherwise. Trees are filled and added
    ''' directly, with no merge check against existing tree numbers.
    ''' </summary>
    Private Sub Import(fileName As String)

        ' PEAR direct import - no manipulation required
        Dim dt = ImportFile(fileName)
        Dim importedCount As Integer

        ' Autoconversion to csv converts all columns to strings.  Need to handle this option
        Dim convertToString = False
        ' A DBNull Tree ID in any row means the driver's type guess lost values in that column,
        ' and triggers rereading the whole file as text.
        For Each dr As DataRow In dt.Rows
            If IsDBNull(dr("Tree ID")) Then
                ' convert all columns to string and read the CSV directly
                convertToString = True
                Exit For
            End If
        Next
        If convertToString Then
            ' https://www.codeproject.com/Tips/796794/Parse-a-CSV-file-into-a-DataTable-using-ReadFields
            dt = dt.Clone
            For Each dc As DataColumn In dt.Columns
                dc.DataType = GetType(String)
            Next

            ' TextFieldParser handles quoted fields and embedded commas that a plain Split would
            ' break.
            Using MyReader As New Microsoft.VisualBasic.FileIO.TextFieldParser(fileName)
                MyReader.TextFieldType = FileIO.FieldType.Delimited
                MyReader.SetDelimiters(",")
                Dim currentRow As String()
                'Loop through all fields in the file. If any lines are corrupt, report an error and continue parsing.

                Do While Not MyReader.EndOfData
                    Try
                        currentRow = MyReader.ReadFields()
                        ' While the table is still empty, the first line read is the header and is
                        ' replaced by the next line, so the header never becomes a data row.
                        If dt.Rows.Count = 0 Then currentRow = MyReader.ReadFields()

                        ' Fields map to columns by position, so the CSV column order must match
                        ' the columns the OLE DB read produced.
                        dt.Rows.Add(currentRow)

                    Catch ex As Microsoft.VisualBasic.FileIO.MalformedLineException
                        ' A malformed line is skipped after a notice, and the loop carries on.
                        MsgBox("Line " & ex.Message & "is not valid and will be skipped.")
                    End Try
                Loop
            End Using
        End If

        ' Sheet row number for failure messages, starting at 2 below the header and advancing for
        ' empty rows too.
        Dim i As Integer = 2
        Dim si As New ImportSource(fileName)

        ' Import File Assumptions:
        ' Site details            Top of the sheet
        ' SurveyDate              Apply to whole survey
        ' Inspector details       Top of the sheet
        ' TreeNo, TagNo, etc      Tree must be the spreadsheet key
        ' Species details         No translation table; primarily AS6919, common
        ' Trunk details           Item(0) is main trunk, following are companions
        ' Observations (Tree Comments)   Description, Branches, etc.
        ' Risk Assessment

        Dim dtDate = MainControllerVM.ViewModel.CurrentSurvey.SurveyDate
        ' A survey with no date takes the file's creation time.
        If dtDate Is Nothing Then
            ' Ask if survey date should be in the file date
            MainControllerVM.ViewModel.CurrentSurvey.SurveyDate = File.GetCreationTime(fileName)
        End If

        ' With no site address, the file path fills Address1 so the survey can still be told
        ' apart.
        If MainControllerVM.ViewModel.CurrentSurvey.SiteAddress = "" Then
            MainControllerVM.ViewModel.CurrentSurvey.Site.Address1 = fileName
        End If

        For Each dr As DataRow In dt.Rows
            If Not IsEmpty(dr) Then
                Dim newTree As Tree
                ' The lone empty tree of a fresh survey is reused for the first row instead of
                ' leaving a blank tree next to the imported ones.
                If MainControllerVM.ViewModel.CurrentSurvey.Trees.Count = 1 AndAlso MainControllerVM.ViewModel.CurrentSurvey.Trees(0).IsEmpty Then
                    ' Initial import where tree was empty
                    newTree = MainControllerVM.ViewModel.CurrentSurvey.Trees(0)
                Else
                    newTree = MainControllerVM.ViewModel.CurrentSurvey.GetNewTree(False)
                End If

                ' The Tree ID prefix sets the type, then both letters are removed before
                ' conversion. For example "G12" gives a group numbered 12, "H5" type H numbered 5,
                ' and "7" a tree numbered 7.
                If dr("Tree ID").ToString.Contains("G") Then newTree.TreeType = ArbStaticData.TreeTypes.ItemByKey("G")
                If dr("Tree ID").ToString.Contains("H") Then newTree.TreeType = ArbStaticData.TreeTypes.ItemByKey("H")
                newTree.TreeNo = CInt(dr("Tree ID").ToString.Replace("G", "").Replace("H", ""))
                newTree.TagNo = NzString(dr("Tag Number"))
                newTree.TPO = NzString(dr("TPO No"))
                ' One location is added from Easting/Northing for every row, without clearing any
                ' locations the reused tree already had.
                newTree.Locations.Add(New TreeLocation(newTree) With {.LocationX = NzDouble(dr("Easting")), .LocationY = NzDouble(dr("Northing"))})
                newTree.IsConservationArea = NzString(dr("In Conservation Area")) > ""

                si.rowNo = i
                si.row = dr
                si.tree = newTree

                si.ImportSpecies(NzString(dr("Tree Type")), NzString(dr("Common Name")))
                newTree.CurrentTreeSurvey.Age = ArbStaticData.Ages.ItemByName(NzString(dr("Maturity")))
                ' Bat habitat "No" maps to Low and "Yes" to High. Anything else, blank included,
                ' maps to Moderate.
                Select Case NzString(dr("Likely Bat Habitat"))
                    Case "No"
                        newTree.CurrentTreeSurvey.BatRoost = ArbStaticData.BatRoostPotentials.ItemByName("Low")
                    Case "Yes"
                        newTree.CurrentTreeSurvey.BatRoost = ArbStaticData.BatRoostPotentials.ItemByName("High")
                    Case Else
                        newTree.CurrentTreeSurvey.BatRoost = ArbStaticData.BatRoostPotentials.ItemByName("Moderate")
                End Select

                ' The comparison is case-insensitive, so "YES" or "yes" marks every trunk on the
                ' row as estimated.
                Dim estimatedMeasurement = NzString(dr("Measurements estimated")).ToLower = "Yes".ToLower
                si.ImportHeight({"Height (m)"})

                ' Select Case True takes the first true case. One stem, or more than five, gives a
                ' single trunk from the Stem 1 column, which holds the average diameter when there
                ' are many stems. Two to five stems read that many Stem columns. Zero or a
                ' negative count adds no trunk.
                Dim numStems As Integer = NzInteger(dr("Number of Stems"))
                Select Case True
                    Case numStems = 1
                        newTree.CurrentTreeSurvey.Trunks.Add(New TreeTrunk(newTree.CurrentTreeSurvey) With {.Diameter = NzInteger(dr("Stem 1 (mm) Enter average diameter for trees with more than 5 st")), .IsEstimated = estimatedMeasurement})
                    Case numStems > 5
                        newTree.CurrentTreeSurvey.Trunks.Add(New TreeTrunk(newTree.CurrentTreeSurvey) With {.Diameter = NzInteger(dr("Stem 1 (mm) Enter average diameter for trees with more than 5 st")), .IsEstimated = estimatedMeasurement})
                    Case numStems = 2
                        newTree.CurrentTreeSurvey.Trunks.Add(New TreeTrunk(newTree.CurrentTreeSurvey) With {.Diameter = NzInteger(dr("Stem 1 (mm) Enter average diameter for trees with more than 5 st")), .IsEstimated = estimatedMeasurement})
                        newTree.CurrentTreeSurvey.Trunks.Add(New TreeTrunk(newTree.CurrentTreeSurvey) With {.Diameter = NzInteger(dr("Stem 2 (mm)")), .IsEstimated = estimatedMeasurement})
                    Case numStems = 3
                        newTree.CurrentTreeSurvey.Trunks.Add(New TreeTrunk(newTree.CurrentTreeSurvey) With {.Diameter = NzInteger(dr("Stem 1 (mm) Enter average diameter for trees with more than 5 st")), .IsEstimated = estimatedMeasurement})
                        newTree.CurrentTreeSurvey.Trunks.Add(New TreeTrunk(newTree.CurrentTreeSurvey) With {.Diameter = NzInteger(dr("Stem 2 (mm)")), .IsEstimated = estimatedMeasurement})
                        newTree.CurrentTreeSurvey.Trunks.Add(New TreeTrunk(newTree.CurrentTreeSurvey) With {.Diameter = NzInteger(dr("Stem 3 (mm)")), .IsEstimated = estimatedMeasurement})
                    Case numStems = 4
                        newTree.CurrentTreeSurvey.Trunks.Add(New TreeTrunk(newTree.CurrentTreeSurvey) With {.Diameter = NzInteger(dr("Stem 1 (mm) Enter average diameter for trees with more than 5 st")), .IsEstimated = estimatedMeasurement})
                        newTree.CurrentTreeSurvey.Trunks.Add(New TreeTrunk(newTree.CurrentTreeSurvey) With {.Diameter = NzInteger(dr("Stem 2 (mm)")), .IsEstimated = estimatedMeasurement})
                        newTree.CurrentTreeSurvey.Trunks.Add(New TreeTrunk(newTree.CurrentTreeSurvey) With {.Diameter = NzInteger(dr("Stem 3 (mm)")), .IsEstimated = estimatedMeasurement})
                        newTree.CurrentTreeSurvey.Trunks.Add(New TreeTrunk(newTree.CurrentTreeSurvey) With {.Diameter = NzInteger(dr("Stem 4 (mm)")), .IsEstimated = estimatedMeasurement})
                    Case numStems = 5
                        newTree.CurrentTreeSurvey.Trunks.Add(New TreeTrunk(newTree.CurrentTreeSurvey) With {.Diameter = NzInteger(dr("Stem 1 (mm) Enter average diameter for trees with more than 5 st")), .IsEstimated = estimatedMeasurement})
                        newTree.CurrentTreeSurvey.Trunks.Add(New TreeTrunk(newTree.CurrentTreeSurvey) With {.Diameter = NzInteger(dr("Stem 2 (mm)")), .IsEstimated = estimatedMeasurement})
                        newTree.CurrentTreeSurvey.Trunks.Add(New TreeTrunk(newTree.CurrentTreeSurvey) With {.Diameter = NzInteger(dr("Stem 3 (mm)")), .IsEstimated = estimatedMeasurement})
                        newTree.CurrentTreeSurvey.Trunks.Add(New TreeTrunk(newTree.CurrentTreeSurvey) With {.Diameter = NzInteger(dr("Stem 4 (mm)")), .IsEstimated = estimatedMeasurement})
                        newTree.CurrentTreeSurvey.Trunks.Add(New TreeTrunk(newTree.CurrentTreeSurvey) With {.Diameter = NzInteger(dr("Stem 5 (mm)")), .IsEstimated = estimatedMeasurement})
                    Case Else
                        ' No trunk data
                End Select

                newTree.CurrentTreeSurvey.RadialCrownSpreadN = NzDouble(dr("Spread - N (m)"))
                newTree.CurrentTreeSurvey.RadialCrownSpreadE = NzDouble(dr("Spread - E (m)"))
                newTree.CurrentTreeSurvey.RadialCrownSpreadS = NzDouble(dr("Spread - S (m)"))
                newTree.CurrentTreeSurvey.RadialCrownSpreadW = NzDouble(dr("Spread - W (m)"))
                newTree.CurrentTreeSurvey.CrownClearanceN = NzDouble(dr("CH - N (m)"))
                newTree.CurrentTreeSurvey.CrownClearanceE = NzDouble(dr("CH - E (m)"))
                newTree.CurrentTreeSurvey.CrownClearanceS = NzDouble(dr("CH - S (m)"))
                newTree.CurrentTreeSurvey.CrownClearanceW = NzDouble(dr("CH - W (m)"))
                ' These Physiology values by key are replaced further down by the "Phys Condition"
                ' lookup by name; only PhysiologyStem and PhysiologyBasal survive from here.
                newTree.CurrentTreeSurvey.Physiology = ArbStaticData.Physiologies.ItemByKey(NzString(dr("Crown")))
                newTree.CurrentTreeSurvey.PhysiologyStem = ArbStaticData.Physiologies.ItemByKey(NzString(dr("Stem")))
                newTree.CurrentTreeSurvey.PhysiologyBasal = ArbStaticData.Physiologies.ItemByKey(NzString(dr("Basal Area")))

                newTree.CurrentTreeSurvey.Category = ArbStaticData.Categories.ItemByKey(NzString(dr("Category")))
                newTree.CurrentTreeSurvey.Potential = ArbStaticData.Potentials.ItemByName(NzString(dr("Life Expectancy")))

                ' Subcategory from the digits of the Subcategories column
                Dim strSubcategories = NzString(dr("Subcategories"))
                ' Collects the digits of the Subcategories text from last to first. For example
                ' "a1, b2" yields "21", which is then looked up as a subcategory key.
                Dim strSubcategory = ""
                For c As Integer = strSubcategories.Length To 1 Step -1
                    If IsNumeric(strSubcategories.Substring(c - 1, 1)) Then strSubcategory = strSubcategory & strSubcategories.Substring(c - 1, 1)
                Next
                newTree.CurrentTreeSurvey.SubCategory = ArbStaticData.SubCategories.ItemByKey(strSubcategory)


                ' Can't use our system of Recommended Pruning, Deadwood, Remove, Cavity Treatment, Pests & Disease with this import.

                newTree.CurrentTreeSurvey.Physiology = ArbStaticData.Physiologies.ItemByName(NzString(dr("Phys Condition")))

                ' Date and Time are joined and expected as yyyyMMdd followed by HHmmss. Fourteen
                ' digits are cut into "yyyy/MM/dd HH:mm:ss" for CDate. Shorter text makes
                ' Substring throw.
                Dim strCreated = NzString(dr("Date")) & NzString(dr("Time"))

                strCreated = strCreated.Substring(0, 4) + "/" + strCreated.Substring(4, 2) + "/" + strCreated.Substring(6, 2) + " " + strCreated.Substring(8, 2) + ":" + strCreated.Substring(10, 2) + ":" + strCreated.Substring(12, 2)
                newTree.CurrentTreeSurvey.CreatedDate = CDate(strCreated)

                ' A positive month count sets re-inspection that many months after the created
                ' date; 12 gives one year later.
                If NzInteger(dr("Next Inspection (months)")) > 0 Then newTree.CurrentTreeSurvey.ReInspectionDate = CDate(strCreated).AddMonths(NzInteger(dr("Next Inspection (months)")))

                If NzString(dr("Comment")) > "" Then
                    newTree.CurrentTreeSurvey.Comments.Add(New TreeComment(newTree.CurrentTreeSurvey) With {.Comment = NzString(dr("Comment"))})
                End If

                ' The survey date question is asked only when the tree is the first of the survey:
                ' none yet, or the reused single tree.
                If Not newTree.IsEmpty Then
                    If MainControllerVM.ViewModel.CurrentSurvey.Trees.Count = 0 Then
                        If EH.MsgBox("Do you want to set the survey date to " & CDate(strCreated).ToString("d MMM yyyy"), MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
                            MainControllerVM.ViewModel.CurrentSurvey.SurveyDate = CDate(strCreated)
                        End If
                    ElseIf MainControllerVM.ViewModel.CurrentSurvey.Trees.Count = 1 Then
                        If MainControllerVM.ViewModel.CurrentSurvey.Trees(0) Is newTree Then
                            ' Need to confirm the date
                            If EH.MsgBox("Do you want to set the survey date to " & CDate(strCreated).ToString("d MMM yyyy"), MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
                                MainControllerVM.ViewModel.CurrentSurvey.SurveyDate = CDate(strCreated)
                            End If
                        End If
                    End If

                    If Not MainControllerVM.ViewModel.CurrentSurvey.Trees.Contains(newTree) Then MainControllerVM.ViewModel.CurrentSurvey.Trees.Add(newTree)
                    MainControllerVM.ViewModel.CurrentSurvey.DataImportedSavePending = True
                    importedCount += 1
                End If
            End If
            ' Advances for every DataTable row, empty or not.
            i += 1
        Next

        si.OutputExceptions(importedCount)

    End Sub

    ''' <summary>
    ''' Maps one spreadsheet row at a time onto a tree. Callers set row, rowNo and tree before each
    ''' row. The Import* methods then find their column, normalise and translate the cell text,
    ''' write it to the tree and log most failures instead of throwing, so one bad cell does not
    ''' stop the rest of the row.
    ''' </summary>
    Private Class ImportSource
        ''' <summary>
        ''' Loads translation files from the import file's folder and the application folder. A file
        ''' applies when its name is a prefix of the import file's name (so survey.xml applies to
        ''' survey_north.xlsx), when it is import.xml, or when it is "_.xml".
        ''' </summary>
        Public Sub New(fileName As String)

            dicFieldTranslations = New Dictionary(Of String, String)

            ' Keyed by file-name length, so "_" (key 0) loads first and longer, more specific
            ' names load later. Equal lengths never compare equal, so candidates with names of the
            ' same length are all kept, in the order found.
            Dim ordered As New SortedDictionary(Of Integer, String)(Comparer(Of Integer).Create(Function(a, b) If(a < b, -1, 1)))

            For Each strFileName In Directory.GetFiles(Path.GetDirectoryName(fileName), "*.xml")
                If Path.GetFileNameWithoutExtension(fileName.ToLower).StartsWith(Path.GetFileNameWithoutExtension(strFileName.ToLower)) Then
                    ordered.Add(Path.GetFileNameWithoutExtension(strFileName).Length, strFileName)
                ElseIf Path.GetFileName(strFileName).ToLower = "import.xml" Then
                    ordered.Add(Path.GetFileNameWithoutExtension(strFileName).Length, strFileName)
                ElseIf Path.GetFileNameWithoutExtension(strFileName.ToLower) = "_" Then
                    ordered.Add(0, strFileName)
                End If
            Next
            For Each strFileName In Directory.GetFiles(EH.AppPath(), "*.xml")
                If Path.GetFileName(strFileName).ToLower = "arbevolve.exe.config" Then
                    ' Skip the application configuration
                ElseIf Path.GetFileName(strFileName).ToLower = "import.xml" Then
                    ordered.Add(Path.GetFileNameWithoutExtension(strFileName).Length, strFileName)
                ElseIf Path.GetFileNameWithoutExtension(fileName.ToLower).StartsWith(Path.GetFileNameWithoutExtension(strFileName.ToLower)) Then
                    ordered.Add(Path.GetFileNameWithoutExtension(strFileName).Length, strFileName)
                ElseIf Path.GetFileNameWithoutExtension(strFileName.ToLower) = "_" Then
                    ordered.Add(0, strFileName)
                End If
            Next


            For Each strFileName In ordered.Values
                Dim doc As New Xml.XmlDocument
                ' With no resolver, DTDs and external entities named in the translation file are
                ' not fetched while it loads.
                doc.XmlResolver = Nothing
                doc.Load(strFileName)

                ' Expected shape: an Import root holding FieldTranslations children with Source
                ' and Target attributes, and ValueTranslations children with Field, Source and
                ' Target. A child missing an attribute throws at .Value and stops the constructor.
                For Each translations As Xml.XmlNode In doc.SelectNodes("Import/FieldTranslations")
                    For Each fieldTranslation As Xml.XmlNode In translations.ChildNodes
                        Dim source = fieldTranslation.Attributes.GetNamedItem("Source").Value
                        Dim target = fieldTranslation.Attributes.GetNamedItem("Target").Value
                        ' As for value translations below, the first file loaded wins.
                        If Not dicFieldTranslations.ContainsKey(source) Then dicFieldTranslations.Add(source, target)
                    Next
                Next
                For Each valueTranlations As Xml.XmlNode In doc.SelectNodes("Import/ValueTranslations")
                    For Each valueTranslation As Xml.XmlNode In valueTranlations.ChildNodes
                        Dim field = valueTranslation.Attributes.GetNamedItem("Field").Value
                        Dim source = valueTranslation.Attributes.GetNamedItem("Source").Value
                        Dim target = valueTranslation.Attributes.GetNamedItem("Target").Value
                        ' Value lookups ignore case both for the field name and for the source
                        ' text, so "Mature" and "mature" hit the same entry.
                        If Not dicValueTranslations.ContainsKey(field) Then dicValueTranslations.Add(field, New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase))

                        If Not dicValueTranslations(field).ContainsKey(source) Then dicValueTranslations(field).Add(source, target)
                    Next
                Next

            Next

        End Sub

        ''' <summary>
        ''' Maps a normalised sheet header to a name used in the columnNames lists. It uses the
        ''' default comparer, so keys must match the normalised header's case exactly.
        ''' </summary>
        Public dicFieldTranslations As Dictionary(Of String, String)
        ''' <summary>
        ''' Keyed by the last segment of a target property (Age for CurrentTreeSurvey.Age), or "*"
        ''' for a fallback used when that field has no dictionary.
        ''' </summary>
        Public dicValueTranslations As New Dictionary(Of String, Dictionary(Of String, String))(StringComparer.OrdinalIgnoreCase)

        ''' <summary>
        ''' The table of the current row; row must be set before any column lookup, or this throws.
        ''' </summary>
        Public ReadOnly Property dt As DataTable
            Get
                Return row.Table
            End Get
        End Property

        Public rowNo As Integer
        Public row As DataRow
        Public tree As Tree

        ''' <summary>
        ''' A species match replaces all of the tree's species with the single match. No match
        ''' leaves the species unchanged, and a lookup exception is logged under "Species".
        ''' </summary>
        Public Sub ImportSpecies(speciesName As String, commonName As String)
            Try
                Dim s = ArbStaticData.Species.ItemByName(speciesName, commonName)
                If s IsNot Nothing Then
                    Me.tree.Species.Clear()
                    Me.tree.Species.Add(New TreeSpecies(Me.tree) With {.Species = s})
                End If
            Catch ex As Exception
                LogImportFailure(ex, rowNo, "Species", speciesName & "/" & commonName)
            End Try
        End Sub

        ''' <summary>
        ''' Remembers whether trunk diameters are in centimetres, so the question is asked at most
        ''' once per import, at the first diameter below 100.
        ''' </summary>
        Private TrunkMeasurementInCms As Boolean?

        ''' <summary>
        ''' Each call replaces its area's comments when the translated text is non-empty; a blank
        ''' cell leaves the existing comments in place. The failure target names the area so the
        ''' report shows which comment column failed.
        ''' </summary>
        Public Sub ImportComment(columnNames() As String, type As Comment.CommentAreas)
            Dim target As String = "Comments"
            Dim column As DataColumn = Nothing
            Try
                column = ImportColumn(columnNames)
                If column Is Nothing Then Exit Sub
                Select Case type
                    Case Comment.CommentAreas.General
                        Dim s = TranslateValue("TreeComments", column)
                        If s > "" Then
                            Me.tree.CurrentTreeSurvey.Comments.Clear()
                            Me.tree.CurrentTreeSurvey.Comments.Add(New TreeComment(Me.tree.CurrentTreeSurvey) With {.Comment = s})
                        End If
                    Case Comment.CommentAreas.Inspection
                        Dim s = TranslateValue("InspectionComments", column)
                        target = "InspectionComments"
                        If s > "" Then
                            Me.tree.CurrentTreeSurvey.InspectionComments.Clear()
                            Me.tree.CurrentTreeSurvey.InspectionComments.Add(New TreeComment(Me.tree.CurrentTreeSurvey) With {.Comment = s, .Area = Comment.CommentAreas.Inspection})
                        End If
                    Case Comment.CommentAreas.Risk
                        Dim s = TranslateValue("RiskComments", column)
                        target = "RiskComments"
                        If s > "" Then
                            Me.tree.CurrentTreeSurvey.RiskComments.Clear()
                            Me.tree.CurrentTreeSurvey.RiskComments.Add(New TreeComment(Me.tree.CurrentTreeSurvey) With {.Comment = s, .Area = Comment.CommentAreas.Risk, .CommentType = ArbStaticData.CommentTypes.ByArea(Comment.CommentAreas.General).FirstOrDefault})
                        End If
                End Select
            Catch ex As Exception
                LogImportFailure(ex, rowNo, target, NzString(row(column)))
            End Try
        End Sub

        ''' <summary>
        ''' Case-insensitive test for "na" and "n/a"; callers treat either as no value.
        ''' </summary>
        Private Function IsNA(value As String) As Boolean
            If value.ToLower = "na" Then Return True
            If value.ToLower = "n/a" Then Return True
            Return False
        End Function

        ''' <summary>
        ''' A non-empty, non-N/A cell replaces all heights with one value; blank cells keep the
        ''' existing heights.
        ''' </summary>
        Public Sub ImportHeight(columnNames() As String)
            Dim column As DataColumn = Nothing
            Try
                column = ImportColumn(columnNames)
                If column Is Nothing Then Exit Sub
                Dim s = TranslateValue("TreeHeight", column)
                If s = "" Then Exit Sub
                If IsNA(s) Then Exit Sub
                Me.tree.CurrentTreeSurvey.Heights.Clear()
                Me.tree.CurrentTreeSurvey.Heights.Add(New TreeHeight(tree.CurrentTreeSurvey) With {.Height = NzDouble(s)})
            Catch ex As Exception
                LogImportFailure(ex, rowNo, "Height", NzString(row(column)))
                Return
            End Try
        End Sub

        ''' <summary>
        ''' Both easting and northing columns must exist and be non-empty; otherwise the tree keeps
        ''' its current location. A match replaces all locations with one point.
        ''' </summary>
        Public Sub ImportLocation(easting() As String, northing() As String)
            Dim columnEasting As DataColumn = Nothing
            Dim columnNorthing As DataColumn = Nothing
            Try
                columnEasting = ImportColumn(easting)
                columnNorthing = ImportColumn(northing)
                If columnEasting Is Nothing Then Exit Sub
                If columnNorthing Is Nothing Then Exit Sub
                Dim dataEasting = TranslateValue("Easting", columnEasting)
                Dim dataNorthing = TranslateValue("Northing", columnNorthing)
                If dataEasting = "" Then Exit Sub
                If dataNorthing = "" Then Exit Sub

                tree.Locations.Clear()
                tree.Locations.Add(New TreeLocation(tree) With {.LocationX = NzDouble(dataEasting), .LocationY = NzDouble(dataNorthing)})

            Catch ex As Exception
                LogImportFailure(ex, rowNo, "Location EN", NzString(row(columnEasting)))
                Return
            End Try
        End Sub

        ''' <summary>
        ''' Both columns must exist and be non-empty. The latitude and longitude are converted to a
        ''' grid easting and northing, with 0 as the third argument, and replace all locations. CDbl
        ''' throws on non-numeric text, which is logged as "Location LatLon".
        ''' </summary>
        Public Sub ImportLocationLatLon(longitude() As String, latitude() As String)
            Dim columnLongitude As DataColumn = Nothing
            Dim columnLatitude As DataColumn = Nothing
            Try
                columnLongitude = ImportColumn(longitude)
                columnLatitude = ImportColumn(latitude)
                If columnLongitude Is Nothing Then Exit Sub
                If columnLatitude Is Nothing Then Exit Sub
                Dim dataLongitude = TranslateValue("Longitude", columnLongitude)
                Dim dataLatitude = TranslateValue("Latitude", columnLatitude)
                If dataLongitude = "" Then Exit Sub
                If dataLatitude = "" Then Exit Sub
                Dim N2O As New NMEA2OSG
                Dim en = N2O.ParseNMEAToOSGB(CDbl(dataLatitude), CDbl(dataLongitude), 0)

                tree.Locations.Clear()
                tree.Locations.Add(New TreeLocation(tree) With {.LocationX = en.East, .LocationY = en.North})

            Catch ex As Exception
                LogImportFailure(ex, rowNo, "Location LatLon", NzString(row(columnLatitude)) & "/" & NzString(row(columnLongitude)))
                Return
            End Try
        End Sub

        Public Sub ImportTrunk(columnNames() As String, noOfStemsColumns() As String)
            Dim column As DataColumn = Nothing
            Try
                column = ImportColumn(columnNames)
                If column Is Nothing Then Exit Sub

                Dim s = TranslateValue("TreeTrunk", column)
                If s = "" Then Exit Sub
                ' "mm" is removed early so the later "@...m" height search does not stop on a unit
                ' suffix; commas become semicolons so both separate trunks.
                s = s.ToString.Replace("mm", "").Replace(",", ";")

                ' The trunk list is cleared only when there is text to parse, and once per cell,
                ' before the first entry is added.
                If s > "" Then Me.tree.CurrentTreeSurvey.Trunks.Clear()

                ' Split trunks Or branches out by semicolon
                For Each tb In s.ToString.Replace("@" & vbLf, "@ ").Replace(vbCr, ";").Replace(vbLf, ";").Split(";"c)
                    If String.IsNullOrEmpty(tb.Trim()) Then Continue For

                    Dim tt As New TreeTrunk(tree.CurrentTreeSurvey)
                    If tb.ToString.Contains("#") Then tt.IsEstimated = True
                    If tb.ToString.Contains("est") Then
                        tt.IsEstimated = True
                        tb = tb.Replace("est", "")
                    End If
                    ' Tokens are tested one by one, but every removal applies to the whole entry
                    ' text tb, which the diameter is read from after this loop.
                    For Each t In tb.Replace(";", " ").Split(" "c)
                        If t.Trim.ToLower = "avg" Then
                            tt.IsAvg = True
                            tb = tb.Replace(t, " ")
                            Continue For
                        End If
                        ' A token such as "3x" sets NoOfStems to 3 and is removed from the entry.
                        If t.Trim.ToLower.Contains("x") AndAlso IsNumeric(t.Trim.ToLower.Replace("x", "")) Then
                            tt.NoOfStems = CInt(t.Trim.ToLower.Replace("x", ""))
                            tb = tb.Replace(t, " ")
                            Continue For
                        End If

                        ' Compass prefixes like "NE-" are removed from the entry, ignoring case,
                        ' before the single-letter direction test below.
                        For Each compass In {"N-", "NE-", "E-", "SE-", "S-", "SW-", "W-", "NW-", "C-"}
                            ' Remove compass heading
                            If t.Trim.ToLower.Contains(compass.ToLower) Then tb = Replace(tb, compass, " ", , , CompareMethod.Text)
                        Next
                        ' The direction test is case-sensitive and picks the first of N, E, S, W
                        ' found in the token, so "NW" sets N. It then removes that letter from the
                        ' whole entry.
                        If t.Contains("N") Then
                            tt.Direction = arbDBStatic.Ref.CompassDirections.ItemByKey("N")
                            tb = tb.Replace("N", "")
                        ElseIf t.Contains("E") Then
                            tt.Direction = arbDBStatic.Ref.CompassDirections.ItemByKey("E")
                            tb = tb.Replace("E", "")
                        ElseIf t.Contains("S") Then
                            tt.Direction = arbDBStatic.Ref.CompassDirections.ItemByKey("S")
                            tb = tb.Replace("S", "")
                        ElseIf t.Contains("W") Then
                            tt.Direction = arbDBStatic.Ref.CompassDirections.ItemByKey("W")
                            tb = tb.Replace("W", "")
                        End If
                    Next
                    ' Avg, max and min tags are tested at either end of the entry, in long and
                    ' short forms; only one form of each is removed.
                    If tb.ToString.ToLower.StartsWith("avg") Then
                        tt.IsAvg = True
                        tb = tb.Substring(3).Trim
                    ElseIf tb.ToString.ToLower.EndsWith("avg") Then
                        tt.IsAvg = True
                        tb = tb.Substring(0, tb.Length - 3).Trim
                    ElseIf tb.ToString.ToLower.StartsWith("av") Then
                        tt.IsAvg = True
                        tb = tb.Substring(2).Trim
                    ElseIf tb.ToString.ToLower.EndsWith("av") Then
                        tt.IsAvg = True
                        tb = tb.Substring(0, tb.Length - 2).Trim
                    End If
                    If tb.ToString.ToLower.StartsWith("max") Then
                        tt.IsMax = True
                        tb = tb.Substring(3).Trim
                    ElseIf tb.ToString.ToLower.EndsWith("max") Then
                        tt.IsMax = True
                        tb = tb.Substring(0, tb.Length - 3).Trim
                    ElseIf tb.ToString.ToLower.StartsWith("mx") Then
                        tt.IsMax = True
                        tb = tb.Substring(2).Trim
                    ElseIf tb.ToString.ToLower.EndsWith("mx") Then
                        tt.IsMax = True
                        tb = tb.Substring(0, tb.Length - 2).Trim
                    End If
                    If tb.ToString.ToLower.StartsWith("min") Then
                        tt.IsMin = True
                        tb = tb.Substring(3).Trim
                    ElseIf tb.ToString.ToLower.EndsWith("min") Then
                        tt.IsMin = True
                        tb = tb.Substring(0, tb.Length - 3).Trim
                    ElseIf tb.ToString.ToLower.StartsWith("mn") Then
                        tt.IsMin = True
                        tb = tb.Substring(2).Trim
                    ElseIf tb.ToString.ToLower.EndsWith("mn") Then
                        tt.IsMin = True
                        tb = tb.Substring(0, tb.Length - 2).Trim
                    End If
                    ' "3 stems @ 250" sets NoOfStems from the number before " stems @ " when no
                    ' count was set yet, then strips the prefix, leaving the diameter.
                    If tb.ToString.ToLower.Contains(" stems ") Then
                        If tt.NoOfStems > 1 AndAlso tb.ToString.ToLower.Contains(" stems @ ") Then
                            tb = tb.Replace(tb.Substring(0, tb.IndexOf(" stems @ ") + 9), "").Trim
                        ElseIf tt.NoOfStems > 1 AndAlso tb.ToString.ToLower.Contains(" stems ") Then
                            tb = tb.Replace(tb.Substring(0, tb.IndexOf(" stems @ ") + 9), "").Trim
                        ElseIf (tb.ToLower & " ").Contains(" stems @ ") Then
                            tt.NoOfStems = CInt(tb.Substring(0, (tb & " ").IndexOf(" stems @ ")))
                            tb = tb.Replace(tb.Substring(0, (tb & " ").IndexOf(" stems @ ") + 9), "").Trim
                        End If
                    End If
                    ' The height runs from "@" to the next "m", inclusive. For example "300 @1.5m"
                    ' gives "@1.5m", and "1.5m" is matched against the DBH height descriptions. An
                    ' unknown height is logged, but the trunk is still added.
                    If tb.ToString.Contains("@") Then
                        Dim height = tb.ToString.Substring(tb.ToString.IndexOf("@"), tb.ToString.IndexOf("m", tb.ToString.IndexOf("@") + 1) - tb.ToString.IndexOf("@") + 1)
                        Dim found As Boolean = False
                        For Each heightItem In ArbStaticData.DbHHeights
                            If heightItem.DbHHeightDescription = height.Replace("@", "").Trim Then
                                tt.DbHHeight = heightItem
                                found = True
                                Exit For
                            End If
                        Next
                        If Not found Then
                            LogImportFailure(New ValidationException("Could not match DBH height " & height), rowNo, "Trunk", NzString(row(column)))
                        End If
                        tb = tb.Replace(height, "")
                    End If
                    If tb.ToString.ToLower.Contains("ivy") Then tt.IsOverIvy = True

                    ' What remains must be a whole number once "#", "ivy" and "est" are removed;
                    ' otherwise CInt throws and the rest of the cell is logged as one failure.
                    Dim diam As Integer = CInt(tb.ToLower.Replace("#", "").Replace("ivy", "").Replace("est.", "").Replace("est", "").Trim)
                    ' Only a diameter under 100 prompts, and the answer then applies to every
                    ' later diameter in the import. For example, with centimetres confirmed, 45
                    ' becomes 450 and 120 becomes 1200.
                    If diam < 100 And Not TrunkMeasurementInCms.HasValue Then
                        If EH.MsgBox("Are the trunk diameters in Cms?", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.No Then
                            ' leave in MM
                            TrunkMeasurementInCms = False
                        Else
                            TrunkMeasurementInCms = True
                        End If
                    End If
                    If TrunkMeasurementInCms Then
                        ' convert from CMs
                        tt.Diameter = diam * 10
                    Else
                        tt.Diameter = diam
                    End If
                    Dim columnNoOfStems As DataColumn = ImportColumn(noOfStemsColumns)

                    Me.tree.CurrentTreeSurvey.Trunks.Add(tt)

                    ' A separate stem-count column overrides any count parsed from the text for
                    ' every trunk in the cell.
                    If columnNoOfStems IsNot Nothing AndAlso Not IsDBNull(row(columnNoOfStems)) Then
                        tt.NoOfStems = NzInteger(row(columnNoOfStems))
                    End If

                Next

            Catch ex As Exception
                LogImportFailure(ex, rowNo, "Trunk", NzString(row(column)))
                Return
            End Try
        End Sub

        ''' <summary>
        ''' A works column, found or not, decides whether the overwrite question runs: it runs only
        ''' when a column exists and OverwriteWorks is still Nothing. With Yes, each imported tree's
        ''' works are cleared before the new work is added.
        ''' </summary>
        Public Sub ImportWork(columnNames() As String)
            Dim column As DataColumn = Nothing
            Try
                column = ImportColumn(columnNames)
                If column Is Nothing Then Exit Sub
                If OverwriteWorks Is Nothing Then OverwriteWorks = EH.MsgBox("Overwrite existing works?", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes
                If OverwriteWorks Then Me.tree.TreeWorks.Clear()

                Dim s = TranslateValue("WorkComments", column)
                If s > "" Then
                    Me.tree.TreeWorks.Add(New TreeWork(tree.CurrentTreeSurvey) With {.Survey = tree.Survey, .WorksComments = s})
                End If
            Catch ex As Exception
                LogImportFailure(ex, rowNo, "Work", NzString(row(column)))
                Return
            End Try
        End Sub

        ''' <summary>
        ''' Matches the cell to a work purpose ignoring case: first an exact description or short
        ''' name, then a description or short name starting with the cell text. The match is applied
        ''' to every work the tree has, so it must run after ImportWork.
        ''' </summary>
        Public Sub ImportWorkPurpose(columnNames() As String)
            Dim column As DataColumn = Nothing
            Try
                column = ImportColumn(columnNames)
                If column Is Nothing Then Exit Sub
                Dim s As String = TranslateValue("WorkPurpose", column)
                If s = "" Then Exit Sub
                Dim wp As WorkPurpose = Nothing
                For Each i In ArbStaticData.WorkPurposes
                    If i.WorkPurposeDescription.ToLower = s.ToLower Then
                        wp = i
                        Exit For
                    ElseIf i.WorkPurposeShortName.ToLower = s.ToLower Then
                        wp = i
                        Exit For
                    End If
                Next
                If wp Is Nothing Then
                    For Each i In ArbStaticData.WorkPurposes
                        If i.WorkPurposeDescription.ToLower.StartsWith(s.ToLower) Then
                            wp = i
                            Exit For
                        ElseIf i.WorkPurposeShortName.ToLower.StartsWith(s.ToLower) Then
                            wp = i
                            Exit For
                        End If
                    Next
                End If
                If wp Is Nothing Then Exit Sub

                For Each i In Me.tree.TreeWorks
                    i.WorkPurpose = wp
                Next
            Catch ex As Exception
                LogImportFailure(ex, rowNo, "WorkPurpose", NzString(row(column)))
                Return
            End Try
        End Sub
        ''' <summary>
        ''' Same two-pass matching as ImportWorkPurpose, applied to the work priorities; an
        ''' unmatched value leaves the works unchanged and is not logged.
        ''' </summary>
        Public Sub ImportWorkPriorioty(columnNames() As String)
            Dim column As DataColumn = Nothing
            Try
                column = ImportColumn(columnNames)
                If column Is Nothing Then Exit Sub
                Dim s As String = TranslateValue("WorkPriority", column)
                If s = "" Then Exit Sub
                Dim wp As WorkPriority = Nothing
                For Each i In ArbStaticData.WorkPriorities
                    If i.WorkPriorityDescription.ToLower = s.ToLower Then
                        wp = i
                        Exit For
                    ElseIf i.WorkPriorityShortName.ToLower = s.ToLower Then
                        wp = i
                        Exit For
                    End If
                Next
                If wp Is Nothing Then
                    For Each i In ArbStaticData.WorkPriorities
                        If i.WorkPriorityDescription.ToLower.StartsWith(s.ToLower) Then
                            wp = i
                            Exit For
                        ElseIf i.WorkPriorityShortName.ToLower.StartsWith(s.ToLower) Then
                            wp = i
                            Exit For
                        End If
                    Next
                End If
                If wp Is Nothing Then Exit Sub

                For Each i In Me.tree.TreeWorks
                    i.WorkPriority = wp
                Next
            Catch ex As Exception
                LogImportFailure(ex, rowNo, "WorkPriority", NzString(row(column)))
                Return
            End Try
        End Sub

        ''' <summary>
        ''' Writes a translated cell to the property at targetProperty, converting for Integer,
        ''' Double, Date? and Date targets and passing any other type the raw string. Returns True
        ''' only when a value was written, which lets ImportSurvey fall back to auto-numbering.
        ''' </summary>
        Public Function ImportColumn(columnNames() As String, targetProperty As String) As Boolean
            Dim column As DataColumn = Nothing
            Try
                Dim fieldImportColumn = ImportColumnGetMatch(columnNames, targetProperty)
                If fieldImportColumn Is Nothing Then Return False
                column = fieldImportColumn.column
                Dim s = TranslateValue(targetProperty, fieldImportColumn.column)
                If s = "" Then Return False
                If IsNA(s) Then Return False
                If fieldImportColumn.pi.PropertyType Is GetType(Integer) Then
                    fieldImportColumn.pi.SetValue(fieldImportColumn.piItem, NzInteger(s))
                ElseIf fieldImportColumn.pi.PropertyType Is GetType(Double) Then
                    fieldImportColumn.pi.SetValue(fieldImportColumn.piItem, NzDouble(s))
                ElseIf fieldImportColumn.pi.PropertyType Is GetType(Date?) Then
                    fieldImportColumn.pi.SetValue(fieldImportColumn.piItem, NzDate(s))
                ElseIf fieldImportColumn.pi.PropertyType Is GetType(Date) Then
                    fieldImportColumn.pi.SetValue(fieldImportColumn.piItem, CDate(s))
                Else
                    fieldImportColumn.pi.SetValue(fieldImportColumn.piItem, s)
                End If
                Return True
            Catch ex As Exception
                LogImportFailure(ex, rowNo, targetProperty, NzString(row(column)))
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Sets a property that holds a static list item by matching the translated cell text to an
        ''' item Description, ignoring case.
        ''' </summary>
        Public Sub ImportColumn(Of T As {New, IQStaticItem})(columnNames() As String, targetProperty As String, col As IQStaticItem.Collection(Of T))
            Dim column As DataColumn = Nothing
            Dim data As String = ""
            Dim fieldImportColumn As ImportColumnMatch = Nothing
            Try
                fieldImportColumn = ImportColumnGetMatch(columnNames, targetProperty)
                If fieldImportColumn Is Nothing Then Exit Sub
                column = fieldImportColumn.column
                data = TranslateValue(targetProperty, fieldImportColumn.column)

                If data = "" Then Exit Sub
                For Each i As T In col
                    If i.Description.ToLower = data.ToLower Then
                        fieldImportColumn.pi.SetValue(fieldImportColumn.piItem, i)
                        Return
                    End If
                Next

                ' No Description matched; the catch below treats this like any other failure and
                ' offers to add the value.
                Throw New ValidationException("Could not match '" & NzString(row(fieldImportColumn.column)) & "'")

            Catch ex As Exception
                ' Cannot translate value; add to the pick list
                Dim skip As Boolean = False
                ' A value already refused for this property is not offered again, so each unknown
                ' value is asked about once per import.
                If DoNotAdd.ContainsKey(targetProperty) Then
                    If DoNotAdd(targetProperty).Contains(data.ToLower) Then skip = True
                End If
                If Not skip AndAlso EH.MsgBox("Do you want to add '" & data & "' as a new " & ACExcel.ColumnNameEnglish(targetProperty) & "?", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
                    Dim nv As New T With {.Description = data}
                    col.Add(nv)
                    ' The new item is added to the static list and the static data is saved before
                    ' the property is set, so the new value persists beyond this import.
                    XmlDataFile.SaveStatic(MainControllerVM.ViewModel.Ref)
                    fieldImportColumn.pi.SetValue(fieldImportColumn.piItem, nv)
                Else
                    ' A refused value is remembered in lower case and the failure is logged for
                    ' this row; later rows with it are logged without a prompt.
                    If Not DoNotAdd.ContainsKey(targetProperty) Then DoNotAdd.Add(targetProperty, New List(Of String))
                    DoNotAdd(targetProperty).Add(data.ToLower)

                    LogImportFailure(ex, rowNo, targetProperty, NzString(row(column)))
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Values refused per target property, in lower case; it lives for one import only.
        ''' </summary>
        Private DoNotAdd As New Dictionary(Of String, List(Of String))

        ''' <summary>
        ''' Returns "" for DBNull or "n/a", otherwise the trimmed cell text after at most one value
        ''' translation. If the field has its own dictionary, the "*" fallback is never consulted,
        ''' even when that dictionary lacks the value.
        ''' </summary>
        Private Function TranslateValue(targetProperty As String, c As DataColumn) As String
            If IsDBNull(row(c)) Then Return ""
            If row(c).ToString.ToLower = "n/a" Then Return ""
            Dim tp = targetProperty.Split("."c)
            Dim propertyName = tp(tp.Length - 1)
            Dim s = row(c).ToString.Trim
            If dicValueTranslations.ContainsKey(propertyName) Then
                If dicValueTranslations(propertyName).ContainsKey(s) Then
                    s = dicValueTranslations(propertyName)(s)
                End If
            ElseIf dicValueTranslations.ContainsKey("*") Then
                If dicValueTranslations("*").ContainsKey(s) Then
                    s = dicValueTranslations("*")(s)
                End If
            End If
            Return s
        End Function

        ''' <summary>
        ''' Resolves targetProperty against the current tree by reflection. For
        ''' "CurrentTreeSurvey.Age", the first step gives the CurrentTreeSurvey property of the
        ''' tree, and the second reads that object and finds its Age property. Returns the final
        ''' property, the object that owns it and the matched column.
        ''' </summary>
        Public Function ImportColumnGetMatch(columnNames() As String, targetProperty As String) As ImportColumnMatch
            Dim column = ImportColumn(columnNames)
            ' The column is found first, so a missing column costs no reflection and a Nothing
            ' intermediate object is never walked.
            If column Is Nothing Then Return Nothing

            Dim piTarget As PropertyInfo = Nothing
            Dim obj As Object = Nothing
            Dim tp = targetProperty.Split("."c)
            For Each s In tp
                If obj Is Nothing Then
                    obj = tree
                Else
                    obj = piTarget.GetValue(obj)
                End If
                piTarget = obj.GetType.GetProperty(s)
            Next

            Return New ImportColumnMatch With {.pi = piTarget, .piItem = obj, .column = column}

        End Function

        ''' <summary>
        ''' Returns the raw cell cast to T, or Nothing for a missing column or DBNull. There is no
        ''' catch here, so a failed cast reaches the caller.
        ''' </summary>
        Public Function ImportColumn(Of T)(columnNames() As String) As T
            Dim dc = ImportColumn(columnNames)
            If dc Is Nothing Then Return Nothing
            If IsDBNull(row(dc)) Then Return Nothing
            Return CType(row(dc), T)
        End Function

        ''' <summary>
        ''' Finds the sheet column for the first name in columnNames that matches; the order of
        ''' names sets the priority.
        ''' </summary>
        Public Function ImportColumn(columnNames() As String) As DataColumn
            For Each cn In columnNames
                ' Line breaks, dots, dashes and underscores become spaces, and runs of spaces are
                ' collapsed. For example "Stem_diameter mm" becomes "Stem diameter mm".
                Dim colName = cn.Replace(vbCr, " ").Replace(vbLf, " ").Replace(".", " ").Replace("-", " ").Replace("_", " ").Replace("  ", " ").Replace("  ", " ").Trim
                For Each dc As DataColumn In dt.Columns
                    ' The header is normalised the same way, and "#" is also dropped, so a header
                    ' read as "Trunk Dia#" compares as "Trunk Dia".
                    Dim sColName = dc.ColumnName.Trim.Replace(vbCr, " ").Replace(vbLf, " ").Replace("#", "").Replace("-_", "").Replace("-", " ").Replace(".", " ").Replace("_", " ").Replace("  ", " ").Replace("  ", " ").Trim
                    ' A field translation renames the normalised header before comparing, which
                    ' lets a translation file map an unknown header onto one of the names listed
                    ' in code.
                    If dicFieldTranslations.ContainsKey(sColName) Then
                        sColName = dicFieldTranslations(sColName)
                    End If

                    ' A match is either a case-insensitive equality of the normalised names or VB
                    ' Like against the raw lower-cased header. Like lets "*" in a name match any
                    ' text, so "recommended works*" matches "recommended works 2".
                    If String.Compare(sColName, colName, True) = 0 Or dc.ColumnName.ToLower Like colName.ToLower Then
                        Return dc
                    End If
                Next
            Next
            Return Nothing

        End Function

        ''' <summary>
        ''' Returns Nothing when no column matches; otherwise the cell goes through NzDate without
        ''' value translation.
        ''' </summary>
        Public Function ImportColumnToDate(columnNames() As String) As Date?
            Dim dc = ImportColumn(columnNames)
            If dc Is Nothing Then Return Nothing
            Return NzDate(row(dc))
        End Function
        ''' <summary>
        ''' Returns Nothing, not "", when the column is missing; callers compare with "" or use ?.
        ''' </summary>
        Public Function ImportColumnToString(columnNames() As String) As String
            Dim dc = ImportColumn(columnNames)
            If dc Is Nothing Then Return Nothing
            Return NzString(row(dc))
        End Function

        Private importExceptions As New List(Of Exception)

        ''' <summary>
        ''' Keeps only the last segment of a property path, so "CurrentTreeSurvey.Age" is reported
        ''' as the English column name for Age. The caller's exception is not kept; only the built
        ''' message is.
        ''' </summary>
        Public Sub LogImportFailure(ex As Exception, rowNo As Integer, targetProperty As String, dataValue As String)

            If targetProperty.Contains(".") Then targetProperty = targetProperty.Substring(targetProperty.LastIndexOf(".") + 1)

            importExceptions.Add(New ValidationException("Could not import " & ACExcel.ColumnNameEnglish(targetProperty) & " on row " & rowNo.ToString & "; value '" & dataValue & "'"))
        End Sub

        ''' <summary>
        ''' Failures are written to a temporary .txt file opened with the default program.
        ''' </summary>
        Public Sub OutputExceptions(importedCount As Integer)
            ' With no failures only the count is shown; otherwise every failure message goes on
            ' its own line in a text file.
            If importExceptions.Count = 0 Then
                EH.MsgBox(importedCount.ToString & " trees have been imported", MessageBoxImage.Information)
            Else
                Dim sb As New Text.StringBuilder
                For Each ex In importExceptions
                    sb.Append(ex.Message & vbCrLf)
                Next
                ' GetTempFileName creates a .tmp file; the .txt name is a separate path, so the
                ' report is written to a new file.
                Dim fn = Path.GetTempFileName.Replace(".tmp", ".txt")
                File.WriteAllText(fn, sb.ToString)
                ' Process.Start on a .txt path opens it in the program associated with that
                ' extension.
                Process.Start(fn)
                EH.MsgBox((importedCount - 2).ToString & " trees have been imported", MessageBoxImage.Information)
            End If
        End Sub

    End Class
    ''' <summary>
    ''' Result of ImportColumnGetMatch: the property to set, the object that owns it and the sheet
    ''' column to read.
    ''' </summary>
    Private Class ImportColumnMatch
        Public pi As PropertyInfo
        Public piItem As Object
        Public column As DataColumn
    End Class
End Class
