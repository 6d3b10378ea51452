' Writes one tree's survey data into a single row of an Excel output sheet, inside the nested
' ArbEvolveExcelOutput class. WriteTreeToSheet walks the configured Columns in a fixed order. Many
' columns are tested with Exists first, and each value is handed to SetValue as a lambda for the
' given row; a few columns also get direct cell formatting through GetCell and their RangeOutputs.
' When a TreeWork is passed, the works columns describe that one work item; otherwise they
' summarise all of the tree's works. LogTime checkpoints label each section, and any exception is
' wrapped with the current ExportLog text and added to ExportExceptions instead of escaping.
Imports arbDB
Imports Microsoft.Office.Interop
Imports System.Collections.ObjectModel
Imports TelerikDemo._PriorityGrid
Imports arbData
Imports System.Drawing
Imports System.Windows
Imports devDept.Geometry
Imports System.Printing
Imports arbDBLib
Imports System.Windows.Media
Imports devDept.Eyeshot.Entities
Imports arbDBModel.clsHTML

Partial Public Class ArbExcel

#Region "Output"

    Partial Public Class ArbEvolveExcelOutput

#Region "Write Output Data"

        ''' <summary>
        ''' Fills the cells of one sheet row for the tree. The survey argument is used only for the
        ''' Site test near the end; every other survey-level value is read from
        ''' tree.CurrentTreeSurvey.Survey. Passing Nothing for work selects the tree-wide works
        ''' summaries.
        ''' </summary>
        Sub WriteTreeToSheet(ByVal survey As Survey, ByVal tree As Tree, ByVal work As TreeWork, ByVal row As Integer)
            Try

                ' The export log text and exception list are placed on wsColumns.OutputColumn
                ' before any column is written, so column writes for this tree see the same
                ' context that the Catch block reports.
                wsColumns.OutputColumn.ExportLog = ExportLog
                wsColumns.OutputColumn.ExportExceptions = ExportExceptions
                ' The stopwatch runs for the whole method. Each LogTime call passes a label (A, B,
                ' C1 and so on) marking the section just finished, so slow sections can be told
                ' apart.
                Dim tim As New Stopwatch
                tim.Start()

                If Columns.TreeNo.Exists Then
                    ' A column can map to several output ranges. Every range gets the text format
                    ' before the value is written below, so the value arrives in a cell that is
                    ' already formatted as text.
                    For Each location In Columns.TreeNo.RangeOutputs
                        Columns.TreeNo.GetCell(location, row).NumberFormat = "@" ' For tree/stem numbers to keep their formatting in Excel and not get turned into a date and avoid #'s.
                    Next
                    ' Only one of the two tree number properties is used per row. The choice
                    ' depends on whether TreePrefix is an output column, not on whether this tree
                    ' has a prefix.
                    If Columns.TreePrefix.Exists Then
                        Columns.TreeNo.SetValue(row, Function() tree.TreeNoExport)
                    Else
                        Columns.TreeNo.SetValue(row, Function() tree.TreeNoSummaryWithoutPrefix)
                    End If
                End If
                LogTime("A", tim)

                Columns.TreeID.SetValue(row, Function() tree.TreeReference)

                Columns.TreeGUID.SetValue(row, Function() tree.TreeGUID.ToString)
                Columns.TreePrefix.SetValue(row, Function() tree.TreeNoPrefix)
                ' A single tree leaves the count cell blank, and any other count is written as
                ' text. For example, NumberOfTrees 1 gives "" and 3 gives "3".
                If Columns.TreeCount.Exists Then Columns.TreeCount.SetValue(row, Function() If(tree.NumberOfTrees = 1, "", CStr(tree.NumberOfTrees)))
                Columns.TagNo.SetValue(row, Function() tree.TagNo)
                Columns.TPONo.SetValue(row, Function() tree.TPO)
                LogTime("B", tim)

                ' Comments is written here from CommentsSummary, and again further down from
                ' CommentsWork when the column exists.
                Columns.Comments.SetValue(row, Function() tree.CommentsSummary)
                LogTime("C1", tim)

                ' The same SetSpecies helper fills all three species columns. The calls differ
                ' only in the export option: default naming, Latin only, or common only.
                SetSpecies(tree, Columns.Species, row, Species.ExportOptions.UseDefault, True, True)
                LogTime("C2", tim)
                SetSpecies(tree, Columns.Species_Botanical, row, Species.ExportOptions.LatinOnly, True, True)
                LogTime("C3", tim)
                SetSpecies(tree, Columns.Species_Common, row, Species.ExportOptions.CommonOnly, True, True)
                LogTime("C4", tim)
                Columns.Height.SetValue(row, Function() tree.CurrentTreeSurvey.Heights.SummaryXL)
                LogTime("C5", tim)

                ' Heights that are not positive are written as 0. For example, -1 or 0 exports 0,
                ' while 12.5 exports 12.5.
                Columns.Height_xM.SetValue(row, Function() If(tree.Height > 0, tree.Height, 0))

                LogTime("C", tim)

                ' The RPA calculation collection is taken once per tree. Both RPA loops below
                ' reuse it, so WriteRPA gets the same result for every output range.
                Dim RPARadius As TreeTrunk.Collection.RPACalculation.Collection = tree.CurrentTreeSurvey.Trunks.TrunksRPARadius

                If Columns.Stem.Exists Then
                    Columns.Stem.SetValue(row, Function() tree.CurrentTreeSurvey.TrunkSummaryXL)
                End If

                LogTime("D", tim)

                If Columns.Stems.Exists Then
                    Columns.Stems.SetValue(row, Function() tree.CurrentTreeSurvey.StemCount)
                End If

                ' Stems are addressed by their 1-based position through OutputStem. Only the first
                ' five have dedicated columns here, so a sixth stem gets no column of its own.
                If Columns.Stem1.Exists Then OutputStem(Columns.Stem1, tree, 1, row)
                If Columns.Stem2.Exists Then OutputStem(Columns.Stem2, tree, 2, row)
                If Columns.Stem3.Exists Then OutputStem(Columns.Stem3, tree, 3, row)
                If Columns.Stem4.Exists Then OutputStem(Columns.Stem4, tree, 4, row)
                If Columns.Stem5.Exists Then OutputStem(Columns.Stem5, tree, 5, row)

                If Columns.DBh.Exists Then
                    Columns.DBh.SetValue(row, Function() tree.CurrentTreeSurvey.TrunkDBHSummary)
                End If
                LogTime("E", tim)

                If Columns.RCS.Exists Then
                    ' The crown spread text is built before SetValue, so the lambda returns the
                    ' finished string.
                    Dim RCSText = tree.CurrentTreeSurvey.RadialCrownSpread.SummaryExcel

                    ' A source tree reference is added on a new line when RCSFrom is non-empty and
                    ' not "All". For example, RCSFrom "12" gives the summary, a line feed, then
                    ' "from #12". Under VB string comparison, the > "" test treats Nothing as
                    ' empty.
                    If tree.CurrentTreeSurvey.RCSFrom > "" And tree.CurrentTreeSurvey.RCSFrom <> "All" Then RCSText += vbLf & "from #" & tree.CurrentTreeSurvey.RCSFrom
                    Columns.RCS.SetValue(row, Function() RCSText)
                End If
                If Columns.RCS_KS.Exists Then
                    ' RCS_KS takes CompassAverage, while each compass column below writes the
                    ' single radial spread value for its own direction.
                    Columns.RCS_KS.SetValue(row, Function() tree.CurrentTreeSurvey.RadialCrownSpread.CompassAverage)
                End If
                If Columns.RCS_N.Exists Then
                    Columns.RCS_N.SetValue(row, Function() tree.CurrentTreeSurvey.RadialCrownSpread.N)
                End If
                If Columns.RCS_NE.Exists Then
                    Columns.RCS_NE.SetValue(row, Function() tree.CurrentTreeSurvey.RadialCrownSpread.NE)
                End If
                If Columns.RCS_E.Exists Then
                    Columns.RCS_E.SetValue(row, Function() tree.CurrentTreeSurvey.RadialCrownSpread.E)
                End If
                If Columns.RCS_SE.Exists Then
                    Columns.RCS_SE.SetValue(row, Function() tree.CurrentTreeSurvey.RadialCrownSpread.SE)
                End If
                If Columns.RCS_S.Exists Then
                    Columns.RCS_S.SetValue(row, Function() tree.CurrentTreeSurvey.RadialCrownSpread.S)
                End If
                If Columns.RCS_SW.Exists Then
                    Columns.RCS_SW.SetValue(row, Function() tree.CurrentTreeSurvey.RadialCrownSpread.SW)
                End If
                If Columns.RCS_W.Exists Then
                    Columns.RCS_W.SetValue(row, Function() tree.CurrentTreeSurvey.RadialCrownSpread.W)
                End If
                If Columns.RCS_NW.Exists Then
                    Columns.RCS_NW.SetValue(row, Function() tree.CurrentTreeSurvey.RadialCrownSpread.NW)
                End If
                If Columns.RCS_WKT.Exists Then
                    ' Builds a WKT polygon from the tree's location points, with a space between X
                    ' and Y and commas between points. For example, points (1,2) and (3,4) give
                    ' "POLYGON ((1 2, 3 4))". A tree that is not a group gets the bare "POLYGON
                    ' (())".
                    Dim WKT As New System.Text.StringBuilder
                    WKT.Append("POLYGON ((")
                    If tree.IsGroupOfTrees Then
                        Dim lpoints = tree.LocationPoints
                        For cnt = 0 To lpoints.Count - 1
                            Dim loc = lpoints(cnt)
                            If cnt = lpoints.Count - 1 Then
                                ' The last point is written without a trailing separator, so the
                                ' list closes cleanly before the final "))".
                                WKT.Append(loc.Point.X & " " & loc.Point.Y)
                            Else
                                WKT.Append(loc.Point.X & " " & loc.Point.Y & ", ")
                            End If
                        Next
                    End If
                    WKT.Append("))")
                    Columns.RCS_WKT.SetValue(row, Function() WKT.ToString)
                End If
                LogTime("F", tim)

                ' Crown clearance follows the crown spread pair: SummaryExcel fills the text cell
                ' and CompassAverage fills the KS column.
                Columns.CH.SetValue(row, Function() tree.CurrentTreeSurvey.CrownClearance.SummaryExcel)
                Columns.CH_KS.SetValue(row, Function() tree.CurrentTreeSurvey.CrownClearance.CompassAverage)

                Columns.CB.SetValue(row, Function() tree.CurrentTreeSurvey.CrownBreakSummary)

                Columns.CB_Height.SetValue(row, Function() tree.CurrentTreeSurvey.CrownBreakHeightExport)
                Columns.CB_Height_KS.SetValue(row, Function() tree.CurrentTreeSurvey.CanopyBaseHeightKS)

                ' The Boolean argument selects between the two direction exports: True for
                ' CB_Direction and False for CB_Direction_KS.
                Columns.CB_Direction.SetValue(row, Function() tree.CurrentTreeSurvey.CrownBreakDirectionExport(True))
                Columns.CB_Direction_KS.SetValue(row, Function() tree.CurrentTreeSurvey.CrownBreakDirectionExport(False))

                Columns.Age.SetValue(row, Function() tree.CurrentTreeSurvey.Age)

                Columns.AgeCategory.SetValue(row, Function() tree.CurrentTreeSurvey.AgeCategory)

                Columns.Physiology.SetValue(row, Function() tree.CurrentTreeSurvey.Physiology)

                Columns.SoilCondition.SetValue(row, Function() tree.CurrentTreeSurvey.SoilCondition)

                Columns.Quality.SetValue(row, Function() tree.CurrentTreeSurvey.Quality)

                Columns.Value.SetValue(row, Function() tree.CurrentTreeSurvey.LandscapeValue)

                Columns.Cultural.SetValue(row, Function() tree.CurrentTreeSurvey.CulturalValue)
                Columns.Structural.SetValue(row, Function() tree.CurrentTreeSurvey.Structural)
                Columns.Potential.SetValue(row, Function() tree.CurrentTreeSurvey.Potential)
                Columns.BatRoost.SetValue(row, Function() tree.CurrentTreeSurvey.BatRoost)
                Columns.DistanceToBuilding.SetValue(row, Function() tree.CurrentTreeSurvey.DistanceToBuildingSummary)
                Columns.DistanceToTarget.SetValue(row, Function() tree.CurrentTreeSurvey.DistanceToTarget)
                Columns.Ownership.SetValue(row, Function() tree.Ownership)
                LogTime("G", tim)


                If Columns.Comments.Exists Then
                    Columns.Comments.SetValue(row, Function() tree.CurrentTreeSurvey.CommentsWork)
                End If
                If Columns.JustifiableRemoval.Exists Then
                    ' The yes and no markers are the shared clsInputField constants, so these
                    ' cells use the same wording as the other yes/no columns in this row, such as
                    ' WorksReqd.
                    If tree.JustifiableRemoval Then
                        Columns.JustifiableRemoval.SetValue(row, Function() arbDB.clsInputField.xlyes)

                    Else
                        Columns.JustifiableRemoval.SetValue(row, Function() arbDB.clsInputField.xlno)
                    End If
                End If
                Columns.TreeStatus.SetValue(row, Function() tree.TreeStatusSummary)
                Columns.TreePlanted.SetValue(row, Function() tree.TreePlantedDate)
                Columns.TreeRemoved.SetValue(row, Function() tree.TreeRemovedDate)
                LogTime("H", tim)

                Columns.Target.SetValue(row, Function() tree.Target)
                Columns.Road.SetValue(row, Function() tree.Location)
                Columns.HRFailure.SetValue(row, Function() tree.RiskFailure)
                Columns.HRSize.SetValue(row, Function() tree.RiskSize)
                Columns.HRTarget.SetValue(row, Function() tree.RiskTarget)
                ' The hazard rating totals and their description come from the current survey,
                ' while the three HR input columns above read the tree's own risk fields.
                Columns.HazardRating.SetValue(row, Function() tree.CurrentTreeSurvey.RiskTotalScore)
                Columns.HazardRatingText.SetValue(row, Function() tree.CurrentTreeSurvey.RiskTotalScoreDescription)
                LogTime("I", tim)


                If Columns.TreeRiskZone.Exists Then Columns.TreeRiskZone.SetValue(row, Function() tree.TreeRiskZone)
                LogTime("J1", tim)
                If Columns.ISARisk.Exists Then Columns.ISARisk.SetValue(row, Function() tree.CurrentTreeSurvey.RiskTotalDescription)
                If Columns.TreeRiskRating.Exists Then Columns.TreeRiskRating.SetValue(row, Function() tree.RiskRating)
                LogTime("J2", tim)

                If Columns.ISACategory.Exists Then Columns.ISACategory.SetValue(row, Function() tree.CurrentTreeSurvey.RiskTotalScoreColour)
                LogTime("J3", tim)
                ' The ISA consequence, failure and impact columns reuse the same tree risk fields
                ' as HRTarget, HRFailure and HRSize above.
                If Columns.ISAConsequence.Exists Then Columns.ISAConsequence.SetValue(row, Function() tree.RiskTarget)
                LogTime("J4", tim)
                If Columns.ISAFailure.Exists Then Columns.ISAFailure.SetValue(row, Function() tree.RiskFailure)
                LogTime("J5", tim)
                If Columns.ISAImpact.Exists Then Columns.ISAImpact.SetValue(row, Function() tree.RiskSize)
                LogTime("J", tim)

                ' The four THREATS scores come from the current survey, while the THREATS category
                ' and code come from the tree.
                If Columns.THREATSFailureScore.Exists Then Columns.THREATSFailureScore.SetValue(row, Function() tree.CurrentTreeSurvey.THREATS_FailureScore)
                If Columns.THREATSTargetScore.Exists Then Columns.THREATSTargetScore.SetValue(row, Function() tree.CurrentTreeSurvey.THREATS_TargetScore)
                If Columns.THREATSImpactScore.Exists Then Columns.THREATSImpactScore.SetValue(row, Function() tree.CurrentTreeSurvey.THREATS_ImpactScore)
                If Columns.THREATSTotalScore.Exists Then Columns.THREATSTotalScore.SetValue(row, Function() tree.CurrentTreeSurvey.THREATS_TotalScore)
                If Columns.THREATSCategory.Exists Then Columns.THREATSCategory.SetValue(row, Function() tree.THREATSCategory)
                If Columns.THREATSCode.Exists Then Columns.THREATSCode.SetValue(row, Function() tree.THREATSCode)

                ' From here the works columns follow one pattern: with a work item the row
                ' describes that item, and with Nothing it describes the tree's whole TreeWorks
                ' collection. For WorksReqd, a work item gives yes unless it IsEmpty; otherwise
                ' the answer is yes when the tree has at least one work.
                If Columns.WorksReqd.Exists Then
                    If work IsNot Nothing Then
                        Columns.WorksReqd.SetValue(row, Function() If(work.IsEmpty, arbDB.clsInputField.xlno, arbDB.clsInputField.xlyes))
                    Else
                        If tree.TreeWorks.Count > 0 Then
                            Columns.WorksReqd.SetValue(row, Function() arbDB.clsInputField.xlyes)
                        Else
                            Columns.WorksReqd.SetValue(row, Function() arbDB.clsInputField.xlno)
                        End If
                    End If
                End If
                LogTime("K", tim)
                If Columns.Works.Exists Then
                    If work IsNot Nothing Then
                        Columns.Works.SetValue(row, Function() work.Summary)
                    Else
                        ' The removed note takes priority over the completed note. At most one of
                        ' them is added, on its own line, and only when the matching setting is
                        ' not blank.
                        Dim WorksText = tree.WorksSummary
                        If tree.IsRemoved AndAlso Not String.IsNullOrWhiteSpace(arbDBStatic.Settings.WorksRemovedText) Then
                            WorksText += vbLf & arbDBStatic.Settings.WorksRemovedText
                        ElseIf tree.TreeWorks.AllCompleted = True AndAlso Not String.IsNullOrWhiteSpace(arbDBStatic.Settings.WorksCompletedText) Then
                            WorksText += vbLf & arbDBStatic.Settings.WorksCompletedText
                        End If
                        ' The no-works text replaces only a blank result. For example, with an
                        ' empty WorksSummary on a removed tree whose WorksRemovedText is
                        ' "Removed", the cell reads a line feed then "Removed", not the no-works
                        ' text.
                        If String.IsNullOrWhiteSpace(WorksText) AndAlso Not String.IsNullOrWhiteSpace(arbDBStatic.Settings.WorksNoWorksText) Then
                            WorksText = arbDBStatic.Settings.WorksNoWorksText
                        End If
                        Columns.Works.SetValue(row, Function() WorksText)
                    End If
                End If

                If Columns.WorksOnly.Exists Then
                    If work IsNot Nothing Then
                        Columns.WorksOnly.SetValue(row, Function() work.WorksOnly)
                    Else
                        ' WorksOnly and WorksDetails apply only the blank fallback. The removed
                        ' and completed notes are added to the Works column alone.
                        Dim WorksText = tree.WorksOnly
                        If String.IsNullOrWhiteSpace(WorksText) AndAlso Not String.IsNullOrWhiteSpace(arbDBStatic.Settings.WorksNoWorksText) Then
                            WorksText = arbDBStatic.Settings.WorksNoWorksText
                        End If
                        Columns.WorksOnly.SetValue(row, Function() WorksText)
                    End If
                End If

                If Columns.WorksDetails.Exists Then
                    If work IsNot Nothing Then
                        Columns.WorksDetails.SetValue(row, Function() work.Details)
                    Else
                        Dim WorksText = tree.WorksDetails
                        If String.IsNullOrWhiteSpace(WorksText) AndAlso Not String.IsNullOrWhiteSpace(arbDBStatic.Settings.WorksNoWorksText) Then
                            WorksText = arbDBStatic.Settings.WorksNoWorksText
                        End If
                        Columns.WorksDetails.SetValue(row, Function() WorksText)
                    End If
                End If

                If Columns.WorksPriority.Exists Then
                    If work IsNot Nothing Then
                        ' Without a work item, the priority falls back to the tree-wide
                        ' WorksPriority.
                        Columns.WorksPriority.SetValue(row, Function() work.WorkPriority)
                    Else
                        Columns.WorksPriority.SetValue(row, Function() tree.WorksPriority)
                    End If
                End If

                If Columns.WorksTime.Exists Then
                    If work IsNot Nothing Then
                        ' Per-work rows give that item's estimated hours and cost. Tree rows give
                        ' the totals from WorksTotalEstimate and TreeWorks.TotalCostEstimate.
                        Columns.WorksTime.SetValue(row, Function() work.EstimatedTimeHours)
                    Else
                        Columns.WorksTime.SetValue(row, Function() tree.WorksTotalEstimate)
                    End If
                End If
                If Columns.WorksCost.Exists Then
                    If work IsNot Nothing Then
                        Columns.WorksCost.SetValue(row, Function() work.EstimatedCost)
                    Else
                        Columns.WorksCost.SetValue(row, Function() tree.TreeWorks.TotalCostEstimate)
                    End If
                End If
                If Columns.WorksCompleted.Exists Then
                    If work IsNot Nothing Then
                        Columns.WorksCompleted.SetValue(row, Function() work.WorkCompletedDate)
                    Else
                        ' Without a work item, this column receives the AllCompleted value for the
                        ' whole collection instead of a completion date.
                        Columns.WorksCompleted.SetValue(row, Function() tree.TreeWorks.AllCompleted)
                    End If
                End If

                ' For purpose, repeat options and comments, the tree-wide case uses the matching
                ' Total properties of TreeWorks.
                If Columns.WorksPurpose.Exists Then
                    If work IsNot Nothing Then
                        Columns.WorksPurpose.SetValue(row, Function() work.WorkPurpose)
                    Else
                        Columns.WorksPurpose.SetValue(row, Function() tree.TreeWorks.TotalPurpose)
                    End If
                End If

                If Columns.WorksRepeatOptions.Exists Then
                    If work IsNot Nothing Then
                        Columns.WorksRepeatOptions.SetValue(row, Function() work.WorkRepeatOption)
                    Else
                        Columns.WorksRepeatOptions.SetValue(row, Function() tree.TreeWorks.TotalRepeatOptions)
                    End If
                End If
                If Columns.WorksRequiredByDate.Exists Then
                    If work IsNot Nothing Then
                        Columns.WorksRequiredByDate.SetValue(row, Function() work.WorkRequiredByDate)
                    Else
                        ' The tree-wide required-by date uses WorksDueDate, the same value the
                        ' WorksDueDate column writes just below.
                        Columns.WorksRequiredByDate.SetValue(row, Function() tree.WorksDueDate)
                    End If
                End If

                ' The inspection and works date and status columns always read the tree, whether
                ' or not a work item was passed in.
                If Columns.InspectionDueDate.Exists Then
                    Columns.InspectionDueDate.SetValue(row, Function() tree.InspectionDueDate)
                End If
                If Columns.WorksDueDate.Exists Then
                    Columns.WorksDueDate.SetValue(row, Function() tree.WorksDueDate)
                End If

                If Columns.InspectionStatus.Exists Then
                    Columns.InspectionStatus.SetValue(row, Function() tree.InspectionStatusKey)
                End If

                If Columns.WorksStatus.Exists Then
                    Columns.WorksStatus.SetValue(row, Function() tree.WorksStatusKey)
                End If

                If Columns.WorksInspectionStatus.Exists Then
                    Columns.WorksInspectionStatus.SetValue(row, Function() tree.WorksInspectionStatusKey)
                End If

                If Columns.WorksComments.Exists Then
                    If work IsNot Nothing Then
                        Columns.WorksComments.SetValue(row, Function() work.WorksComments)
                    Else

                        Columns.WorksComments.SetValue(row, Function() tree.TreeWorks.TotalComments)
                    End If
                End If

                LogTime("L", tim)

                If Columns.ReInspectionDate.Exists Then
                    ' A missing re-inspection date is written as the xlonetime marker rather than
                    ' as an empty cell.
                    If Not tree.CurrentTreeSurvey.ReInspectionDate.HasValue Then
                        Columns.ReInspectionDate.SetValue(row, Function() arbDB.clsInputField.xlonetime)
                    Else
                        Columns.ReInspectionDate.SetValue(row, Function() tree.CurrentTreeSurvey.ReInspectionDate)
                    End If
                End If
                If Columns.ReInspectionComments.Exists Then
                    Columns.ReInspectionComments.SetValue(row, Function() tree.CurrentTreeSurvey.InspectionCommentsSummary)
                End If

                ' Splits the group's tree count into broadleaves and conifers. Entries with
                ' Quantity -1 or no species are skipped, and each remaining entry adds its
                ' Quantity to one total according to IsBroadleaf. When the tree has no species
                ' entries, neither count column is written.
                If tree.Species.Count > 0 Then

                    Dim Broadleaved As Integer = 0
                    Dim Coniferous As Integer = 0
                    For Each Species In tree.Species
                        If Species.Quantity = -1 OrElse Species.Species Is Nothing Then
                            Continue For
                        End If
                        If Species.Species.IsBroadleaf Then
                            Broadleaved += Species.Quantity
                        Else
                            Coniferous += Species.Quantity
                        End If

                    Next
                    ' When the totals do not match NumberOfTrees, they are rescaled so the two
                    ' counts add up to it, with Coniferous recalculated as the remainder. For
                    ' example, NumberOfTrees 10 with 2 broadleaf and 3 conifer gives Broadleaved
                    ' 10 * (2 / 5) = 4 and Coniferous 6.
                    If Broadleaved + Coniferous <> tree.NumberOfTrees Then
                        If Broadleaved = 0 And Coniferous = 0 Then
                            ' With no usable entries, the trees are split in half. The result is
                            ' rounded to even when stored as an Integer, so 5 trees give 5 / 2 =
                            ' 2.5, stored as 2, which leaves 3 conifers.
                            Broadleaved = tree.NumberOfTrees / 2
                        Else
                            ' When only conifers were counted, Broadleaved stays 0 and the
                            ' remainder line below makes every tree a conifer.
                            If Broadleaved = 0 Then
                            ElseIf Coniferous = 0 Then
                                ' When only broadleaves were counted, every tree becomes a
                                ' broadleaf and the remainder line leaves 0 conifers.
                                Broadleaved = tree.NumberOfTrees
                            Else
                                ' In VB, / between integers yields a Double, so the ratio is not
                                ' truncated. The product is rounded only when it is stored back
                                ' into Broadleaved.
                                Broadleaved = tree.NumberOfTrees * (Broadleaved / (Broadleaved + Coniferous))

                            End If
                        End If
                        Coniferous = tree.NumberOfTrees - Broadleaved
                    End If
                    If Columns.CountBroadleaves.Exists Then Columns.CountBroadleaves.SetValue(row, Function() Broadleaved)
                    If Columns.CountConifers.Exists Then Columns.CountConifers.SetValue(row, Function() Coniferous)

                End If
                LogTime("M", tim)

                If Columns.Category.Exists Then

                    If tree.CurrentTreeSurvey.Category IsNot Nothing Then
                        ' The category text prefers XLDesc and falls back to Description when
                        ' XLDesc is empty.
                        Dim CatText = tree.CurrentTreeSurvey.Category.XLDesc
                        If CatText = "" Then CatText = tree.CurrentTreeSurvey.Category.Description

                        ' A subcategory with a non-empty description is added on a new line in
                        ' brackets. In every output range it is then set two points smaller than
                        ' the first character's font size, so 11 pt becomes 9 pt.
                        If tree.CurrentTreeSurvey.SubCategory IsNot Nothing AndAlso tree.CurrentTreeSurvey.SubCategory.Description() > "" Then
                            CatText &= vbLf & "(" & tree.CurrentTreeSurvey.SubCategory.Description & ")"
                            Columns.Category.SetValue(row, Function() CatText)
                            For Each loc As wsColumns.OutputColumn.RangeOutput In Columns.Category.RangeOutputs
                                ' Characters is 1-based. Starting at 3 for Len + 2 characters
                                ' covers the bracketed subcategory when the category text is one
                                ' character long: for "A", a line feed, then "(Sub)", the "(" is
                                ' at position 3.
                                Columns.Category.GetCell(loc, row).Characters(3, Len(tree.CurrentTreeSurvey.SubCategory.Description) + 2).Font.Size = Columns.Category.GetCell(loc, row).Characters(1, 1).Font.Size - 2
                            Next
                        Else

                            Columns.Category.SetValue(row, Function() CatText)
                        End If

                        ' When category colouring is enabled, the font colour in every output
                        ' range is set by category key. C and U share the same colour value, and
                        ' any other key keeps its existing colour.
                        If arbDBStatic.Settings.XLColourCategories Then
                            For Each LP In Columns.Category.RangeOutputs
                                Select Case tree.CurrentTreeSurvey.Category.Key
                                    Case "A"
                                        Columns.Category.GetCell(LP, row).Font.Color = 65280
                                    Case "B"
                                        Columns.Category.GetCell(LP, row).Font.Color = 16711680
                                    Case "C"
                                        Columns.Category.GetCell(LP, row).Font.Color = 5987163
                                    Case "U"
                                        Columns.Category.GetCell(LP, row).Font.Color = 5987163
                                End Select
                            Next
                        End If
                    End If
                End If
                LogTime("N", tim)

                If Columns.RPARadius.Exists Then
                    For Each location In Columns.RPARadius.RangeOutputs
                        ' Only the radius cell is cleared and passed in this loop. cell2 stays
                        ' Nothing, so WriteRPA receives no RPA area cell here.
                        Dim cell = Nothing
                        Dim cell2 = Nothing

                        If Columns.RPARadius.Exists Then
                            cell = Columns.RPARadius.GetCell(location, row)
                            cell.Value = "" ' have to clear it first for dates to reset
                        End If

                        WriteRPA(tree, RPARadius, cell, cell2)
                    Next
                End If
                LogTime("O", tim)

                If Columns.RPA.Exists Then
                    ' This loop walks the RPA column's ranges but also fetches the RPARadius cell
                    ' at the same location when that column exists, so WriteRPA can receive both
                    ' cells. Both are cleared first, as in the loop above.
                    For Each location In Columns.RPA.RangeOutputs
                        Dim cell = Nothing
                        Dim cell2 = Nothing
                        If Columns.RPARadius.Exists Then
                            cell = Columns.RPARadius.GetCell(location, row)
                            cell.Value = ""
                        End If
                        If Columns.RPA.Exists Then
                            cell2 = Columns.RPA.GetCell(location, row)
                            cell2.Value = ""
                        End If

                        WriteRPA(tree, RPARadius, cell, cell2)
                    Next
                End If
                LogTime("P", tim)

                If Columns.RootPlateRadius.Exists Then
                    Columns.RootPlateRadius.SetValue(row, Function() tree.CurrentTreeSurvey.RootPlateRadius)
                End If

                If Columns.RPAIncursionPct.Exists Then
                    Columns.RPAIncursionPct.SetValue(row, Function() tree.CurrentTreeSurvey.RPAIncursionPercent)
                End If
                If Columns.RPAIncursions.Exists Then
                    Columns.RPAIncursions.SetValue(row, Function() tree.CurrentTreeSurvey.RPAIncursions)
                End If

                If Columns.GroupRPA.Exists Then
                    Columns.GroupRPA.SetValue(row, Function() tree.GroupRPADistance)
                End If

                ' Canopy area and canopy radius both come from the radial crown spread, using its
                ' Area and Average.
                If Columns.CanopyArea.Exists Then
                    Columns.CanopyArea.SetValue(row, Function() tree.CurrentTreeSurvey.RadialCrownSpread.Area)
                End If

                If Columns.CanopyRadius.Exists Then
                    Columns.CanopyRadius.SetValue(row, Function() tree.CurrentTreeSurvey.RadialCrownSpread.Average)
                End If
                Columns.TreeVolume.SetValue(row, Function() tree.TreeVolume)

                Columns.TreeSize.SetValue(row, Function() tree.TreeSize)
                ' Location is written only when its column exists. The GPS columns all call
                ' LocationsGPS, each with a different GPSOutputs option.
                If Columns.Location.Exists Then Columns.Location.SetValue(row, Function() Locations(tree))

                Columns.LocationGPS.SetValue(row, Function() LocationsGPS(tree, GPSOutputs.XandY))
                ' Separate easting and northing are skipped for a group of trees when the WKT
                ' column is present, leaving the group's points to the polygon column. Single
                ' trees always get them.
                If Not Columns.RCS_WKT.Exists OrElse Not tree.IsGroupOfTrees Then
                    Columns.LocationGPS_E.SetValue(row, Function() LocationsGPS(tree, GPSOutputs.X))
                    Columns.LocationGPS_N.SetValue(row, Function() LocationsGPS(tree, GPSOutputs.Y))
                End If

                Columns.OSGridRef.SetValue(row, Function() tree.OSGridRef)
                Columns.GPSOffset.SetValue(row, Function() LocationsGPS(tree, GPSOutputs.Offset))
                Columns.What3Words.SetValue(row, Function() tree.What3WordsOutput)
                Columns.IsOffsite.SetValue(row, Function() tree.IsOffsite)
                Columns.ProbableAge.SetValue(row, Function() tree.ProbableAge)
                LogTime("Q", tim)

                If Columns.HeightToLive.Exists Then
                    ' The first recorded height supplies the height to live crown. With no height
                    ' records, the crown break height export is used instead.
                    If tree.CurrentTreeSurvey.Heights.Count > 0 Then
                        Columns.HeightToLive.SetValue(row, Function() tree.CurrentTreeSurvey.Heights(0).HeightToLive)
                    Else
                        Columns.HeightToLive.SetValue(row, Function() tree.CurrentTreeSurvey.CrownBreakHeightExport)
                    End If
                End If

                If Columns.CrownMissing.Exists Then
                    Columns.CrownMissing.SetValue(row, Function() tree.CurrentTreeSurvey.CrownMissing)
                End If
                If Columns.CrownDieBack.Exists Then
                    Columns.CrownDieBack.SetValue(row, Function() tree.CurrentTreeSurvey.CrownDieback)
                End If
                If Columns.CrownLightExposure.Exists Then
                    Columns.CrownLightExposure.SetValue(row, Function() tree.CurrentTreeSurvey.CrownLightExposure)
                End If
                If Columns.SafeRemainingLifeExpectancy.Exists Then
                    Columns.SafeRemainingLifeExpectancy.SetValue(row, Function() tree.SafeRemainingLifeExpectancy)
                End If
                If Columns.GroundCover.Exists Then
                    Columns.GroundCover.SetValue(row, Function() tree.CurrentTreeSurvey.GroundCover)
                End If


                If Columns.CAVATValue.Exists Then
                    ' An empty CAVAT value is written as the xlnovalue marker instead of a blank.
                    If tree.CurrentTreeSurvey.CAVATValue.HasValue Then
                        Columns.CAVATValue.SetValue(row, Function() tree.CurrentTreeSurvey.CAVATValue)
                    Else
                        Columns.CAVATValue.SetValue(row, Function() arbDB.clsInputField.xlnovalue)

                    End If

                End If
                LogTime("R", tim)

                ' Survey-level columns are written per row only when IsNotSingleOutput is true.
                ' Values come from the tree's current survey; when it has no Survey, the fallback
                ' is "", Nothing for the date, or "Unknown" for the surveyor.
                If Columns.Organisation.Exists AndAlso Columns.Organisation.IsNotSingleOutput Then
                    Columns.Organisation.SetValue(row, Function() If(tree.CurrentTreeSurvey.Survey IsNot Nothing AndAlso Not IsNothing(tree.CurrentTreeSurvey.Survey.Site.Organisation), tree.CurrentTreeSurvey.Survey.Site.Organisation.Description, ""))
                End If
                If Columns.Client.Exists AndAlso Columns.Client.IsNotSingleOutput Then
                    ' Client and Organisation receive the same value, the Description of the
                    ' site's organisation.
                    Columns.Client.SetValue(row, Function() If(tree.CurrentTreeSurvey.Survey IsNot Nothing AndAlso Not IsNothing(tree.CurrentTreeSurvey.Survey.Site.Organisation), tree.CurrentTreeSurvey.Survey.Site.Organisation.Description, ""))
                End If
                If Columns.JobNo.Exists AndAlso Columns.JobNo.IsNotSingleOutput Then
                    Columns.JobNo.SetValue(row, Function() If(tree.CurrentTreeSurvey.Survey IsNot Nothing, tree.CurrentTreeSurvey.Survey.JobNo, ""))
                End If
                If Columns.Weather.Exists AndAlso Columns.Weather.IsNotSingleOutput Then
                    Columns.Weather.SetValue(row, Function() If(tree.CurrentTreeSurvey.Survey IsNot Nothing, tree.CurrentTreeSurvey.Survey.Weather.Description, ""))
                End If
                If Columns.Leaf.Exists AndAlso Columns.Leaf.IsNotSingleOutput Then
                    Columns.Leaf.SetValue(row, Function() If(tree.CurrentTreeSurvey.Survey IsNot Nothing, tree.CurrentTreeSurvey.Survey.LeafType.Description, ""))
                End If
                If Columns.SurveyDate.Exists AndAlso Columns.SurveyDate.IsNotSingleOutput Then
                    Columns.SurveyDate.SetValue(row, Function() If(tree.CurrentTreeSurvey.Survey IsNot Nothing, tree.CurrentTreeSurvey.Survey.SurveyDate, Nothing))
                End If
                If Columns.SurveyType.Exists AndAlso Columns.SurveyType.IsNotSingleOutput Then
                    Columns.SurveyType.SetValue(row, Function() If(tree.CurrentTreeSurvey.Survey IsNot Nothing, tree.CurrentTreeSurvey.Survey.SurveyType.Description, ""))
                End If
                If Columns.Surveyor.Exists AndAlso Columns.Surveyor.IsNotSingleOutput Then
                    Columns.Surveyor.SetValue(row, Function() If(tree.CurrentTreeSurvey.Survey IsNot Nothing AndAlso tree.CurrentTreeSurvey.Survey.Surveyor IsNot Nothing, tree.CurrentTreeSurvey.Survey.Surveyor.Description, "Unknown"))
                End If
                If Columns.SurveyorInitials.Exists AndAlso Columns.SurveyorInitials.IsNotSingleOutput Then
                    Columns.SurveyorInitials.SetValue(row, Function() If(tree.CurrentTreeSurvey.Survey IsNot Nothing AndAlso tree.CurrentTreeSurvey.Survey.Surveyor IsNot Nothing, tree.CurrentTreeSurvey.Survey.Surveyor.UserInitials, "Unknown"))
                End If
                ' This block is entered based on the survey argument's Site, while the values
                ' inside are read from the tree's current survey and that survey's Site.
                If survey.Site IsNot Nothing Then
                    If Columns.SiteName.Exists AndAlso Columns.SiteName.IsNotSingleOutput Then
                        Columns.SiteName.SetValue(row, Function() If(tree.CurrentTreeSurvey.Survey IsNot Nothing AndAlso tree.CurrentTreeSurvey.Survey.Site IsNot Nothing AndAlso Not IsNothing(tree.CurrentTreeSurvey.Survey.Site.SiteName), tree.CurrentTreeSurvey.Survey.Site.SiteName, ""))
                    End If
                    If Columns.Address.Exists AndAlso Columns.Address.IsNotSingleOutput Then
                        ' Multi-line addresses are flattened into one cell, so "1 High St", CRLF,
                        ' "Town" becomes "1 High St, Town".
                        Columns.Address.SetValue(row, Function() If(tree.CurrentTreeSurvey.Survey IsNot Nothing AndAlso tree.CurrentTreeSurvey.Survey.Site IsNot Nothing AndAlso Not IsNothing(tree.CurrentTreeSurvey.Survey.Site.Address), tree.CurrentTreeSurvey.Survey.Site.Address.Replace(vbCrLf, ", "), ""))
                    End If
                    If Columns.Responsible.Exists AndAlso Columns.Responsible.IsNotSingleOutput Then
                        Columns.Responsible.SetValue(row, Function() If(tree.CurrentTreeSurvey.Survey IsNot Nothing AndAlso tree.CurrentTreeSurvey.Survey.Site IsNot Nothing AndAlso Not IsNothing(tree.CurrentTreeSurvey.Survey.Site.ResponsibleTeam), tree.CurrentTreeSurvey.Survey.Site.ResponsibleTeam.Description, ""))
                    End If

                    If Columns.PostCode.Exists AndAlso Columns.PostCode.IsNotSingleOutput Then
                        ' PostCode is read only when the site's Address is not Nothing; otherwise
                        ' the cell gets "".
                        Columns.PostCode.SetValue(row, Function() If(tree.CurrentTreeSurvey.Survey IsNot Nothing AndAlso tree.CurrentTreeSurvey.Survey.Site IsNot Nothing AndAlso Not IsNothing(tree.CurrentTreeSurvey.Survey.Site.Address), tree.CurrentTreeSurvey.Survey.Site.PostCode, ""))
                    End If
                    If Columns.SoilType.Exists AndAlso Columns.SoilType.IsNotSingleOutput Then
                        Columns.SoilType.SetValue(row, Function() If(Not tree.CurrentTreeSurvey.Survey Is Nothing AndAlso Not tree.CurrentTreeSurvey.Survey.Site.SoilType Is Nothing, tree.CurrentTreeSurvey.Survey.Site.SoilType.Description, ""))
                    End If
                    If Columns.TPOTitles.Exists AndAlso Columns.TPOTitles.IsNotSingleOutput Then
                        ' The three TPO columns expose Titles, References and Summary from the
                        ' site's TPOs collection.
                        Columns.TPOTitles.SetValue(row, Function() If(tree.CurrentTreeSurvey.Survey IsNot Nothing, tree.CurrentTreeSurvey.Survey.Site.TPOs.Titles, ""))
                    End If
                    If Columns.TPOReferences.Exists AndAlso Columns.TPOReferences.IsNotSingleOutput Then
                        Columns.TPOReferences.SetValue(row, Function() If(tree.CurrentTreeSurvey.Survey IsNot Nothing, tree.CurrentTreeSurvey.Survey.Site.TPOs.References, ""))
                    End If
                    If Columns.TPOs.Exists AndAlso Columns.TPOs.IsNotSingleOutput Then
                        Columns.TPOs.SetValue(row, Function() If(tree.CurrentTreeSurvey.Survey IsNot Nothing, tree.CurrentTreeSurvey.Survey.Site.TPOs.Summary, ""))
                    End If

                End If
                LogTime("S", tim)

            Catch ex As Exception
                ' Any exception stops the row at the failing column, and nothing here undoes cells
                ' already written. The error is wrapped with ExportLog for context, stored in
                ' ExportExceptions and logged through EH. It is not rethrown, so the method
                ' returns normally.
                ExportExceptions.Add(New ApplicationException("Could not export " & ExportLog & "; " & ex.Message, ex))
                EH.Log(ex, EH.eErrorLogging.LogAccord)

            End Try

        End Sub

#End Region

    End Class

#End Region

End Class
