' Opens an Excel template for output and wraps it in an ArbEvolveExcelOutput whose wsColumns
' describe the workbook's fields. ValidateTemplate resolves the path, attaches to a running Excel
' instance or starts one, and opens the workbook. It initialises the columns from the workbook and
' gives the workbook to each field before showing Excel. Setting HighlightFields queues a
' background worker that recolours or restores the fields' output ranges, keeping each range's
' first-seen colour. LogTime adds stopwatch segments per name into a shared dictionary.
Option Compare Text

Imports System.Runtime.Serialization.Formatters.Binary
Imports System.IO
Imports System.Data.SqlClient
Imports System.Windows.Threading
Imports mivoNor.OutputOptions
Imports mivoNor.arbInputOptions

Partial Public Class ArbExcel


    Private Const xlCenter = -4108
    Private Const xlLeft = -4131

    Public Shared Function ValidateTemplate(templateFilename As String) As ArbEvolveExcelOutput

        ' The "[Dropbox]" token is replaced before the existence check, so a path stored with the
        ' token is checked against the resolved folder.
        templateFilename = Replace(templateFilename, "[Dropbox]", XmlDataFile.DropboxFolder())
        If Not IO.File.Exists(templateFilename) Then Throw New ValidationException("Could not find template '" & templateFilename & "'")

        Dim app
        Try
            ' GetObject with no path reuses an Excel instance that is already running; when none
            ' is, it throws and a new instance is created instead.
            app = GetObject(, "Excel.Application")
        Catch ex As Exception
            app = CreateObject("Excel.Application")
        End Try


        Dim doc = app.Workbooks.Open(templateFilename)
        Dim wb As New ArbEvolveExcelOutput
        wb.InitialiseSheet(doc)
        wb.Workbook = doc
        ' Runs after InitialiseSheet, so each field gets the workbook and the AllNamedRanges of
        ' the initialised collection.
        For Each col In wb.Columns.ExcelFields
            col.Workbook = doc
            col.AllNamedRanges = wb.Columns.AllNamedRanges
        Next
        app.visible = True
        Return wb
    End Function
    Partial Public Class ArbEvolveExcelOutput

        Public Property Columns As New wsColumns
        Public Workbook
        Private _HighlightFields As Boolean
        Private tbwHighlightFields As TimedBackgroundWorker = New TimedBackgroundWorker("tbwHighlightFields", Sub()


                                                                                         For Each col In Columns.ExcelFields
                                                                                             For Each range In col.RangeOutputs

                                                                                                 If HighlightFields Then
                                                                                                     ' The colour is saved only once, so highlighting
                                                                                                     ' again never replaces the original with the
                                                                                                     ' highlight colour.
                                                                                                     If Not range.RangeAddress.OriginalColour.HasValue Then range.RangeAddress.OriginalColour = range.RangeAddress.Range.Interior.Color

                                                                                                     range.RangeAddress.Range.Interior.Color = 65535
                                                                                                 Else
                                                                                                     ' Ranges that were never highlighted have no saved
                                                                                                     ' colour and are left as they are.
                                                                                                     If range.RangeAddress.OriginalColour.HasValue Then range.RangeAddress.Range.Interior.Color = range.RangeAddress.OriginalColour.Value
                                                                                                 End If

                                                                                             Next
                                                                                         Next
                                                                                     End Sub)
        Sub InitialiseSheet(wkbk)
            Columns.MissingColumns = ""
            Columns.InitialiseOutputs(wkbk)
        End Sub
        Sub InitialiseDocument(doc)
            Columns.MissingColumns = ""

        End Sub

        Public Property HighlightFields As Boolean
            Get
                Return _HighlightFields
            End Get
            Set(value As Boolean)
                _HighlightFields = value
                ' The recolouring runs on the worker rather than in the setter; the worker reads
                ' HighlightFields when it runs.
                tbwHighlightFields.TriggerWork()
            End Set
        End Property

        Public Shared dicTimes As New Dictionary(Of String, Integer)
        Private Sub LogTime(name As String, sw As Stopwatch)
            sw.Stop()
            ' Times are recorded only where EH.IsAccordPC holds; elsewhere the stopwatch is left
            ' stopped.
            If Not EH.IsAccordPC Then Exit Sub


            If dicTimes.ContainsKey(name) Then
                dicTimes(name) += sw.ElapsedMilliseconds
            Else
                dicTimes.Add(name, sw.ElapsedMilliseconds)
            End If
            ' Reset and Start make the next call measure from here, so successive calls time
            ' consecutive steps.
            sw.Reset()
            sw.Start()
        End Sub

        Public Shared Property ExportLog As String
        Public Shared Property ExportExceptions As New List(Of Exception)
    End Class
End Class
