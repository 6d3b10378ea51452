Partial Public Class ArbExcel

    ''' <summary>
    ''' The status callback gets progress text; ExportSurvey calls it from the thread-pool thread
    ''' that Task.Run uses, not from the caller's thread.
    ''' </summary>
    Public Delegate Sub dsUpdateStatus(message As String)

    ''' <summary>
    ''' Fills the Excel template with the survey, one row per tree (per work when worksOnly), and saves it as fileName.
    ''' </summary>
    Public Shared Function ExportSurvey(template As String, fileName As String, survey As Survey, sortByType As Boolean, worksOnly As Boolean, status As dsUpdateStatus) As Task(Of Object)
        ' All work runs inside Task.Run, so the task completes with the saved workbook, and an
        ' exception from opening, writing or saving faults the task instead of being thrown to the
        ' caller.
        Return Task.Run(Of Object)(
            Function()
                status("Opening template " & IO.Path.GetFileName(template))
                Dim xl As ArbEvolveExcelOutput = ValidateTemplate(template)
                Dim wkbk = xl.Workbook
                xl.WriteSurveyFields(wkbk, Nothing, survey)

                ' Non-trees are always dropped, and with worksOnly so are trees with no works; for
                ' example, three trees with 0, 2 and 1 works give two trees and three rows.
                Dim trees = (From t In survey.Trees Where Not t.IsNonTree AndAlso (Not worksOnly OrElse t.TreeWorks.Count > 0) Order By t.SortKeyUnique(sortByType, 0)).ToList
                ' Row 0 is the template's own heading row (GetOutputFirstRow), so trees start below it.
                Dim row As Integer = 1
                For i = 0 To trees.Count - 1
                    Dim t = trees(i)
                    ' i + 1 makes the position 1-based, so the first of three trees shows "(1 of
                    ' 3)".
                    status("Exporting tree " & t.TreeNoExport & " (" & (i + 1) & " of " & trees.Count & ")")
                    ' ExportLog is set before the tree is written, so it names the tree being
                    ' exported.
                    ArbEvolveExcelOutput.ExportLog = "tree " & t.TreeNoExport
                    If worksOnly Then
                        ' Each work gets its own row, so one tree's works sit on consecutive rows.
                        For Each w In t.TreeWorks
                            xl.WriteTreeToSheet(survey, t, w, row)
                            row += 1
                        Next
                    Else
                        xl.WriteTreeToSheet(survey, t, Nothing, row)
                        row += 1
                    End If
                Next
                ' The workbook-level pass gets the same filtered, sorted list that the per-row
                ' loop used.
                xl.WriteSurveyToWorkbook(wkbk, survey, trees, Nothing)

                status("Saving " & fileName)
                wkbk.SaveAs(fileName)
                Return wkbk
            End Function)
    End Function

    Partial Public Class ArbEvolveExcelOutput

        ''' <summary>
        ''' Category_* lists: trees whose category is the key.
        ''' </summary>
        Private Shared Function MatchTree_DefaultFieldName(t As Tree, key As String) As Boolean
            Return t.Category = key
        End Function

        Private Shared Function MatchTree_Retained(t As Tree, key As String) As Boolean
            Return t.Category = key AndAlso t.IsRetained
        End Function

        Private Shared Function MatchTree_Removed(t As Tree, key As String) As Boolean
            ' Retained and Removed split a category: a tree in the category matches exactly one of
            ' the two.
            Return t.Category = key AndAlso Not t.IsRetained
        End Function

        ''' <summary>
        ''' TreeType_* lists: trees of the type whose description is the key.
        ''' </summary>
        Private Shared Function MatchTree_TreeSpecies(t As Tree, key As String) As Boolean
            ' A tree with no TreeType gives no match instead of throwing.
            Return t.TreeType IsNot Nothing AndAlso t.TreeType.Description = key
        End Function

        Private Shared Function MatchTree_ObservationComment(t As Tree, key As String) As Boolean
            Return t.CurrentTreeSurvey.Comments.ContainsWord(key)
        End Function

        Private Shared Function MatchTree_ObservationWorkType(t As Tree, key As String) As Boolean
            Return t.TreeWorks.ContainsWord(key)
        End Function

    End Class

End Class

