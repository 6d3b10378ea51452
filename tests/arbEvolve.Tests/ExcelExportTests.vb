Imports System.IO
Imports ClosedXML.Excel

''' <summary>
''' Tables to Excel through ACExcel and the Excel stand-in (stubs/Office).
''' </summary>
Public Class ExcelExportTests
    <Fact>
    Public Sub SearchResultsExportWithoutCampaignID()
        Dim t As New DataTable("Trees")
        t.Columns.Add("CampaignID", GetType(Integer))
        t.Columns.Add("TreeNo", GetType(Integer))
        t.Rows.Add(4, 1)
        ' The search screen's Excel command: the workbook is left open in Excel, unsaved.
        ACExcel.ExportTableToExcel(New DataTable() {t}, True, Nothing)
        Assert.False(t.Columns.Contains("CampaignID"))
    End Sub

    <Fact>
    Public Sub MailMergeDataFileIsSavedWithEnglishHeaders()
        Dim t As New DataTable
        t.Columns.Add("TreeNo", GetType(Integer))
        t.Columns.Add("TagNo", GetType(String))
        t.Columns.Add("Notes", GetType(String))
        t.Rows.Add(7, "00123", "Oak ""A""")
        Dim title = Guid.NewGuid.ToString("N").Substring(0, 8)
        Try
            ACExcel.MailMerge(t, New Report With {.ReportTitle = title}, ACExcel.MergeTos.DataFile, "", Nothing, Nothing, Nothing)
        Catch ex As ComponentModel.Win32Exception
            ' The saved file's folder is then shown; Mono has no shell to show it.
        End Try
        ' Documents\arbEvolve Mail Merges\MailMerge_<title>_<yyMMddHHmmss>_<rows>.xlsx, as the program builds it.
        Dim prefix = Environment.GetFolderPath(Environment.SpecialFolder.Personal).TrimEnd("\"c) & "\arbEvolve Mail Merges\MailMerge_" & title & "_"
        Dim saved = Directory.GetFiles(Path.GetDirectoryName(prefix), Path.GetFileName(prefix) & "*_1.xlsx").Single()
        Try
            Using wb As New XLWorkbook(saved)
                Dim ws = wb.Worksheet("MailMerge")
                Assert.Equal({"Tree No", "Tag No"}, ws.Row(1).Cells(1, 2).Select(Function(c) c.GetString()))
                Assert.Equal(7.0, ws.Cell(2, 1).GetDouble())
                Assert.Equal("00123", ws.Cell(2, 2).GetText())
                Assert.Equal("Oak ""A""", ws.Cell(2, 3).GetText())
            End Using
        Finally
            File.Delete(saved)
        End Try
    End Sub

    <Fact>
    Public Sub MailMergeOfNoRowsIsRefused()
        Dim ex = Assert.Throws(Of ValidationException)(Sub() ACExcel.MailMerge(New DataTable, New Report, ACExcel.MergeTos.DataFile, "", Nothing, Nothing, Nothing))
        Assert.Equal("There are no records to merge", ex.Message)
    End Sub

    <Fact>
    Public Sub ColumnNamesReadAsEnglishHeaders()
        Assert.Equal("Customer", ACExcel.ColumnNameEnglish("CustomerID"))
        Assert.Equal("VAT Number", ACExcel.ColumnNameEnglish("VATNumber"))
        Assert.Equal("Address2", ACExcel.ColumnNameEnglish("Address2"))
        ' Tree.ToTable's "Tree ID" column is already English; merge fields name it so.
        Assert.Equal("Tree ID", ACExcel.ColumnNameEnglish("Tree ID"))
    End Sub
End Class
