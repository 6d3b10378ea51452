''' <summary>
''' The tree ID through the mail-merge data file's English headers (ACExcel). The Excel export through
''' ArbExcel does not load under Mono: its column list reads TreeSurvey's labels, and TreeSurvey does not load.
''' </summary>
Public Class ReportTreeIDTests
    <Fact>
    Public Sub MailMergeHeaderKeepsTreeID()
        ' Tree.ToTable's "Tree ID" column is already English; merge fields name it so.
        Assert.Equal("Tree ID", ACExcel.ColumnNameEnglish("Tree ID"))
    End Sub
End Class
