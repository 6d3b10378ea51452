' Writes tree survey data into an Excel workbook through late-bound objects. WriteSurveyToWorkbook
' puts one field's value into each of that field's single-output named ranges. It also puts the
' same text in place of the field's placeholder in every sheet's page headers and footers.
' SetValue writes one cell addressed by column letter and row number. SetSpecies builds each
' species cell for a tree row and italicises Latin names. From the first species it also fills the
' ultimate height and water demand columns, using the shared Columns and Settings.
Imports mivoNor.arbDBStatic
Partial Public Class ArbExcel

    Partial Public Class ArbEvolveExcelOutput

        ''' <summary>
        ''' Range outputs flagged IsNotSingleOutput are skipped. For each remaining output, the cell
        ''' is written first and then the header and footer text of every sheet is rewritten, so a
        ''' field with several outputs repeats the sheet pass once per output.
        ''' </summary>
        Private Sub WriteSurveyToWorkbook(field As wsColumns.OutputColumn, wkbk As Object, value As Object)
            Dim original As Object = value
            For Each rangeAddress As wsColumns.OutputColumn.RangeOutput In field.RangeOutputs
                If Not rangeAddress.IsNotSingleOutput Then
                    Dim range As NamedRange = rangeAddress.RangeAddress
                    ' The value is rebuilt from the original on every pass, because the body below
                    ' turns it into padded text. Nothing becomes an empty string.
                    value = If(original, "")
                    ' The cell first gets the plain text. A Date is then written again as the raw
                    ' value so the cell keeps a real date, while the header text uses
                    ' ExcelSurveyDateFormat wrapped in spaces.
                    If range IsNot Nothing Then range.Range.Value = value.ToString
                    If TypeOf value Is Date Then
                        If range IsNot Nothing Then range.Range.Value = value
                        value = " " & CDate(value).ToString(Settings.ExcelSurveyDateFormat) & " "
                    End If
                    value = value.ToString
                    ' A leading space goes in front of text that starts with a digit, so "12 Oak
                    ' Road" becomes " 12 Oak Road" before it is spliced into the header code
                    ' string. An empty string fails the > "" test and is left alone.
                    If value > "" AndAlso IsNumeric(value.substring(0, 1)) Then value = " " & value
                    wkbk.Application.ScreenUpdating = True
                    For Each sht In wkbk.Sheets
                        ' Each of the six header and footer sections is checked and replaced on
                        ' its own, and every occurrence of the placeholder is replaced. Any
                        ' failure is rethrown as an ApplicationException naming the sheet,
                        ' placeholder and value, which stops the remaining sheets and outputs.
                        Try
                            If sht.PageSetup.LeftHeader.ToString.Contains(field.NamedRangeReplace) Then sht.PageSetup.LeftHeader = sht.PageSetup.LeftHeader.ToString.Replace(field.NamedRangeReplace, value)
                        Catch ex As Exception
                            Throw New ApplicationException("Could not update left header in sheet '" & sht.Name & "' '" & field.NamedRangeReplace & "' with '" & value & "'", ex)
                        End Try
                        Try
                            If sht.PageSetup.CenterHeader.ToString.Contains(field.NamedRangeReplace) Then sht.PageSetup.CenterHeader = sht.PageSetup.CenterHeader.ToString.Replace(field.NamedRangeReplace, value)
                        Catch ex As Exception
                            Throw New ApplicationException("Could not update centre header in sheet '" & sht.Name & "' '" & field.NamedRangeReplace & "' with '" & value & "'", ex)
                        End Try
                        Try
                            If sht.PageSetup.RightHeader.ToString.Contains(field.NamedRangeReplace) Then sht.PageSetup.RightHeader = sht.PageSetup.RightHeader.ToString.Replace(field.NamedRangeReplace, value)
                        Catch ex As Exception
                            Throw New ApplicationException("Could not update right header in sheet '" & sht.Name & "' '" & field.NamedRangeReplace & "' with '" & value & "'", ex)
                        End Try

                        Try
                            If sht.PageSetup.LeftFooter.ToString.Contains(field.NamedRangeReplace) Then sht.PageSetup.LeftFooter = sht.PageSetup.LeftFooter.ToString.Replace(field.NamedRangeReplace, value)
                        Catch ex As Exception
                            Throw New ApplicationException("Could not update left footer in sheet '" & sht.Name & "' '" & field.NamedRangeReplace & "' with '" & value & "'", ex)
                        End Try
                        Try
                            If sht.PageSetup.CenterFooter.ToString.Contains(field.NamedRangeReplace) Then sht.PageSetup.CenterFooter = sht.PageSetup.CenterFooter.ToString.Replace(field.NamedRangeReplace, value)
                        Catch ex As Exception
                            Throw New ApplicationException("Could not update centre footer in sheet '" & sht.Name & "' '" & field.NamedRangeReplace & "' with '" & value & "'", ex)
                        End Try
                        Try
                            If sht.PageSetup.RightFooter.ToString.Contains(field.NamedRangeReplace) Then sht.PageSetup.RightFooter = sht.PageSetup.RightFooter.ToString.Replace(field.NamedRangeReplace, value)
                        Catch ex As Exception
                            Throw New ApplicationException("Could not update right footer in sheet '" & sht.Name & "' '" & field.NamedRangeReplace & "' with '" & value & "'", ex)
                        End Try
                    Next
                End If
            Next
        End Sub


        ''' <summary>
        ''' Builds an A1 address by concatenation, so "C" and 5 give "C5". An IQStaticItem's
        ''' Description goes in as a formula prefixed with an apostrophe, so Excel keeps it as
        ''' literal text. The Range is returned so callers can format it.
        ''' </summary>
        Private Function SetValue(ByVal wkst As Object, ByVal column As String, ByVal row As Long, ByVal value As Object) As Object
            If value Is Nothing Then
                wkst.Range(column & row).Value = ""
            ElseIf TypeOf value Is IQStaticItem Then
                wkst.Range(column & row).Formula = "'" & CType(value, IQStaticItem).Description
            Else
                wkst.Range(column & row).Value = value.ToString
            End If
            Return wkst.Range(column & row)
        End Function

        Private Sub SetSpecies(ByVal treeItem As Tree, ByVal speciesColumn As wsColumns.OutputColumn, ByVal row As Long, ByVal useLatin As Species.ExportOptions, ByVal bCompact As Boolean, bAddToComments As Boolean)
            If Not speciesColumn.Exists Then Exit Sub
            ' UseDefault is resolved from Settings before use, so the CommandAndLatin test further
            ' down sees the option actually in force.
            If useLatin = Species.ExportOptions.UseDefault Then useLatin = Settings.ExportOption
            ' With no species or an empty summary only the species cell is blanked. The ultimate
            ' height and water demand columns are not touched in this case.
            If treeItem.Species.Count = 0 OrElse treeItem.SpeciesSummary = "" Then
                If speciesColumn.Exists Then _
                    speciesColumn.SetValue(row, Function() "")
            Else
                Dim bCompactHasNumber As Boolean
                For Each rangeAddress As wsColumns.OutputColumn.RangeOutput In speciesColumn.RangeOutputs
                    Dim wkst = speciesColumn.GetCell(rangeAddress, row)
                    ' In compact mode with more than one species, the cell is first given the
                    ' Comments column value for the same output and row, or cleared when there is
                    ' no Comments column.
                    If bCompact And treeItem.Species.Count > 1 Then
                        bCompactHasNumber = True
                        If Columns.Comments.Exists Then
                            wkst.Value = Columns.Comments.GetCell(rangeAddress, row).Value
                        Else
                            wkst.Value = vbNullString
                        End If
                    End If
                    Dim italicStarts As New List(Of XlItalics)
                    Dim summary As String
                    If Not wkst Is Nothing Then
                        summary = ""
                        For Each spec In treeItem.Species
                            If spec.Species IsNot Nothing Then
                                If spec.Species.Description = "Unidentifiable" Then
                                    HighlightCell(wkst, True)
                                End If
                            End If
                            ' The last species, found by reference against the final list item, is
                            ' joined with " and " and earlier ones with ", ". Species A, B and C
                            ' give "A, B and C".
                            If summary > "" And spec Is treeItem.Species(treeItem.Species.Count - 1) Then
                                summary = summary & " and "
                            ElseIf summary > "" Then
                                summary = summary & ", "
                            ElseIf bCompactHasNumber Then
                                summary = ""
                            Else
                                summary = ""
                            End If
                            ' Each part is the tree ID text followed by the species name, trimmed.
                            ' When Species is Nothing only the tree ID remains.
                            summary = summary & (Tree.TreeIDToString(spec.TreeNo, "") & " " & If(spec.Species IsNot Nothing, spec.Species.GetSpeciesName(useLatin), "")).Trim
                            If useLatin = Species.ExportOptions.CommandAndLatin AndAlso spec.Species IsNot Nothing Then
                                ' Offsets are taken before any "(xN)" suffix is added. For a
                                ' summary of length 30 with a Latin name of length 12, the values
                                ' are 18 and 12.
                                italicStarts.Add(New XlItalics With {.FromPoint = Len(summary) - Len(spec.Species.SpeciesLatin), .ToPoint = Len(spec.Species.SpeciesLatin)})
                            End If

                            ' The quantity suffix is added only when the tree lists more than one
                            ' species, so an entry becomes "T3 Oak (x4)".
                            If spec.Quantity > 1 AndAlso treeItem.Species.Count > 1 Then summary &= " (x" & spec.Quantity & ")"
                        Next
                        wkst.Value = summary
                        For Each italicMark In italicStarts
                            ' Characters takes a start and a length, matching FromPoint and
                            ' ToPoint. Italics are applied only after the whole summary is
                            ' written, because the offsets refer to the final cell text.
                            wkst.Characters(italicMark.FromPoint, italicMark.ToPoint).Font.FontStyle = "Italic"
                        Next
                    End If
                Next
                ' Height and water demand come only from the first species, and the cell is
                ' blanked when that species is missing or its value is zero. The water demand
                ' written is the tree's WaterDemand, gated on the first species' WaterDemandID.
                If Columns.UltimateHeight.Exists Then
                    If treeItem.Species(0).Species IsNot Nothing AndAlso treeItem.Species(0).Species.UltimateHeight > 0 Then
                        Columns.UltimateHeight.SetValue(row, Function() treeItem.Species(0).Species.UltimateHeight)
                    Else
                        Columns.UltimateHeight.SetValue(row, Function() "")
                    End If
                End If
                If Columns.WaterDemand.Exists Then
                    If treeItem.Species(0).Species IsNot Nothing AndAlso treeItem.Species(0).Species.WaterDemandID > 0 Then
                        Columns.WaterDemand.SetValue(row, Function() treeItem.WaterDemand)
                    Else
                        Columns.WaterDemand.SetValue(row, Function() "")
                    End If
                End If

            End If

        End Sub


    End Class

End Class
