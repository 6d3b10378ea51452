' A tree-survey height record, holding a height and an optional height-to-live, with its
' collection for one survey. Each record turns raw text input into values through TreeLocation
' helpers, reports range errors through IDataErrorInfo, and formats a one-line summary. The nested
' Collection checks tree numbers through Tree.CheckAddTreeNo before rows are added, numbers new
' rows with Tree.AddNextTreeNo, and after each add calls TreeSurvey.SetDefaultStructure. Its
' SummaryXL builds a newline-separated text with the min, max and average rows first, and Summary
' flattens that text to one line.
Imports System.ComponentModel
Imports mivoNor.arbDBStatic
Imports mivoNor.DBClasses
Imports System.Text

Public Class TreeHeight
    Inherits DBClasses.DBC_TreeHeight
    Implements IDataErrorInfo

    Sub New(ByVal treeSurvey As TreeSurvey, ByVal treeNo As Integer)
        MyBase.New(treeSurvey)
        Me.TreeNo = treeNo
    End Sub
    Public Sub New(ByVal treeSurvey As TreeSurvey)
        MyBase.New(treeSurvey)
    End Sub
    ''' <summary>
    ''' Runs once for the type and passes DBC_TreeHeight.AddLink the pairs TreeNo with Summary and
    ''' TreeNoID, and Height with HeightInput and Summary.
    ''' </summary>
    Shared Sub New()
        DBC_TreeHeight.AddLink(New StackFrame, "TreeNo", {"Summary", "TreeNoID"})
        DBC_TreeHeight.AddLink(New StackFrame, "Height", {"HeightInput", "Summary"})
    End Sub
    Public Property TreeNoID As TreeNumber
        Get
            ' Looks up the TreeNumber matching the stored TreeNo in the tree's numbers; assigning
            ' Nothing stores 0, and Summary and TreeNoID are raised explicitly after either
            ' assignment.
            Return TreeNos.ItemByTreeNo(TreeNo)
        End Get
        Set(value As TreeNumber)
            If value Is Nothing Then
                TreeNo = 0
            Else
                TreeNo = value.TreeNo
            End If
            OnPropertyChanged("Summary")
            OnPropertyChanged("TreeNoID")
        End Set
    End Property
    Public Overrides ReadOnly Property Value As Double
        Get
            Return Height
        End Get
    End Property
    Public Property HeightInput As String
        Get
            ' The input text is kept apart from the numeric Height, and TreeLocation.GetValueInput
            ' and SetValueInput read and write the pair together.
            Return TreeLocation.GetValueInput(New TreeLocation(New Tree), _heightInput, Height)
        End Get
        Set(ByVal value As String)
            Call TreeLocation.SetValueInput(value, _heightInput, Height)
            OnPropertyChanged("HeightInput")
        End Set
    End Property
    Dim _heightInput As String
    Public Property HeightToLiveInput As String
        Get
            Return TreeLocation.GetValueInput(New TreeLocation(New Tree), _HeightToLiveInput, HeightToLive)
        End Get
        Set(ByVal value As String)
            Call TreeLocation.SetValueInput(value, _HeightToLiveInput, HeightToLive)
            OnPropertyChanged("HeightToLiveInput")
        End Set
    End Property
    Dim _HeightToLiveInput As String
    Public Overrides ReadOnly Property Item(ByVal columnName As String) As String Implements IDataErrorInfo.Item
        Get
            Select Case columnName
                Case "HeightInput", "Height"  '<<<<<<<<<<<<<<<<< FIELDNAME
                    ' A blank input with zero height counts as no entry rather than an error;
                    ' otherwise 0.3 gives the minimum message, 120 gives the maximum message, and
                    ' 12 passes.
                    If HeightInput = "" And Height = 0 Then
                        Return "" 'There is no error if there are no trees - other than if the user has not entered one.
                    End If
                    If Height > 100 Then Return "The height of the tree cannot exceed 100m"
                    If Height < 0.5 Then Return "The height of the tree cannot be less than .5m"
            End Select
            Return MyBase.Item(columnName)
        End Get
    End Property
    Public Overrides ReadOnly Property Summary As String
        Get
            Dim m = "m"
            If Not arbDBStatic.Settings.ShowMInExcelHeight Then m = ""
            Dim s As New StringBuilder
            ' On a group of trees the summary starts with the tree number from
            ' Tree.TreeIDToString, followed by a space when that text is non-empty.
            If Me.Tree.IsGroupOfTrees Then
                Dim _TreeNo = Global.mivoNor.Tree.TreeIDToString(TreeNo, Tree.TreeNoPrefix)
                If _TreeNo > "" Then s.Append(_TreeNo & " ")
            End If
            ' Whole heights print with no decimals and others with one or two; with the unit on,
            ' height 12 and height-to-live 8 give "12m  (to live 8m) ", and 12.5 gives "12.5m ".
            If Height <> CInt(Height) Then
                s.Append(Height.ToString("#,##0.0#") & m & " ")
            Else
                s.Append(Height.ToString("#,##0") & m & " ")
            End If
            ' The to-live part is left out when HeightToLive is missing, zero or equal to Height.
            If HeightToLive.HasValue AndAlso HeightToLive <> 0 AndAlso HeightToLive <> Height Then
                s.Append(" (to live ")
                If HeightToLive <> CInt(HeightToLive.Value) Then
                    s.Append(HeightToLive.Value.ToString("#,##0.0#") & m)
                Else
                    s.Append(HeightToLive.Value.ToString("#,##0") & m)
                End If
                s.Append(") ")
            End If
            Return s.ToString
        End Get
    End Property
    Class Collection
        Inherits DBClasses.DBC_TreeHeight.Collection
        Implements IDataErrorInfo
        Protected Overrides ReadOnly Property StopNow As Boolean
            Get
                Return EH.IsAccordPC
            End Get
        End Property
        Protected Overrides ReadOnly Property IsGroupOfTrees As Boolean
            Get
                Return Tree.IsGroupOfTrees
            End Get
        End Property
        ''' <summary>
        ''' A Height change counts as new data only once HeightInput has text; a TreeNo change is
        ''' checked against the tree's numbers and throws ValidationException with the returned
        ''' message; every other case returns False.
        ''' </summary>
        Protected Overrides Function NewItemHasData(e As System.ComponentModel.PropertyChangedEventArgs) As Boolean
            Select Case e.PropertyName
                Case "Height"  '<<<<<<<<<<<<<<<<< FIELDNAME
                    If NewItem.HeightInput > "" Then Return True
                Case "TreeNo"  '<<<<<<<<<<<<<<<<< FIELDNAME
                    Dim msg = Tree.CheckAddTreeNo(Of TreeHeight, TreeHeight.Collection)(Me, "height", False, True)
                    If msg > "" Then Throw New ValidationException(msg)
            End Select
            Return False
        End Function
        Protected Overrides Sub BeforeAddItem()
            ' The same tree-number check runs before an add, with different flags, and blocks the
            ' add by throwing.
            Dim msg = Tree.CheckAddTreeNo(Of TreeHeight, TreeHeight.Collection)(Me, "height", False, False)
            If msg > "" Then Throw New ValidationException(msg)
        End Sub
        Protected Overrides Sub WhileAddingItem()
            ' The tree's Heights property is revalidated only when the collection already has
            ' rows, and this happens before the base add logic.
            If Count > 0 Then Tree.ValidateProperty("Heights")
            MyBase.WhileAddingItem()
        End Sub
        Protected Overrides Sub AfterAddItem(ByVal auto As Boolean)
            TreeSurvey.SetDefaultStructure()
        End Sub
        Public Overrides ReadOnly Property MultipleItemsPerTree As Boolean = False
        Public Overrides ReadOnly Property ExpectMultipleItemsPerTree As Boolean = False
        Public Overrides ReadOnly Property HasSpecificNumberedItems As Boolean
            Get
                ' Only positive tree numbers count, so min (-1), max (-2) and unnumbered or
                ' average (0) rows do not.
                For Each m In Me
                    If m.TreeNo > 0 Then Return True
                Next
                Return False
            End Get
        End Property
        Public ReadOnly Property Summary As String
            Get
                Return SummaryXL.Replace(vbLf, " ")
            End Get
        End Property
        Public ReadOnly Property SummaryXL As String
            Get
                ' An empty collection, or a single row of height zero, gives an empty summary.
                If Me.Count = 0 Then Return "" 'We're only interested in saved items.
                If Me.Count = 1 AndAlso (Me(0).Height = 0) Then Return ""

                Dim m = "m"
                If Not arbDBStatic.Settings.ShowMInExcelHeight Then m = ""
                Dim s As New StringBuilder
                ' A single row is formatted with no tree number, in the same way as
                ' TreeHeight.Summary.
                If Me.Count = 1 Then
                    If Me(0).Height <> CInt(Me(0).Height) Then
                        s.Append(Me(0).Height.ToString("#,##0.0#") & m)
                    Else
                        s.Append(Me(0).Height.ToString("#,##0") & m)
                    End If
                    If Me(0).HeightToLive.HasValue AndAlso Me(0).HeightToLive <> 0 AndAlso Me(0).HeightToLive <> Me(0).Height Then
                        s.Append(" (to live ")
                        If Me(0).HeightToLive <> CInt(Me(0).HeightToLive.Value) Then
                            s.Append(Me(0).HeightToLive.Value.ToString("#,##0.0#") & m)
                        Else
                            s.Append(Me(0).HeightToLive.Value.ToString("#,##0") & m)
                        End If
                        s.Append(") ")
                    End If
                    Return s.ToString
                End If
                ' Min, max and average lines come first, one per line, and the loop below skips
                ' those rows so none appears twice; the trailing line feed is then trimmed.
                If HasMin Then s.Append(GetMin.Summary.Trim & vbLf)
                If HasMax Then s.Append(GetMax.Summary.Trim & vbLf)
                If HasAvg Then s.Append(GetAvg.Summary.Trim & vbLf)

                For Each nv In Me
                    If nv.IsMin Or
                        nv.IsMax Or
                        nv.IsAvg Then Continue For

                    s.Append(nv.Summary.Trim & vbLf)
                Next
                Return s.ToString.Trim.TrimEnd(vbLf).Trim
            End Get
        End Property

        Public ReadOnly Property MaximumHeight As Double
            Get
                ' Starts from 0, so an empty collection returns 0.
                MaximumHeight = 0
                For Each cf In Me
                    If cf.Height > MaximumHeight Then MaximumHeight = cf.Height
                Next
            End Get
        End Property
        Public Sub Validate()
            Dim _min = Me.Min
            Dim _max = Me.Max
            For Each h In Me
                If h.TreeNo = -1 Then _min = h.Height
                If h.TreeNo = -2 Then _max = h.Height
            Next
            If _min > 0 And _max > 0 Then
                For Each h In Me
                    If h.TreeNo = -1 Then Continue For
                    If h.TreeNo = -2 Then Continue For
                    If h.Height <= _min Or
                        h.Height >= _max Then
                    End If
                Next
            End If
        End Sub
        Property SavedXMLData As String
        Private ReadOnly Property IDataErrorInfo_Item(columnName As String) As String Implements IDataErrorInfo.Item
            Get
                Select Case columnName
                    Case "Summary"
                        ' Only the Summary column is validated, as a required Heights field that
                        ' takes Tree.IsRemoved into account; every other column reports no error.
                        Return IQItem.ValidateRequired(Field.Heights, "Height", Summary, Tree.IsRemoved)
                End Select
                Return String.Empty
            End Get
        End Property
        Public ReadOnly Property [Error] As String Implements IDataErrorInfo.Error
            Get
                Return String.Empty
            End Get
        End Property
        Protected Overrides Function GetNewItem() As TreeHeight
            ' Each new row receives the next free tree number from the tree.
            Dim i As New TreeHeight(TreeSurvey, Tree.AddNextTreeNo(Of TreeHeight)(Me))
            Return i
        End Function
        Public Sub New(ByVal treeSurvey As TreeSurvey)
            MyBase.New(treeSurvey)
        End Sub
    End Class

End Class
