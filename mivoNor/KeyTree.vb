''' <summary>
''' Writes every tree in a survey to a KML file named Keytree.kml in the survey's directory, then
''' opens Explorer with that file selected. The shared Export method builds a fresh instance and
''' runs ExportToKML, which emits one Placemark per tree: a point built from the tree's locations,
''' followed by a long ExtendedData list of named fields. Each field goes through WriteData. Every
''' line of output goes through Write, which appends to ExportFile and indents it using the instance
''' counter cx. Because Write only appends, ExportFile must be set and any old file deleted before
''' the first Write.
''' </summary>
Public Class KeyTree
    Dim Survey As Survey
    Dim ExportFile As String
    ''' <summary>
    ''' Private, so instances come only from Export, and each export starts with its own indentation
    ''' counter at zero.
    ''' </summary>
    Private Sub New(ByVal survey As Survey)
        Me.Survey = survey
    End Sub
    Public Shared Sub Export(ByVal survey As Survey)
        Dim x As New KeyTree(survey)
        x.ExportToKML()
    End Sub
    Private Sub ExportToKML()
        ' The old file must be removed because Write appends. Without the delete, a second export
        ' would be added to the end of the first one.
        ExportFile = Survey.Directory & "\Keytree.kml"
        If IO.File.Exists(ExportFile) Then
            IO.File.Delete(ExportFile)
        End If

        Write("<?xml version=""1.0"" encoding=""UTF-8""?>")
        Write("<kml xmlns=""http://earth.google.com/kml/2.2"">")
        Write("<Document>")
        For Each tree In Survey.Trees

            Write("<Placemark>")
            Write("<name>" & System.Security.SecurityElement.Escape(tree.TreeNoExport) & "</name>")
            Write("<Point>")
            Write("<extrude>0</extrude>")
            Write("<altitudeMode>clampToGround</altitudeMode>")
            ' Builds space-separated "longitude,latitude" pairs from every location whose XY is
            ' set, and skips the others. Two such locations give "lon1,lat1 lon2,lat2". If there
            ' are none, an empty coordinates element is written.
            Dim coords As String = ""
            For Each location In tree.Locations
                If location.IsXYSet Then
                    If Not String.IsNullOrEmpty(coords) Then
                        coords &= " "
                    End If
                    ' Without WGS84 values, the point comes from converting the location's X/Y.
                    ' GetValueOrDefault passes 0 for an unset value.
                    If Not location.IsWGS84Set Then
                        Dim ll = LatLonConversions.ConvertOSToLatLon(location.LocationX.GetValueOrDefault, location.LocationY.GetValueOrDefault)
                        coords &= ll.Longitude.ToString & "," & ll.Latitude.ToString
                    Else
                        coords &= (location.LongitudeWGS84).ToString & "," & location.LatitudeWGS84.ToString
                    End If
                End If
            Next
            Write("<coordinates>" & coords & "</coordinates>")
            Write("</Point>")
            Write("<ExtendedData>")
            Write("<KeyTREE_Exp Version=""003""/>")
            ' These type fields are fixed literals, not taken from the tree.
            WriteData("Object Type", "Object Type", "Tree")
            WriteData("CST", "Canopy Spread Type", "1")
            WriteData("RST", "Root Spread Type", "-1")
            WriteData("RPAST", "RPA Spread Type", "6")

            WriteData("Height", "Tree Height", tree.Height.ToString)
            ' TotalDiameter is divided by 1000 before writing, so 450 is written as 0.45.
            WriteData("Stem diam", "Stem Diameter", (tree.TotalDiameter / 1000.0).ToString)
            WriteData("NumStems", "Number of Stems", tree.CurrentTreeSurvey.Trunks.Count.ToString)

            ' An empty string here is not an omitted field. WriteData writes it as a Data element
            ' with a self-closing value.
            WriteData("Canopy Radius", "Canopy Radius", "")
            WriteData("Canopy Spread N", "Canopy Spread North", tree.CurrentTreeSurvey.RadialCrownSpreadN.ToString)
            WriteData("Canopy Spread E", "Canopy Spread East", tree.CurrentTreeSurvey.RadialCrownSpreadE.ToString)
            WriteData("Canopy Spread S", "Canopy Spread South", tree.CurrentTreeSurvey.RadialCrownSpreadS.ToString)
            WriteData("Canopy Spread W", "Canopy Spread West", tree.CurrentTreeSurvey.RadialCrownSpreadW.ToString)
            WriteData("Canopy Spread N-E", "Canopy Spread North-East", tree.CurrentTreeSurvey.RadialCrownSpreadNE.ToString)
            WriteData("Canopy Spread N-W", "Canopy Spread North-West", tree.CurrentTreeSurvey.RadialCrownSpreadNW.ToString)
            WriteData("Canopy Spread S-E", "Canopy Spread South-East", tree.CurrentTreeSurvey.RadialCrownSpreadSE.ToString)
            WriteData("Canopy Spread S-W", "Canopy Spread South-West", tree.CurrentTreeSurvey.RadialCrownSpreadSW.ToString)
            WriteData("Root Radius", "Root Radius", "")
            WriteData("Root Spread N", "Root Spread North", "")
            WriteData("Root Spread E", "Root Spread East", "")
            WriteData("Root Spread S", "Root Spread South", "")
            WriteData("Root Spread W", "Root Spread West", "")
            WriteData("Root Spread N-E", "Root Spread North-East", "")
            WriteData("Root Spread N-W", "Root Spread North-West", "")
            WriteData("Root Spread S-E", "Root Spread South-East", "")
            WriteData("Root Spread S-W", "Root Spread South-West", "")
            WriteData("RPA Radius", "RPA Radius", tree.RPARadius.ToString)
            WriteData("RPA Depth", "RPA Depth", "0.6000")
            WriteData("RPA Offset", "RPA Offset", "")
            WriteData("RPA Offset Angle", "RPA Offset Angle", "")
            WriteData("Height Crown Cl", "Crown Clearance Height", "")

            WriteData("HAG Canopy", "Height Above Ground of Canopy", "")

            WriteData("Age", "Tree Age", "")
            WriteData("Age Class", "Age Class", "")
            WriteData("Life Stage", "Life Stage", "")
            WriteData("Physiological Cond", "Physiological Condition", "")
            WriteData("Structural Cond", "Structural Condition", "")
            WriteData("Est Remaining Cont", "Estimated Remaining Contribution", "")

            WriteData("CST", "Canopy Spread Type", "1")
            WriteData("RST", "Root Spread Type", "-1")
            WriteData("RPAST", "RPA Spread Type", "6")
            WriteData("BS Mode", "British Standard Mode", "2012")
            WriteData("Height FSB", "First Significant Branch Height", "")
            WriteData("FSB Dir", "First Significant Branch Direction", "")

            WriteData("Soil Desc", "Soil Description", "")
            WriteData("Soil Struct", "Soil Structure", "")
            WriteData("Soil Comp", "Soil Composition", "")
            WriteData("pH Range", "pH Range", "")
            WriteData("Soil pH", "Soil pH Value", "")
            WriteData("ISS", "Is Soil Shrinkable?", "")

            WriteData("Shadow Mode", "Shadow Mode", "2012")

            ' SurveyDate is read through Value, which throws if the survey has no date. The date
            ' is written day first.
            WriteData("Survey Date", "Survey Date", Survey.SurveyDate.Value.ToString("dd/MM/yyyy"))
            WriteData("Surveyor Name", "Surveyor Name", Survey.Surveyor.LastName)
            WriteData("Reference No", "Survey Reference No.", tree.TreeNoExport)

            ' Trees with no primary location, or with one that has no X/Y, still get Easting and
            ' Northing entries, written with empty values.
            If tree.PrimaryLocation IsNot Nothing AndAlso tree.PrimaryLocation.IsXYSet Then
                WriteData("EASTINGS", "Easting", tree.PrimaryLocation.LocationX.ToString)
                WriteData("NORTHINGS", "Northing", tree.PrimaryLocation.LocationY.ToString)
            Else
                WriteData("EASTINGS", "Easting", "")
                WriteData("NORTHINGS", "Northing", "")
            End If
            WriteData("LEVEL", "Altitude", "")

            WriteData("Species", "Species Name", tree.SpeciesSummaryLatin)
            WriteData("Common Name", "Common Name", tree.SpeciesSummaryCommon)
            WriteData("Abbreviation", "Abbreviation", "")

            WriteData("Prelim Management Rec", "Recommendations", "")
            WriteData("Category Grading", "Category", tree.CategorySummary)

            WriteData("Survey Header", "Survey Header", "")

            WriteData("TPO Header", "TPO Header", "")
            WriteData("TPO Number", "TPO Number", "")
            WriteData("TPO Issuing Authority", "TPO Issuing Authority", "")
            WriteData("TPO Land Owner", "TPO Land Owner", "")
            WriteData("TPO Contact", "TPO Contact", "")
            WriteData("TPO Notes", "TPO Notes", "")
            WriteData("TPO Issue Date", "TPO Issue Date", "")

            WriteData("Notes", "General Notes", "")
            WriteData("Plot No", "Plot Number", "")
            WriteData("AssetId", "Asset Id", "")
            WriteData("Classification", "Classification", "")
            WriteData("BNGCode", "BNG Code", "")
            WriteData("Species Group", "Species Group", "")

            Write("</ExtendedData>")
            Write("</Placemark>")
        Next
        Write("</Document>")
        Write("</kml>")
        ' Runs only after the closing tags are written. The /select switch opens the folder with
        ' the exported file highlighted.
        Process.Start("explorer.exe", "/select,""" & ExportFile & """")
    End Sub
    ''' <summary>
    ''' Each field takes four lines: the Data opening tag, the displayName, the value, and the
    ''' closing tag. Only the value is passed through SecurityElement.Escape, so characters such as
    ''' &amp; and &lt; become entities. A null or empty value becomes a self-closing value element.
    ''' </summary>
    Private Sub WriteData(name As String, displayName As String, value As String)
        Write("<Data name=""" & name & """>")
        Write("<displayName>" & displayName & "</displayName>")
        If String.IsNullOrEmpty(value) Then
            Write("<value/>")
        Else
            Write("<value>" & System.Security.SecurityElement.Escape(value) & "</value>")
        End If
        Write("</Data>")
    End Sub
    ''' <summary>
    ''' Current indentation depth. It persists between Write calls and is changed only by Write.
    ''' </summary>
    Dim cx As Integer
    ''' <summary>
    ''' Keeps the file indented by deciding from the text whether a line opens, closes, or is a
    ''' complete element. For example, the XML declaration starts with "&lt;" and holds no "/&gt;",
    ''' so it raises cx to 1. The kml tag is then written at two spaces and Document at four.
    ''' </summary>
    Private Sub Write(ByVal text As String)
        Dim inc As Boolean
        Dim dec As Boolean
        ' A line that opens and closes its own element, such as "<name>...</name>", leaves the
        ' depth unchanged.
        If text.StartsWith("<") AndAlso Not text.StartsWith("</") AndAlso text.Contains("</") Then

        Else
            ' Self-closing lines such as "<value/>" or the KeyTREE_Exp marker also leave the depth
            ' unchanged.
            If text.Contains("/>") Then

            Else
                If text.StartsWith("</") Then

                    dec = True
                ElseIf text.StartsWith("<") Then
                    inc = True

                End If
            End If
        End If
        ' The depth drops before a closing tag is written, so the tag lines up with its opening
        ' tag. It rises only after an opening tag is written, so that element's children are
        ' indented one level deeper.
        If dec Then
            cx -= 1
        End If
        ' Each call reopens the file and appends to it, which creates the file on the first write.
        ' Indentation is two spaces per level, and each line ends with CRLF.
        IO.File.AppendAllText(ExportFile, New String(" "c, cx * 2) & text & vbCrLf)
        If inc Then
            cx += 1
        End If
    End Sub
End Class
