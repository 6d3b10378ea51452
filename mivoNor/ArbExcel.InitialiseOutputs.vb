' Maps a workbook's defined names onto the output columns in ExcelFields and works out the extent
' of each output worksheet. InitialiseOutputs makes three passes, and they must run in this order.
' The first groups names by the worksheet they refer to and attaches a RangeOutput to every field
' whose NamedRange pattern matches the name. The second flags single-output ranges that share a
' row with two or more multi-output ranges. The third widens each worksheet's column and row
' bounds from the multi-output ranges, and OutputWorksheets is then rebuilt from the worksheets
' found.
Imports System.Collections.Generic
Imports System.Linq
Imports System.Windows.Documents
Imports System.Xml.XPath

Partial Public Class ArbExcel

  Partial Public Class ArbEvolveExcelOutput
    Partial Public Class wsColumns

      Public ReadOnly Property THREATSFailureScore As OutputColumn
        Get
          Return _THREATSFailureScore
        End Get
      End Property
      Public ReadOnly Property THREATSTargetScore As OutputColumn
        Get
          Return _THREATSTargetScore
        End Get
      End Property
      Public ReadOnly Property THREATSImpactScore As OutputColumn
        Get
          Return _THREATSImpactScore
        End Get
      End Property
      Public ReadOnly Property THREATSTotalScore As OutputColumn
        Get
          Return _THREATSTotalScore
        End Get
      End Property
      Public ReadOnly Property THREATSCategory As OutputColumn
        Get
          Return _THREATSCategory
        End Get
      End Property
      Public ReadOnly Property THREATSCode As OutputColumn
        Get
          Return _THREATSCode
        End Get
      End Property

      Public ReadOnly Property InspectionDueDate As OutputColumn
        Get
          Return _InspectionDueDate
        End Get
      End Property
      Public ReadOnly Property WorksDueDate As OutputColumn
        Get
          Return _WorksDueDate
        End Get
      End Property
      Public ReadOnly Property InspectionStatus As OutputColumn
        Get
          Return _InspectionStatus
        End Get
      End Property
      Public ReadOnly Property WorksStatus As OutputColumn
        Get
          Return _WorksStatus
        End Get
      End Property
      Public ReadOnly Property WorksInspectionStatus As OutputColumn
        Get
          Return _WorksInspectionStatus
        End Get
      End Property

      Public Sub InitialiseOutputs(wkbk As Object)

        ' First establish what the named ranges refer to
        Dim NamedRanges As New Dictionary(Of Object, OutputWorksheet)
        For Each nmd As Object In wkbk.Names
          Try
            Dim nm As New NamedRange(nmd, AllNamedRanges)
            ' Names whose reference contains #REF or #NAME are skipped, so they never create a
            ' worksheet entry or a range output.
            If nmd.RefersTo.ToString.Contains("#REF") Then Continue For
            If nmd.RefersTo.ToString.Contains("#NAME") Then Continue For
            ' The key is upper-cased and any sheet prefix is dropped, so a sheet-scoped name such
            ' as Sheet1!Total matches as TOTAL.
            Dim key As String = UCase(nmd.Name)
            If key.Contains("!") Then
              key = key.Substring(key.IndexOf("!") + 1)
            End If
            Try
              ' Worksheets are keyed by the sheet object itself, so several names on one sheet
              ' share one OutputWorksheet.
              If Not NamedRanges.ContainsKey(nmd.RefersToRange.Worksheet) Then
                NamedRanges.Add(nmd.RefersToRange.Worksheet, New OutputWorksheet With {.Worksheet = nmd.RefersToRange.Worksheet})
              End If
            Catch ex As Exception
              If EH.IsAccordPC Then Debugger.Break()
            End Try

            Try
              ' If registering the worksheet failed above, this lookup throws, and the failure is
              ' logged below rather than dropped silently.
              Dim op As OutputWorksheet = NamedRanges(nmd.RefersToRange.Worksheet)
              For Each fld As OutputColumn In ExcelFields
                ' Like treats the field's NamedRange as a wildcard pattern, so one field can
                ' collect range outputs from many names. Both sides are upper-case, so the match
                ' ignores case.
                If key Like fld.NamedRange.ToUpper AndAlso Not nmd.RefersTo.ToString.Contains("#REF") Then
                  Dim namedRangeOutput As New OutputColumn.RangeOutput(key)
                  namedRangeOutput.Initialise(nm, op)
                  fld.RangeOutputs.Add(namedRangeOutput)
                End If
              Next
            Catch ex As Exception
              EH.Log(New ApplicationException("Could not read Excel range '" & nmd.Name & "'", ex))
            End Try

          Catch ex As Exception
            ' Any other failure for this name is swallowed, so the remaining names are still
            ' processed.
            If EH.IsAccordPC Then Debugger.Break()
          End Try
        Next

        For Each fld As OutputColumn In ExcelFields
          Try
            If fld.IsDesignedForSingleOutput Then
              For Each namedRangeOutput As OutputColumn.RangeOutput In fld.RangeOutputs
                If namedRangeOutput.RangeAddress IsNot Nothing Then
                  ' The count covers multi-output ranges on the same worksheet and the same
                  ' positive row. Two or more of them, such as two column outputs on row 4, mark
                  ' this range IsNotSingleOutput. This relies on the first pass having finished
                  ' for every name.
                  Dim count As Integer = 0
                  ' This sees the multi-output ranges from all names in wkbk.Names.
                  For Each fd As OutputColumn In ExcelFields
                    If Not fd.IsDesignedForSingleOutput Then
                      For Each ro As OutputColumn.RangeOutput In fd.RangeOutputs
                        If ro.RangeAddress IsNot Nothing Then
                          If namedRangeOutput.RangeAddress.wkst = ro.RangeAddress.wkst AndAlso
                            ro.RangeAddress.Row > 0 AndAlso
                            ro.RangeAddress.Row = namedRangeOutput.RangeAddress.Row Then
                            count += 1
                          End If
                        End If
                      Next
                    End If
                  Next
                  namedRangeOutput.IsNotSingleOutput = (count >= 2)
                End If
              Next
            End If
          Catch ex As Exception
            If EH.IsAccordPC Then Debugger.Break()
          End Try
        Next

        For Each fld As OutputColumn In ExcelFields
          If fld.Exists Then
            For Each No As OutputColumn.RangeOutput In fld.RangeOutputs
              If Not String.IsNullOrEmpty(No.RangeAddress.ColumnLetter) Then
                Dim nr As OutputWorksheet = No.Worksheet
                ' Only multi-output fields widen the worksheet's bounds.
                If Not fld.IsDesignedForSingleOutput Then
                  If nr.LastColumn = "" Then
                    nr.LastColumn = No.RangeAddress.ColumnLetter
                  Else
                    ' Column letters compare by length first and then alphabetically, so AA ranks
                    ' after Z, as in Excel's column order.
                    If nr.LastColumn.Length < No.RangeAddress.ColumnLetter.Length Then
                      nr.LastColumn = No.RangeAddress.ColumnLetter
                    ElseIf nr.LastColumn.Length = No.RangeAddress.ColumnLetter.Length AndAlso nr.LastColumn < No.RangeAddress.ColumnLetter Then
                      nr.LastColumn = No.RangeAddress.ColumnLetter
                    End If
                  End If
                  Dim row As Integer = No.RangeAddress.Row
                  If Not nr.FirstRowInitialised OrElse nr.FirstRow > row Then
                    nr.FirstRow = row
                    nr.FirstRowInitialised = True
                  End If
                  If Not nr.LastRowInitialised OrElse nr.LastRow < row Then
                    nr.LastRow = row
                    nr.LastRowInitialised = True
                  End If
                  ' LastRow has just been raised to at least row, so adj is at most 1. A range on
                  ' the current last row gives 1, and one on row 5 when LastRow is 7 gives -1,
                  ' which the default of 0 ignores.
                  Dim adj As Integer = row + 1 - nr.LastRow
                  If adj > nr.HeadingsAdjustment Then nr.HeadingsAdjustment = adj
                End If
              End If
            Next
          End If
        Next

        ' The list is replaced, not appended to, so calling this again drops worksheets found in
        ' an earlier call.
        OutputWorksheets = New List(Of OutputWorksheet)
        For Each v As OutputWorksheet In NamedRanges.Values
          OutputWorksheets.Add(v)
        Next

      End Sub

      Partial Public Class OutputWorksheet
        Public setFirstRow As Boolean
        ''' <summary>
        ''' Starts at 0, so InitialiseOutputs only ever stores positive adjustments here.
        ''' </summary>
        Public Property HeadingsAdjustment As Integer = 0
        Public Property Worksheet As Object
      End Class

    End Class

  End Class

End Class
