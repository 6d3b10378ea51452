' Stand-in for Excel automation: the late-bound "Excel.Application" the program creates. Workbooks are
' read and written as .xlsx through ClosedXML; window and calculation settings only hold their value.
Imports System.Globalization
Imports System.Runtime.InteropServices
Imports ClosedXML.Excel

Namespace OfficeStandIn.Excel

    <ProgId("Excel.Application")>
    Public Class Application
        Public Property Visible As Boolean
        Public Property ScreenUpdating As Boolean
        Public Property Calculation As Integer
        ''' <summary>
        ''' This is a fixed value; Excel reports the installed version.
        ''' </summary>
        Public ReadOnly Property Version As String = "16.0"
        Public ReadOnly Property Workbooks As New Workbooks(Me)
        Public ReadOnly Property ActiveWindow As New Window(Me)
        ''' <summary>The range last selected; its first cell is the active cell.</summary>
        Public Property Selection As Range

        Public ReadOnly Property Application As Application
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property ActiveCell As Range
            Get
                Return Selection?.Cell(1, 1)
            End Get
        End Property

        Public Sub Quit()
        End Sub
    End Class

    Public Class Window
        Private ReadOnly _app As Application

        Public Sub New(app As Application)
            _app = app
        End Sub

        ''' <summary>True freezes the rows above and the columns left of the active cell.</summary>
        Public WriteOnly Property FreezePanes As Boolean
            Set(value As Boolean)
                Dim c = _app.ActiveCell
                ' Setting False does nothing here, whereas Excel unfreezes the panes.
                If value Then c.X.Worksheet.SheetView.Freeze(c.Row - 1, c.Column - 1)
            End Set
        End Property
    End Class

    Public Class Workbooks
        Private ReadOnly _app As Application

        Public Sub New(app As Application)
            _app = app
        End Sub

        Public Function Open(fileName As String) As Workbook
            Return New Workbook(_app, New XLWorkbook(fileName), IO.Path.GetFileName(fileName))
        End Function

        ''' <summary>A new workbook, blank or a copy of the template file.</summary>
        Public Function Add(Optional template As String = Nothing) As Workbook
            If template IsNot Nothing Then Return New Workbook(_app, New XLWorkbook(template), IO.Path.GetFileNameWithoutExtension(template) & "1")
            Dim x As New XLWorkbook
            x.AddWorksheet("Sheet1")
            ' Every blank workbook is named Book1 here; Excel numbers them Book1, Book2 and so on.
            Return New Workbook(_app, x, "Book1")
        End Function
    End Class

    Public Class Workbook
        Friend ReadOnly X As XLWorkbook
        Private ReadOnly _sheets As New Dictionary(Of IXLWorksheet, Worksheet)
        Public ReadOnly Property Application As Application
        Public ReadOnly Property Name As String

        Public Sub New(app As Application, x As XLWorkbook, name As String)
            Me.X = x
            Application = app
            Me.Name = name
            app.Selection = Sheets(1).Range("A1")
        End Sub

        ''' <summary>The one wrapper of a sheet, so sheets compare and hash as the same object.</summary>
        Friend Function Sheet(ws As IXLWorksheet) As Worksheet
            If Not _sheets.ContainsKey(ws) Then _sheets.Add(ws, New Worksheet(Me, ws))
            Return _sheets(ws)
        End Function

        Public ReadOnly Property Sheets As Sheets
            Get
                Return New Sheets(Me)
            End Get
        End Property

        Public ReadOnly Property Names As Names
            Get
                Return New Names(Me, Nothing)
            End Get
        End Property

        Public Sub SaveAs(fileName As String)
            X.SaveAs(fileName)
        End Sub

        Public Sub Close()
            X.Dispose()
        End Sub
    End Class

    Public Class Sheets
        Implements IEnumerable
        Private ReadOnly _wb As Workbook

        Public Sub New(wb As Workbook)
            _wb = wb
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _wb.X.Worksheets.Count
            End Get
        End Property

        ''' <summary>By position (from 1) or by name.</summary>
        Default Public ReadOnly Property Item(index As Object) As Worksheet
            Get
                Return _wb.Sheet(If(TypeOf index Is String, _wb.X.Worksheet(CStr(index)), _wb.X.Worksheet(CInt(index))))
            End Get
        End Property

        Public Function Add(After As Worksheet) As Worksheet
            Dim n = Count + 1
            Do While _wb.X.Worksheets.Contains("Sheet" & n)
                n += 1
            Loop
            Return _wb.Sheet(_wb.X.Worksheets.Add("Sheet" & n, After.X.Position + 1))
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _wb.X.Worksheets.Select(Function(w) _wb.Sheet(w)).ToList().GetEnumerator()
        End Function
    End Class

    Public Class Worksheet
        Friend ReadOnly X As IXLWorksheet
        Public ReadOnly Property Parent As Workbook

        Public Sub New(wb As Workbook, ws As IXLWorksheet)
            Parent = wb
            X = ws
        End Sub

        Public ReadOnly Property Application As Application
            Get
                Return Parent.Application
            End Get
        End Property

        Public Property Name As String
            Get
                Return X.Name
            End Get
            Set(value As String)
                X.Name = value
            End Set
        End Property

        Public ReadOnly Property Visible As Boolean
            Get
                Return X.Visibility = XLWorksheetVisibility.Visible
            End Get
        End Property

        Public ReadOnly Property Names As Names
            Get
                Return New Names(Parent, Me)
            End Get
        End Property

        Public ReadOnly Property PageSetup As New PageSetup(Me)
        Public ReadOnly Property Hyperlinks As New Hyperlinks

        ''' <summary>An address such as "A1", "A:B" or "$A$1:$C$4", or the block between two ranges.</summary>
        Public ReadOnly Property Range(cell1 As Object, Optional cell2 As Range = Nothing) As Range
            Get
                If cell2 IsNot Nothing Then Return New Range(Me, X.Range(CType(cell1, Range).X.FirstCell().Address, cell2.X.LastCell().Address))
                Return New Range(Me, X.Range(CStr(cell1)))
            End Get
        End Property

        ''' <summary>One cell, or all cells without arguments; assigning sets the cell's value.</summary>
        Public Property Cells(Optional row As Integer = 0, Optional column As Integer = 0) As Object
            Get
                If row = 0 Then Return New Range(Me, X.AsRange())
                Return New Range(Me, X.Cell(row, column).AsRange())
            End Get
            Set(value As Object)
                CType(Cells(row, column), Range).Value = value
            End Set
        End Property

        Public ReadOnly Property Columns(address As String) As Range
            Get
                Return New Range(Me, X.Range(address))
            End Get
        End Property

        Public ReadOnly Property Rows(row As Integer) As Range
            Get
                Return New Range(Me, X.Row(row).AsRange())
            End Get
        End Property

        Public Sub [Select]()
            X.SetTabActive()
            ' The sheet's selection goes back to A1 here, whereas Excel keeps each sheet's last
            ' selection when the sheet is selected.
            Range("A1").Select()
        End Sub

        Public Shared Operator =(a As Worksheet, b As Worksheet) As Boolean
            Return a Is b
        End Operator

        Public Shared Operator <>(a As Worksheet, b As Worksheet) As Boolean
            Return a IsNot b
        End Operator
    End Class

    Public Class PageSetup
        Private ReadOnly _ws As Worksheet

        Public Sub New(ws As Worksheet)
            _ws = ws
        End Sub

        Private Shared Function GetText(item As IXLHFItem) As String
            Return If(item.GetText(XLHFOccurrence.OddPages), "")
        End Function

        Private Shared Sub SetText(item As IXLHFItem, value As String)
            item.Clear()
            item.AddText(value)
        End Sub

        Public Property LeftHeader As String
            Get
                Return GetText(_ws.X.PageSetup.Header.Left)
            End Get
            Set(value As String)
                SetText(_ws.X.PageSetup.Header.Left, value)
            End Set
        End Property

        Public Property CenterHeader As String
            Get
                Return GetText(_ws.X.PageSetup.Header.Center)
            End Get
            Set(value As String)
                SetText(_ws.X.PageSetup.Header.Center, value)
            End Set
        End Property

        Public Property RightHeader As String
            Get
                Return GetText(_ws.X.PageSetup.Header.Right)
            End Get
            Set(value As String)
                SetText(_ws.X.PageSetup.Header.Right, value)
            End Set
        End Property

        Public Property LeftFooter As String
            Get
                Return GetText(_ws.X.PageSetup.Footer.Left)
            End Get
            Set(value As String)
                SetText(_ws.X.PageSetup.Footer.Left, value)
            End Set
        End Property

        Public Property CenterFooter As String
            Get
                Return GetText(_ws.X.PageSetup.Footer.Center)
            End Get
            Set(value As String)
                SetText(_ws.X.PageSetup.Footer.Center, value)
            End Set
        End Property

        Public Property RightFooter As String
            Get
                Return GetText(_ws.X.PageSetup.Footer.Right)
            End Get
            Set(value As String)
                SetText(_ws.X.PageSetup.Footer.Right, value)
            End Set
        End Property
    End Class

    Public Class Hyperlinks
        Public Sub Add(anchor As Range, address As String, subAddress As String, screenTip As String)
            ' subAddress is ignored and the address must parse as an absolute URI, so a link that
            ' only points inside the workbook fails here; Excel accepts an empty address with a
            ' sub-address.
            anchor.X.FirstCell().SetHyperlink(New XLHyperlink(New Uri(address), screenTip))
        End Sub
    End Class

    ''' <summary>Workbook names (all of them, sheet names as "Sheet!Name") or one sheet's names.</summary>
    Public Class Names
        Implements IEnumerable
        Private ReadOnly _wb As Workbook
        Private ReadOnly _ws As Worksheet

        Public Sub New(wb As Workbook, ws As Worksheet)
            _wb = wb
            _ws = ws
        End Sub

        ''' <summary>The sheet a "Sheet!Name" belongs to (or this collection's), and the bare name.</summary>
        Private Function Owner(ByRef name As String) As Worksheet
            If Not name.Contains("!") Then Return _ws
            Dim sheet = name.Substring(0, name.IndexOf("!")).Trim("'"c)
            name = name.Substring(name.IndexOf("!") + 1)
            Return _wb.Sheet(_wb.X.Worksheet(sheet))
        End Function

        Default Public ReadOnly Property Item(name As String) As Name
            Get
                Dim ws = Owner(name)
                If ws Is Nothing Then Return New Name(_wb, _wb.X.DefinedNames.DefinedName(name))
                Return New Name(ws, ws.X.DefinedNames.DefinedName(name))
            End Get
        End Property

        Public Sub Add(name As String, refersTo As String)
            Dim ws = Owner(name)
            If ws Is Nothing Then _wb.X.DefinedNames.Add(name, refersTo.TrimStart("="c)) Else ws.X.DefinedNames.Add(name, refersTo.TrimStart("="c))
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Dim l As New List(Of Name)
            If _ws Is Nothing Then l.AddRange(_wb.X.DefinedNames.Select(Function(n) New Name(_wb, n)))
            For Each ws As Worksheet In _wb.Sheets
                If _ws Is Nothing OrElse _ws Is ws Then l.AddRange(ws.X.DefinedNames.Select(Function(n) New Name(ws, n)))
            Next
            Return l.GetEnumerator()
        End Function
    End Class

    Public Class Name
        Private ReadOnly X As IXLDefinedName
        ''' <summary>The workbook or the worksheet the name is defined in.</summary>
        Public ReadOnly Property Parent As Object

        Public Sub New(parent As Object, x As IXLDefinedName)
            Me.Parent = parent
            Me.X = x
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return If(TypeOf Parent Is Worksheet, CType(Parent, Worksheet).Name & "!", "") & X.Name
            End Get
        End Property

        Public ReadOnly Property RefersTo As String
            Get
                Return "=" & X.RefersTo
            End Get
        End Property

        Public ReadOnly Property RefersToRange As Range
            Get
                Dim r = X.Ranges.First()
                Dim wb = If(TypeOf Parent Is Worksheet, CType(Parent, Worksheet).Parent, CType(Parent, Workbook))
                Return New Range(wb.Sheet(r.Worksheet), r)
            End Get
        End Property

        Public Sub Delete()
            X.Delete()
        End Sub
    End Class

    Public Class Range
        Friend ReadOnly X As IXLRange
        Public ReadOnly Property Worksheet As Worksheet

        Public Sub New(ws As Worksheet, x As IXLRange)
            Worksheet = ws
            Me.X = x
        End Sub

        Friend Function Cell(row As Integer, column As Integer) As Range
            Return New Range(Worksheet, X.Cell(row, column).AsRange())
        End Function

        Public ReadOnly Property Parent As Worksheet
            Get
                Return Worksheet
            End Get
        End Property

        Public ReadOnly Property Row As Integer
            Get
                Return X.RangeAddress.FirstAddress.RowNumber
            End Get
        End Property

        Public ReadOnly Property Column As Integer
            Get
                Return X.RangeAddress.FirstAddress.ColumnNumber
            End Get
        End Property

        ''' <summary>"$A$1" for one cell, "$A$1:$B$2" for more.</summary>
        Public ReadOnly Property Address As String
            Get
                If X.RangeAddress.FirstAddress.Equals(X.RangeAddress.LastAddress) Then Return X.FirstCell().Address.ToStringFixed()
                Return X.RangeAddress.ToStringFixed()
            End Get
        End Property

        ''' <summary>The first cell's value; setting fills every cell, or the cells from a 2-D array.</summary>
        Public Property Value As Object
            Get
                ' Only the first cell is read here, while Excel returns a 2-D array for a range of
                ' several cells.
                Dim v = X.FirstCell().Value
                If v.IsBlank Then Return Nothing
                If v.IsBoolean Then Return v.GetBoolean()
                If v.IsDateTime Then Return v.GetDateTime()
                If v.IsUnifiedNumber Then Return v.GetUnifiedNumber()
                Return v.ToString(CultureInfo.CurrentCulture)
            End Get
            Set(value As Object)
                Dim a = TryCast(value, Object(,))
                If a Is Nothing Then
                    For Each c In X.Cells()
                        SetCell(c, value)
                    Next
                    Return
                End If
                ' Cells the array does not reach keep their content here; Excel fills the cells
                ' beyond a smaller array with #N/A.
                For r = 1 To Math.Min(X.RowCount(), a.GetLength(0))
                    For c = 1 To Math.Min(X.ColumnCount(), a.GetLength(1))
                        SetCell(X.Cell(r, c), a(r - 1, c - 1))
                    Next
                Next
            End Set
        End Property

        ''' <summary>As Excel takes typed input: "" empties, a leading ' keeps text, numbers in text become numbers unless the cell is formatted as text.</summary>
        Private Shared Sub SetCell(c As IXLCell, value As Object)
            Dim s = TryCast(value, String)
            Dim d As Double
            If s Is Nothing Then
                c.Value = XLCellValue.FromObject(value, CultureInfo.CurrentCulture)
            ElseIf s = "" Then
                c.Value = Blank.Value
            ElseIf s.StartsWith("'") Then
                c.Value = s.Substring(1)
                c.Style.IncludeQuotePrefix = True
            ElseIf c.Style.NumberFormat.Format <> "@" AndAlso Double.TryParse(s, NumberStyles.Float Or NumberStyles.AllowThousands, CultureInfo.CurrentCulture, d) Then
                c.Value = d
            Else
                c.Value = s
            End If
        End Sub

        ''' <summary>The style of the cells, or of whole columns or rows as such.</summary>
        Friend ReadOnly Property Style As IXLStyle
            Get
                If X.RowCount() = XLHelper.MaxRowNumber Then Return X.Worksheet.Columns(Column, X.RangeAddress.LastAddress.ColumnNumber).Style
                If X.ColumnCount() = XLHelper.MaxColumnNumber Then Return X.Worksheet.Rows(Row, X.RangeAddress.LastAddress.RowNumber).Style
                Return X.Style
            End Get
        End Property

        Public WriteOnly Property Formula As Object
            Set(value As Object)
                ' The value is stored as a value here, so a string such as "=A1+1" lands in the
                ' cell as text, whereas Excel stores it as a formula and shows its result.
                Me.Value = value
            End Set
        End Property

        Public WriteOnly Property NumberFormat As String
            Set(value As String)
                Style.NumberFormat.Format = value
            End Set
        End Property

        Public ReadOnly Property Interior As New Interior(Me)

        Public ReadOnly Property Font As Font
            Get
                Return New Font({Style.Font})
            End Get
        End Property

        ''' <summary>Part of the cell's text (start from 1), for formatting it.</summary>
        Public ReadOnly Property Characters(start As Integer, length As Integer) As Characters
            Get
                Dim rt = X.FirstCell().GetRichText()
                Return New Characters(rt.Substring(start - 1, Math.Min(length, rt.Length - start + 1)).Cast(Of IXLFontBase)())
            End Get
        End Property

        Public ReadOnly Property Columns As Range
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property Rows As Range
            Get
                Return Me
            End Get
        End Property

        Public Sub AutoFit()
            ' Whole columns are fitted to all their content, and Rows returns this same range, so
            ' Rows.AutoFit widens columns too; Excel fits only to the range's cells and, through
            ' Rows, adjusts row heights.
            X.Worksheet.Columns(Column, X.RangeAddress.LastAddress.ColumnNumber).AdjustToContents()
        End Sub

        ''' <summary>Inserts as many rows above, whole rows for a row range, else only under the range's columns.</summary>
        Public Sub Insert()
            ' Rows are always inserted and cells shifted down here; Excel, given no Shift
            ' argument, may shift cells right depending on the range's shape.
            If X.ColumnCount() = XLHelper.MaxColumnNumber Then X.Worksheet.Row(Row).InsertRowsAbove(X.RowCount()) Else X.InsertRowsAbove(X.RowCount())
        End Sub

        Public WriteOnly Property RowHeight As Double
            Set(value As Double)
                X.Worksheet.Rows(Row, X.RangeAddress.LastAddress.RowNumber).Height = value
            End Set
        End Property

        Public WriteOnly Property ColumnWidth As Double
            Set(value As Double)
                X.Worksheet.Columns(Column, X.RangeAddress.LastAddress.ColumnNumber).Width = value
            End Set
        End Property

        ''' <summary>-4160 top, -4108 centre, else bottom.</summary>
        Public WriteOnly Property VerticalAlignment As Integer
            Set(value As Integer)
                ' Justify and distributed codes also end up at the bottom here, unlike in Excel.
                Style.Alignment.Vertical = If(value = -4160, XLAlignmentVerticalValues.Top, If(value = -4108, XLAlignmentVerticalValues.Center, XLAlignmentVerticalValues.Bottom))
            End Set
        End Property

        Public WriteOnly Property WrapText As Boolean
            Set(value As Boolean)
                Style.Alignment.WrapText = value
            End Set
        End Property

        Public Sub Merge()
            X.Merge()
        End Sub

        Public ReadOnly Property Borders(index As Integer) As Border
            Get
                Return New Border(X, index)
            End Get
        End Property

        ''' <summary>11: the last used cell of the sheet.</summary>
        Public Function SpecialCells(type As Integer) As Range
            ' The type argument is ignored, so every call gives the last used cell; Excel returns
            ' other kinds of cells for other types, such as visible cells or constants.
            Dim used = X.Worksheet.RangeUsed()
            Return New Range(Worksheet, If(used Is Nothing, X.Worksheet.Cell(1, 1), used.LastCell()).AsRange())
        End Function

        Public Sub AutoFilter()
            ' The filter goes on the sheet's used range, not on the region around this range as in
            ' Excel.
            X.Worksheet.RangeUsed().SetAutoFilter()
        End Sub

        Public Sub [Select]()
            Worksheet.Application.Selection = Me
        End Sub

        ''' <summary>Clipboard only: nothing in the file.</summary>
        Public Sub Copy()
        End Sub
    End Class

    ''' <summary>Fill colours as Excel gives them: BGR numbers, 16777215 for no fill.</summary>
    Public Class Interior
        Private ReadOnly _r As Range

        Public Sub New(r As Range)
            _r = r
        End Sub

        Public Property Color As Double
            Get
                Dim f = _r.X.FirstCell().Style.Fill
                If f.PatternType = XLFillPatternValues.None Then Return 16777215
                Dim c = f.BackgroundColor
                Dim rgb = If(c.ColorType = XLColorType.Theme, _r.X.Worksheet.Workbook.Theme.ResolveThemeColor(c.ThemeColor).Color, c.Color)
                Return rgb.R + rgb.G * 256 + rgb.B * 65536
            End Get
            Set(value As Double)
                Dim v = CInt(value)
                _r.Style.Fill.SetPatternType(XLFillPatternValues.Solid).Fill.SetBackgroundColor(XLColor.FromArgb(v And 255, (v >> 8) And 255, (v >> 16) And 255))
            End Set
        End Property

        Public WriteOnly Property ColorIndex As Integer
            Set(value As Integer)
                If value > 0 Then
                    _r.Style.Fill.SetPatternType(XLFillPatternValues.Solid).Fill.SetBackgroundColor(XLColor.FromIndex(value))
                Else
                    _r.Style.Fill.PatternType = XLFillPatternValues.None
                End If
            End Set
        End Property

        Public WriteOnly Property PatternColorIndex As Integer
            Set(value As Integer)
                If value > 0 Then _r.Style.Fill.PatternColor = XLColor.FromIndex(value)
            End Set
        End Property
    End Class

    ''' <summary>The font of a range's cells or of part of a cell's text.</summary>
    Public Class Font
        Private ReadOnly _fonts As IEnumerable(Of IXLFontBase)

        Public Sub New(fonts As IEnumerable(Of IXLFontBase))
            _fonts = fonts.ToList()
        End Sub

        Public Property Size As Double
            Get
                Return _fonts.First().FontSize
            End Get
            Set(value As Double)
                For Each f In _fonts
                    f.FontSize = value
                Next
            End Set
        End Property

        Public WriteOnly Property Color As Integer
            Set(value As Integer)
                For Each f In _fonts
                    f.FontColor = XLColor.FromArgb(value And 255, (value >> 8) And 255, (value >> 16) And 255)
                Next
            End Set
        End Property

        Public WriteOnly Property FontStyle As String
            Set(value As String)
                For Each f In _fonts
                    f.Italic = value.Contains("Italic")
                    f.Bold = value.Contains("Bold")
                Next
            End Set
        End Property
    End Class

    Public Class Characters
        Public ReadOnly Property Font As Font

        Public Sub New(parts As IEnumerable(Of IXLFontBase))
            Font = New Font(parts)
        End Sub
    End Class

    ''' <summary>One edge of a range (7 left, 8 top, 9 bottom, 10 right); other edges and colours only hold their value.</summary>
    Public Class Border
        Private ReadOnly _r As IXLRange
        Private ReadOnly _index As Integer
        Public Property ThemeColor As Integer
        Public Property TintAndShade As Double
        Public Property Weight As Integer

        Public Sub New(r As IXLRange, index As Integer)
            _r = r
            _index = index
        End Sub

        ''' <summary>-4142 none, else a thin line.</summary>
        Public WriteOnly Property LineStyle As Integer
            Set(value As Integer)
                ' Every style but -4142 becomes thin, so dashed, dotted and double lines, and any
                ' Weight, all draw as a plain thin line, unlike in Excel.
                Dim s = If(value = -4142, XLBorderStyleValues.None, XLBorderStyleValues.Thin)
                Select Case _index
                    Case 7 : _r.FirstColumn().Style.Border.LeftBorder = s
                    Case 8 : _r.FirstRow().Style.Border.TopBorder = s
                    Case 9 : _r.LastRow().Style.Border.BottomBorder = s
                    Case 10 : _r.LastColumn().Style.Border.RightBorder = s
                End Select
            End Set
        End Property
    End Class

End Namespace
