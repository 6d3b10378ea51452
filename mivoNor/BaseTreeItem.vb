' Abstract base classes for data items that belong to a tree, a tree survey or a site, giving each
' a shared way to reach its tree and to raise change notifications. BaseItem adds a Summary
' contract and a new-item flag on top of IQItem. BaseTreeItem holds the Tree, forwards the
' tree-number properties from it, and relays the tree's own PropertyChanged events under this
' item's name, so bindings on the item refresh. The generic layer records the parent object, and
' the subclasses add selection, a nullable TreeNo, and a TreeSurvey that is looked up through an
' IQItem.ParentValue over the tree's TreeSurveys. That lookup is rebuilt whenever Tree changes, so
' Tree has to be in place before TreeSurvey is read.
Imports System.ComponentModel

''' <summary>
''' Parent is whatever object was passed to the constructor, whatever T is; the Site constructor
''' passes a Nothing tree, so for such items Tree stays Nothing and the forwarding properties return
''' False or Nothing.
''' </summary>
Public MustInherit Class BaseTreeItem(Of T As IQItem)
    Inherits BaseTreeItem
    Public Sub New(tree As Tree)
        MyBase.New(tree)
        _Parent = tree
    End Sub
    Public Sub New(treeSurvey As TreeSurvey)
        MyBase.New(treeSurvey)
        _Parent = treeSurvey
    End Sub
    Public Sub New(site As Site)
        MyBase.New(CType(Nothing, Tree))
        _Parent = site
    End Sub

    Public ReadOnly Property Parent As IQItem
        Get
            Return _Parent
        End Get
    End Property
    Dim _Parent As IQItem

End Class
Public MustInherit Class BaseTreeItem
    Inherits BaseItem
    Implements IDataErrorInfo
    Sub New(ByVal tree As Tree)
        ' Assigning through the property rather than the field raises "Tree" and, because _Tree is
        ' WithEvents, attaches Tree_PropertyChanged to the new tree.
        Me.Tree = tree
    End Sub
    Public Sub New(ByVal treeSurvey As TreeSurvey)
        ' A Nothing survey leaves Tree as Nothing and raises no notification.
        If treeSurvey IsNot Nothing Then Tree = treeSurvey.Tree
    End Sub
    ''' <summary>
    ''' Being WithEvents, each reassignment detaches the handler from the old tree and attaches it
    ''' to the new one.
    ''' </summary>
    Protected WithEvents _Tree As Tree
    Public Property Tree As Tree
        Get
            Return _Tree
        End Get
        Set(value As Tree)
            _Tree = value
            OnPropertyChanged("Tree")
        End Set
    End Property
    ''' <summary>
    ''' These forwarders are null-safe: with no tree they give False or Nothing instead of throwing.
    ''' </summary>
    Public ReadOnly Property IsGroupOfTrees As Boolean
        Get
            If Tree Is Nothing Then Return False
            Return Tree.IsGroupOfTrees
        End Get
    End Property
    Public Overridable ReadOnly Property TreeNos As TreeNumber.Collection
        Get
            If Tree Is Nothing Then Return Nothing
            Return Tree.TreeNos
        End Get
    End Property
    Public ReadOnly Property TreeNosPrompt As String
        Get
            If Tree Is Nothing Then Return Nothing
            Return Tree.TreeNosPrompt
        End Get
    End Property
    Public ReadOnly Property TreeNosForDiameter As TreeNumber.Collection
        Get
            If Tree Is Nothing Then Return Nothing
            Return Tree.TreeNosForDiameter
        End Get
    End Property
    ''' <summary>
    ''' Only these tree property names are re-raised on the item; a change to IsGroupOfTrees also
    ''' raises ShowMultipleRecords and Summary, because group status changes how the item is shown.
    ''' </summary>
    Private Sub Tree_PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles _Tree.PropertyChanged
        ' The working flag drops any tree notification that arrives while one is already being
        ' relayed, and Finally clears it even if a listener throws.
        If working Then Exit Sub
        working = True
        Try
            If e.PropertyName = "TreeNos" Then OnPropertyChanged(e.PropertyName)
            If e.PropertyName = "TreeNosPrompt" Then OnPropertyChanged(e.PropertyName)
            If e.PropertyName = "TreeNosForDiameter" Then OnPropertyChanged(e.PropertyName)
            If e.PropertyName = "IsGroupOfTrees" Then
                OnPropertyChanged("IsGroupOfTrees")
                OnPropertyChanged("ShowMultipleRecords")
                OnPropertyChanged("Summary")
            End If
        Finally
            working = False
        End Try
    End Sub
    Dim working As Boolean
    ''' <summary>
    ''' Any exception from Summary is logged through EH.Log and an empty string is returned, so
    ''' displaying the item does not throw.
    ''' </summary>
    Public Overrides Function ToString() As String
        Try
            Return Summary
        Catch ex As Exception
            EH.Log(ex)
        End Try
        Return ""
    End Function
    Public Overridable ReadOnly Property SummaryImage As Windows.Media.Imaging.BitmapSource
        Get
            Return Nothing
        End Get
    End Property
    Public Property InputIsFocussed As Boolean
        Get
            Return _InputIsFocussed
        End Get
        Set(ByVal value As Boolean)
            ' Only a repeated False is skipped: assigning True twice raises InputIsFocussed twice,
            ' while False then False raises it once.
            If _InputIsFocussed = value And Not value Then Return
            _InputIsFocussed = value
            OnPropertyChanged("InputIsFocussed")
        End Set
    End Property
    Dim _InputIsFocussed As Boolean
