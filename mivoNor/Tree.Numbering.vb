' Handles numbering for a survey tree or item: its type prefix, its primary number TreeNo and
' optional range end TreeNo2, and the display and export strings built from them. The number
' setters check the other trees in Survey.Trees for clashes and can shift later numbers up by one.
' Cached TreeNumber collections list the individual numbers, or min/max entries for woodland and
' hedges. AddNextTreeNo and CheckAddTreeNo use these collections to choose and validate
' measurement entries. Group membership is held only as GroupGUID and is resolved against the
' survey's group trees on each read.
Imports arb.Drawing
Imports System.ComponentModel
Imports arb.ExtensionMethods
Imports arb.Utility
Imports System.Text.RegularExpressions
Imports System.Security
Imports arb.ShapeFile
Imports System.Windows

Partial Public Class Tree
  Inherits DBClasses.DBC_Tree
  Implements IDataErrorInfo, IDisposable
#Region "Fields"
  Private _ImageIndex As Integer
  ''' <summary>
  ''' Set only while TreeNoPrefix applies a matched tree type, so a Nothing assignment arriving
  ''' during that window is ignored.
  ''' </summary>
  Private isApplyingTreeType As Boolean
#End Region
#Region "Properties"
  ''' <summary>
  ''' The Tree Image Index is to define which standard tree icon should be used to represent the tree
  ''' </summary>
  ''' <returns></returns>
  Public Property ImageIndex As Integer
    Get
      Return _ImageIndex
    End Get
    Set(value As Integer)
      _ImageIndex = value
    End Set
  End Property
  ''' <summary>
  ''' Returns an empty string rather than failing when the tree has no area or the area has no site.
  ''' </summary>
  Public ReadOnly Property SiteName As String
    Get
      If Area Is Nothing Then Return ""
      If Area.Site Is Nothing Then Return ""
      Return Area.Site.SiteName
    End Get
  End Property
#Region "Tree Type"
  ''' <summary>
  ''' Property to set and get the tree prefix e.g. G, T1, T2, H, W, etc.
  ''' </summary>
  ''' <returns></returns>
  Public Property TreeNoPrefix As String
    Get
      ' The prefix is derived from TreeTypeID. With no matching type it falls back to "T".
      ' Otherwise the short name is used if present, then the key if the type has a description,
      ' else "".
      Dim tt = aEStatic.ArbStaticData.TreeTypes.ItemByID(TreeTypeID)
      If tt Is Nothing Then Return "T"
      If tt.TreeTypeShortName > "" Then Return tt.TreeTypeShortName
      If tt.Description > "" Then Return tt.Key
      Return ""
    End Get
    Set(value As String)
      If value Is Nothing Then
        ' isApplyingTreeType is True only while a matching type is being applied below, so a Nothing
        ' set during that window is ignored instead of clearing TreeType.
        If isApplyingTreeType Then Return
        TreeType = Nothing
      Else
        ' Keys are compared case-insensitively and the first match wins. If no key matches, the
        ' current type is left unchanged.
        For Each tt In aEStatic.ArbStaticData.TreeTypes
          If tt.Key.ToUpper = value.ToUpper Then
            isApplyingTreeType = True
            Try
              ' Converting a multi-location group to plain trees numbers its locations in
              ' sequence. For example, TreeNo 5 with 3 locations and no range end gives TreeNo2 7
              ' and locations 5, 6 and 7.
              If IsGroupOfTrees And Not IsRangeOfTrees AndAlso value IsNot Nothing AndAlso value.ToUpper = "T" AndAlso Locations.Count > 1 Then
                If EH.MsgBox("Do you want to convert the group co-ordinates to individual tree co-ordinates?", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
                  If TreeNo > 0 And TreeNo2 = 0 Then TreeNo2 = TreeNo + Locations.Count - 1
                  Dim n = TreeNo
                  For Each l In Locations
                    l.TreeNo = n
                    n += 1
                  Next
                End If
              End If
              ' The ID is set before the TreeType object, and both happen inside the guard so that
              ' a Nothing set raised in between cannot clear the type.
              TreeTypeID = tt.ID
              TreeType = tt
            Finally
              isApplyingTreeType = False
            End Try
            Exit For
          End If
        Next
      End If
      ' Only a plain "T" prefix keeps a range end. Any other value, including Nothing, clears
      ' TreeNo2.
      If value <> "T" Then TreeNo2 = 0
      OnPropertyChanged("TreeNoPrefix")
    End Set
  End Property
  Public ReadOnly Property TreeNoPrefixDescription As String
    Get
      If TreeType Is Nothing Then Return ""
      Return TreeType.Description
    End Get
  End Property
  Public ReadOnly Property TreeNoPrefixes As String()
    Get
      Dim l As New List(Of String)
      ' Offers drawing-item type keys when the current survey shows drawing items, otherwise only
      ' true tree type keys. With no current survey the list is empty.
      If CurrentTreeSurvey.Survey Is Nothing Then Return l.ToArray
      For Each tt In aEStatic.ArbStaticData.TreeTypes
        If CurrentTreeSurvey.Survey.ShowDrawingItems And Not tt.IsTree Then
          l.Add(tt.Key)
        ElseIf Not CurrentTreeSurvey.Survey.ShowDrawingItems And tt.IsTree Then
          l.Add(tt.Key)
        End If
      Next
      Return l.ToArray
    End Get
  End Property
  Public Property TreeNoInput As Double
    Get
      ' Builds the prefixed number and strips every type key out of it; the remaining string is
      ' implicitly converted to Double. For example, prefix "T" with TreeNo 12 gives "T12", then
      ' "12", then 12.
      Dim s As String = TreeNoPrefix + TreeNo.ToString.ToUpper
      If s = "" Then Return 0
      For Each tt In aEStatic.ArbStaticData.TreeTypes
        s = s.Replace(tt.Key.ToUpper, "")
      Next
      Return s
    End Get
    Set(value As Double)

      ' Looks for another tree of the same type that already has this number. Declining the move
      ' raises PropertyChanged without changing TreeNo, so the bound input shows the stored number
      ' again.
      For Each t In Survey.Trees
        If t Is Me Then Continue For
        If t.TreeTypeID = TreeTypeID AndAlso t.TreeNo = value Then
          If EH.MsgBox("Tree number " + value.ToString + " has already been used." & vbCrLf & "Do you want to move this tree to that tree number and re-number all subsequent trees?", MessageBoxButton.YesNo, MessageBoxImage.Question, MessageBoxResult.No) = MessageBoxResult.No Then
            OnPropertyChanged("TreeNoInput")
            Return
          Else
            If Settings.DecimalTreeNumber Then
              TreeNo = value
            Else
              TreeNo = CInt(value)
            End If
            ' After this tree takes the clashing number, the list is sorted and every later tree
            ' is raised by one, range ends included. Only trees with the same prefix are moved,
            ' unless trees are not numbered by type.
            Survey.Trees.Sort()
            Dim found As Boolean
            For Each t2 In Survey.Trees
              If t2 Is Me Then
                'Once we find this tree, renumber all others by 1
                found = True
              ElseIf found AndAlso (t2.TreeNoPrefix = TreeNoPrefix Or Not arbDBStatic.Settings.NumberTreesByType) Then
                t2.TreeNo += 1
                If t2.TreeNo2 > 0 Then t2.TreeNo2 += 1 'Increment the secondary number where appropriate
              End If
            Next
            Survey.TreesRenumberedReDraw()
            Exit For
          End If
        End If
      Next
      ' Without decimal numbering the value is rounded by CInt using banker's rounding, so 4.6
      ' becomes 5 and 4.5 becomes 4.
      If Settings.DecimalTreeNumber Then
        TreeNo = value
      Else
        TreeNo = CInt(value)
      End If
      OnPropertyChanged("TreeNoInput")
    End Set
  End Property
  Public ReadOnly Property TreeGUIDDisplay As String
    Get
      If TreeGUID = Guid.Empty Then Return ""
      Return TreeGUID.ToString
    End Get
  End Property
  Public ReadOnly Property ShowTreeNo2 As Boolean
    Get
      ' A range end is offered only for plain tree prefixes ("T" or none) and only when numbers
      ' are whole.
      Return (TreeNoPrefix = "T" Or TreeNoPrefix = "") AndAlso Not Settings.DecimalTreeNumber
    End Get
  End Property
  Public ReadOnly Property NextTreeNoCommand As RelayCommand = New RelayCommand(AddressOf NextTreeNo)
  ''' <summary>
  ''' Takes the highest number among the other trees in scope and sets one above it through
  ''' TreeNoInput, so the clash check still applies. Range ends also count, unless ranges are
  ''' numbered as groups. For example, others T1 and T2-5 give 6, or 3 when ranges are groups. With
  ''' no other trees the result is 1.
  ''' </summary>
  Public Sub NextTreeNo()
    Try
      Dim nextNo = 1
      For Each tr In CurrentTreeSurvey.Survey.Trees
        If tr Is Nothing Then Continue For
        If tr Is Me Then Continue For
        If tr.TreeNoPrefix = TreeNoPrefix Or Not arbDBStatic.Settings.NumberTreesByType Then
          If tr.TreeNoInput >= nextNo Then nextNo = CInt(tr.TreeNoInput) + 1
          If Not arbDBStatic.Settings.NumberTreeRangeAsGroup AndAlso tr.TreeNo2Input >= nextNo Then nextNo = CInt(tr.TreeNo2Input) + 1
        End If
      Next
      TreeNoInput = nextNo
    Catch ex As Exception
      EH.Log(ex)
    End Try
  End Sub
  Public Property NextTreeNo2Command As RelayCommand = New RelayCommand(AddressOf NextTreeNo2)
  ''' <summary>
  ''' The first call starts a range at TreeNo + 1, and each later call extends the range end by one.
  ''' </summary>
  Private Sub NextTreeNo2()
    Try
      If Not IsNumeric(TreeNoInput) Then Return
      If TreeNo2 = 0 Then
        TreeNo2 = CInt(TreeNoInput) + 1
      ElseIf IsNumeric(TreeNo2) Then
        TreeNo2 = CInt(TreeNo2) + 1
      End If
    Catch ex As Exception
      EH.Log(ex)
    End Try
  End Sub
  Public Property TreeNo2Input As Double
    Get
      Return TreeNo2
    End Get
    Set(value As Double)
      If value = 0 Then
        TreeNo2 = 0
      Else
        TreeNo2 = value
      End If
    End Set
  End Property
  Public ReadOnly Property NumberOfTrees As Integer
    Get
      ' Outside a group, a range counts inclusively: TreeNo 3 to TreeNo2 7 gives 5 trees.
      If GroupGUID <> Guid.Empty Then Return 0 'Trees within a group do not have a 'number of trees'
      If IsNonTree Then Return 0
      If TreeNo2 = 0 Then Return 1
      Return CInt(TreeNo2) - CInt(TreeNo) + 1
    End Get
  End Property
  ''' <summary>
  ''' Keeps only the digit characters, so "T12a" gives 12. Input with no digits makes CInt throw;
  ''' the error is logged and the function returns 0.
  ''' </summary>
  Private Function StringToInt(value As String) As Integer
    If value = "" Then Return 0
    Try
      Dim s As String = ""
      For Each c In value
        If IsNumeric(c) Then s += c
      Next
      Return CInt(s)
    Catch ex As Exception
      EH.Log(ex)
    End Try
  End Function
  Public ReadOnly Property TreeNosPrompt As String
    Get
      If IsWoodlandOrHedge Then Return "Min/Max"
      Return "Tree No"
    End Get
  End Property
  ''' <summary>
  ''' Returns array of TreeNumber i.e. individual tree numbers for a tree or range of trees
  ''' </summary>
  ''' <returns></returns>
  Public ReadOnly Property TreeNos As TreeNumber.Collection
    Get
      ' The cached collection is discarded when it reports that the number, range end or prefix
      ' has changed since it was built.
      If _TreeNos IsNot Nothing AndAlso _TreeNos.IsOutOfDate(TreeNo, TreeNo2, TreeNoPrefix) Then _TreeNos = Nothing
      If _TreeNos Is Nothing Then _TreeNos = GetTreeNos(False)
      Return _TreeNos
    End Get
  End Property
  ''' <summary>
  ''' As TreeNos but with diameters only - no totals
  ''' </summary>
  ''' <returns></returns>
  Public ReadOnly Property TreeNosForDiameter As TreeNumber.Collection
    Get
      ' Cached separately from TreeNos because it is built with the diameter flag, and it is
      ' invalidated in the same way.
      If _TreeNosForDiameter IsNot Nothing AndAlso _TreeNosForDiameter.IsOutOfDate(TreeNo, TreeNo2, TreeNoPrefix) Then _TreeNosForDiameter = Nothing
      If _TreeNosForDiameter Is Nothing Then _TreeNosForDiameter = GetTreeNos(True)
      Return _TreeNosForDiameter
    End Get
  End Property
  ''' <summary>
  ''' Woodland and hedge entries get Min, Max and their own number. A single tree gets one entry,
  ''' and a range gets one entry per whole number from TreeNo to TreeNo2.
  ''' </summary>
  Private Function GetTreeNos(forDiameter As Boolean) As TreeNumber.Collection
    Dim l As New TreeNumber.Collection(TreeNo, TreeNo2, TreeNoPrefix)
    If IsWoodlandOrHedge Then
      l.Add(New TreeNumber(TREE_NO_MIN))
      l.Add(New TreeNumber(TREE_NO_MAX))
      l.Add(New TreeNumber(TreeNo, TreeNoPrefix))
      Return l
    End If
    If TreeNo2 = 0 Then
      l.Add(New TreeNumber(TreeNo))
      Return l
    End If
    For i = CInt(TreeNo) To CInt(TreeNo2)
      l.Add(New TreeNumber(i))
    Next
    If TreeNo2 = 0 And forDiameter Then l.Add(New TreeNumber(TREE_NO_MIN))
    If TreeNo2 = 0 And forDiameter Then l.Add(New TreeNumber(TREE_NO_MAX))
    Return l
  End Function
  Public ReadOnly Property TreeNoLabel As String
    Get
      If IsNonTree Then Return "Item No"
      Return "Tree No"
    End Get
  End Property
  Public Shared Function TreeIDInput(treeNo As Double?, Optional prefix As String = "") As String
    ' Gives the display form without the "#" marker, or Nothing when it would be blank. For
    ' example, 12 with prefix "T" gives "T12".
    Dim s = TreeIDToString(treeNo, prefix).Replace("#", "").Trim
    If s = "" Then Return Nothing
    Return s
  End Function
  ''' <summary>
  ''' Max and Min sentinels map to their words. Any prefix other than blank or "T" shows as "Avg",
  ''' because such items hold one averaged value. Plain trees show "#" plus prefix plus number, or
  ''' "" when the number is 0 or missing.
  ''' </summary>
  Public Shared Function TreeIDToString(treeNo As Double?, Optional prefix As String = "") As String
    If treeNo Is Nothing Then
      If prefix > "" AndAlso prefix <> "T" Then Return "Avg"
      Return ""
    End If
    Select Case treeNo
      Case TREE_NO_MAX : Return "Max"
      Case TREE_NO_MIN : Return "Min"
      Case 0
        If prefix > "" AndAlso prefix <> "T" Then Return "Avg"
        Return ""
      Case Else
        If prefix > "" AndAlso prefix <> "T" Then Return "Avg"
        Return "#" & prefix & treeNo.ToString
    End Select
  End Function
  ''' <summary>
  ''' Reverses TreeIDToString. Max and Min become their sentinels, and "Avg" or blank become 0. The
  ''' characters of the first matching key are trimmed from the start, so "T12" becomes 12. A
  ''' non-numeric remainder makes the implicit conversion to Integer throw.
  ''' </summary>
  Public Shared Function TreeIDFromString(value As String) As Integer
    If value Is Nothing Then Return 0
    Select Case value.Trim
      Case "Max" : Return TREE_NO_MAX
      Case "Min" : Return TREE_NO_MIN
      Case "Avg" : Return 0
      Case "" : Return 0
    End Select
    For Each tType In aEStatic.ArbStaticData.TreeTypes
      If value.StartsWith(tType.Key) Then
        value = value.TrimStart(tType.Key.ToCharArray)
        Exit For
      End If
    Next
    Return value
  End Function
