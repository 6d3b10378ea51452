' Builds the columns of a Telerik grid of trees each time the DataContext changes, and reports the
' rows that survive grid filtering back to the DataContext. The DataContext handler clears the
' grid and then passes LoadFields to TimedBackgroundWorker.RunTaskAsync. LoadFields adds a column
' only when Field.AllKeys marks its field visible, and AddColumn enforces that rule. A ShowItems
' flag read by reflection from the context's Map cuts the grid down to a few identifying columns,
' and IsSearchView adds site-level columns. The count of columns to freeze on the left is built up
' as columns are added and applied last.
Imports System.Windows
Imports System.Windows.Data
Imports mivoNor

Partial Public Class TreeListUI
    Public IsItMe As Boolean

    ''' <summary>
    ''' These are registered as dependency properties so XAML can bind them. IsSearchView defaults
    ''' to False, which gives the plain per-site layout.
    ''' </summary>
    Public Shared ReadOnly ItemsSourceProperty As DependencyProperty = DependencyProperty.Register("ItemsSource", GetType(Object), GetType(TreeListUI), New PropertyMetadata(Nothing))
    Public Shared ReadOnly SelectedItemProperty As DependencyProperty = DependencyProperty.Register("SelectedItem", GetType(Object), GetType(TreeListUI), New PropertyMetadata(Nothing))
    Public Shared ReadOnly IsSearchViewProperty As DependencyProperty = DependencyProperty.Register("IsSearchView", GetType(Boolean), GetType(TreeListUI), New PropertyMetadata(False))

    Public Property ItemsSource As Object
        Get
            Return GetValue(ItemsSourceProperty)
        End Get
        Set(value As Object)
            SetValue(ItemsSourceProperty, value)
        End Set
    End Property
    Public Property SelectedItem As Object
        Get
            Return GetValue(SelectedItemProperty)
        End Get
        Set(value As Object)
            SetValue(SelectedItemProperty, value)
        End Set
    End Property

    Public Property IsSearchView As Boolean
        Get
            Return GetValue(IsSearchViewProperty)
        End Get
        Set(value As Boolean)
            SetValue(IsSearchViewProperty, value)
        End Set
    End Property

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Columns are rebuilt on every DataContext change. Any exception is logged and not rethrown,
    ''' so a bad context leaves the grid as it is instead of failing the view.
    ''' </summary>
    Private Sub TreeListUI_DataContextChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Me.DataContextChanged
        Try
            ShowHideColumns()
        Catch ex As Exception
            EH.Log(ex)
        End Try
    End Sub

    ''' <summary>
    ''' With no context, or a missing or empty field dictionary, this returns before clearing, so
    ''' the previous columns stay in place.
    ''' </summary>
    Private Sub ShowHideColumns()

        If DataContext Is Nothing Then
            Return
        End If


        Dim fields As FieldKeyDictionary = Field.AllKeys

        If fields Is Nothing Then
            Return
        End If

        If fields.Count = 0 Then
            Return
        End If

        ' The columns are cleared here, before LoadFields is scheduled, so LoadFields always
        ' appends to an empty grid.
        mainGrid.Columns.Clear()

        TimedBackgroundWorker.RunTaskAsync("", Nothing, Sub() LoadFields(), 10)

    End Sub

    Private Sub LoadFields()

        Dim fields As FieldKeyDictionary = Field.AllKeys


        Dim fViewTrees As Boolean
        ' The Map is found by reflection, so any context type with a Map property works. With no
        ' Map property, or a Map of Nothing, fViewTrees stays False and the full column set is
        ' built.
        Dim mapProperty As Reflection.PropertyInfo = DataContext.GetType.GetProperty("Map")
        Dim frozen As Integer

        If mapProperty IsNot Nothing Then
            Dim map As Object = mapProperty.GetValue(DataContext)
            If map IsNot Nothing Then
                Dim piViewTrees As Reflection.PropertyInfo = map.GetType().GetProperty("ShowItems")
                fViewTrees = piViewTrees.GetValue(map)
            End If
        End If


        ' The RAG column draws its cells with the RAGCellTemplate resource. It is always first
        ' when present, so it counts toward the frozen columns.
        If fields(FieldKeys.ReInspectionDate).IsVisible Then

            Dim colRAG As Telerik.Windows.Controls.GridViewDataColumn = New Telerik.Windows.Controls.GridViewDataColumn()
            colRAG.Header = "RAG"
            colRAG.IsReadOnly = True
            colRAG.DataMemberBinding = New Binding("WorksInspectionStatusKey")
            colRAG.Width = New Telerik.Windows.Controls.GridViewLength(28)
            colRAG.CellTemplate = Resources("RAGCellTemplate")
            Me.mainGrid.Columns.Add(colRAG)

            frozen += 1

        End If
        ' Search results span several sites, so these columns bind through Area.Site. They come
        ' after RAG and before Tree No.
        If IsSearchView Then
            AddColumn(FieldKeys.SiteName, "Site", "SiteName", 100)
            AddColumn(FieldKeys.SiteRiskRating, "Site Risk", "Area.Site.RiskRating", 100)
            AddColumn(FieldKeys.ResponsibleTeam, "Responsible", "Area.Site.ResponsibleTeam", 100)
            AddColumn(FieldKeys.Organisation, "Organisation", "Area.Site.Organisation", 100)
            AddColumn(FieldKeys.SoilType, "Soil Type", "Area.Site.SoilType", 100)
            AddColumn(FieldKeys.IsConservationArea, "Conservation", "Area.Site.IsConservationArea", 60)
        End If

        ' Freezing pins the leftmost columns. For example, with RAG and Tree No both visible
        ' outside search view, frozen is 2 and both stay pinned. In search view the site columns
        ' sit between them, so frozen stays 1 and only RAG is pinned.
        If fields(FieldKeys.TreeNo).IsVisible Then
            ' The IsVisible check above means AddColumn returns a column here, never Nothing.
            ' Sorting uses TreeNoSort rather than the displayed summary text.
            AddColumn(FieldKeys.TreeNo, "Tree No", "TreeNoSummary", 60).SortMemberPath = "TreeNoSort"
            If Not IsSearchView Then
                frozen += 1
            End If
        End If

        AddColumn(FieldKeys.TreeReference, "Tree ID", "TreeReference", 100)

        ' When the map's ShowItems flag is set, only Tree ID and Comments are added after RAG, the
        ' search columns and Tree No.
        If Not fViewTrees Then

            AddColumn(FieldKeys.TreeRiskRating, "Tree Risk", "RiskRating", 100)

            AddColumn(FieldKeys.Target, aEStatic.ArbStaticData.Fields.ItemByKey(FieldKeys.Target).Description, "Target", 100)
            AddColumn(FieldKeys.TreeRiskZone, aEStatic.ArbStaticData.Fields.ItemByKey(FieldKeys.TreeRiskZone).Description, "TreeRiskZone", 100)

            AddColumn(FieldKeys.Species, "Species", "SpeciesSummary", 120)
            AddColumn(FieldKeys.GroundCover, "Ground Cover", "GroundCover", 100)
            AddColumn(FieldKeys.Category, "Category", "CategorySummary", 60)
            AddColumn(FieldKeys.Heights, "Height", "HeightSummary", 60)
            ' Stem and RPA share the Trunks key, so they appear or disappear together.
            AddColumn(FieldKeys.Trunks, "Stem", "TrunkSummaryTreeList", 60)
            AddColumn(FieldKeys.Trunks, "RPA", "RPASummary", 100)
            AddColumn(FieldKeys.TPO, "TPO", "TPO", 60)
            AddColumn(FieldKeys.TagNo, "Tag No", "TagNo", 60)

            AddColumn(FieldKeys.Unknown, "Errors", "HasErrors", 60)
            AddColumn(FieldKeys.Unknown, "Missing Data", "ValidationErrorsIncInspection", 200)

        End If

        AddColumn(FieldKeys.Comment, "Comments", "CommentsSummary", 200)

        If Not fViewTrees Then

            AddColumn(FieldKeys.RadialCrownSpread, "Radial Crown Spread", "RadialCrownSpreadSummary", 60)
            AddColumn(FieldKeys.CrownClearance, "Crown Clearance", "CrownClearanceSummary", 60)
            AddColumn(FieldKeys.CrownBreakHeight, "Crown Break", "CrownBreakSummary", 60)
            AddColumn(FieldKeys.LiveCrownRatio, "Live Crown Ratio", "LiveCrownRatio", 60)
            AddColumn(FieldKeys.Age, "Age Class", "Age", 100)
            AddColumn(FieldKeys.AgeCategory, "Age Category", "AgeCategory", 100)
            AddColumn(FieldKeys.Ownership, "Ownership", "Ownership.Description", 100)
            AddColumn(FieldKeys.Physiology, "Physiology", "Physiology", 100)
            AddColumn(FieldKeys.Structural, "Structure", "Structural", 100)
            AddColumn(FieldKeys.SoilCondition, "Soil Condition", "SoilCondition", 100)

            AddColumn(FieldKeys.Quality, "Quality", "Quality", 100)
            AddColumn(FieldKeys.LandscapeValue, "Landscape Value", "LandscapeValue", 100)
            AddColumn(FieldKeys.Potential, "Potential", "Potential", 100)

            AddColumn(FieldKeys.BatRoostPotential, "Bat Roost", "BatRoost", 60)

            AddColumn(FieldKeys.Conservation, "Conservation", "Conservation", 100)
            AddColumn(FieldKeys.Historical, "Historical", "Historical", 100)
            AddColumn(FieldKeys.Commemorative, "Commemorative", "Commemorative", 100)

            AddColumn(FieldKeys.SafeRemainingLifeExpectancy, Field.SafeRemainingLifeExpectancy.Label, "SafeRemainingLifeExpectancy", 100)
            ' Works and Priority share the Work key, so they are shown or hidden as a pair.
            AddColumn(FieldKeys.Work, "Works", "WorksSummaryOutstanding", 100)
            AddColumn(FieldKeys.Work, "Priority", "WorksPriority", 100)
            AddColumn(FieldKeys.EstimatedCosts, "Estimated Cost", "TreeWorks.TotalCostEstimate", 60)


            AddColumn(FieldKeys.FailurePotential, TreeSurvey.RiskFailureLabelDefault, "RiskFailure", 60)
            AddColumn(FieldKeys.RiskSize, TreeSurvey.RiskSizeLabelDefault, "RiskSize", 60)
            AddColumn(FieldKeys.RiskTarget, TreeSurvey.RiskTargetLabelDefault, "RiskTarget", 60)

            ' A minimum width of 0 leaves MinWidth unset. The format shows dates as
            ' day/month/year.
            AddColumn(FieldKeys.LastSurveyDate, "Surveyed", "LastSurveyDate", 80, 0, "{0:dd/MM/yyyy}")
            AddColumn(FieldKeys.ReInspectionDate, "Re-Inspect", "ReInspectionDateNet", 80, 0, "{0:dd/MM/yyyy}")

            AddColumn(FieldKeys.CAVATValue, "CAVAT Value", "CAVATValue", 60)

        End If

        ' This is applied only after every column has been added, so the count matches the final
        ' left-hand order.
        mainGrid.LeftFrozenColumnCount = frozen

    End Sub

    ''' <summary>
    ''' Adds one fixed-width column bound to the given property path. It returns Nothing without
    ''' adding anything when the key is Unknown or the field is hidden, so callers must check the
    ''' result before using it.
    ''' </summary>
    Private Function AddColumn(thisField As FieldKeys, header As String, binding As String, width As Integer, Optional minWidth As Integer = 0, Optional format As String = "") As Telerik.Windows.Controls.GridViewDataColumn

        Dim fields As FieldKeyDictionary = Field.AllKeys

        If thisField = FieldKeys.Unknown OrElse Not fields(thisField).IsVisible Then
            Return Nothing
        End If
        Dim col As New Telerik.Windows.Controls.GridViewDataColumn()
        col.Header = header
        col.DataMemberBinding = New System.Windows.Data.Binding(binding) With {.StringFormat = format}
        col.Width = New Telerik.Windows.Controls.GridViewLength(width)
        If minWidth > 0 Then
            col.MinWidth = minWidth
        End If
        Me.mainGrid.Columns.Add(col)
        Return col

    End Function

    ''' <summary>
    ''' After the user filters, the grid's Items hold only the remaining rows. Those rows are copied
    ''' into an array and written to the context's FilteredTrees property by reflection, and nothing
    ''' is written if the context has no such property.
    ''' </summary>
    Private Sub mainGrid_Filtered(sender As Object, e As Telerik.Windows.Controls.GridView.GridViewFilteredEventArgs)
        Try

            If DataContext Is Nothing Then
                Return
            End If

            Dim filteredTreesProperty As Reflection.PropertyInfo = DataContext.GetType.GetProperty("FilteredTrees")
            If filteredTreesProperty IsNot Nothing Then

                Dim trees As New List(Of Tree)
                ' Each item is cast to Tree, so a non-Tree row throws. That exception is logged,
                ' and FilteredTrees is then left unchanged.
                For Each tree As Tree In mainGrid.Items
                    trees.Add(tree)
                Next

                filteredTreesProperty.SetValue(DataContext, trees.ToArray)

            End If

        Catch ex As Exception
            EH.Log(ex)
        End Try


    End Sub
End Class
