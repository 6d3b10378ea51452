' Turns a tree's recorded locations and its RPA calculations into text for worksheet cells, and
' colours cells through late-bound Excel range objects. Locations builds readable descriptions,
' LocationsGPS lists coordinates or offsets, and WriteRPA writes radius and area lists straight
' into the supplied ranges. Multiple entries are joined with line feeds so they stack inside one
' cell, and trailing separators are removed.
Option Explicit On

Partial Public Class ArbExcel
    Partial Public Class ArbEvolveExcelOutput

#Region "Trees"

#Region "Locations"

        ''' <summary>
        ''' Each part is added only when present, so for a group of trees a location with TreeNo 3,
        ''' Distance 5, Direction "ne" and DirectionFrom "gate" gives "#3 5m northeast from gate";
        ''' with only DirectionFrom set it gives just "gate".
        ''' </summary>
        Private Function Locations(ByVal tree As Tree) As String

            Dim locname As New Text.StringBuilder

            For Each Location In tree.Locations

                ' The separator goes before every location after the first, so no trailing line
                ' feed is left.
                If locname.Length > 0 Then locname = locname.Append(vbLf)

                If tree.IsGroupOfTrees _
                AndAlso Location.TreeNo > 0 Then

                    locname.Append("#" & Location.TreeNo & " ")
                End If

                If Location.Distance <> 0 Then

                    locname.Append(Location.Distance & "m ")
                End If

                ' A Nothing or empty Direction compares equal to "" in VB, so neither adds text.
                If Location.Direction > "" Then

                    ' Short hand bearings 
                    ' like N , W are good,
                    ' but need to convert to full east etc.
                    ' for readability 
                    Select Case Location.Direction.ToUpper
                        Case "N"
                            locname.Append("north ")
                        Case "NE"
                            locname.Append("northeast ")
                        Case "E"
                            locname.Append("east ")
                        Case "SE"
                            locname.Append("southeast ")
                        Case "S"
                            locname.Append("south ")
                        Case "SW"
                            locname.Append("southwest ")
                        Case "W"
                            locname.Append("west ")
                        Case "NW"
                            locname.Append("northwest ")
                        ' Any other value, such as "NNE", is kept exactly as entered, without
                        ' upper-casing.
                        Case Else
                            locname.Append(Location.Direction & " ")
                    End Select

                End If

                If Location.DirectionFrom > "" Then

                    ' The connecting word is added only when something precedes it, avoiding a
                    ' leading "from".
                    If Location.Distance <> 0 _
                        OrElse
                        Location.Direction > "" Then locname = locname.Append("from ")

                    locname = locname.Append(Location.DirectionFrom)

                End If

            Next

            ' Trim removes the space that each appended part leaves at the very end.
            Return locname.ToString.Trim

        End Function

#End Region

#Region "LocationsGPS"
        ''' <summary>
        ''' Lists one entry per location that has a non-zero X or Y, in the form chosen by outputs;
        ''' locations at 0,0 are skipped for every form, Offset included.
        ''' </summary>
        Private Function LocationsGPS(ByVal tree As Tree, ByVal outputs As GPSOutputs) As String

            Dim locname As New Text.StringBuilder

            For Each Location In tree.Locations

                If (Location.LocationX <> 0) OrElse (Location.LocationY <> 0) Then

                    If locname.Length > 0 Then locname = locname.Append(vbLf)

                    Select Case outputs
                        Case GPSOutputs.XandY
                            locname = locname.Append(Location.LocationX & "," & Location.LocationY)
                        Case GPSOutputs.X
                            locname = locname.Append(Location.LocationX)
                        Case GPSOutputs.Y
                            locname = locname.Append(Location.LocationY)
                        Case GPSOutputs.Offset
                            If Location.GPSOffset IsNot Nothing Then
                                ' An offset of 1234.56 becomes 1,234.6 under comma grouping, with
                                ' at most one decimal.
                                locname = locname.Append(CDbl(Location.GPSOffset).ToString("#,0.#"))
                            End If
                    End Select

                End If

            Next

            Return locname.ToString

        End Function

#End Region

#Region "RPA"

        ''' <summary>
        ''' Writes one line per RPA calculation with a positive diameter, radius into rgRPAR and
        ''' area into rgRPA2. Either range may be Nothing to skip it, and without rgRPAR the radius
        ''' text is never built. Nothing is written when the current survey has no trunks.
        ''' </summary>
        Public Sub WriteRPA(tree As Tree, dRPAs As TreeTrunk.Collection.RPACalculation.Collection, rgRPAR As Object, rgRPA2 As Object)

            '25JAN09 Show decimals on RPA
            'RPAR = RPA radius
            'decimal =1 then show decimals
            Dim RPARStrFormat As String
            Dim RPARStr As String
            ' A setting of 2 keeps up to two decimals, so 12.345 shows as 12.35 and 12.5 as 12.5;
            ' unknown values fall back to one decimal.
            Select Case arbDBStatic.Settings.ShowRPADecimal
                Case 0
                    RPARStrFormat = "#,##0"
                Case 1
                    RPARStrFormat = "#,##0.0"
                Case 2
                    RPARStrFormat = "#,##0.0#"
                Case Else
                    RPARStrFormat = "#,##0.0"
            End Select

            Dim RPARStr2Format As String
            Dim RPARStr2 As String
            Select Case arbDBStatic.Settings.ShowRPRDecimal
                Case 0
                    RPARStr2Format = "#,##0"
                Case 1
                    RPARStr2Format = "#,##0.0"
                Case 2
                    RPARStr2Format = "#,##0.0#"
                Case Else
                    RPARStr2Format = "#,##0.0"
            End Select

            If tree.CurrentTreeSurvey.Trunks.Count > 0 Then

                RPARStr = ""
                RPARStr2 = ""


                For Each dRPA In dRPAs

                    If dRPA.Diameter > 0 Then


                        If rgRPAR IsNot Nothing Then
                            ' Radius uses the format from ShowRPRDecimal, while area uses the one
                            ' from ShowRPADecimal.
                            RPARStr = RPARStr & dRPA.RPARadius.ToString(RPARStr2Format) & "m" & vbLf
                        End If

                        RPARStr2 = RPARStr2 & dRPA.RPAArea.ToString(RPARStrFormat) & "m" & Chr(178)
                        RPARStr2 = RPARStr2 & vbLf

                    End If

                Next


                If rgRPAR IsNot Nothing _
                    AndAlso RPARStr > "" Then

                    ' TrimEnd strips every trailing line feed, so no empty line shows below the
                    ' last value.
                    If RPARStr.EndsWith(vbLf) Then RPARStr = RPARStr.TrimEnd(vbLf.ToCharArray)

                End If

                If RPARStr2 > "" _
                    AndAlso RPARStr2.EndsWith(vbLf) Then RPARStr2 = RPARStr2.TrimEnd(vbLf.ToCharArray)


                If rgRPAR IsNot Nothing Then rgRPAR.value = RPARStr
                If rgRPA2 IsNot Nothing Then rgRPA2.Value = RPARStr2

            End If

        End Sub

#End Region

#End Region


#Region "Excel Related"

        ''' <summary>
        ''' True sets the range's pattern and fill colour indexes; false resets both to fixed
        ''' indexes.
        ''' </summary>
        Private Sub HighlightCell(rg As Object, highlight As Boolean)
            'could highlight cell to show which ones in error
            If highlight Then
                rg.Interior.PatternColorIndex = 5
                rg.Interior.ColorIndex = 4
                '25May-2020 change color index to 4
            Else
                rg.Interior.PatternColorIndex = -4142
                rg.Interior.ColorIndex = 0
            End If

        End Sub
#End Region

    End Class

End Class