#End Region
  ''' <summary>
  ''' Given the number of the measurement just added, returns the number the next one should use, or
  ''' 0 when none follows. After a Max with no Min present, Min is asked for first. For example,
  ''' with a range from 3 to 5, input 3 gives 4 and input 5 gives 0.
  ''' </summary>
  Friend Function AddNextTreeNo(Of T As TreeNumberItem)(treeNo As Integer, measurements As TreeItemCollection(Of T)) As Integer
    If treeNo = 0 Then Return 0
    If treeNo = TREE_NO_MAX Then 'Max value required
      Dim hasMin As Boolean
      'Check if there is not already a min or max value
      For Each item As T In measurements
        If item.TreeNo = TREE_NO_MIN Then hasMin = True
      Next
      If Not hasMin Then Return TREE_NO_MIN 'Add the min value first
    End If
    Dim nextIsIt As Boolean
    For Each tn In TreeNos
      Dim tNo = CInt(tn.TreeNo)
      If tNo = TREE_NO_MIN Then Continue For
      ' When a Min has just been added and the list holds a Max, that Max is offered next. Min
      ' entries themselves are always skipped by this walk.
      If tNo = TREE_NO_MAX And treeNo = TREE_NO_MIN Then Return tNo 'Have added a max but now need a min
      If nextIsIt Then Return tNo
      If treeNo = tNo Then nextIsIt = True
    Next
    Return 0
  End Function
  ''' <summary>
  ''' Returns the first number in TreeNos that has no measurement yet. For example, with a range
  ''' from 3 to 5 and a measurement only for 3, it returns 4. It returns 0 once all are covered.
  ''' </summary>
  Friend Function AddNextTreeNo(Of T As TreeSurveyNumberValueItem)(measurements As TreeNumberItemCollection(Of T)) As Integer
    If TreeNo = 0 Then Return 0
    Dim hasMin As Boolean
    For Each tn In TreeNos
      Dim tNo = CInt(tn.TreeNo)
      hasMin = False
      For Each m In measurements
        If m.TreeNo = tNo Then hasMin = True
      Next
      If Not hasMin Then Return tNo
    Next
    Return 0
  End Function
  ''' <summary>
  ''' First rejects a pending new item whose number another item already uses. A repeated Min or Max
  ''' is always refused, while other repeats pass only when minMaxOnly is set. Unless ignoreValue is
  ''' set, every item's value is then checked and the first message is returned; "" means valid.
  ''' </summary>
  Friend Function CheckAddTreeNo(Of T As TreeSurveyNumberValueItem, C As TreeNumberItemCollection(Of T))(measurements As C, description As String, minMaxOnly As Boolean, ignoreValue As Boolean) As String
    Dim newTree = measurements.NewItem
    If newTree IsNot Nothing Then
      For Each item As T In measurements
        If item Is newTree Then Continue For
        If item.TreeNo = newTree.TreeNo Then
          If item.TreeNo = TREE_NO_MIN Then Return "This tree already has a minimum " & description
          If item.TreeNo = TREE_NO_MAX Then Return "This tree already has a maximum " & description
          If minMaxOnly Then Continue For
          'Allow both min and max, but not two max or min etc. - should not be possible - but just in case, stop it here.
          Return "This tree already has a " & description
        End If
      Next
    End If
    If ignoreValue Then Return ""
    For Each m In measurements
      Dim s = CheckAddTreeNo(measurements, m, description)
      If s > "" Then Return s
    Next
    Return ""
  End Function
  ''' <summary>
  ''' Values must be positive. A minimum may not exceed the maximum or average, a maximum may not
  ''' fall below them, and averages and plain values must lie between min and max. For example, min
  ''' 10 and max 20 reject a value of 25.
  ''' </summary>
  Private Function CheckAddTreeNo(Of T As TreeSurveyNumberValueItem, C As TreeNumberItemCollection(Of T))(measurements As C, newTree As T, description As String) As String
    If newTree.Value <= 0 Then Return "The " & description & " cannot be negative Or zero"
    If newTree.IsMin Then
      If measurements.HasMax AndAlso newTree.Value > measurements.Max Then Return "The minimum " & description & " Is larger than the 'maximum' " & description & ""
      If measurements.HasAvg AndAlso newTree.Value > measurements.Avg Then Return "The minimum " & description & " is larger than the 'average' " & description & ""
    ElseIf newTree.IsMax Then
      If measurements.HasMin AndAlso newTree.Value < measurements.Min Then Return "The maximum " & description & " is smaller than the 'minimum' " & description & ""
      If measurements.HasAvg AndAlso newTree.Value < measurements.Avg Then Return "The maximum " & description & " is larger than the 'average' " & description & ""
    ElseIf newTree.IsAvg Then
      If measurements.HasMin AndAlso newTree.Value < measurements.Min Then Return "The average " & description & " is smaller than the 'minimum' " & description & ""
      If measurements.HasMax AndAlso newTree.Value > measurements.Max Then Return "The average " & description & " is larger than the 'maximum' " & description & ""
    Else
      If measurements.HasMin AndAlso newTree.Value < measurements.Min Then Return "The " & newTree.Value & " " & description & " is smaller than the 'minimum' " & description & ""
      If measurements.HasMax AndAlso newTree.Value > measurements.Max Then Return "The " & newTree.Value & " " & description & " is larger than the 'maximum' " & description & ""
    End If
    Return ""
  End Function
  Public ReadOnly Property TreeNosEntered As String()
    Get
      Dim l = New List(Of String)
      ' Lists each whole number in a range as text, so 3 to 5 gives "3", "4" and "5"; a single
      ' tree gives just its number.
      If IsNumeric(TreeNo) AndAlso TreeNo2 > 0 AndAlso IsNumeric(TreeNo2) Then
        For i = CInt(TreeNo) To CInt(TreeNo2)
          l.Add(i.ToString)
        Next
      ElseIf TreeNo2 > 0 Then
        l.Add(TreeNo.ToString)
        l.Add(TreeNo2.ToString)
      Else
        l.Add(TreeNo.ToString)
      End If
      Return l.ToArray
    End Get
  End Property
  Public ReadOnly Property TreeNoSummaryShort As String
    Get
      ' When ranges are numbered as groups, any range shows as "G" plus its first number and
      ' ignores the prefix.
      If arbDBStatic.Settings?.NumberTreeRangeAsGroup AndAlso TreeNo2 > 0 Then Return "G" + TreeNo.ToString
      If TreeNo2 > 0 Then Return TreeNoPrefix + TreeNo.ToString + "-" + TreeNo2.ToString
      If IsNonTree Then
        If TreeSubType Is Nothing Then Return TreeNoPrefix & TreeNo.ToString
        Return TreeNoPrefix & TreeNo.ToString & " " & TreeSubType.Description
      ElseIf Not IsTree Then
        If TreeSubType Is Nothing Then Return TreeNoPrefix & TreeNo.ToString
        Return TreeNoPrefix & TreeNo.ToString & " " & TreeType.Description
      End If
      Return TreeNoPrefix & TreeNo.ToString
    End Get
  End Property
  Public ReadOnly Property TreeNoSummary As String
    Get
      Dim s As String = ""
      ' The " part of" suffix naming the owning group is added on the range, described-item and
      ' plain-tree branches, but not in the group-range form.
      If TreeGroup IsNot Nothing Then s = " part of " & TreeGroup.TreeNoSummary
      If arbDBStatic.Settings?.NumberTreeRangeAsGroup AndAlso TreeNo2 > 0 Then Return "G" + TreeNo.ToString
      If TreeNo2 > 0 Then Return TreeNoPrefix + TreeNo.ToString + "-" + TreeNo2.ToString + s
      If IsNonTree Then
        If TreeSubType Is Nothing Then Return TreeNoPrefix & TreeNo.ToString
        Return TreeNoPrefix & TreeNo.ToString & " " & TreeSubType.Description & s
      ElseIf Not IsTree Then
        If TreeSubType Is Nothing Then Return TreeNoPrefix & TreeNo.ToString
        Return TreeNoPrefix & TreeNo.ToString & " " & TreeType.Description & s
      Else
        Return TreeNoPrefix & TreeNo.ToString + s
      End If
    End Get
  End Property
  Public ReadOnly Property TreeNoSummaryWithoutPrefix As String
    Get
      If TreeNo2 > 0 Then Return TreeNo.ToString & "-" + TreeNo2.ToString
      Return TreeNo.ToString
    End Get
  End Property
  Public Property TreeGroup As Tree
    Get
      ' The group is looked up by GUID on every read, so it returns Nothing if that group tree is
      ' no longer in the survey. The setter stores only the GUID.
      If GroupGUID = Guid.Empty Then Return Nothing
      Dim groups = TreeGroups
      If groups Is Nothing Then Return Nothing
      For Each g In groups
        If g.TreeGUID = GroupGUID Then Return g
      Next
      Return Nothing
    End Get
    Set(value As Tree)
      If value Is Nothing Then
        GroupGUID = Guid.Empty
      Else
        GroupGUID = value.TreeGUID
      End If
    End Set
  End Property
  Public ReadOnly Property TreeGroupRemoveCommand As RelayCommand = New RelayCommand(AddressOf TreeGroupRemove)
  Private Sub TreeGroupRemove()
    TreeGroup = Nothing
  End Sub
  Public Property TreeDataInput As RiskAssessment.Collection
    Get
      ' Built lazily with one RiskAssessment for each description definition of the survey type.
      ' The collection stays empty if the survey has no type.
      If _TreeDataInput Is Nothing Then
        _TreeDataInput = New RiskAssessment.Collection
        If Survey.SurveyType IsNot Nothing Then
          For Each q In Survey.SurveyType.DescriptionDefinition
            _TreeDataInput.Add(New RiskAssessment(q, _TreeDataInput))
          Next
        End If
      End If
      Return _TreeDataInput
    End Get
    Set(value As RiskAssessment.Collection)
      _TreeDataInput = value
    End Set
  End Property
  ''' <summary>
  ''' Needs _TreeDataInput to be declared WithEvents; assigning a new collection through the setter
  ''' moves the handler to that collection.
  ''' </summary>
  Private Sub _TreeDataInput_AnswerChanged(sender As Object, e As EventArgs) Handles _TreeDataInput.AnswerChanged
    OnPropertyChanged("TreeDataInput")
  End Sub
  Public ReadOnly Property TreeGroups As Tree.Collection
    Get
      Dim l As New Tree.Collection
      ' Returns Nothing, not an empty list, when there is no survey or tree list, and never
      ' includes this tree itself.
      If Survey Is Nothing Then Return Nothing
      If Survey.Trees Is Nothing Then Return Nothing
      For Each t In Survey.Trees
        If t.IsGroupOfTrees AndAlso t IsNot Me Then
          l.Add(t)
        End If
      Next
      Return l
    End Get
  End Property
  Public Property TreeNoExport As String
    Get
      Dim s = Me.TreeNoSummary
      ' TrimStart removes every leading "T", not just one.
      If arbDBStatic.Settings.ExcludeTPrefix Then s = s.TrimStart("T"c)
      Return s
    End Get
    Set(value As String)
      If Not String.IsNullOrEmpty(value) Then value = value.Trim
      Dim subTypeDigits As String
      ' Strips type keys from the text and sets TreeType for each key the value starts with.
      ' Replace removes all occurrences of a key, not only the leading one.
      For Each tType In aEStatic.ArbStaticData.TreeTypes
        If value.StartsWith(tType.Key) Then
          TreeType = tType
          value = value.Replace(tType.Key, "")
        End If
      Next
      ' Text after "-" becomes the range end, so "12-15" sets TreeNo2 to 15 and TreeNo to 12.
      If value.Contains("-") Then
        TreeNo2 = CDbl(value.Substring(value.IndexOf("-") + 1))
        value = value.Substring(0, value.IndexOf("-"))
      End If
      If Not IsNumeric(value) Then
        Dim l = value.Length
        For i = 0 To l - 1
          If Not IsNumeric(value.Substring(i, 1)) Then
            ' Each letter is encoded as its two-digit alphabet position and replaced by a space,
            ' or dropped when last. The codes become the decimal part, so "12B" becomes 12.02 and
            ' "12AB" becomes 12.0102.
            subTypeDigits += (Asc(value.Substring(i, 1).ToUpper) - 64).ToString("00") 'Returns 1 for A, 2 for B, etc - up to 26
            If i = Len(value) - 1 Then
              value = value.Substring(0, i)
            Else
              value = value.Substring(0, i) + " " + value.Substring(i + 1)
            End If
          End If
        Next
      End If
      If subTypeDigits > "" Then
        TreeNo = CDbl(value.Trim + "." + subTypeDigits)
      Else
        TreeNo = CDbl(value)
      End If
    End Set
  End Property
  Public ReadOnly Property TPOTagLabel As String
    Get
      ' The label names whichever of the TPO and tag number fields are visible, and is empty when
      ' neither is.
      Dim t1 = Field.AllKeys(FieldKeys.TPO).IsVisible
      Dim t2 = Field.AllKeys(FieldKeys.TagNo).IsVisible
      If t1 And t2 Then Return "TPO / Tag No"
      If t1 Then Return "TPO"
      If t2 Then Return "Tag No"
      Return ""
    End Get
  End Property
#End Region
End Class