#Region "Implementing IDataErrorInfo"
    Public ReadOnly Property [Error] As String Implements IDataErrorInfo.Error
        Get
            Return "" 'we store errors in the child 'TreeItem' or 'TeeSurveyItem'
        End Get
    End Property
    ''' <summary>
    ''' Both members return empty here; subclasses such as TreeHeight override Item to report
    ''' per-column errors.
    ''' </summary>
    Public Overridable ReadOnly Property Item(columnName As String) As String Implements IDataErrorInfo.Item
        Get
            Return "" 'we store errors in the child 'TreeItem' or 'TeeSurveyItem'
        End Get
    End Property
#End Region 'for validation

End Class
Public MustInherit Class TreeItem
    Inherits BaseTreeItem(Of Tree)
    Public Sub New(ByVal tree As Tree)
        MyBase.New(tree)
    End Sub
    Public Property IsTemplate As Boolean
    Public Property IsSelected As Boolean
        Get
            Return _IsSelected
        End Get
        Set(value As Boolean)
            ' The equality guard means assigning the current value raises no notification.
            If _IsSelected = value Then Exit Property
            _IsSelected = value
            OnPropertyChanged("IsSelected")
        End Set
    End Property
    Dim _IsSelected As Boolean

End Class
Public MustInherit Class TreeSurveyItem
    Inherits BaseTreeItem(Of TreeSurvey)
    Public Sub New(treeSurvey As TreeSurvey)
        MyBase.New(treeSurvey)

        ' The ParentValue is created only when both the survey and its tree exist; it ties the
        ' TreeSurveyID property to the tree's TreeSurveys list and starts from the given survey.
        If treeSurvey IsNot Nothing AndAlso Tree IsNot Nothing Then _treeSurveyPV = New IQItem.ParentValue(Of TreeSurvey)(Me, Tree.TreeSurveys, GetType(TreeSurveyItem).GetProperty("TreeSurveyID"), treeSurvey)

    End Sub
    Private _treeSurveyPV As IQItem.ParentValue(Of TreeSurvey)
    ''' <summary>
    ''' When Tree changes, the lookup is rebuilt against the new tree's TreeSurveys with no starting
    ''' survey, using the TreeSurveyID property of the runtime type.
    ''' </summary>
    Private Sub MyBase_OnPropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles Me.PropertyChanged
        If e.PropertyName = "Tree" Then _treeSurveyPV = New IQItem.ParentValue(Of TreeSurvey)(Me, Tree.TreeSurveys, Me.GetType().GetProperty("TreeSurveyID"))
    End Sub
    Public Property TreeSurvey As TreeSurvey
        Get
            Return _treeSurveyPV.GetValue
        End Get
        Set(value As TreeSurvey)
            ' The property name is passed along so the ParentValue can raise the change for
            ' TreeSurvey.
            _treeSurveyPV.SetValue(value, "TreeSurvey")
        End Set
    End Property
