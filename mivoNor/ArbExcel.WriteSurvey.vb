' Writes a survey's header fields, site details and per-tree summary lists either into an Excel
' workbook's named ranges or through a caller-supplied dsOutput delegate. The overloads of
' WriteSurveyToWorkbook form a chain: the public tree overload walks each list column and its data
' items, a per-key overload gathers matching tree numbers and tree counts, and a single-value
' overload handles scalar fields. A Nothing delegate selects direct writing to the ranges held by
' each OutputColumn; otherwise every value is handed to the delegate as text.
Imports System.Text
Imports oXl = Microsoft.Office.Interop.Excel
Imports oMsoBase = Microsoft.Office.Core

Partial Public Class ArbExcel
  Partial Public Class ArbEvolveExcelOutput

#Region "Write Survey data to Workbook"

    Public Sub WriteSurveyFields(ByVal outputTarget As Object, ByVal outputMethod As dsOutput, ByVal survey As Survey)
      ' The null-conditional yields Nothing when the survey has no site, which the single-value
      ' overload turns into an empty string on the delegate path.
      WriteSurveyToWorkbook(Columns.Organisation, outputTarget, survey.Site?.Organisation, outputMethod)
      WriteSurveyToWorkbook(Columns.Client, outputTarget, survey.Site?.Organisation, outputMethod)
      WriteSurveyToWorkbook(Columns.JobNo, outputTarget, survey.JobNo, outputMethod)
      WriteSurveyToWorkbook(Columns.Weather, outputTarget, survey.Weather, outputMethod)
      WriteSurveyToWorkbook(Columns.Leaf, outputTarget, survey.LeafType, outputMethod)
      WriteSurveyToWorkbook(Columns.SurveyDate, outputTarget, survey.SurveyDate, outputMethod)
      WriteSurveyToWorkbook(Columns.SurveyType, outputTarget, survey.SurveyType, outputMethod)
      WriteSurveyToWorkbook(Columns.Surveyor, outputTarget, survey.Surveyor, outputMethod)
      WriteSurveyToWorkbook(Columns.SurveyorInitials, outputTarget, survey.Surveyor.UserInitials, outputMethod)

      ' Site
      If Not survey.Site Is Nothing Then
        ' The combined column is written only when SiteName lacks a trailing comma and Address1
        ' contains one; for example "Oak Farm" with "Mill Lane, Ely" gives "Oak Farm, Mill Lane,
        ' Ely". SiteName and Address1 are dereferenced directly, so both must be non-null once a
        ' Site exists.
        If Not survey.Site.SiteName.EndsWith(",") AndAlso survey.Site.Address1.Contains(",") Then
          Dim C As New wsColumns.OutputColumn(FieldKeys.SiteName, "Site] [Address", , True)
          WriteSurveyToWorkbook(C, outputTarget, survey.Site.SiteName & ", " & survey.Site.Address1, outputMethod)
        End If
        WriteSurveyToWorkbook(Columns.SiteName, outputTarget, survey.Site.SiteName, outputMethod)
        WriteSurveyToWorkbook(Columns.Address, outputTarget, survey.SiteAddress, outputMethod)
        WriteSurveyToWorkbook(Columns.Address1, outputTarget, survey.Site.Address1, outputMethod)
        WriteSurveyToWorkbook(Columns.Address2, outputTarget, survey.Site.Address2, outputMethod)
        WriteSurveyToWorkbook(Columns.Address3, outputTarget, survey.Site.Address3, outputMethod)
        WriteSurveyToWorkbook(Columns.Address4, outputTarget, survey.Site.Address4, outputMethod)
        WriteSurveyToWorkbook(Columns.PostCode, outputTarget, survey.Site.PostCode, outputMethod)
        WriteSurveyToWorkbook(Columns.Responsible, outputTarget, survey.Site.ResponsibleTeam, outputMethod)
        WriteSurveyToWorkbook(Columns.SiteLocation, outputTarget, survey.Site.Location, outputMethod)
        WriteSurveyToWorkbook(Columns.SiteLocationNotes, outputTarget, survey.Site.LocationNotes, outputMethod)
        WriteSurveyToWorkbook(Columns.SiteRiskRating, outputTarget, survey.Site.RiskRating, outputMethod)
      End If
    End Sub

    ''' <summary>
    ''' Stem numbers run cumulatively across trunks, so the diameter of the trunk whose running stem
    ''' total first reaches stemNumber is written. With trunks of 2 and 3 stems, stem 4 passes the
    ''' total of 2 and stops at 5, taking the second trunk's diameter; a stem number beyond the
    ''' total writes nothing.
    ''' </summary>
    Private Sub OutputStem(ByVal column As wsColumns.OutputColumn, ByVal tree As Tree, ByVal stemNumber As Integer, ByVal row As Long)
      Dim stemCount = 0

      For Each t In tree.CurrentTreeSurvey.Trunks
        stemCount += t.NoOfStems
        If stemNumber <= stemCount Then
          column.SetValue(CInt(row), Function() t.Diameter)
          Exit For
        End If
      Next
    End Sub

    Public Sub WriteSurveyToWorkbook(ByVal wkbk As Object, _
                                      ByVal survey As Survey, _
                                      ByVal trees As IEnumerable(Of Tree), _
                                      ByVal output As dsOutput)

      ' Each call pairs a list column with the values to split by and the predicate deciding
      ' whether a tree belongs to a value.
      WriteSurveyToWorkbook(Columns.CategoryList, wkbk, trees, aEStatic.ArbStaticData.Categories, AddressOf MatchTree_DefaultFieldName, output)

      WriteSurveyToWorkbook(Columns.RetainedList, wkbk, trees, aEStatic.ArbStaticData.Categories, AddressOf MatchTree_Retained, output)
      WriteSurveyToWorkbook(Columns.RemovedList, wkbk, trees, aEStatic.ArbStaticData.Categories, AddressOf MatchTree_Removed, output)

      WriteSurveyToWorkbook(Columns.TreeTypesList, wkbk, trees, aEStatic.ArbStaticData.TreeTypes, AddressOf MatchTree_TreeSpecies, output)

      WriteSurveyToWorkbook(Columns.CommentsList, wkbk, trees, Columns.CommentsList.RangeOutputSuffixes, AddressOf MatchTree_ObservationComment, output)
      WriteSurveyToWorkbook(Columns.WorksList, wkbk, trees, Columns.WorksList.RangeOutputSuffixes, AddressOf MatchTree_ObservationWorkType, output)
    End Sub

    Private Sub WriteSurveyToWorkbook(ByVal field As wsColumns.OutputColumn, _
                                    ByVal wkbk As Object, _
                                    ByVal trees As IEnumerable(Of Tree), _
                                    ByVal data As IEnumerable, _
                                    ByVal dfMatch As MatchTree, _
                                    ByVal output As dsOutput)

      ' Columns absent from the template are skipped entirely, so no matching is done for them.
      If Not field.Exists Then Exit Sub

      ' The "*" pass covers every tree and feeds the plain "_LIST" and "_COUNT" ranges; each data
      ' item then gets its own pass.
      WriteSurveyToWorkbook(field, wkbk, trees, dfMatch, "*", output)
      For Each d In data
        WriteSurveyToWorkbook(field, wkbk, trees, dfMatch, d.ToString, output)
      Next

    End Sub

    Private Sub WriteSurveyToWorkbook(ByVal field As wsColumns.OutputColumn, _
                                      ByVal outputTarget As Object, _
                                      ByVal trees As IEnumerable(Of Tree), _
                                      ByVal dfMatch As MatchTree, _
                                      ByVal key As String, _
                                      ByVal output As dsOutput)

      Dim oc As New StringBuilder
      Dim c = 0
      Dim l As New List(Of String)

      For Each t In trees
        If key = "*" OrElse dfMatch.Invoke(t, key) Then
          l.Add(t.TreeNoExport)
          ' NumberOfTrees is summed rather than entries counted, so one entry standing for several
          ' trees adds all of them.
          c += t.NumberOfTrees
        End If
      Next

      ' Tree numbers are joined with commas and a final ampersand: "1", "2", "3" becomes "1, 2 &
      ' 3", two become "1 & 2", and one stays "1".
      For Each n In l
        If n Is l.Item(0) Then
          oc.Append(n)
        ElseIf n Is l.Item(l.Count - 1) Then
          oc.Append(" & " & n)
        Else
          If oc.Length > 0 Then oc.Append(", " & n)
        End If
      Next

      If output Is Nothing Then
        For Each p In field.RangeOutputs
          ' A range is used when its name ends with "_" plus the key, or, for the "*" pass only,
          ' when it ends with "_List" or "_Count".
          ' Range names are held upper-cased (InitialiseOutputs).
          If (Not p.NamedRange.EndsWith("_" & key.ToUpper) AndAlso _
              Not (p.NamedRange.EndsWith("_LIST") And key = "*")) AndAlso _
             Not (p.NamedRange.EndsWith("_COUNT") And key = "*") Then Continue For
          Dim f = p.RangeAddress
          ' List ranges receive the joined tree numbers and count ranges the summed tree count; a
          ' range with no resolvable address is passed over.
          If p.NamedRange.Contains("_LIST_") OrElse (p.NamedRange.EndsWith("_LIST") And key = "*") Then
            Dim s = oc.ToString
            If s Is Nothing Then s = ""
            If Not f Is Nothing Then f.Range.Value = s.ToString
          ElseIf p.NamedRange.Contains("_COUNT_") OrElse (p.NamedRange.EndsWith("_COUNT") And key = "*") Then
            If Not f Is Nothing Then f.Range.Value = c
          End If
        Next
      Else
        ' On the delegate path only the joined text is delivered, keyed by FieldKey; the count is
        ' not passed on.
        output.Invoke(outputTarget, field.FieldKey, oc.ToString)
      End If
    End Sub

    ''' <summary>
    ''' Scalar overload: without a delegate it falls through to the overload taking only the column,
    ''' target and value; with one, a Nothing value is sent as an empty string and anything else as
    ''' its ToString text, keyed by NamedRange.
    ''' </summary>
    Private Sub WriteSurveyToWorkbook(ByVal field As wsColumns.OutputColumn, ByVal outputTarget As Object, ByVal value As Object, ByVal output As dsOutput)

      If output Is Nothing Then
        WriteSurveyToWorkbook(field, outputTarget, value)
        Exit Sub
      End If

      If value Is Nothing Then
        output.Invoke(outputTarget, field.NamedRange, "")
      Else
        output.Invoke(outputTarget, field.NamedRange, value.ToString)
      End If
    End Sub

#End Region

  End Class
End Class
