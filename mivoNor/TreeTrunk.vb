' Wraps one trunk record of a surveyed tree and adds diameter entry in millimetres or centimetres,
' circumference conversion, height and compass lookups, validation messages and text summaries.
' The nested Collection holds a tree's trunks. It creates each new trunk with the next tree number
' and listens to every trunk's PropertyChanged so it can re-raise TrunkSummary and RPASummary. It
' also computes root protection values. TrunksRPARadius does the core work: it turns the trunks
' into RPACalculation entries, and RPA, RPASummary, RootPlateRadius and RPAArea each call it again
' on every read, so their results follow the current trunks and settings.
Imports System.Windows.Data
Imports mivoNor.Tree

Public Class TreeTrunk
    Inherits DBClasses.DBC_TreeTrunk
    Implements ComponentModel.IDataErrorInfo
    Public Const BASE As String = "250mm"
    ''' <summary>
    ''' Runs once for the type before first use. Each call pairs a trunk property with the other
    ''' property names listed after it, for example Diameter with DiameterInput and Summary.
    ''' </summary>
    Shared Sub New()
        AddLink(New Diagnostics.StackFrame(), "TreeNo", "Summary", "TreeNoID")
        AddLink(New Diagnostics.StackFrame(), "Diameter", "DiameterInput", "Summary")
        AddLink(New Diagnostics.StackFrame(), "IsOverIvy", "Summary")
        AddLink(New Diagnostics.StackFrame(), "IsEstimated", "Summary")
        AddLink(New Diagnostics.StackFrame(), "NoOfStems", "Summary")
        AddLink(New Diagnostics.StackFrame(), "Direction", "Summary")
        AddLink(New Diagnostics.StackFrame(), "DbHHeight", "Summary")
    End Sub
    ''' <summary>
    ''' The base record receives Nothing in place of a survey.
    ''' </summary>
    Sub New()
        MyBase.New(Nothing)
    End Sub
    ''' <summary>
    ''' TreeNo is set only after the base constructor has run, so it overrides whatever value the
    ''' base assigns.
    ''' </summary>
    Sub New(treeSurvey As TreeSurvey, treeNo As Integer)
        MyBase.New(treeSurvey)
        MyBase.TreeNo = treeNo
    End Sub
    ''' <summary>
    ''' Base code that reads Value gets the trunk diameter in millimetres.
    ''' </summary>
    Public Overrides ReadOnly Property Value As Double
        Get
            Return MyBase.Diameter
        End Get
    End Property
    ''' <summary>
    ''' Maps the stored TreeNo to a TreeNumber entry through TreeNosForDiameter. Assigning Nothing
    ''' stores 0.
    ''' </summary>
    Public Property TreeNoID As TreeNumber
        Get
            Return TreeNosForDiameter.ItemByTreeNo(MyBase.TreeNo)
        End Get
        Set(value As TreeNumber)
            If value Is Nothing Then
                MyBase.TreeNo = 0
            Else
                MyBase.TreeNo = value.TreeNo
            End If
        End Set
    End Property
    ''' <summary>
    ''' The DbHHeight property reads and writes through this lookup, which is bound to this trunk,
    ''' the DbHHeights list and the DbHHeightID property name.
    ''' </summary>
    Private _DbHHeight As New ReferenceValue(Of DbHHeight)(Me, aEStatic.ArbStaticData.DbHHeights, NameOf(DbHHeightID))
    Public Overloads Property DbHHeight As DbHHeight
        Get
            Return _DbHHeight(NameOf(DbHHeight))
        End Get
        Set(value As DbHHeight)
            _DbHHeight.SetValue(value, NameOf(DbHHeight))
        End Set
    End Property
    ''' <summary>
    ''' Stays empty until first read or first assignment. After that it is not recomputed when
    ''' Diameter changes on its own.
    ''' </summary>
    Private _Circumference As Integer?
    Public Property Circumference As Integer
        Get
            ' Computed lazily from the diameter, for example Diameter 300 gives CInt(942.48) =
            ' 942.
            If Not _Circumference.HasValue Then _Circumference = CInt(Diameter * Math.PI)
            Return _Circumference.Value
        End Get
        Set(value As Integer)
            _Circumference = value
            ' Below 100 mm the diameter is rounded to the whole millimetre: 50 gives 15.9, which
            ' becomes 16. From 100 up it is rounded to the nearest 10 mm: 1000 gives 318.3, then
            ' 31.83 becomes 32, giving 320.
            If value < 100 Then
                Diameter = CInt(value / Math.PI)
            Else
                Diameter = CInt(value / Math.PI / 10) * 10
            End If
        End Set
    End Property
    ''' <summary>
    ''' When this setting is on, SummaryWithoutTreeNo puts the circumference before the diameter.
    ''' </summary>
    Public ReadOnly Property InputCircumference As Boolean
        Get
            Return arbDBStatic.Settings.InputCircumference
        End Get
    End Property
    Public Property DiameterInput As Integer
        Get
            ' In centimetre mode the millimetre diameter is divided by 10 and rounded with
            ' Math.Round's default to-even rule, so 245 shows 24 and 255 shows 26.
            If arbDBStatic.Settings.InputDiameterCms Then
                Return CInt(Math.Round(Diameter / 10, 0))
            Else
                Return Diameter
            End If
        End Get
        Set(value As Integer)
            If arbDBStatic.Settings.InputDiameterCms Then
                ' A centimetre entry is stored in millimetres, so typing 25 stores Diameter 250.
                Diameter = value * 10
            Else
                Diameter = value
            End If
            OnPropertyChanged(NameOf(DiameterInput))
        End Set
    End Property
    Public Property Direction As CompassDirection
        Get
            ' An unknown or zero CompassID yields a new empty CompassDirection rather than
            ' Nothing, so the summaries can read CompassDirectionShortName without a null check.
            Dim dir = aEStatic.ArbStaticData.CompassDirections.ItemByID(CompassID)
            If dir Is Nothing Then Return New CompassDirection
            Return dir
        End Get
        Set(value As CompassDirection)
            If value Is Nothing Then
                CompassID = 0
            Else
                CompassID = value.ID
            End If
            OnPropertyChanged(NameOf(Direction))
        End Set
    End Property
    ''' <summary>
    ''' Only Diameter is checked. A zero diameter counts as not yet entered and gives no message.
    ''' Values from 25 to 2000 inclusive pass.
    ''' </summary>
    Overrides ReadOnly Property Item(columnName As String) As String
        Get
            Select Case columnName
                Case NameOf(Diameter)
                    If Diameter = 0 Then Return ""
                    If Diameter < 25 Then
                        Return "Diameter is too small"
                    End If
                    If Diameter > 2000 Then
                        Return "Diameter is too large"
                    End If
            End Select
            Return ""
        End Get
    End Property
    ''' <summary>
    ''' List and combo displays show the same text as Summary.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Summary
    End Function
    ''' <summary>
    ''' For a group of trees the tree ID goes in front. If the ID text is empty, the appended space
    ''' is trimmed away and nothing is added.
    ''' </summary>
    Overrides ReadOnly Property Summary As String
        Get
            If Tree.IsGroupOfTrees Then
                Dim strb As New Text.StringBuilder
                strb.Append((TreeIDToString(MyBase.TreeNo, Tree.TreeNoPrefix) & " ").TrimStart(" "c))
                strb.Append(SummaryWithoutTreeNo)
                Return strb.ToString.Trim
            Else
                Return SummaryWithoutTreeNo
            End If
        End Get
    End Property
    ''' <summary>
    ''' Example: 2 stems of 300 mm with ivy gives "2 stems @ " then the diameter mark, "300mm ivy",
    ''' then the estimate text, the height and the direction as they apply.
    ''' </summary>
    ReadOnly Property SummaryWithoutTreeNo As String
        Get
            Dim strb As New Text.StringBuilder
            If NoOfStems > 1 Then strb.Append(NoOfStems.ToString & " stems @ ")
            If InputCircumference Then strb.Append("Circ." & Circumference.ToString & "mm ")
            strb.Append(Chr(216) & Diameter & "mm")
            If IsOverIvy Then strb.Append(" ivy")
            If MyBase.IsEstimated Then
                Dim estimatedString = arbDBStatic.Settings.TrunkEstimateText
                strb.Append(" " & estimatedString.Trim)
            End If
            If DbHHeight IsNot Nothing Then
                ' The height entry with ID 1 is left out of the text. Any other entry adds " @"
                ' and its description.
                If DbHHeight.ID <> 1 Then
                    strb.Append(" @" & DbHHeight.Description)
                End If
            End If
            ' The short direction name is appended with no separator.
            strb.Append(Direction.CompassDirectionShortName)
            Return strb.ToString.Trim
        End Get
    End Property
    ''' <summary>
    ''' Builds the same text as Summary for a spreadsheet cell, but without the circumference. When
    ''' WrapExcelTrunk is set, the stem count sits on its own line. If the tree ID was already
    ''' written, its trailing space is replaced by a line feed.
    ''' </summary>
    ReadOnly Property SummaryXL As String
        Get
            Dim strb As New Text.StringBuilder
            If Tree.IsGroupOfTrees Then
                strb.Append((TreeIDToString(MyBase.TreeNo, Tree.TreeNoPrefix) & " ").TrimStart(" "c))
            End If
            If NoOfStems > 1 Then
                If arbDBStatic.Settings.WrapExcelTrunk Then
                    If strb.Length = 0 Then
                        strb.Append(NoOfStems.ToString & " stems @" & vbLf)
                    Else
                        strb.Remove(strb.Length - 1, 1)
                        strb.Append(vbLf & NoOfStems.ToString & " stems @" & vbLf)
                    End If
                Else
                    strb.Append(NoOfStems.ToString & " stems @ ")
                End If
            End If
            strb.Append(Chr(216) & Diameter & "mm")
            If IsOverIvy Then strb.Append(" ivy")
            If MyBase.IsEstimated Then
                Dim estimatedString = arbDBStatic.Settings.TrunkEstimateText
                strb.Append(" " & estimatedString.Trim)
            End If
            If DbHHeight IsNot Nothing Then
                If DbHHeight.ID <> 1 Then
                    strb.Append(" @" & DbHHeight.Description)
                End If
            End If
            strb.Append(Direction.CompassDirectionShortName)
            Return strb.ToString.Trim
        End Get
    End Property
    ''' <summary>
    ''' TreeNo is left at whatever the base constructor assigns.
    ''' </summary>
    Public Sub New(treeSurvey As TreeSurvey)
        MyBase.New(treeSurvey)
    End Sub
    Public Class Collection
        Inherits DBClasses.DBC_TreeTrunk.Collection
        Implements ComponentModel.IDataErrorInfo
        Public Property SavedXMLData As String
        Private lastTreeTrunkNo As Integer
        Sub New(treeSurvey As TreeSurvey)
            MyBase.New(treeSurvey)
        End Sub
        ''' <summary>
        ''' The new trunk takes the next tree number that Tree.AddNextTreeNo works out for this
        ''' collection. It is flagged as estimated when the settings ask for that by default.
        ''' </summary>
        Protected Overrides Function GetNewItem() As TreeTrunk
            Dim newTrunk As New TreeTrunk(TreeSurvey, Tree.AddNextTreeNo(Of TreeTrunk)(Me))
            If arbDBStatic.Settings.TrunkSizeEstimatedByDefault Then newTrunk.IsEstimated = True
            Return newTrunk
        End Function
        Protected Overrides ReadOnly Property IsGroupOfTrees As Boolean
            Get
                Return Tree.IsGroupOfTrees
            End Get
        End Property
        ''' <summary>
        ''' A placeholder new trunk counts as holding data only once its diameter is non-zero and
        ''' the change is to one of the listed fields. Other property changes, such as TreeNo, do
        ''' not promote it.
        ''' </summary>
        Protected Overrides Function NewItemHasData(e As ComponentModel.PropertyChangedEventArgs) As Boolean
            If NewItem.Diameter = 0 Then Return False
            Select Case e.PropertyName
                Case NameOf(TreeTrunk.Diameter), NameOf(TreeTrunk.IsOverIvy), NameOf(TreeTrunk.IsEstimated), NameOf(TreeTrunk.DbHHeight),
                    NameOf(TreeTrunk.NoOfStems), NameOf(TreeTrunk.CompassID)
                    Return True
            End Select
            Return False
        End Function
        Private ReadOnly Property Item(columnName As String) As String Implements ComponentModel.IDataErrorInfo.Item
            Get
                Select Case columnName
                    Case NameOf(TrunkSummary)
                        ' An empty collection, or a single trunk with zero diameter, is passed on
                        ' as an empty value so that ValidateRequired sees no trunk data.
                        If Count = 0 Then Return ValidateRequired(Field.Trunks, "Trunks", "", Tree.IsRemoved)
                        If Count = 1 AndAlso MyBase.Item(0).Diameter = 0 Then Return ValidateRequired(Field.Trunks, "Trunks", "", Tree.IsRemoved)
                        Return ValidateRequired(Field.Trunks, "Trunks", TrunkSummary, Tree.IsRemoved)
                End Select
                Return String.Empty
            End Get
        End Property
        ''' <summary>
        ''' Errors are reported per column only, so the object-level error is always empty.
        ''' </summary>
        Public ReadOnly Property [Error] As String Implements ComponentModel.IDataErrorInfo.Error
            Get
                Return String.Empty
            End Get
        End Property
        ''' <summary>
        ''' Any trunk change other than the three names below re-raises the collection's
        ''' TrunkSummary and RPASummary.
        ''' </summary>
        Private Sub Trunk_PropertyChanged(s1 As Object, e1 As System.ComponentModel.PropertyChangedEventArgs)
            Select Case e1.PropertyName
                Case NameOf(TreeTrunkGUID)
                    Return 'Skip DBKey
                Case NameOf(TreeNos)
                    Return 'Linked Prop already raises TrunkSummary change events
                Case NameOf(TreeNosForDiameter)
                    Return 'Linked Prop already raises TrunkSummary change events
            End Select
            OnPropertyChanged(NameOf(TrunkSummary))
            OnPropertyChanged(NameOf(RPASummary))
        End Sub
        ''' <summary>
        ''' Holds one tree number with its diameter in millimetres. TreeNo is kept as Double so it
        ''' can be matched against the Double passed to RPA.
        ''' </summary>
        Public Class RPACalculation
            Public Property TreeNo As Double
            Public Property Diameter As Double
            Sub New(treeNo As Integer, diameter As Double)
                Me.TreeNo = treeNo : Me.Diameter = diameter
            End Sub
            ReadOnly Property RPARadius As Double
                Get
                    Dim dia = Diameter
                    ' The diameter is clamped to the configured minimum and maximum before any
                    ' lookup.
                    If dia > arbDBStatic.Settings.RPAMaximumMM Then dia = arbDBStatic.Settings.RPAMaximumMM
                    If dia < arbDBStatic.Settings.RPAMinimumMM Then dia = arbDBStatic.Settings.RPAMinimumMM
                    ' With no steps configured the radius in metres is 12 times the diameter: 300
                    ' mm gives 300 × 12 / 1000 = 3.6 m.
                    If aEStatic.ArbStaticData.RPASteps.Count = 0 Then
                        Return dia * 12 / 1000
                    Else
                        Return GetSteppedRPA(dia, False)
                    End If
                End Get
            End Property
            ReadOnly Property RPAArea As Double
                Get
                    ' Example: a 3.6 m radius gives π × 3.6² ≈ 40.7 m².
                    Return Math.PI * RPARadius ^ 2
                End Get
            End Property
            Private Function GetSteppedRPA(diameter As Double, multiStem As Boolean) As Double
                ' The first step whose inclusive range holds the diameter wins, so the order of
                ' the list matters. If no step matches, the 12-times rule applies.
                For Each rpaStep In aEStatic.ArbStaticData.RPASteps
                    If diameter >= rpaStep.RangeFrom And diameter <= rpaStep.RangeTo Then
                        Return rpaStep.RangeOutput
                    End If
                Next
                Return diameter * 12 / 1000
            End Function
            Public Class Collection
                Inherits List(Of RPACalculation)
                ''' <summary>
                ''' Returns the first entry with a matching number, or Nothing.
                ''' </summary>
                Public Function ItemByTreeNo(treeNo As Double) As RPACalculation
                    For Each rPACalculation In Me
                        If rPACalculation.TreeNo = treeNo Then Return rPACalculation
                    Next
                    Return Nothing
                End Function
            End Class
        End Class
        Public Function RPA(treeNo As Double) As Double
            Try
                Dim rpas = TrunksRPARadius()
                If rpas.Count = 0 Then
                    Return 0
                End If
                ' A numbered range (TreeNo2 set) looks up the requested tree, unless the only
                ' trunk is an average. Every other case uses the first entry. An unmatched tree,
                ' an empty result or any exception gives 0.
                If treeNo <> 0 AndAlso TreeSurvey.Tree.TreeNo2 <> 0 AndAlso
                    (Me.Count <> 1 OrElse Not MyBase.Item(0).IsAvg) Then
                    Dim treeRpa = rpas.ItemByTreeNo(treeNo)
                    If treeRpa Is Nothing Then
                        Return 0
                    End If
                    Return treeRpa.RPARadius
                End If
                Return rpas(0).RPARadius
            Catch ex As Exception
                Return 0
            End Try
        End Function
        Public Function TrunksRPARadius() As RPACalculation.Collection
            Dim collRadius As New RPACalculation.Collection
            ' True when the range covers exactly two adjacent numbers, for example TreeNo 5 and
            ' TreeNo2 6.
            Dim twoTreesNoSpace = TreeSurvey.Tree.TreeNo2 - TreeSurvey.Tree.TreeNo = 1
            ' The per-tree branch runs for a numbered range with more than two trunks, or with
            ' exactly two trunks for two adjacent numbers.
            If TreeSurvey.Tree.TreeNo2 > 0 And (Count > 2 Or (twoTreesNoSpace And Count = 2)) Then
                ' For each number in the inclusive range, the stems are combined as the square
                ' root of the sum of d² × stems. Stems of 300 and 400 mm give √(90000 + 160000) =
                ' 500 mm. A stem count below 1 is treated as 1.
                For treeLoop As Integer = CInt(TreeSurvey.Tree.TreeNo) To CInt(TreeSurvey.Tree.TreeNo2)
                    Dim totalArea As Double = 0
                    For Each trunk In Me
                        If trunk.TreeNo = -2 Then
                            ' A trunk numbered -2 is put at the front once, on the first pass,
                            ' with its own diameter.
                            If treeLoop = CInt(TreeSurvey.Tree.TreeNo) Then collRadius.Insert(0, New RPACalculation(-2, trunk.Diameter))
                        ElseIf trunk.TreeNo = treeLoop Then
                            Dim noOfStems = trunk.NoOfStems
                            If noOfStems < 1 Then noOfStems = 1
                            totalArea += (trunk.Diameter ^ 2) * noOfStems
                        End If
                    Next
                    ' A number with no trunks gets diameter 0, which RPARadius then raises to the
                    ' configured minimum.
                    collRadius.Add(New RPACalculation(treeLoop, totalArea ^ 0.5))
                Next
            Else
                If TreeSurvey.Tree.IsWoodlandOrHedge Then
                    For Each trunk In Me
                        ' Adds one entry for each trunk marked as max, or for the lone trunk when
                        ' there is just one.
                        If trunk.IsMax Or Count = 1 Then
                            If trunk.DbHHeight IsNot Nothing AndAlso trunk.DbHHeight.Description = "arf" Then
                                collRadius.Add(New RPACalculation(0, trunk.Diameter))
                            Else
                                collRadius.Add(New RPACalculation(0, trunk.Diameter))
                            End If
                        End If
                    Next
                Else
                    Dim stemCount As Integer = 0
                    Dim diameters As Double()
                    Dim totalArea As Double
                    Dim averageDiameter As Double
                    Dim usedBasedDiameter As Boolean
                    Dim midPointDiameter As Double = 0 'bodge
                    ' The min trunk is skipped unless it is the only trunk. The loop stops at the
                    ' max trunk, or after the first trunk whose height description contains
                    ' "base".
                    For Each trunk In Me
                        If trunk.IsMin And Count > 1 Then
                        Else
                            ' Reaching the max trunk sets stemCount back to 0, so the stem count
                            ' used below starts again from the max trunk. The running area and
                            ' diameter totals keep their earlier values.
                            If trunk.IsMax Then
                                stemCount = 0
                            End If
                            ReDim Preserve diameters(stemCount)
                            If trunk.DbHHeight IsNot Nothing AndAlso trunk.DbHHeight.Description.ToLower.Contains("base") Then
                                usedBasedDiameter = True
                            End If
                            Dim dia As Double = trunk.Diameter
                            ' Each stem diameter is capped at 1250 mm before it is added to the
                            ' totals.
                            If dia > 1250 Then dia = 1250
                            Dim noOfStems = trunk.NoOfStems
                            If noOfStems < 1 Then noOfStems = 1
                            averageDiameter += dia * noOfStems
                            diameters(stemCount) = dia
                            ' Sums the squares of the radii, so the single diameter equal in area
                            ' is √total × 2. Two 300 mm stems give 2 × 22500 = 45000, √45000 =
                            ' 212.1, × 2 = 424.3 mm.
                            totalArea += ((dia / 2) ^ 2 * noOfStems)
                            stemCount += noOfStems
                            If trunk.IsMax Then
                                Exit For
                            End If
                            If usedBasedDiameter Then
                                Exit For
                            End If
                        End If
                    Next
                    If stemCount = 1 Then
                        midPointDiameter = (totalArea ^ 0.5) * 2
                    Else
                        If stemCount <= 5 Then
                            midPointDiameter = (totalArea ^ 0.5) * 2
                        ElseIf stemCount > 5 Then
                            ' Above five stems this is the mean diameter times √stems. Example:
                            ' six 100 mm stems give 100 × √6 = 244.9 mm.
                            midPointDiameter = (((averageDiameter / stemCount) ^ 2 * stemCount) ^ 0.5)
                        End If
                    End If
                    ' The result is a single entry with tree number 0.
                    collRadius.Add(New RPACalculation(0, midPointDiameter))
                End If
            End If
            Return collRadius
        End Function
        ReadOnly Property RPASummary As String
            Get
                Dim formatString As String
                ' ShowRPADecimal chooses the decimals for the area only. The radius always shows
                ' one decimal.
                Select Case arbDBStatic.Settings.ShowRPADecimal
                    Case 0
                        formatString = "#,##0"
                    Case 1
                        formatString = "#,##0.0"
                    Case 2
                        formatString = "#,##0.0#"
                    Case Else
                        formatString = "#,##0.0"
                End Select
                Dim coll = TrunksRPARadius()
                Dim strb As New Text.StringBuilder
                For Each trunkCalc In coll
                    Dim treeNoString = TreeIDToString(trunkCalc.TreeNo, "")
                    ' Entries whose tree number turns into non-empty text get that text in front.
                    ' With setting 1, a 300 mm trunk reads "RPA: 3.6m 40.7m" followed by the
                    ' squared sign.
                    If treeNoString > "" Then strb.Append(treeNoString & " ")
                    strb.Append(trunkCalc.RPARadius.ToString("#,##0.0") & "m " & trunkCalc.RPAArea.ToString(formatString) & "m" & Chr(178) & " ")
                Next
                Return "RPA: " & strb.ToString.Trim
            End Get
        End Property
        ReadOnly Property RootPlateRadius As String
            Get
                Dim formatString As String
                Select Case arbDBStatic.Settings.ShowRPADecimal
                    Case 0
                        formatString = "#,##0"
                    Case 1
                        formatString = "#,##0.0"
                    Case 2
                        formatString = "#,##0.0#"
                    Case Else
                        formatString = "#,##0.0"
                End Select
                Dim coll = TrunksRPARadius()
                Dim strb As New Text.StringBuilder
                For Each trunkCalc In coll
                    Dim treeNoString = TreeIDToString(trunkCalc.TreeNo, "")
                    If treeNoString > "" Then strb.Append(treeNoString & " ")
                    ' The plate radius in metres is four times the diameter: 300 mm gives 1.2 m.
                    strb.Append(((trunkCalc.Diameter * 4) / 1000).ToString("#,##0.0") & "m ")
                Next
                Return strb.ToString.Trim
            End Get
        End Property
        ReadOnly Property RPAArea As Double
            Get
                Dim totalArea As Double
                Dim coll = TrunksRPARadius()
                ' Adds up the areas of every entry, so each tree in a numbered range counts
                ' towards the total.
                For Each trunkCalc In coll
                    totalArea += trunkCalc.RPAArea
                Next
                Return totalArea
            End Get
        End Property
        Private Class Comparer
            Inherits Comparer(Of TreeTrunk)

            ''' <summary>
            ''' Orders trunks by TreeNoSort in ascending order. Equal keys compare as 0.
            ''' </summary>
            Public Overrides Function Compare(x As TreeTrunk, y As TreeTrunk) As Integer
                If x.TreeNoSort > y.TreeNoSort Then
                    Return 1
                Else
                    If x.TreeNoSort < y.TreeNoSort Then
                        Return -1
                    Else
                        Return 0
                    End If
                End If
            End Function

        End Class
        ReadOnly Property TrunkSummary As String
            Get
                Dim strb As New Text.StringBuilder
                ' With several trunks, the min, max and average summaries come first with no
                ' separator between them. Each other trunk follows on its own line, then the RPA
                ' text. Trailing CR and LF characters are trimmed at the end.
                If Count > 1 Then
                    If HasMin Then strb.Append(GetMin.Summary)
                    If HasMax Then strb.Append(GetMax.Summary)
                    If HasAvg Then strb.Append(GetAvg.Summary)
                    For Each trunk In Me
                        If trunk.IsMin Or trunk.IsMax Or trunk.IsAvg Then
                        Else
                            strb.Append(trunk.Summary & vbCrLf)
                        End If
                    Next
                    strb.Append(RPASummary)
                Else
                    For Each trunk In Me
                        strb.Append(trunk.Summary & " ")
                    Next
                    strb.Append(RPASummary)
                End If
                Return strb.ToString.TrimEnd(vbCrLf.ToCharArray)
            End Get
        End Property

        ''' <summary>
        ''' Rebuilds the collection in the order of a DataView sorted on the SortBy column. Clear
        ''' and the re-adds raise CollectionChanged, so the trunk handlers are detached and then
        ''' attached again.
        ''' </summary>
        Public Sub SortBy()
            Dim differentSortedTable As New DataTable
            differentSortedTable.Columns.Add("SortBy", GetType(String))
            differentSortedTable.Columns.Add("TreeTrunk", GetType(TreeTrunk))
            Dim sortstring As String = "SortBy"
            For Each trunk In Me
                Dim row As DataRow = differentSortedTable.NewRow()
                row("SortBy") = trunk.Diameter
                row("TreeTrunk") = trunk
                differentSortedTable.Rows.Add(row)
            Next
            Dim differentView As DataView = New DataView(differentSortedTable)
            differentView.Sort = sortstring

            Me.Clear()
            For Each v As DataRowView In differentView
                Add(v("TreeTrunk"))
            Next
        End Sub
        ReadOnly Property View As ComponentModel.ICollectionView
            Get
                ' A new view is built on every read. It sorts by TreeNo ascending, then Diameter
                ' descending, and leaves the collection's own order unchanged.
                Dim collectionViewSource As New CollectionViewSource With {.Source = Me}
                With collectionViewSource
                    .SortDescriptions.Add(New ComponentModel.SortDescription("TreeNo", ComponentModel.ListSortDirection.Ascending))
                    .SortDescriptions.Add(New ComponentModel.SortDescription("Diameter", ComponentModel.ListSortDirection.Descending))
                    Return .View
                End With
            End Get
        End Property
        Private Sub Collection_CollectionChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs) Handles MyBase.CollectionChanged
            ' Detaching from removed trunks and attaching to added ones keeps one handler on each
            ' trunk in the collection.
            If e.OldItems IsNot Nothing Then
                For Each oldItem As TreeTrunk In e.OldItems
                    RemoveHandler oldItem.PropertyChanged, AddressOf Trunk_PropertyChanged
                Next
            End If
            If e.NewItems IsNot Nothing Then
                For Each newItem As TreeTrunk In e.NewItems
                    AddHandler newItem.PropertyChanged, AddressOf Trunk_PropertyChanged
                Next
            End If
            OnPropertyChanged(NameOf(TrunkSummary))
            OnPropertyChanged(NameOf(RPASummary))
        End Sub
        Public Overrides ReadOnly Property ExpectMultipleItemsPerTree As Boolean = False
        ''' <summary>
        ''' Checks the min and max pair, then requires every other trunk to lie strictly between
        ''' them. With min 200 and max 500, a 200 mm trunk fails. With min 200 and max 150, the
        ''' max-less-than-min message is returned.
        ''' </summary>
        Public Function Validate() As String
            Dim userItemMin = Min
            Dim userItemMax = Max
            If userItemMax < userItemMin And userItemMax > 0 Then Return "The max is less than the min diameter"
            If userItemMin > 0 And userItemMax = 0 Then Return "Min without a max diameter"
            If userItemMin = 0 And userItemMax > 0 Then Return "Max without a min diameter"
            If userItemMin > 0 And userItemMax > 0 Then
                For Each v In Me
                    If v.IsMin Then
                        Continue For
                    End If
                    If v.IsMax Then
                        Continue For
                    End If
                    If v.Diameter <= userItemMin Or v.Diameter >= userItemMax Then Return "Diameter < min or > max"
                Next
            End If
            Return ""
        End Function

    End Class

End Class
