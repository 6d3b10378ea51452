' Stand-in for Word automation: the late-bound "Word.Application" the program creates. Documents are
' .docx files edited in memory through DocumentFormat.OpenXml; pasting and printing do nothing.
Imports System.IO
Imports System.Runtime.InteropServices
Imports ClosedXML.Excel
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports W = DocumentFormat.OpenXml.Wordprocessing

Namespace OfficeStandIn.Word

    <ProgId("Word.Application")>
    Public Class Application
        Public Property Visible As Boolean
        ''' <summary>
        ''' Fixed here, whereas Word reports the version that is installed.
        ''' </summary>
        Public ReadOnly Property Version As String = "16.0"
        Public ReadOnly Property DefaultSaveFormat As String = ""
        Public ReadOnly Property Documents As New Documents(Me)
        Public Property ActiveDocument As Document
        Public Property Selection As Range
    End Class

    Public Class Documents
        Private ReadOnly _app As Application

        Public Sub New(app As Application)
            _app = app
        End Sub

        ''' <summary>Reads the file into memory; it is written back only by Close(True).</summary>
        Public Function Open(FileName As String, Optional [ReadOnly] As Boolean = False) As Document
            ' The ReadOnly argument is ignored here, while Word opens the document read-only when
            ' it is True.
            _app.ActiveDocument = New Document(_app, File.ReadAllBytes(FileName), FileName)
            Return _app.ActiveDocument
        End Function
    End Class

    Public Class Document
        Private ReadOnly _ms As New MemoryStream
        Private _path As String
        Friend ReadOnly Pkg As WordprocessingDocument
        Public ReadOnly Property Application As Application
        Public ReadOnly Property MailMerge As MailMerge

        Public Sub New(app As Application, bytes As Byte(), path As String)
            Application = app
            _path = path
            _ms.Write(bytes, 0, bytes.Length)
            Pkg = WordprocessingDocument.Open(_ms, True)
            MailMerge = New MailMerge(Me)
        End Sub

        Friend ReadOnly Property Body As W.Body
            Get
                Return Pkg.MainDocumentPart.Document.Body
            End Get
        End Property

        Friend Function Bytes() As Byte()
            Pkg.Save()
            Return _ms.ToArray()
        End Function

        Public ReadOnly Property Fields As List(Of Field)
            Get
                Return FieldRuns(Body).Select(Function(f) New Field(f.Key)).ToList()
            End Get
        End Property

        ''' <summary>Each field in the element: its code and the runs (or simple field) that make it.</summary>
        Friend Shared Function FieldRuns(root As OpenXmlElement) As List(Of KeyValuePair(Of String, List(Of OpenXmlElement)))
            Dim l As New List(Of KeyValuePair(Of String, List(Of OpenXmlElement)))
            Dim runs As List(Of OpenXmlElement) = Nothing
            For Each e In root.Descendants().ToList()
                If TypeOf e Is W.SimpleField Then
                    l.Add(New KeyValuePair(Of String, List(Of OpenXmlElement))(CType(e, W.SimpleField).Instruction.Value.Trim(), New List(Of OpenXmlElement) From {e}))
                ElseIf TypeOf e Is W.Run Then
                    Dim fc = e.GetFirstChild(Of W.FieldChar)()
                    If fc IsNot Nothing AndAlso fc.FieldCharType.Value = W.FieldCharValues.Begin Then runs = New List(Of OpenXmlElement)
                    If runs IsNot Nothing Then runs.Add(e)
                    If fc IsNot Nothing AndAlso fc.FieldCharType.Value = W.FieldCharValues.End AndAlso runs IsNot Nothing Then
                        l.Add(New KeyValuePair(Of String, List(Of OpenXmlElement))(String.Concat(runs.SelectMany(Function(r) r.Elements(Of W.FieldCode)()).Select(Function(c) c.Text)).Trim(), runs))
                        runs = Nothing
                    End If
                End If
            Next
            Return l
        End Function

        Public ReadOnly Property Content As Range
            Get
                Return New Range(Me)
            End Get
        End Property

        Public Function Range() As Range
            Return New Range(Me)
        End Function

        Public Sub SaveAs(FileName As String)
            If FileName.ToLower().EndsWith(".docx") AndAlso Pkg.DocumentType = WordprocessingDocumentType.Template Then Pkg.ChangeDocumentType(WordprocessingDocumentType.Document)
            File.WriteAllBytes(FileName, Bytes())
            _path = FileName
        End Sub

        Public Sub Close(Optional SaveChanges As Boolean = False)
            ' Leaving out SaveChanges discards the changes here, whereas Word asks the user
            ' whether to save them.
            If SaveChanges Then File.WriteAllBytes(_path, Bytes())
            Pkg.Dispose()
            If Application.ActiveDocument Is Me Then Application.ActiveDocument = Nothing
        End Sub
    End Class

    Public Class Field
        Public ReadOnly Property Code As String

        Public Sub New(code As String)
            Me.Code = code
        End Sub

        ''' <summary>Needs page layout: nothing in the file.</summary>
        Public Sub Update()
        End Sub
    End Class

    ''' <summary>The main text of a document.</summary>
    Public Class Range
        Private ReadOnly _doc As Document

        Public ReadOnly Property Find As Find

        Public Sub New(doc As Document)
            _doc = doc
            Find = New Find(doc)
        End Sub

        Public Sub [Select]()
            _doc.Application.Selection = Me
        End Sub

        ''' <summary>Pastes the clipboard: nothing in the file.</summary>
        Public Sub PasteExcelTable(linkedToExcel As Boolean, wordFormatting As Boolean, rtf As Boolean)
        End Sub
    End Class

    Public Class Replacement
        Public Property Text As String
    End Class

    Public Class Find
        Private ReadOnly _doc As Document
        Public Property Text As String
        Public ReadOnly Property Replacement As New Replacement
        Public Property Found As Boolean

        Public Sub New(doc As Document)
            _doc = doc
        End Sub

        Public Sub ClearFormatting()
        End Sub

        ''' <summary>Finds Text in the document's paragraphs, ignoring case; Replace 1 replaces the first, 2 all.</summary>
        Public Function Execute(Optional FindText As String = Nothing, Optional ReplaceWith As String = Nothing, Optional Replace As Integer = 0, Optional Wrap As Integer = 0) As Boolean
            ' Wrap is ignored and the whole body is always searched, whatever range this Find came
            ' from, while Word searches only the range and wraps as Wrap says.
            If FindText IsNot Nothing Then Text = FindText
            If ReplaceWith IsNot Nothing Then Replacement.Text = ReplaceWith
            Found = False
            For Each p In _doc.Body.Descendants(Of W.Paragraph)()
                Dim from = 0
                Do
                    Dim ts = p.Descendants(Of W.Text)().ToList()
                    Dim i = String.Concat(ts.Select(Function(t) t.Text)).IndexOf(Text, from, StringComparison.OrdinalIgnoreCase)
                    If i < 0 Then Exit Do
                    Found = True
                    If Replace = 0 Then Return True
                    Dim pos = 0, left = Text.Length
                    For Each t In ts
                        Dim len = t.Text.Length
                        If left > 0 AndAlso pos + len > i Then
                            Dim st = System.Math.Max(0, i - pos), n = System.Math.Min(len - st, left)
                            t.Text = t.Text.Substring(0, st) & If(left = Text.Length, Replacement.Text, "") & t.Text.Substring(st + n)
                            t.Space = SpaceProcessingModeValues.Preserve
                            left -= n
                        End If
                        pos += len
                    Next
                    If Replace = 1 Then Return True
                    from = i + If(Replacement.Text, "").Length
                Loop
            Next
            Return Found
        End Function
    End Class

    Public Class DataSource
        Public Property FirstRecord As Integer = 1
        ''' <summary>Below 1: up to the last record.</summary>
        Public Property LastRecord As Integer
    End Class

    ''' <summary>Merges the rows of a sheet of an .xlsx into copies of the document's text.</summary>
    Public Class MailMerge
        Private ReadOnly _doc As Document
        Private _rows As List(Of Dictionary(Of String, String))
        Public Property MainDocumentType As Integer
        Public Property SuppressBlankLines As Boolean
        ''' <summary>0 a new document, 1 the printer (nothing is made).</summary>
        Public Property Destination As Integer
        Public ReadOnly Property DataSource As New DataSource

        Public Sub New(doc As Document)
            _doc = doc
        End Sub

        ''' <summary>Reads the sheet named in SQLStatement ("... FROM `Sheet$`"): the first row names the fields.</summary>
        Public Sub OpenDataSource(Name As String, Optional ConfirmConversions As Boolean = False, Optional [ReadOnly] As Boolean = False, Optional LinkToSource As Boolean = False,
                                  Optional AddToRecentFiles As Boolean = False, Optional PasswordDocument As String = "", Optional PasswordTemplate As String = "",
                                  Optional WritePasswordDocument As String = "", Optional WritePasswordTemplate As String = "", Optional Revert As Boolean = False,
                                  Optional Format As Integer = 0, Optional SQLStatement As String = "")
            ' Only Name and the sheet name in SQLStatement are used, so a WHERE or ORDER BY in the
            ' statement has no effect here, while Word runs the query to pick and sort the
            ' records.
            Using wb As New XLWorkbook(Name)
                Dim ws = wb.Worksheet(SQLStatement.Split("`"c)(1).TrimEnd("$"c))
                Dim rows = ws.RangeUsed().Rows().ToList()
                _rows = rows.Skip(1).Select(Function(r) rows(0).Cells().ToDictionary(Function(h) Key(h.GetString()), Function(h) r.Cell(h.Address.ColumnNumber - rows(0).FirstCell().Address.ColumnNumber + 1).GetFormattedString())).ToList()
            End Using
        End Sub

        ''' <summary>Field names match headings without spaces or underscores, ignoring case.</summary>
        Private Shared Function Key(name As String) As String
            Return name.Replace(" ", "").Replace("_", "").ToLower()
        End Function

        ''' <summary>To a new document (made the active one): the text once per record, each on a new page.</summary>
        Public Sub Execute(Optional Pause As Boolean = False)
            ' Any destination other than 0 makes nothing here, including e-mail and fax, while
            ' Word sends the merged records there.
            If Destination <> 0 Then Return
            Dim merged As New Document(_doc.Application, _doc.Bytes(), Nothing)
            Dim body = merged.Body
            Dim sect = body.GetFirstChild(Of W.SectionProperties)()
            Dim parts = body.ChildElements.Where(Function(e) e IsNot sect).ToList()
            body.RemoveAllChildren()
            Dim last = If(DataSource.LastRecord < 1, _rows.Count, System.Math.Min(DataSource.LastRecord, _rows.Count))
            For n = DataSource.FirstRecord To last
                If n > DataSource.FirstRecord Then body.Append(New W.Paragraph(New W.Run(New W.Break With {.Type = W.BreakValues.Page})))
                Dim copy As New W.Body(parts.Select(Function(e) e.CloneNode(True)))
                For Each f In Document.FieldRuns(copy)
                    If Not f.Key.StartsWith("MERGEFIELD") Then Continue For
                    Dim name = f.Key.Substring(10).Trim()
                    name = If(name.StartsWith(""""), name.Split(""""c)(1), name.Split(" "c)(0))
                    Dim value = ""
                    _rows(n - 1).TryGetValue(Key(name), value)
                    Dim p = f.Value(0).Ancestors(Of W.Paragraph)().FirstOrDefault()
                    Dim rPr = f.Value(0).Descendants(Of W.RunProperties)().FirstOrDefault()
                    f.Value(0).InsertBeforeSelf(New W.Run(If(rPr?.CloneNode(True), New W.RunProperties()), New W.Text(value) With {.Space = SpaceProcessingModeValues.Preserve}))
                    f.Value.ForEach(Sub(e) e.Remove())
                    If SuppressBlankLines AndAlso p IsNot Nothing AndAlso p.InnerText = "" Then p.Remove()
                Next
                For Each e In copy.ChildElements.ToList()
                    e.Remove()
                    body.Append(e)
                Next
            Next
            If sect IsNot Nothing Then body.Append(sect)
            _doc.Application.ActiveDocument = merged
        End Sub
    End Class

End Namespace