End Class
Public MustInherit Class TreeNumberItem
    Inherits TreeItem
    Public Sub New(ByVal tree As Tree)
        MyBase.New(tree)
    End Sub
    Public Shadows Property TreeNo As Double?
        Get
            Return _TreeNo
        End Get
        Set(ByVal value As Double?)
            ' With nullable operands, = yields Nothing when either side is Nothing, which If
            ' treats as False, so assigning Nothing over Nothing still raises TreeNo.
            If _TreeNo = value Then Exit Property
            _TreeNo = value
            OnPropertyChanged("TreeNo")
        End Set
    End Property
    Dim _TreeNo As Double?
End Class

Public MustInherit Class TreeSurveyNumberValueItem
    Inherits TreeSurveyItem

    Public Sub New(ByVal treeSurvey As TreeSurvey)
        MyBase.New(treeSurvey)
    End Sub

    Public Shadows Property TreeNo As Double? '-1 = min, -2 = max
        Get
            Return _TreeNo
        End Get
        Set(ByVal value As Double?)
            If _TreeNo = value Then Exit Property
            _TreeNo = value
            OnPropertyChanged("TreeNo")
        End Set
    End Property
    Protected _TreeNo As Double?
    ''' <summary>
    ''' Min rows sort first at -2, then max rows at -1, then rows with no number at 0, then real
    ''' tree numbers; for example TreeNo -1 sorts as -2 and TreeNo 3 sorts as 3.
    ''' </summary>
    Public ReadOnly Property TreeNoSort As Double 'so we can sort in datagrid
        Get
            If IsMin Then Return -2
            If IsMax Then Return -1
            If Not TreeNo.HasValue Then
                Return 0
            Else
                Return TreeNo.Value
            End If
        End Get
    End Property
    ''' <summary>
    ''' Average means TreeNo 0, and only on a group of trees; the setter acts only on True, so
    ''' assigning False leaves TreeNo unchanged, and IsMin and IsMax behave the same way.
    ''' </summary>
    Public Property IsAvg As Boolean
        Get
            If Tree IsNot Nothing AndAlso Tree.IsGroupOfTrees AndAlso TreeNo = 0 Then
                Return True
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            If Not value Then Exit Property
            TreeNo = 0
        End Set
    End Property
    Public Property IsMin As Boolean
        Get
            Return (TreeNo.HasValue AndAlso TreeNo.Value = -1)
        End Get
        Set(ByVal value As Boolean)
            If Not value Then Exit Property
            TreeNo = -1
        End Set
    End Property
    Public Property IsMax As Boolean
        Get
            Return (TreeNo.HasValue AndAlso TreeNo.Value = -2)
        End Get
        Set(ByVal value As Boolean)
            If Not value Then Exit Property
            TreeNo = -2
        End Set
    End Property
    Public MustOverride ReadOnly Property Value As Double

End Class


''' <summary>
''' Adds the Summary text every item must supply and an IsNewItem flag that notifies only on a real
''' change.
''' </summary>
Public MustInherit Class BaseItem
    Inherits IQItem
    Protected Sub New()
        MyBase.New()
    End Sub
    Public MustOverride ReadOnly Property Summary As String
    Public Property IsNewItem As Boolean
        Get
            Return _IsNewItem
        End Get
        Set(value As Boolean)
            If _IsNewItem = value Then Exit Property
            _IsNewItem = value
            OnPropertyChanged("IsNewItem")
        End Set
    End Property
    Dim _IsNewItem As Boolean

End Class
