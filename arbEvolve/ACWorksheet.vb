' Loads one sheet of an Excel workbook into an in-memory list of string arrays and returns cells
' by 1-based row and column. ReadWorksheet queries the sheet through OLE DB into a DataTable.
' Initialise then copies the table's column names as row 1, followed by each non-blank data row,
' and sets NumRows and NumColumns for callers of GetValue. A second private loader builds the same
' kind of list from a live worksheet object by way of the clipboard.
Imports System.Data.OleDb
Public Class ACWorksheet
    Public Shared Function ReadWorksheet(ByVal sheetName As String, ByVal fileName As String) As DataTable
        ReadWorksheet = New DataTable()
        Dim dataAdaptor As OleDbDataAdapter
        Dim connection As OleDbConnection
        Try
            ' Jet 4.0 with Excel 8.0 reads .xls files. HDR=Yes makes the first sheet row the
            ' column names, and IMEX=1 reads mixed-type columns as text.
            connection = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & fileName & ";Extended Properties=""Excel 8.0;HDR=Yes;IMEX=1""")
            Select Case IO.Path.GetExtension(fileName).ToLower
                Case ".xlsx", ".xltx", ".xlsm", ".xltm"
                    ' These Open XML extensions need the ACE 12.0 provider instead; this
                    ' connection string sets neither HDR nor IMEX.
                    connection = New OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & fileName & ";Extended Properties=Excel 12.0;")
                Case Else
            End Select
            ' Sheets are addressed as [name$], and closing brackets are stripped so the name
            ' cannot end the bracketed identifier early; for example, "Q1]" becomes [Q1$].
            dataAdaptor = New OleDbDataAdapter("select * from [" & Replace(sheetName, "]", "") & "$]", connection)
            dataAdaptor.Fill(ReadWorksheet)
        Finally
            dataAdaptor = Nothing
            connection = Nothing
            GC.Collect()
        End Try
    End Function
    Public Sub Initialise(ByVal sheetName As String, ByVal fileName As String)
        InitialiseViaOleDB(sheetName, fileName)
    End Sub
    ''' <summary>
    ''' Row 1 of the list holds the column names and each later entry holds one non-blank sheet row,
    ''' so NumRows includes the header. rowNum tracks the position for error messages.
    ''' </summary>
    Private Sub InitialiseViaOleDB(ByVal sheetName As String, ByVal fileName As String)
        Dim rowNum As Integer = 0
        Dim dt As DataTable
        dt = ReadWorksheet(sheetName, fileName)
        rows.Clear()
        Dim data() As String
        Try
            rowNum += 1
            ' Arrays are sized Count+1 with slot 0 unused, so column indices are 1-based; three
            ' columns fill slots 1 to 3.
            ReDim data(dt.Columns.Count)
            For col As Integer = 0 To dt.Columns.Count - 1
                Dim c As DataColumn = dt.Columns(col)
                Try
                    data(col + 1) = c.ColumnName
                Catch ex As Exception
                    Throw New ApplicationException("Failed to import data on row " & rowNum & ", column " & c.ColumnName, ex)
                End Try
            Next
            rows.Add(data)
        Catch ex As Exception
            Throw New ApplicationException("Failed to import data on row " & rowNum, ex)
        End Try
        For Each r As DataRow In dt.Rows
            Try
                rowNum += 1
                ReDim data(dt.Columns.Count)
                Dim nonBlank As Boolean = False
                For col As Integer = 0 To dt.Columns.Count - 1
                    Dim c As DataColumn = dt.Columns(col)
                    Try
                        data(col + 1) = ACExcel.Nz(r(c.ColumnName), "")
                        ' Any non-empty string sorts after "", so one filled cell keeps the row.
                        ' Rows with every cell empty are dropped and are not counted in NumRows.
                        If data(col + 1) > "" Then nonBlank = True
                    Catch ex As Exception
                        Throw New ApplicationException("Failed to import data on row " & rowNum & ", column " & c.ColumnName, ex)
                    End Try
                Next
                If nonBlank Then rows.Add(data)
            Catch ex As Exception
                Throw New ApplicationException("Failed to import data on row " & rowNum, ex)
            End Try
        Next
        NumRows = rows.Count
        NumColumns = dt.Columns.Count
    End Sub
    ''' <summary>
    ''' Builds a 1-based list from a late-bound worksheet object by copying its cells to the
    ''' clipboard as tab-separated text. Row 1 of the sheet is kept as copied, and rows with no text
    ''' are skipped.
    ''' </summary>
    Private Sub InitialiseViaClipboard(ByVal wkst As Object)
        Dim c As Integer = 1
        Dim s As String
        Dim rows() As String
        ' Columns are counted across row 1 up to the first empty cell, with a cap of 254, so a gap
        ' in the header row limits the width.
        Do
            With wkst.Cells(1, c)
                If .Value Is Nothing Then
                    NumColumns = c - 1
                    Exit Do
                End If
                c += 1
            End With
            If c > 255 Then Exit Do
        Loop
        wkst.Application.DisplayAlerts = False
        wkst.Select()
        wkst.Cells.Select()
        ' Line breaks and tabs inside cells are rewritten first, so that in the copied text CRLF
        ' marks only row ends and tabs mark only column breaks.
        wkst.Cells.Replace(ControlChars.CrLf, ControlChars.Lf)
        wkst.Cells.Replace(ControlChars.Tab, "  ")
        wkst.Cells.Copy()
        s = System.Windows.Clipboard.GetText()
        ' CRLF is swapped for a null character so a single-character Split can separate the rows.
        rows = s.Replace(ControlChars.CrLf, ControlChars.NullChar).Split(Chr(0))
        For i As Integer = 0 To rows.GetUpperBound(0)
            Try
                Dim r As String = rows(i)
                If r.Replace(ControlChars.Tab, "") > "" Then
                    Dim values() As String
                    ReDim values(NumColumns)
                    c = 0
                    For Each col As String In r.Split(ControlChars.Tab)
                        c += 1
                        ' Cells beyond the header width are ignored.
                        If c > NumColumns Then Exit For
                        Try
                            values(c) = col
                        Catch ex As Exception
                            Throw New ApplicationException("Failed to import data on row " & (i + 1) & " column " & c, ex)
                        End Try
                    Next
                    Me.rows.Add(values)
                End If
            Catch ex As Exception
                Throw New ApplicationException("Failed to import data on row " & (i + 1), ex)
            End Try
        Next
        NumRows = Me.rows.Count
    End Sub
    Public NumRows As Integer
    Public NumColumns As Integer
    Private rows As List(Of String()) = New List(Of String())
    ''' <summary>
    ''' Row and column are 1-based. A row past the end, or a column past the stored array, returns
    ''' "". For example, after Initialise, GetValue(1, 2) gives the second column name.
    ''' </summary>
    Public Function GetValue(ByVal row As Integer, ByVal column As Integer) As String
        If row > rows.Count Then Return ""
        If column > rows(row - 1).GetUpperBound(0) Then Return ""
        Return rows(row - 1)(column)
    End Function
End Class
