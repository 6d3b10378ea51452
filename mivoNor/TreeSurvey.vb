' Holds one survey visit of a tree as a bindable object on top of its database row class. It owns
' child lists (heights, trunks, pest and disease records, general, risk and inspection comments,
' photos), lookup-backed properties, and many read-only summary and score properties derived from
' them. Events from the child lists are re-raised as PropertyChanged on the matching summary
' names, and the shared constructor registers which derived properties depend on which inputs.
' Setting certain inputs runs default rules that read static check tables and may ask the user
' before overwriting a value. Risk labels, scores and codes switch on the survey type's
' methodology key, so Survey and its SurveyType must be set before those are read; IDataErrorInfo
' validation is answered per column in the default Item property.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.ComponentModel
Imports System.Reflection
Imports mivoNor.arbDBStatic
Imports Newtonsoft.Json.Serialization
Imports System.Text
Imports System.Windows

Partial Public Class TreeSurvey
    Inherits DBClasses.DBC_TreeSurvey
    Implements IDataErrorInfo

    'implements idataerror

    Shared Sub New()

        'build the link
        AddLink(New StackFrame(), "DistanceToBuilding", "DistanceToBuildingSummary")
        ' Each AddLink call pairs an input property with the derived properties in this class that
        ' read it; a fresh StackFrame is passed with every call. LiveCrownRatioSummary is read
        ' from LiveCrownRatio, so the two are linked here.
        AddLink(New StackFrame(), "LiveCrownRatio", "LiveCrownRatioSummary")

        ' Category and SubCategory both feed CategorySummary, which shows the category key alone
        ' when no sub-category is set and the two descriptions joined otherwise, so either change
        ' must refresh it.
        AddLink(New StackFrame(), "Category", "CategorySummary")
        AddLink(New StackFrame(), "SubCategory", "CategorySummary")

        ' Each of the three risk inputs feeds the TRAQ failure/impact index, the total score, and
        ' the colour and description strings computed from that total.
        AddLink(New StackFrame(), "RiskFailure", New String() {"RiskImpactFailureScore", "RiskTotalScore", "RiskTotalScoreColour", "RiskTotalScoreDescription"})
        AddLink(New StackFrame(), "RiskSize", New String() {"RiskImpactFailureScore", "RiskTotalScore", "RiskTotalScoreColour", "RiskTotalScoreDescription"})
        AddLink(New StackFrame(), "RiskTarget", New String() {"RiskImpactFailureScore", "RiskTotalScore", "RiskTotalScoreColour", "RiskTotalScoreDescription"})
        ' The score properties are linked straight to the total as well, because RiskTotalScore
        ' reads them under every methodology.
        AddLink(New StackFrame(), "RiskFailureScore", "RiskTotalScore")
        AddLink(New StackFrame(), "RiskSizeScore", "RiskTotalScore")
        AddLink(New StackFrame(), "RiskTargetScore", "RiskTotalScore")
        ' Colour and description are both computed from RiskTotalScore, so a change in the total
        ' is chained on to them.
        AddLink(New StackFrame(), "RiskTotalScore", New String() {"RiskTotalScoreColour", "RiskTotalScoreDescription"})


        ' CulturalValue picks the lowest-ID value among Conservation, Commemorative and
        ' Historical, so changing any one of their IDs can change it.
        AddLink(New StackFrame(), "ConservationID", New String() {"CulturalValue"})
        AddLink(New StackFrame(), "CommemorativeID", New String() {"CulturalValue"})
        AddLink(New StackFrame(), "HistoricalID", New String() {"CulturalValue"})

        ' CAVATValue reads crown missing, crown dieback, safe remaining life expectancy and trunk
        ' diameters, which is why these four sources point at it.
        AddLink(New StackFrame(), "TrunkSummary", New String() {"CAVATValue"})
        AddLink(New StackFrame(), "CrownDieback", New String() {"CAVATValue"})
        AddLink(New StackFrame(), "CrownMissing", New String() {"CAVATValue"})
        AddLink(New StackFrame(), "SafeRemainingLifeExpectancy", New String() {"CAVATValue"})


        ' Both the formatted summary and the one-letter rating are computed from ReInspectionDate.
        AddLink(New StackFrame(), "ReInspectionDate", New String() {"ReInspectionDateSummary", "ReInspectionDateRAG"})
    End Sub

    ''' <summary>
    ''' Passes Nothing as the owning tree; the shared DefaultTreeSurvey further down is created
    ''' through this constructor.
    ''' </summary>
    Public Sub New()
        MyBase.New(Nothing)
    End Sub

    Public Sub New(tree As Tree)
        ' The owning tree is handed to the base class; the handler below listens to that tree's
        ' PropertyChanged through the base field _Tree.
        MyBase.New(tree)
    End Sub

    ''' <summary>
    ''' When the tree's numbering changes, AutoAddTrunk and ShowAddMoreButton are re-raised so
    ''' bindings that depend on the tree number refresh.
    ''' </summary>
    Private Sub Tree_PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles _Tree.PropertyChanged
        If e.PropertyName = "TreeNoPrefix" Or e.PropertyName = "TreeNo2" Then
            OnPropertyChanged("AutoAddTrunk")
            OnPropertyChanged("ShowAddMoreButton")
        End If
    End Sub

    Public Property NeedsLoading As Boolean
    Public Property TimeStamp As String

    Public Property TreeGUID As Guid


#Region "Summary"

    Private _Survey As Survey
    ''' <summary>
    ''' Holds the survey object itself; the setter keeps the stored row keys in step with it.
    ''' </summary>
    Public Property Survey As Survey
        Get
            Return _Survey
        End Get
        Set(ByVal value As Survey)
            _Survey = value
            ' Only a non-null survey copies its ID and SurveyGUID into the row; assigning Nothing
            ' clears the reference but leaves the stored keys as they were.
            If value IsNot Nothing Then
                Me.SurveyID = Me.Survey.ID
                Me.SurveyGUID = Me.Survey.SurveyGUID
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns today's date when no survey is attached, so Collection.Sort always has a date for
    ''' such entries; an attached survey with no date still yields Nothing.
    ''' </summary>
    Public ReadOnly Property SurveyDate As Date?
        Get
            If Me.Survey Is Nothing Then
                Return Today
            End If
            Return Me.Survey.SurveyDate
        End Get
    End Property

#Region "re-inspection"

    ''' <summary>
    ''' The survey's own date wins; when it is Nothing or Date.MinValue the survey's
    ''' DefaultReInspectionDate is used instead, which requires Survey to be set in that case.
    ''' </summary>
    Public ReadOnly Property ReInspectionDateNet As Date?
        Get
            Dim nextDate As Date? = Me.ReInspectionDate
            If nextDate Is Nothing OrElse nextDate.Value = Date.MinValue Then
                nextDate = Me.Survey.DefaultReInspectionDate
            End If
            Return nextDate
        End Get
    End Property

    Public ReadOnly Property ReInspectionDateSummary As String
        Get
            ' Works on the net date, so a survey default satisfies the summary and the validator's
            ' required check on it.
            Dim nextDate As Date? = Me.ReInspectionDateNet
            Dim summaryAppend As String = ""
            If nextDate Is Nothing OrElse nextDate.Value = Date.MinValue Then
                summaryAppend = " (site default)"
            End If

            ' Nothing and Date.MinValue both count as no date and produce an empty string; any
            ' real date is written as day/month/four-digit year.
            If nextDate Is Nothing Then
                Return ""
            ElseIf nextDate.Value = Date.MinValue Then
                Return ""
            Else
                Return nextDate.Value.ToString("dd/MM/yyyy") & summaryAppend
            End If
        End Get
    End Property

    ''' <summary>
    ''' Rates the tree's own ReInspectionDate, not the net date, through RiskRating.RAGColour and
    ''' turns the status into a code: empty for green, "A" for amber, "R" for red. Any other status
    ''' leaves the Select without a Return, so the property yields Nothing.
    ''' </summary>
    Public ReadOnly Property ReInspectionDateRAG As String
        Get

            Select Case RiskRating.RAGColour(ReInspectionDate)
                Case RiskRating.Statuses.Green
                    Return ""
                Case RiskRating.Statuses.Amber
                    Return "A"
                Case RiskRating.Statuses.Red
                    Return "R"
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Backing fields for lazily created commands; each getter builds its command on first read and
    ''' returns the same instance afterwards, so bindings keep a stable reference.
    ''' </summary>
    Private _ReInspect3MCommand, _ReInspect6MCommand, _ReInspect1YCommand, _ReInspect18MCommand, _ReInspect2YCommand, _ReInspect3YCommand, _ReInspect5YCommand, _SetCurrentCommand, _StructureFellCommand As RelayCommand
    Public ReadOnly Property ReInspect3MCommand As RelayCommand
        Get
            If _ReInspect3MCommand Is Nothing Then
                ' The lambda reads Today when the command runs, not when it is created. AddMonths
                ' clamps to the last day of a shorter month, so a run on the 31st can land on the
                ' 30th or earlier.
                _ReInspect3MCommand = New RelayCommand(Sub() ReInspectionDate = Today.AddMonths(3))
            End If
            Return _ReInspect3MCommand
        End Get
    End Property

    Public ReadOnly Property ReInspect6MCommand As RelayCommand
        Get
            If _ReInspect6MCommand Is Nothing Then
                ' Same pattern with a six-month offset from the day the command is executed.
                _ReInspect6MCommand = New RelayCommand(Sub() ReInspectionDate = Today.AddMonths(6))
            End If
            Return _ReInspect6MCommand
        End Get
    End Property

    Public ReadOnly Property ReInspect1YCommand As RelayCommand
        Get
            If _ReInspect1YCommand Is Nothing Then
                ' AddYears on 29 February gives 28 February in a non-leap target year.
                _ReInspect1YCommand = New RelayCommand(Sub() ReInspectionDate = Today.AddYears(1))
            End If
            Return _ReInspect1YCommand
        End Get
    End Property

    Public ReadOnly Property ReInspect18MCommand As RelayCommand
        Get
            If _ReInspect18MCommand Is Nothing Then
                ' Eighteen months is added as months rather than as one and a half years, keeping
                ' the day of month where the target month allows it.
                _ReInspect18MCommand = New RelayCommand(Sub() ReInspectionDate = Today.AddMonths(18))
            End If
            Return _ReInspect18MCommand
        End Get
    End Property

    Public ReadOnly Property ReInspect2YCommand As RelayCommand
        Get
            If _ReInspect2YCommand Is Nothing Then
                ' Two-year offset from the execution day; the same clamping rules as the other
                ' year offsets apply.
                _ReInspect2YCommand = New RelayCommand(Sub() ReInspectionDate = Today.AddYears(2))
            End If
            Return _ReInspect2YCommand
        End Get
    End Property

    Public ReadOnly Property ReInspect3YCommand As RelayCommand
        Get
            If _ReInspect3YCommand Is Nothing Then
                ' Three-year offset from the execution day, created once and reused.
                _ReInspect3YCommand = New RelayCommand(Sub() ReInspectionDate = Today.AddYears(3))
            End If
            Return _ReInspect3YCommand
        End Get
    End Property

    Public ReadOnly Property ReInspect5YCommand As RelayCommand
        Get
            If _ReInspect5YCommand Is Nothing Then
                ' Five-year offset from the execution day, created once and reused.
                _ReInspect5YCommand = New RelayCommand(Sub() ReInspectionDate = Today.AddYears(5))
            End If
            Return _ReInspect5YCommand
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Delegates to the trunk list; the trunk handlers below re-raise this name when the list
    ''' reports its own TrunkSummary change and on every add or remove.
    ''' </summary>
    Public ReadOnly Property TrunkSummary As String
        Get
            Return Me.Trunks.TrunkSummary
        End Get
    End Property

    Public Property IsHistoric As Boolean

    ''' <summary>
    ''' Makes this survey the tree's current one; it needs an owning tree, since it writes through
    ''' Me.Tree.
    ''' </summary>
    Public ReadOnly Property SetCurrentCommand As RelayCommand
        Get
            If _SetCurrentCommand Is Nothing Then
                _SetCurrentCommand = New RelayCommand(Sub()
                                                          Me.Tree.CurrentTreeSurvey = Me
                                                      End Sub)
            End If
            Return _SetCurrentCommand
        End Get
    End Property

    ''' <summary>
    ''' Builds "date [by surveyor] [type short name]" with the date as dd/MM/yyyy. A survey whose
    ''' date is after Date.MinValue supplies all three parts, the type being left out when it is
    ''' unknown. Example: survey date D, surveyor S, short name X gives "D by S X".
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim s As String = Today.ToString("dd/MM/yyyy")
        Dim byText As String = ""
        Dim typeText As String = ""
        ' A survey with a Nothing date makes this comparison yield Nothing, which If treats as
        ' False, so such surveys fall to the next branch.
        If Me.Survey IsNot Nothing AndAlso Me.Survey.SurveyDate > Date.MinValue Then
            s = Me.Survey.SurveyDate.Value.ToString("dd/MM/yyyy")
            If Me.Survey.Surveyor IsNot Nothing Then byText = " by " & Me.Survey.Surveyor.ToString
            If Me.Survey.SurveyType IsNot Nothing AndAlso Me.Survey.SurveyType.IsUnknown = False Then
                typeText = " " & Me.Survey.SurveyType.SurveyTypeShortName
            End If
        ElseIf Me.Tree IsNot Nothing AndAlso Me.Tree.CurrentTreeSurvey.Survey IsNot Nothing AndAlso Me.Tree.CurrentTreeSurvey.Survey.SurveyDate IsNot Nothing Then
            s = Me.Tree.CurrentTreeSurvey.Survey.SurveyDate.Value.ToString("dd/MM/yyyy")
        End If
        Return s & byText & typeText
    End Function

    ''' <summary>
    ''' Lists and bindings that show Summary therefore get exactly the ToString text.
    ''' </summary>
    Public Overrides ReadOnly Property Summary As String
        Get
            Return Me.ToString 'forces the base to return Me.ToString
        End Get
    End Property


#End Region 'Summary

#Region "Heights"
    ''' <summary>
    ''' Heights belong to this survey; WithEvents lets the handlers below keep HeightSummary current
    ''' and wire each height's own PropertyChanged.
    ''' </summary>
    Private WithEvents _Heights As New TreeHeight.Collection(Me)
    Public ReadOnly Property Heights As TreeHeight.Collection
        Get
            Return _Heights
        End Get
    End Property
    Public ReadOnly Property HeightSummary As String
        Get
            Return Heights.Summary
        End Get
    End Property


    ''' <summary>
    ''' Keeps item subscriptions in step with membership: removed heights are unhooked from
    ''' Height_Changed and added ones hooked, so later edits to any height refresh HeightSummary.
    ''' </summary>
    Private Sub _Heights_CollectionChanged(ByVal sender As Object, ByVal e As System.Collections.Specialized.NotifyCollectionChangedEventArgs) Handles _Heights.CollectionChanged
        Try

            Dim item As TreeHeight

            If e.OldItems IsNot Nothing Then
                ' When a removal leaves exactly one height and the tree is not a group, the
                ' multiple-records flag is switched off and Heights is re-raised so views can
                ' collapse to single-record mode.
                If _Heights.Count = 1 Then
                    If Me.IsGroupOfTrees = False Then
                        Me.Heights.HasMultipleRecords = False
                    End If
                    OnPropertyChanged("Heights")
                End If
                For Each item In e.OldItems
                    RemoveHandler item.PropertyChanged, AddressOf Height_Changed
                Next
            End If
            If e.NewItems IsNot Nothing Then
                For Each item In e.NewItems
                    AddHandler item.PropertyChanged, AddressOf Height_Changed
                Next
            End If
        Catch ex As Exception
            ex.Log
        End Try
        ' Raised outside the Try so the summary refreshes even when wiring the items failed and
        ' the error was only logged.
        OnPropertyChanged("HeightSummary")
    End Sub

    ''' <summary>
    ''' Runs for both the list's own PropertyChanged and each height's event. Changes to numbering
    ''' and the GUID are passed over; every other property name refreshes the summary text.
    ''' </summary>
    Private Sub Height_Changed(sender As Object, e As PropertyChangedEventArgs) Handles _Heights.PropertyChanged
        If e.PropertyName = "TreeNos" Then
        ElseIf e.PropertyName = "TreeNosForDiameter" Then
        ElseIf e.PropertyName = "TreeHeightGUID" Then
        Else
            OnPropertyChanged("HeightSummary")
        End If
    End Sub

    ''' <summary>
    ''' Largest height for sorting; it starts at 0, so an empty list, or heights that are all 0 or
    ''' below, give 0.
    ''' </summary>
    Public ReadOnly Property HeightsSort As Double
        Get
            Dim result As Double
            For Each i As TreeHeight In Heights
                If i.Height > result Then result = i.Height
            Next
            Return result
        End Get
    End Property

#End Region


#Region "Trunks"

    ''' <summary>
    ''' Trunks belong to this survey; their events drive TrunkSummary and, through the links in the
    ''' shared constructor, CAVATValue.
    ''' </summary>
    Private WithEvents _Trunks As New TreeTrunk.Collection(Me)
    Public ReadOnly Property Trunks As TreeTrunk.Collection
        Get
            Return _Trunks
        End Get
    End Property
    ''' <summary>
    ''' Only the list's TrunkSummary change is forwarded; other property names from the trunk list
    ''' are not re-raised here.
    ''' </summary>
    Private Sub _Trunks_PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Handles _Trunks.PropertyChanged
        Select Case e.PropertyName
            Case "TrunkSummary"
                OnPropertyChanged("TrunkSummary")
        End Select
    End Sub


    ''' <summary>
    ''' Any add, remove, move or reset can change the summary text, so it is raised without checking
    ''' the action.
    ''' </summary>
    Private Sub _Trunks_CollectionChanged(ByVal sender As Object, ByVal e As System.Collections.Specialized.NotifyCollectionChangedEventArgs) Handles _Trunks.CollectionChanged
        OnPropertyChanged("TrunkSummary")
    End Sub

    ''' <summary>
    ''' Text for the tree list view. With more than one trunk, the min, max and average summaries
    ''' the list holds come first, appended as they are, followed by every other trunk on its own
    ''' line. With one or no trunk, summaries are joined with spaces.
    ''' </summary>
    Public ReadOnly Property TrunkSummaryTreeList As String
        Get
            Dim retval As New System.Text.StringBuilder

            If Trunks.Count > 1 Then
                'min & max
                If Trunks.HasMin Then
                    retval.Append(Trunks.GetMin.Summary)
                End If
                If Trunks.HasMax Then
                    retval.Append(Trunks.GetMax.Summary)
                End If
                If Trunks.HasAvg Then
                    retval.Append(Trunks.GetAvg.Summary)
                End If

                ' Trunks flagged as min, max or average are skipped here because they were already
                ' written at the top.
                For Each i As TreeTrunk In Trunks
                    If i.IsMin Or i.IsMax Or i.IsAvg Then
                        'ignore
                    Else
                        retval.Append(i.Summary & vbNewLine)
                    End If
                Next
            Else
                For Each i As TreeTrunk In Trunks
                    retval.Append(i.Summary & " ")
                Next
            End If
            ' Chr(216) characters are removed from the whole text and trailing carriage returns
            ' and line feeds are trimmed.
            Return retval.ToString.Replace(Chr(216), "").TrimEnd(vbCrLf.ToCharArray)
        End Get
    End Property
    ''' <summary>
    ''' Excel variant: min, max and average each end in a line feed, then the remaining trunks are
    ''' listed in the order of Trunks.View. A trunk prints its full Summary only when its tree
    ''' number differs from the previous listed trunk and SummaryWithoutTreeNo otherwise. Example:
    ''' tree numbers 5, 5, 6 give Summary, SummaryWithoutTreeNo, Summary.
    ''' </summary>
    Public ReadOnly Property TrunkSummaryXL As String
        Get
            Dim retval As New System.Text.StringBuilder

            If Trunks.Count > 1 Then
                'min & max
                If Trunks.HasMin Then
                    retval.Append(Trunks.GetMin.Summary & vbLf)
                End If
                If Trunks.HasMax Then
                    retval.Append(Trunks.GetMax.Summary & vbLf)
                End If
                If Trunks.HasAvg Then
                    retval.Append(Trunks.GetAvg.Summary & vbLf)
                End If

                Dim firstTreeNo As Boolean = True
                ' Comparing a Nothing previousNo with a number yields Nothing, which converts to
                ' False, so without firstTreeNo the first listed trunk would lose its tree number.
                Dim previousNo As Double?
                For Each i As TreeTrunk In Trunks.View

                    If i.IsMin Or i.IsMax Or i.IsAvg Then
                        'ignore
                    Else

                        Dim newLine As Boolean
                        If firstTreeNo = False Then
                            newLine = previousNo <> i.TreeNo
                        Else
                            newLine = True
                        End If

                        If newLine Then
                            firstTreeNo = False
                            retval.Append(i.Summary & vbLf)
                        Else
                            retval.Append(i.SummaryWithoutTreeNo & vbLf)
                        End If
                        previousNo = i.TreeNo
                    End If
                Next
            Else
                ' A single trunk, or none, uses the SummaryXL text joined with spaces instead.
                For Each i As TreeTrunk In Trunks
                    retval.Append(i.SummaryXL & " ")
                Next
            End If
            ' With ShowMMInExcelTrunk on, only Chr(216) characters and trailing line feeds are
            ' removed.
            If arbDBStatic.Settings.ShowMMInExcelTrunk Then
                Return retval.ToString.Replace(Chr(216), "").TrimEnd(vbLf.ToCharArray)
            Else
                ' With the setting off, every "mm" substring is also removed after trimming.
                Return retval.ToString.Replace(Chr(216), "").TrimEnd(vbLf.ToCharArray).Replace("mm", "")
            End If

        End Get
    End Property
    Public ReadOnly Property TrunkDBHSummary As String
        Get
            Dim retval As New System.Text.StringBuilder
            For Each i As TreeTrunk In Trunks
                If i.DbHHeight IsNot Nothing AndAlso i.DbHHeight.ID <> 1 Then
                    If Me.Tree.IsGroupOfTrees Then
                        ' TreeIDToString formats the number with the tree's prefix; TrimStart
                        ' removes any leading spaces from that text and its separator.
                        retval.Append((Global.mivoNor.Tree.TreeIDToString(i.TreeNo, Me.Tree.TreeNoPrefix) & " ").TrimStart(" "))
                    End If
                    retval.Append("@" & i.DbHHeight.Description & vbLf)
                End If
            Next

            Return retval.ToString.TrimEnd(vbLf.ToCharArray)
        End Get
    End Property
    Public ReadOnly Property RPASummary As String
        Get
            Return Me.Trunks.RPASummary
        End Get
    End Property

    Public ReadOnly Property RootPlateRadius As String
        Get
            Return Me.Trunks.RootPlateRadius
        End Get
    End Property

    ''' <summary>
    ''' Counts stems across trunks, treating a trunk with NoOfStems below 1 as a single stem.
    ''' Example: trunks with 0, 3 and 1 stems give 1 + 3 + 1 = 5. An empty list gives 0.
    ''' </summary>
    Public ReadOnly Property StemCount As Integer
        Get
            Dim result As Integer

            For Each i As TreeTrunk In Trunks
                If i.NoOfStems < 1 Then
                    result += 1
                Else
                    result += i.NoOfStems
                End If
            Next
            Return result
        End Get
    End Property

    ''' <summary>
    ''' Combines all trunks into one equivalent diameter: the square root of the sum of diameter
    ''' squared times stem count. Example: two single-stem trunks of 300 and 400 give √(90000 +
    ''' 160000) = 500. The Integer result rounds to the nearest whole number, halves to even, so
    ''' √20000 ≈ 141.42 becomes 141.
    ''' </summary>
    Function TrunksAverageDiameter() As Integer
        Dim tmpValue As Double
        Dim surveyTrunksCount As Integer
        For Each t As TreeTrunk In Trunks
            ' A trunk with NoOfStems 0 has 1 written back to it, so calling this changes trunk
            ' data as well as reading it.
            If t.NoOfStems = 0 Then
                t.NoOfStems = 1
            End If
            tmpValue += (t.Diameter ^ 2) * t.NoOfStems
            surveyTrunksCount += t.NoOfStems
        Next
        ' With no trunks the stem count stays 0 and the function returns 500 instead of dividing
        ' or taking a root of nothing.
        If surveyTrunksCount = 0 Then Return 500

        Dim result As Integer = Math.Pow(tmpValue, 0.5)
        Return result
    End Function

    ''' <summary>
    ''' Largest trunk diameter for sorting; 0 for an empty list.
    ''' </summary>
    Public ReadOnly Property TrunksSort As Double
        Get
            Dim result As Double
            For Each i As TreeTrunk In Trunks
                If i.Diameter > result Then result = i.Diameter
            Next
            Return result
        End Get
    End Property

#End Region

#Region "Pest And Disease"

    ''' <summary>
    ''' Pest and disease records of this survey; the handlers below wire item events and keep
    ''' PestAndDiseasesSummary current.
    ''' </summary>
    Private WithEvents _PestAndDiseases As New TreePestAndDisease.Collection(Me)
    Public ReadOnly Property PestAndDiseases As TreePestAndDisease.Collection
        Get
            Return _PestAndDiseases
        End Get
    End Property
    Public ReadOnly Property PestAndDiseasesSummary As String
        Get
            Return PestAndDiseases.Summary
        End Get
    End Property
    ''' <summary>
    ''' Same pattern as the heights handler: added records are hooked to the property handler,
    ''' removed ones unhooked, PestAndDiseases is re-raised when a removal leaves one record, and
    ''' the summary is raised even after a logged error.
    ''' </summary>
    Private Sub _PestAndDiseases_CollectionChanged(ByVal sender As Object, ByVal e As System.Collections.Specialized.NotifyCollectionChangedEventArgs) Handles _PestAndDiseases.CollectionChanged

        Try

            Dim item As TreePestAndDisease

            If e.OldItems IsNot Nothing Then
                If _PestAndDiseases.Count = 1 Then
                    OnPropertyChanged("PestAndDiseases")
                End If
                For Each item In e.OldItems
                    RemoveHandler item.PropertyChanged, AddressOf _PestAndDiseases_PropertyChanged
                Next
            End If
            If e.NewItems IsNot Nothing Then
                For Each item In e.NewItems
                    AddHandler item.PropertyChanged, AddressOf _PestAndDiseases_PropertyChanged
                Next
            End If
        Catch ex As Exception
            ex.Log
        End Try
        OnPropertyChanged("PestAndDiseasesSummary")
    End Sub

    ''' <summary>
    ''' Handles both the list's own PropertyChanged and each record's event, refreshing the pest and
    ''' disease summary through the shared filter.
    ''' </summary>
    Private Sub _PestAndDiseases_PropertyChanged(sender As Object, e As ComponentModel.PropertyChangedEventArgs) Handles _PestAndDiseases.PropertyChanged
        GenericPestAndDiseasesChanged(e, "PestAndDiseasesSummary")
    End Sub
    ''' <summary>
    ''' Changes to numbering and the GUID are passed over; any other property name raises the
    ''' summary named by the caller.
    ''' </summary>
    Private Sub GenericPestAndDiseasesChanged(e As ComponentModel.PropertyChangedEventArgs, summaryProperty As String)
        If e.PropertyName = "TreeNos" Then
        ElseIf e.PropertyName = "TreeNosForDiameter" Then
        ElseIf e.PropertyName = "TreePestAndDiseaseGUID" Then
        Else
            OnPropertyChanged(summaryProperty)
        End If
    End Sub
#End Region

#Region "Comments"

    ''' <summary>
    ''' General comments of this survey; Clone and SetDefaultComment both add to this list.
    ''' </summary>
    Private WithEvents _Comments As New TreeComment.Collection(Me)
    Public ReadOnly Property Comments As TreeComment.Collection
        Get
            Return _Comments
        End Get
    End Property
    Public ReadOnly Property CommentsSummary As String
        Get
            Return Comments.Summary
        End Get
    End Property

    ''' <summary>
    ''' Hooks added comments and unhooks removed ones, re-raises Comments when a removal leaves one,
    ''' and always raises CommentsSummary, even after a logged error.
    ''' </summary>
    Private Sub _Comments_CollectionChanged(ByVal sender As Object, ByVal e As System.Collections.Specialized.NotifyCollectionChangedEventArgs) Handles _Comments.CollectionChanged

        Try

            Dim item As TreeComment

            If e.OldItems IsNot Nothing Then
                If _Comments.Count = 1 Then
                    OnPropertyChanged("Comments")
                End If
                For Each item In e.OldItems
                    RemoveHandler item.PropertyChanged, AddressOf _Comments_PropertyChanged
                Next
            End If
            If e.NewItems IsNot Nothing Then
                For Each item In e.NewItems
                    AddHandler item.PropertyChanged, AddressOf _Comments_PropertyChanged
                Next
            End If
        Catch ex As Exception
            ex.Log
        End Try
        OnPropertyChanged("CommentsSummary")
    End Sub

    Private Sub _Comments_PropertyChanged(sender As Object, e As ComponentModel.PropertyChangedEventArgs) Handles _Comments.PropertyChanged
        GenericCommentsChanged(e, "CommentsSummary")
    End Sub

    ''' <summary>
    ''' Shared by the general, risk and inspection comment lists. Besides numbering and the GUID it
    ''' also passes over CommentTypeFilter, ListComments and ShowCommentsList; any other change
    ''' raises the summary the caller names.
    ''' </summary>
    Private Sub GenericCommentsChanged(e As ComponentModel.PropertyChangedEventArgs, summaryProperty As String)
        If e.PropertyName = "TreeNos" Then
        ElseIf e.PropertyName = "TreeNosForDiameter" Then
        ElseIf e.PropertyName = "TreeCommentGUID" Then
        ElseIf e.PropertyName = "CommentTypeFilter" Then
        ElseIf e.PropertyName = "ListComments" Then
        ElseIf e.PropertyName = "ShowCommentsList" Then
        Else
            OnPropertyChanged(summaryProperty)
        End If
    End Sub

#Region "Risk Comments"
    ''' <summary>
    ''' Risk-area comments, created with Comment.CommentAreas.Risk. The field is Public and
    ''' WithEvents, so assigning another collection to it moves the Handles subscriptions to that
    ''' collection.
    ''' </summary>
    Public WithEvents _RiskComments As TreeComment.Collection = New TreeComment.Collection(Me, Comment.CommentAreas.Risk)
    Public ReadOnly Property RiskComments As TreeComment.Collection
        Get
            Return _RiskComments
        End Get
    End Property
    Public ReadOnly Property RiskCommentsSummary As String
        Get
            Return Me.RiskComments.Summary
        End Get
    End Property
    ''' <summary>
    ''' Keeps per-item handlers on risk comments in step with membership and always raises
    ''' RiskCommentsSummary.
    ''' </summary>
    Private Sub _RiskComments_CollectionChanged(ByVal sender As Object, ByVal e As System.Collections.Specialized.NotifyCollectionChangedEventArgs) Handles _RiskComments.CollectionChanged

        Try

            Dim item As TreeComment

            If e.OldItems IsNot Nothing Then
                If _Comments.Count = 1 Then
                    OnPropertyChanged("Comments")
                End If
                For Each item In e.OldItems
                    RemoveHandler item.PropertyChanged, AddressOf _RiskComments_PropertyChanged
                Next
            End If
            If e.NewItems IsNot Nothing Then
                For Each item In e.NewItems
                    AddHandler item.PropertyChanged, AddressOf _RiskComments_PropertyChanged
                Next
            End If
        Catch ex As Exception
            ex.Log
        End Try
        OnPropertyChanged("RiskCommentsSummary")
    End Sub

    Private Sub _RiskComments_PropertyChanged(sender As Object, e As ComponentModel.PropertyChangedEventArgs) Handles _RiskComments.PropertyChanged
        GenericCommentsChanged(e, "RiskCommentsSummary")
    End Sub

    ''' <summary>
    ''' Builds a new filtered list on every read, holding the risk comments whose CommentType key
    ''' equals key ignoring case. Edits to that list are copied back to RiskComments. Callers must
    ''' keep the returned instance, because a second read gives a different list.
    ''' </summary>
    ReadOnly Property RiskCommentsByType(key As String) As TreeComment.Collection
        Get

            Dim retvalview As TreeComment.Collection = New TreeComment.Collection(Me, Comment.CommentAreas.Risk)
            For Each i As TreeComment In RiskComments
                If i.CommentType.Key.ToLower = key.ToLower Then
                    retvalview.Add(i)
                End If
            Next

            ' The handler is attached only after the initial fill, so copying the existing
            ' comments into the view does not add them to RiskComments a second time.
            AddHandler retvalview.CollectionChanged,
                Sub(sender As Object, e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)
                    If e.NewItems IsNot Nothing Then
                        For Each item As Object In e.NewItems

                            Dim newComment As TreeComment = item
                            ' An item added through the view is given the comment type for key
                            ' before it joins RiskComments, so it belongs to the filter that
                            ' produced the view.
                            newComment.CommentType = aEStatic.ArbStaticData.CommentTypes.ItemByKey(key)
                            RiskComments.Add(newComment)

                        Next
                    End If
                    ' Items removed from the view are removed from RiskComments by reference.
                    If e.OldItems IsNot Nothing Then
                        For Each item As Object In e.OldItems

                            Dim newComment As TreeComment = item
                            RiskComments.Remove(newComment)

                        Next
                    End If
                End Sub

            Return retvalview
        End Get
    End Property


#End Region

#Region "Inspection Comments"
    ''' <summary>
    ''' Inspection-area comments, created with Comment.CommentAreas.Inspection and wired the same
    ''' way as the risk comments.
    ''' </summary>
    Private WithEvents _InspectionComments As New TreeComment.Collection(Me, Comment.CommentAreas.Inspection)
    Public ReadOnly Property InspectionComments As TreeComment.Collection
        Get
            Return _InspectionComments
        End Get
    End Property
    Public ReadOnly Property InspectionCommentsSummary As String
        Get
            Return InspectionComments.Summary
        End Get
    End Property

    ''' <summary>
    ''' Hooks added inspection comments and unhooks removed ones, re-raises Comments when a removal
    ''' leaves one, and always raises InspectionCommentsSummary.
    ''' </summary>
    Private Sub _InspectionComments_CollectionChanged(ByVal sender As Object, ByVal e As System.Collections.Specialized.NotifyCollectionChangedEventArgs) Handles _InspectionComments.CollectionChanged

        Try

            Dim item As TreeComment

            If e.OldItems IsNot Nothing Then
                If _InspectionComments.Count = 1 Then
                    OnPropertyChanged("Comments")
                End If
                For Each item In e.OldItems
                    RemoveHandler item.PropertyChanged, AddressOf _InspectionComments_PropertyChanged
                Next
            End If
            If e.NewItems IsNot Nothing Then
                For Each item In e.NewItems
                    AddHandler item.PropertyChanged, AddressOf _InspectionComments_PropertyChanged
                Next
            End If
        Catch ex As Exception
            ex.Log
        End Try
        OnPropertyChanged("InspectionCommentsSummary")
    End Sub

    Private Sub _InspectionComments_PropertyChanged(sender As Object, e As ComponentModel.PropertyChangedEventArgs) Handles _InspectionComments.PropertyChanged
        GenericCommentsChanged(e, "InspectionCommentsSummary")
    End Sub
#End Region
#End Region

#Region "radial crown spread"

    ''' <summary>
    ''' Radial crown spread values, given this survey and the name "RadialCrownSpread"; WithEvents
    ''' lets RCS_PropertyChanged react to its Summary changes.
    ''' </summary>
    Private WithEvents _RCS As New TreeCompass(Me, "RadialCrownSpread")
    Public Property RadialCrownSpread As TreeCompass
        Get
            Return _RCS
        End Get
        Set(ByVal value As TreeCompass)
            ' The same instance assigned again is passed over without a notification; a different
            ' instance also moves the WithEvents handler to it.
            If _RCS Is value Then Exit Property
            _RCS = value
            OnPropertyChanged("RadialCrownSpread")
        End Set
    End Property

    ''' <summary>
    ''' Owner for the shared default compass; it is declared before _DefaultRadialCrownSpread
    ''' because shared field initializers run in declaration order.
    ''' </summary>
    Private Shared DefaultTreeSurvey As New TreeSurvey
    ''' <summary>
    ''' The shared default has only its overall value O set, to 3.
    ''' </summary>
    Shared _DefaultRadialCrownSpread As New TreeCompass(DefaultTreeSurvey, "RadialCrownSpread") With {.O = 3}
    Public Shared ReadOnly Property DefaultRadialCrownSpread As TreeCompass
        Get
            Return _DefaultRadialCrownSpread
        End Get
    End Property

    ''' <summary>
    ''' Parses free text into crown spread fields; an empty or Nothing input changes nothing.
    ''' </summary>
    Public WriteOnly Property RadialCrownSpreadImport As String
        Set(ByVal value As String)
            Dim origValue As String = value
            If String.IsNullOrEmpty(value) Then Exit Property

            ' Every "m" in either case is removed, semicolons become commas, inner spaces become
            ' commas, and line breaks become commas before the split.
            If value.ToLower.Contains("m") Then
                value = Replace(value, "m", "", , , CompareMethod.Text)
            End If
            If value.Contains(";") Then
                value = value.Replace(";", ",")
            End If
            If value.Trim.Contains(" ") Then
                value = value.Trim.Replace(" ", ",")
            End If

            Dim values() As String = value.Replace(Chr(13) & Chr(10), Chr(10)).Replace(Chr(10), ",").Split(",")

            ' One part sets the overall value O from the processed text. Four parts set N, E, S
            ' and W in that order, each with its upper-case letter removed. Example: "N3 E4 S2 W5"
            ' becomes "N3,E4,S2,W5" and gives 3, 4, 2 and 5; "3.5m" gives O = 3.5.
            If values.Length = 1 Then
                Me.RadialCrownSpreadO = value
            ElseIf values.Length = 4 Then
                Me.RadialCrownSpreadN = values(0).Replace("N", "")
                Me.RadialCrownSpreadE = values(1).Replace("E", "")
                Me.RadialCrownSpreadS = values(2).Replace("S", "")
                Me.RadialCrownSpreadW = values(3).Replace("W", "")
            Else
                ' Any other part count throws. Example: "3, 4, 2, 5" becomes "3,,4,,2,,5", which
                ' has seven parts and is rejected.
                Throw New ValidationException("Could not interpret '" & origValue & "' crown spread")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same parsing as RadialCrownSpreadImport, writing the crown clearance fields: one part sets
    ''' O, four parts set N, E, S and W, any other count throws ValidationException.
    ''' </summary>
    Public WriteOnly Property CrownClearanceImport As String
        Set(ByVal value As String)
            Dim origValue As String = value
            If String.IsNullOrEmpty(value) Then Exit Property

            If value.ToLower.Contains("m") Then
                value = Replace(value, "m", "", , , CompareMethod.Text)
            End If
            If value.Contains(";") Then
                value = value.Replace(";", ",")
            End If
            If value.Trim.Contains(" ") Then
                value = value.Trim.Replace(" ", ",")
            End If

            Dim values() As String = value.Replace(Chr(13) & Chr(10), Chr(10)).Replace(Chr(10), ",").Split(",")

            If values.Length = 1 Then
                Me.CrownClearanceO = value
            ElseIf values.Length = 4 Then
                Me.CrownClearanceN = values(0).Replace("N", "")
                Me.CrownClearanceE = values(1).Replace("E", "")
                Me.CrownClearanceS = values(2).Replace("S", "")
                Me.CrownClearanceW = values(3).Replace("W", "")
            Else
                Throw New ValidationException("Could not interpret '" & origValue & "' crown spread")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Parses a crown break height with an optional compass letter; an empty or Nothing input
    ''' changes nothing.
    ''' </summary>
    Public WriteOnly Property CrownBreakImport As String
        Set(ByVal value As String)
            Dim origValue As String = value
            If String.IsNullOrEmpty(value) Then Exit Property

            If value.ToLower.Contains("m") Then
                value = Replace(value, "m", "", , , CompareMethod.Text)
            End If
            If value.Contains(";") Then
                value = value.Replace(";", ",")
            End If
            ' The letters are tried in the order N, E, S, W, ignoring case; only the first one
            ' found sets CrownBreakDirection and is removed, and the text is upper-cased. Example:
            ' "3m S" becomes "3 S", S is found and the height is 3.
            If value.ToUpper.Contains("N") Then
                Me.CrownBreakDirection = ArbStaticData.CompassDirections.ItemByKey("N")
                value = value.ToUpper.Replace("N", "").Trim
            ElseIf value.ToUpper.Contains("E") Then
                Me.CrownBreakDirection = ArbStaticData.CompassDirections.ItemByKey("E")
                value = value.ToUpper.Replace("E", "").Trim
            ElseIf value.ToUpper.Contains("S") Then
                Me.CrownBreakDirection = ArbStaticData.CompassDirections.ItemByKey("S")
                value = value.ToUpper.Replace("S", "").Trim
            ElseIf value.ToUpper.Contains("W") Then
                Me.CrownBreakDirection = ArbStaticData.CompassDirections.ItemByKey("W")
                value = value.ToUpper.Replace("W", "").Trim
            End If

            If value.Trim.Contains(" ") Then
                value = value.Trim.Replace(" ", ",")
            End If

            ' Whatever remains must be one part. Example: "4.5 NE" matches N first, leaves "4.5
            ' E", which becomes "4.5,E" with two parts and throws.
            Dim values() As String = value.Replace(Chr(13) & Chr(10), Chr(10)).Replace(Chr(10), ",").Split(",")

            If values.Length = 1 Then
                Me.CrownBreakHeight = value
            Else
                Throw New ValidationException("Could not interpret '" & origValue & "' crown spread")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Only the compass's Summary change is re-raised as RadialCrownSpread, which bindings and the
    ''' validator read.
    ''' </summary>
    Private Sub RCS_PropertyChanged(sender As Object, e As ComponentModel.PropertyChangedEventArgs) Handles _RCS.PropertyChanged
        If e.PropertyName = "Summary" Then
            OnPropertyChanged("RadialCrownSpread")
        End If
    End Sub

    ''' <summary>
    ''' Stored as empty text rather than Nothing, so the equality check in the setter behaves the
    ''' same before and after the first assignment.
    ''' </summary>
    Private _RCSFrom As String = ""
    Public Property RCSFrom As String
        Get
            Return _RCSFrom
        End Get
        Set(ByVal value As String)
            If _RCSFrom = value Then Exit Property
            _RCSFrom = value
            OnPropertyChanged("RCSFrom")
        End Set
    End Property

    ''' <summary>
    ''' Lookup wrapper over the CrownBreakDirectionID column, resolved against
    ''' ArbStaticData.CompassDirections. Every lookup property below follows this pattern, passing
    ''' its own property name on get and set.
    ''' </summary>
    Private _CrownBreakDirection As ReferenceValue(Of CompassDirection) = New ReferenceValue(Of CompassDirection)(Me, ArbStaticData.CompassDirections, "CrownBreakDirectionID")
    Public Property CrownBreakDirection() As CompassDirection
        Get
            Return _CrownBreakDirection("CrownBreakDirection")
        End Get
        Set(ByVal value As CompassDirection)
            _CrownBreakDirection.SetValue(value, "CrownBreakDirection")
        End Set
    End Property

    ''' <summary>
    ''' Joins the height and the direction key. A direction counts as unset when it is Nothing or
    ''' has ID 0. Examples: height 4 with direction key N gives "4m N"; height -1 with N gives " N";
    ''' height 4 with no direction gives "4m"; negative height with no direction gives "".
    ''' </summary>
    Public ReadOnly Property CrownBreakSummary As String
        Get
            Dim crownBreak As String = ""
            Dim showMInsummary As String = "m"
            ' With ShowMInExcelHeight off the "m" suffix is dropped, so height 4 with N gives "4
            ' N".
            If arbDBStatic.Settings.ShowMInExcelHeight = False Then showMInsummary = ""

            If Me.CrownBreakHeight > -1 Then
                crownBreak = Me.CrownBreakHeight.ToString & showMInsummary
            End If

            If CrownBreakHeight < 0 AndAlso (CrownBreakDirection Is Nothing OrElse CrownBreakDirection.ID = 0) Then
                Return ""
            ElseIf CrownBreakDirection Is Nothing OrElse CrownBreakDirection.ID = 0 Then
                Return crownBreak
            Else
                Return crownBreak & " " & ArbStaticData.CompassDirections.ItemByID(CrownBreakDirection.ID).Key
            End If

        End Get
    End Property

    ''' <summary>
    ''' Height part only, using the same above -1 rule and the same "m" setting as
    ''' CrownBreakSummary.
    ''' </summary>
    Public ReadOnly Property CrownBreakHeightExport As String
        Get
            Dim showMInsummary As String = "m"
            If arbDBStatic.Settings.ShowMInExcelHeight = False Then showMInsummary = ""
            If Me.CrownBreakHeight > -1 Then
                Return Me.CrownBreakHeight.ToString & showMInsummary
            Else
                Return ""
            End If

        End Get
    End Property

    ''' <summary>
    ''' Returns the direction's Description when inFull is True and its Key otherwise; empty when no
    ''' direction is set or its ID is not found in CompassDirections.
    ''' </summary>
    ReadOnly Property CrownBreakDirectionExport(inFull As Boolean) As String
        Get
            If CrownBreakHeight < 0 AndAlso (CrownBreakDirection Is Nothing OrElse CrownBreakDirection.ID = 0) Then
                Return ""
            ElseIf CrownBreakDirection Is Nothing OrElse CrownBreakDirection.ID = 0 Then
                Return ""
            Else
                Dim direction As CompassDirection = ArbStaticData.CompassDirections.ItemByID(CrownBreakDirection.ID)
                If direction Is Nothing Then
                    Return ""
                ElseIf inFull Then
                    Return direction.Description
                Else
                    Return direction.Key
                End If
            End If
        End Get
    End Property

    ''' <summary>
    ''' Crown clearance values; unlike RadialCrownSpread, this setter raises its notification on
    ''' every assignment, and the field is not WithEvents.
    ''' </summary>
    Private _CH As New TreeCompass(Me, "CrownClearance")
    Public Property CrownClearance As TreeCompass
        Get
            Return _CH
        End Get
        Set(ByVal value As TreeCompass)
            _CH = value
            OnPropertyChanged("CrownClearance")
        End Set
    End Property

    ''' <summary>
    ''' Zero shows as blank so an unset ratio is not shown as 0; the validator clamps the stored
    ''' value to the range 0 to 1.
    ''' </summary>
    Public ReadOnly Property LiveCrownRatioSummary As String
        Get
            If LiveCrownRatio = 0 Then
                Return ""
            Else
                Return LiveCrownRatio.ToString
            End If
        End Get
    End Property
    ''' <summary>
    ''' A distance of 0 means no building distance, so the target text alone is returned. Otherwise
    ''' "Xm" or "Xm to target". Example: 5 and "road" give "5m to road".
    ''' </summary>
    Public ReadOnly Property DistanceToBuildingSummary As String
        Get
            If DistanceToBuilding = 0 Then
                Return DistanceToTarget
            ElseIf String.IsNullOrEmpty(DistanceToTarget) Then
                Return DistanceToBuilding.ToString & "m"
            Else
                Return DistanceToBuilding.ToString & "m to " & DistanceToTarget
            End If
        End Get
    End Property
    ''' <summary>
    ''' Distinct trimmed DistanceToTarget texts from every tree survey of every tree on the same
    ''' survey, for a pick list. Empty when Survey or its Trees is Nothing.
    ''' </summary>
    Public ReadOnly Property DistanceToTargets As String()

        Get
            ' Case-insensitive keys mean "Road" and "road" collapse to one entry, keeping the
            ' spelling met first.
            Dim retval As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

            If Me.Survey IsNot Nothing AndAlso Me.Survey.Trees IsNot Nothing Then
                For Each t As Tree In Me.Survey.Trees
                    For Each ts As TreeSurvey In t.TreeSurveys
                        If String.IsNullOrEmpty(ts.DistanceToTarget.Trim) = False Then
                            If retval.ContainsKey(ts.DistanceToTarget.Trim) = False Then
                                retval.Add(ts.DistanceToTarget.Trim, ts.DistanceToTarget.Trim)
                            End If
                        End If
                    Next
                Next
            End If
            Return retval.Keys.ToArray
        End Get
    End Property

#End Region

#Region "Category"

    ''' <summary>
    ''' Category lookup over CategoryID; the setter below adds a sub-category rule for U.
    ''' </summary>
    Private _Category As New ReferenceValue(Of Category)(Me, ArbStaticData.Categories, "CategoryID")
    Public Property Category() As Category
        Get
            Return _Category("Category")
        End Get
        Set(ByVal value As Category)
            _Category.SetValue(value, "Category")
            ' After the value is stored, a category whose Description is "U" forces SubCategory to
            ' the item with ID 1; IsABCCategory is re-raised after every assignment.
            If value IsNot Nothing AndAlso value.Description = "U" Then
                Me.SubCategory = ArbStaticData.SubCategories.ItemByID(1)
            End If
            OnPropertyChanged("IsABCCategory")
        End Set
    End Property

    ''' <summary>
    ''' Pick-list view from the static categories with the current value passed in; each plural
    ''' lookup property below uses the same pattern.
    ''' </summary>
    ReadOnly Property Categories As ComponentModel.ICollectionView
        Get
            Return ArbStaticData.Categories(Me.Category)
        End Get
    End Property

    ''' <summary>
    ''' Matches by substring, ignoring case: the first category whose text occurs in the input is
    ''' taken, then, separately, the first sub-category. List order decides which one wins when
    ''' several texts occur, and no match leaves the property unchanged.
    ''' </summary>
    Public WriteOnly Property CategoryImport As String 'Category, Sub-Category
        Set(ByVal value As String)
            If String.IsNullOrEmpty(value) Then Exit Property

            For Each c As Category In ArbStaticData.Categories
                If value.ToUpper.Contains(c.ToString.ToUpper) Then
                    Me.Category = c
                    Exit For
                End If
            Next

            For Each sc As SubCategory In ArbStaticData.SubCategories
                If value.ToUpper.Contains(sc.ToString.ToUpper) Then
                    Me.SubCategory = sc
                    Exit For
                End If
            Next
        End Set
    End Property

    ''' <summary>
    ''' Sub-category lookup over SubCategoryID; it is also set by the Category setter,
    ''' CategoryImport and SetDefaultSubCategory.
    ''' </summary>
    Private _SubCategory As New ReferenceValue(Of SubCategory)(Me, ArbStaticData.SubCategories, "SubCategoryID")
    Public Property SubCategory As SubCategory
        Get
            Return _SubCategory("SubCategory")
        End Get
        Set(ByVal value As SubCategory)
            _SubCategory.SetValue(value, "SubCategory")
        End Set
    End Property

    ''' <summary>
    ''' False with no category, and false for key "U" while the CatU123 setting is off; every other
    ''' category gives True.
    ''' </summary>
    Public ReadOnly Property IsABCCategory As Boolean
        Get
            If Me.Category Is Nothing Then Return False
            If Me.Category.Key = "U" AndAlso arbDBStatic.Settings.CatU123 = False Then Return False
            Return True
        End Get

    End Property
    ''' <summary>
    ''' Example: category description A and sub-category description 2 give "A2"; with no
    ''' sub-category only the category key is shown, and with no category the text is empty.
    ''' </summary>
    ReadOnly Property CategorySummary As String
        Get
            If Me.Category Is Nothing Then Return ""
            If Me.SubCategory Is Nothing Then
                Return Me.Category.CategoryKey
            Else
                Return Me.Category.Description & Me.SubCategory.Description
            End If
        End Get
    End Property

    ''' <summary>
    ''' Offsite trees get False before the category is looked at. Categories A and B set False, C
    ''' and U set True, and any other description or no category leaves the flag as it is.
    ''' </summary>
    Private Sub DefaultJustifiableRemoval()
        'If a retained tree has a category A or B, the option must not be selected
        If Me.Tree.IsOffsite Then
            JustifiableRemoval = False
            Exit Sub
        End If

        If Me.Category Is Nothing Then Exit Sub

        If Me.Category.Description = "A" Or Me.Category.Description = "B" Then
            JustifiableRemoval = False
        ElseIf Me.Category.Description = "C" Or Me.Category.Description = "U" Then
            JustifiableRemoval = True
        End If
    End Sub

#End Region

#Region "Age & Growth"

    ''' <summary>
    ''' Age lookup; it is set by the user or by SetDefaultAge.
    ''' </summary>
    Private _Age As New ReferenceValue(Of Age)(Me, ArbStaticData.Ages, "AgeID")
    Public Property Age() As Age
        Get
            Return _Age("Age")
        End Get
        Set(ByVal value As Age)
            ' When SetValue returns True, LastSetDefaultAge is cleared to Date.MinValue, so
            ' SetDefaultAge will treat the age as set by hand unless it stamps the time again
            ' afterwards.
            If _Age.SetValue(value, "Age") Then
                LastSetDefaultAge = Nothing
            End If

        End Set
    End Property
    ReadOnly Property Ages As ComponentModel.ICollectionView
        Get
            Return ArbStaticData.Ages(Me.Age)
        End Get
    End Property

    ''' <summary>
    ''' Age category lookup over AgeCategoryID, with no default rule attached.
    ''' </summary>
    Private _AgeCategory As New ReferenceValue(Of AgeCategory)(Me, ArbStaticData.AgeCategories, "AgeCategoryID")
    Public Property AgeCategory() As AgeCategory
        Get
            Return _AgeCategory("AgeCategory")
        End Get
        Set(ByVal value As AgeCategory)
            _AgeCategory.SetValue(value, "AgeCategory")
        End Set
    End Property
    ReadOnly Property AgeCategories As ComponentModel.ICollectionView
        Get
            Return ArbStaticData.AgeCategories(Me.AgeCategory)
        End Get
    End Property
    ''' <summary>
    ''' Physiology lookup; together with Structural it selects the PSV check used for the quality
    ''' default.
    ''' </summary>
    Private _Physiology As New ReferenceValue(Of Physiology)(Me, ArbStaticData.Physiologies, "PhysiologyID")
    Public Property Physiology() As Physiology
        Get
            Return _Physiology("Physiology")
        End Get
        Set(ByVal value As Physiology)
            ' A changed physiology re-runs SetDefaultQuality, whose Quality assignment can go on
            ' to run the category and sub-category defaults.
            If _Physiology.SetValue(value, "Physiology") Then
                SetDefaultQuality()

            End If
        End Set
    End Property
    ReadOnly Property Physiologies As ComponentModel.ICollectionView
        Get
            Return ArbStaticData.Physiologies(Me.Physiology)
        End Get
    End Property
    ''' <summary>
    ''' Stem and basal physiology share the Physiologies list but have their own ID columns and
    ''' start no default rules.
    ''' </summary>
    Private _PhysiologyStem As New ReferenceValue(Of Physiology)(Me, ArbStaticData.Physiologies, "PhysiologyStemID")
    Public Property PhysiologyStem() As Physiology
        Get
            Return _PhysiologyStem("PhysiologyStem")
        End Get
        Set(ByVal value As Physiology)
            _PhysiologyStem.SetValue(value, "PhysiologyStem")
        End Set
    End Property
    ReadOnly Property PhysiologiesStem As ComponentModel.ICollectionView
        Get
            Return ArbStaticData.Physiologies(Me.PhysiologyStem)
        End Get
    End Property
    Private _PhysiologyBasal As New ReferenceValue(Of Physiology)(Me, ArbStaticData.Physiologies, "PhysiologyBasalID")
    Public Property PhysiologyBasal() As Physiology
        Get
            Return _PhysiologyBasal("PhysiologyBasal")
        End Get
        Set(ByVal value As Physiology)
            _PhysiologyBasal.SetValue(value, "PhysiologyBasal")
        End Set
    End Property
    ReadOnly Property PhysiologiesBasal As ComponentModel.ICollectionView
        Get
            Return ArbStaticData.Physiologies(Me.PhysiologyBasal)
        End Get
    End Property

#End Region

#Region "structure"

    ''' <summary>
    ''' Structure lookup; it feeds the quality default and decides whether the fell shortcut is
    ''' offered.
    ''' </summary>
    Private _Structural As New ReferenceValue(Of Structural)(Me, ArbStaticData.Structurals, "StructuralID")
    Public Property Structural() As Structural
        Get
            Return _Structural("Structural")
        End Get
        Set(ByVal value As Structural)
            ' A changed structure re-runs the quality default and refreshes ShowStructureFell,
            ' which depends on the structural key.
            If _Structural.SetValue(value, "Structural") Then
                SetDefaultQuality()
                OnPropertyChanged("ShowStructureFell")
            End If
        End Set
    End Property
    ReadOnly Property Structurals As ComponentModel.ICollectionView
        Get
            Return ArbStaticData.Structurals(Me.Structural)
        End Get
    End Property

    Public ReadOnly Property ShowStructureFell As Boolean
        Get
            If Me.Structural Is Nothing Then Return False
            ' Only the key "StH", compared ignoring case, can offer the shortcut.
            If Me.Structural.StructuralKey.ToUpper <> "StH".ToUpper Then Return False
            ' While the CrownMissing field is visible the shortcut is hidden, even for that key.
            If Field.AllKeys(FieldKeys.CrownMissing).IsVisible Then Return False
            Return True
        End Get
    End Property

    Public ReadOnly Property StructureFellCommand As RelayCommand
        Get
            If _StructureFellCommand Is Nothing Then
                _StructureFellCommand = New RelayCommand(AddressOf StructureFell)
            End If
            Return _StructureFellCommand
        End Get
    End Property

    ''' <summary>
    ''' Asks first and stops on No. Then crown missing is set to the "CM1" item and dieback to
    ''' "CD1", and a "Fell" work at priority "P1" for this survey is added to the tree.
    ''' </summary>
    Private Sub StructureFell()
        If EH.MsgBox("Are you recommending to fell this tree?", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.No Then Exit Sub
        Me.CrownMissing = ArbStaticData.CrownMissings.ItemByKey("CM1")
        Me.CrownDieback = ArbStaticData.CrownDiebacks.ItemByKey("CD1")

        ' The duplicate check comes after the crown values are written, so those values change
        ' even when a fell work already exists; a work whose WorkInput is "fell", in any case,
        ' stops the add.
        For Each w As TreeWork In Me.Tree.TreeWorks
            If w.Work.WorkInput.ToLower = "fell" Then
                'already has been added
                Exit Sub
            End If
        Next

        Me.Tree.TreeWorks.Add(New TreeWork With {.Survey = Me.Survey, .Tree = Me.Tree, .Work = ArbStaticData.Works.ItemByKey("Fell"), .WorkPriority = ArbStaticData.WorkPriorities.ItemByKey("P1")})

    End Sub

    ''' <summary>
    ''' Form lookup over FormID, with no default rule attached.
    ''' </summary>
    Private _Form As New ReferenceValue(Of Form)(Me, ArbStaticData.Forms, "FormID")
    Public Property Form() As Form
        Get
            Return _Form("Form")
        End Get
        Set(ByVal value As Form)
            _Form.SetValue(value, "Form")
        End Set
    End Property
    ReadOnly Property Forms As ComponentModel.ICollectionView
        Get
            Return ArbStaticData.Forms(Me.Form)
        End Get
    End Property
    ''' <summary>
    ''' Potential lookup; it is one of the three inputs the QVP category checks match on.
    ''' </summary>
    Private _Potential As New ReferenceValue(Of Potential)(Me, ArbStaticData.Potentials, "PotentialID")
    Public Property Potential() As Potential
        Get
            Return _Potential("Potential")
        End Get
        Set(ByVal value As Potential)
            ' A changed potential re-runs SetDefaultCategory.
            If _Potential.SetValue(value, "Potential") Then
                SetDefaultCategory()
            End If
        End Set
    End Property
    ReadOnly Property Potentials As ComponentModel.ICollectionView
        Get
            Return ArbStaticData.Potentials(Me.Potential)
        End Get
    End Property
    ''' <summary>
    ''' Visibility lookup over VisibilityID, with no default rule attached.
    ''' </summary>
    Private _Visibility As New ReferenceValue(Of Visibility)(Me, ArbStaticData.Visibilities, "VisibilityID")
    Public Property Visibility() As Visibility
        Get
            Return _Visibility("Visibility")
        End Get
        Set(ByVal value As Visibility)
            _Visibility.SetValue(value, "Visibility")
        End Set
    End Property
    ReadOnly Property Visibilities As ComponentModel.ICollectionView
        Get
            Return ArbStaticData.Visibilities(Me.Visibility)
        End Get
    End Property

#End Region

#Region "Cultural Value"

    ''' <summary>
    ''' Conservation, Historical and Commemorative share the CulturalValues list; each change
    ''' re-runs SetDefaultSubCategory because CulturalValue is built from these three.
    ''' </summary>
    Private _Conservation As New ReferenceValue(Of CulturalValue)(Me, ArbStaticData.CulturalValues, "ConservationID")
    Public Property Conservation() As CulturalValue
        Get
            Return _Conservation("Conservation")
        End Get
        Set(ByVal value As CulturalValue)
            If _Conservation.SetValue(value, "Conservation") Then
                SetDefaultSubCategory()
            End If
        End Set
    End Property
    ReadOnly Property Conservations As ComponentModel.ICollectionView
        Get
            Return ArbStaticData.CulturalValues(Me.Conservation)
        End Get
    End Property

    ''' <summary>
    ''' Same rule as Conservation: a change re-runs the sub-category default.
    ''' </summary>
    Private _Historical As New ReferenceValue(Of CulturalValue)(Me, ArbStaticData.CulturalValues, "HistoricalID")
    Public Property Historical() As CulturalValue
        Get
            Return _Historical("Historical")
        End Get
        Set(ByVal value As CulturalValue)
            If _Historical.SetValue(value, "Historical") Then
                SetDefaultSubCategory()
            End If
        End Set
    End Property
    ReadOnly Property Historicals As ComponentModel.ICollectionView
        Get
            Return ArbStaticData.CulturalValues(Me.Historical)
        End Get
    End Property

    ''' <summary>
    ''' Same rule as Conservation: a change re-runs the sub-category default.
    ''' </summary>
    Private _Commemorative As New ReferenceValue(Of CulturalValue)(Me, ArbStaticData.CulturalValues, "CommemorativeID")
    Public Property Commemorative() As CulturalValue
        Get
            Return _Commemorative("Commemorative")
        End Get
        Set(ByVal value As CulturalValue)
            If _Commemorative.SetValue(value, "Commemorative") Then
                SetDefaultSubCategory()
            End If
        End Set
    End Property
    ReadOnly Property Commemoratives As ComponentModel.ICollectionView
        Get
            Return ArbStaticData.CulturalValues(Me.Commemorative)
        End Get
    End Property

#End Region

#Region "QVP"
    ''' <summary>
    ''' A changed soil condition re-runs both the category and the sub-category defaults.
    ''' </summary>
    Private _SoilCondition As New ReferenceValue(Of SoilCondition)(Me, ArbStaticData.SoilConditions, "SoilConditionID")
    Public Property SoilCondition() As SoilCondition
        Get
            Return _SoilCondition("SoilCondition")
        End Get
        Set(ByVal value As SoilCondition)
            If _SoilCondition.SetValue(value, "SoilCondition") Then
                SetDefaultCategory()
                SetDefaultSubCategory()
            End If
        End Set
    End Property
    ReadOnly Property SoilConditions As ComponentModel.ICollectionView
        Get
            Return ArbStaticData.SoilConditions(Me.SoilCondition)
        End Get
    End Property
    ''' <summary>
    ''' Quality is an input to both the QVP and the QVC checks, so a change re-runs both defaults;
    ''' SetDefaultQuality also assigns it.
    ''' </summary>
    Private _Quality As New ReferenceValue(Of Quality)(Me, ArbStaticData.Qualities, "QualityID")
    Public Property Quality() As Quality
        Get
            Return _Quality("Quality")
        End Get
        Set(ByVal value As Quality)
            If _Quality.SetValue(value, "Quality") Then
                SetDefaultCategory()
                SetDefaultSubCategory()
            End If
        End Set
    End Property
    ReadOnly Property Qualities As ComponentModel.ICollectionView
        Get
            Return ArbStaticData.Qualities(Me.Quality)
        End Get
    End Property
    Private _Value As New ReferenceValue(Of LandscapeValue)(Me, ArbStaticData.LandscapeValues, "LandscapeValueID")
    Public Property LandscapeValue() As LandscapeValue
        Get
            Return _Value("LandscapeValue")
        End Get
        Set(ByVal value As LandscapeValue)
            ' Category runs before quality. SetDefaultQuality may then assign Quality, whose
            ' setter runs the category and sub-category defaults again before the last call here.
            If _Value.SetValue(value, "LandscapeValue") Then
                SetDefaultCategory()
                SetDefaultQuality()
                SetDefaultSubCategory()
            End If
        End Set
    End Property
    ReadOnly Property LandscapeValues As ComponentModel.ICollectionView
        Get
            Return ArbStaticData.LandscapeValues(Me.LandscapeValue)
        End Get
    End Property

    ''' <summary>
    ''' Among the non-null Conservation, Historical and Commemorative values, the one with the
    ''' lowest ID wins, with ties keeping the earlier one in that order. Example: IDs 3, 2 and 5
    ''' give Historical. All three unset give Nothing.
    ''' </summary>
    ReadOnly Property CulturalValue As CulturalValue
        Get
            Dim result As CulturalValue
            If Conservation IsNot Nothing Then result = Conservation
            If Historical IsNot Nothing AndAlso (result Is Nothing OrElse Historical.ID < result.ID) Then result = Historical
            If Commemorative IsNot Nothing AndAlso (result Is Nothing OrElse Commemorative.ID < result.ID) Then result = Commemorative

            Return result
        End Get
    End Property
#End Region

#Region "Ground Cover"
    ''' <summary>
    ''' Ground cover lookup over GroundCoverID, with no default rule attached.
    ''' </summary>
    Private _GroundCover As New ReferenceValue(Of GroundCover)(Me, ArbStaticData.GroundCovers, "GroundCoverID")
    Public Property GroundCover() As GroundCover
        Get
            Return _GroundCover("GroundCover")
        End Get
        Set(ByVal value As GroundCover)
            _GroundCover.SetValue(value, "GroundCover")
        End Set
    End Property
    ReadOnly Property GroundCovers As ComponentModel.ICollectionView
        Get
            Return ArbStaticData.GroundCovers(Me.GroundCover)
        End Get
    End Property
#End Region

#Region "Crown Missing"
    ''' <summary>
    ''' Crown missing lookup; StructureFell sets it to "CM1", and its CAVATValue is one of the two
    ''' crown factors.
    ''' </summary>
    Private _CrownMissing As New ReferenceValue(Of CrownMissing)(Me, ArbStaticData.CrownMissings, "CrownMissingID")
    Public Property CrownMissing() As CrownMissing
        Get
            Return _CrownMissing("CrownMissing")
        End Get
        Set(ByVal value As CrownMissing)
            _CrownMissing.SetValue(value, "CrownMissing")
        End Set
    End Property
    ReadOnly Property CrownMissings As ComponentModel.ICollectionView
        Get
            Return ArbStaticData.CrownMissings(Me.CrownMissing)
        End Get
    End Property
#End Region

#Region "Crown Dieback"
    ''' <summary>
    ''' Crown dieback lookup; it is also one of the DeadFields and the second crown factor in CAVAT.
    ''' </summary>
    Private _CrownDieback As New ReferenceValue(Of CrownDieback)(Me, ArbStaticData.CrownDiebacks, "CrownDiebackID")
    Public Property CrownDieback() As CrownDieback
        Get
            Return _CrownDieback("CrownDieback")
        End Get
        Set(ByVal value As CrownDieback)
            _CrownDieback.SetValue(value, "CrownDieback")
        End Set
    End Property
    ReadOnly Property CrownDiebacks As ComponentModel.ICollectionView
        Get
            Return ArbStaticData.CrownDiebacks(Me.CrownDieback)
        End Get
    End Property
#End Region

#Region "Crown light exposures"
    ''' <summary>
    ''' Crown light exposure lookup over CrownLightExposureID, with no default rule attached.
    ''' </summary>
    Private _CrownLightExposure As New ReferenceValue(Of CrownLightExposure)(Me, ArbStaticData.CrownLightExposures, "CrownLightExposureID")
    Public Property CrownLightExposure() As CrownLightExposure
        Get
            Return _CrownLightExposure("CrownLightExposure")
        End Get
        Set(ByVal value As CrownLightExposure)
            _CrownLightExposure.SetValue(value, "CrownLightExposure")
        End Set
    End Property
    ReadOnly Property CrownLightExposures As ComponentModel.ICollectionView
        Get
            Return ArbStaticData.CrownLightExposures(Me.CrownLightExposure)
        End Get
    End Property

#End Region

#Region "Safe Remaining Life Expectancy"
    ''' <summary>
    ''' Its CAVATValue becomes the SRLE factor in CAVATValue.
    ''' </summary>
    Private _SafeRemainingLifeExpectancy As New ReferenceValue(Of SafeRemainingLifeExpectancy)(Me, ArbStaticData.SafeRemainingLifeExpectancies, "SafeRemainingLifeExpectancyID")
    Public Property SafeRemainingLifeExpectancy() As SafeRemainingLifeExpectancy
        Get
            Return _SafeRemainingLifeExpectancy("SafeRemainingLifeExpectancy")
        End Get
        Set(ByVal value As SafeRemainingLifeExpectancy)
            _SafeRemainingLifeExpectancy.SetValue(value, "SafeRemainingLifeExpectancy")
        End Set
    End Property
    ReadOnly Property SafeRemainingLifeExpectancies As ComponentModel.ICollectionView
        Get
            Return ArbStaticData.SafeRemainingLifeExpectancies(Me.SafeRemainingLifeExpectancy)
        End Get
    End Property

    ''' <summary>
    ''' The six lookups whose value can be an item whose text is "dead". IsDead, IsDeadInconsistent,
    ''' the dead prompt and DeadNotDead all walk this list in this order, which is also the order of
    ''' names in their messages. Each entry carries the lookup, its field key for visibility, a
    ''' display name and the property name raised on change.
    ''' </summary>
    Private DeadFields As List(Of DeadField) =
        New List(Of DeadField) From {
            New DeadField(Of Age)(_Age, FieldKeys.Age, "Age", "Age"),
            New DeadField(Of Physiology)(_Physiology, FieldKeys.Physiology, "Physiology", "Physiology"),
            New DeadField(Of Structural)(_Structural, FieldKeys.Structural, "Structure", "Structural"),
            New DeadField(Of Potential)(_Potential, FieldKeys.Potential, "Potential", "Potential"),
            New DeadField(Of Quality)(_Quality, FieldKeys.Quality, "Quality", "Quality"),
            New DeadField(Of CrownDieback)(_CrownDieback, FieldKeys.CrownDieback, "Crown Dieback", "CrownDieback")
            }

    ''' <summary>
    ''' Typed entry that tests its lookup for a "dead" value and finds the "dead" item in the
    ''' lookup's reference list, comparing ToString ignoring case.
    ''' </summary>
    Private Class DeadField(Of T As {IQStaticItem, New})
        Inherits DeadField

        Property Lookup As ReferenceValue(Of T)
        Property Key As FieldKeys

        Private _PropertyName As String
        Public Overrides ReadOnly Property PropertyName As String
            Get
                Return _PropertyName
            End Get
        End Property

        Private _Description As String
        Public Overrides ReadOnly Property Description As String
            Get
                Return _Description
            End Get
        End Property

        Public Sub New(lookupValue As ReferenceValue(Of T), fieldKey As FieldKeys, fieldDescription As String, fieldPropertyName As String)
            Me.Lookup = lookupValue
            Me.Key = fieldKey
            Me._Description = fieldDescription
            Me._PropertyName = fieldPropertyName
        End Sub

        ''' <summary>
        ''' Reads through the lookup with "IsValueDead" as the property name argument; a missing
        ''' value counts as not dead.
        ''' </summary>
        Public Overrides Function IsValueDead() As Boolean
            Dim value As T = Lookup("IsValueDead")
            If value Is Nothing Then Return False
            Return value.ToString.ToLower = "dead"
        End Function

        ''' <summary>
        ''' True only when this field is not dead, is visible, and its list offers a "dead" item,
        ''' meaning it could be set to dead but is not. Hidden fields never count.
        ''' </summary>
        Public Overrides Function HasDeadInconsistent() As Boolean
            If IsValueDead() Then Return False
            If Not Field.AllKeys(Key).IsVisible Then Return False
            If HasDeadValue() Then
                Return True
            End If
            Return False
        End Function

        Private Function HasDeadValue() As Boolean
            Dim list = Lookup.ReferenceList
            If list Is Nothing OrElse list.Count = 0 Then Return False
            Return FindDeadValue() IsNot Nothing
        End Function

        ''' <summary>
        ''' Does nothing when the list has no "dead" item; otherwise writes it through SetValue
        ''' under the entry's PropertyName.
        ''' </summary>
        Public Overrides Sub SetDeadValue()
            Dim value As T = FindDeadValue()
            If value Is Nothing Then Exit Sub
            Lookup.SetValue(value, PropertyName)
        End Sub

        ''' <summary>
        ''' The first item whose ToString is "dead", ignoring case, wins; an empty or Nothing list
        ''' gives Nothing.
        ''' </summary>
        Private Function FindDeadValue() As T
            Dim list = Lookup.ReferenceList

            If list Is Nothing OrElse list.Count = 0 Then Return Nothing

            For Each item As T In list
                If item.ToString.ToLower = "dead" Then
                    Return item
                End If
            Next

            Return Nothing
        End Function

    End Class
    ''' <summary>
    ''' Non-generic base so entries with different item types can sit in one list.
    ''' </summary>
    Private MustInherit Class DeadField

        Public MustOverride Function IsValueDead() As Boolean

        Public MustOverride Function HasDeadInconsistent() As Boolean

        Public MustOverride ReadOnly Property Description As String
        Public MustOverride ReadOnly Property PropertyName As String

        Public MustOverride Sub SetDeadValue()

    End Class

    ''' <summary>
    ''' True as soon as any field in DeadFields holds a dead value.
    ''' </summary>
    Public ReadOnly Property IsDead As Boolean
        Get

            For Each d In DeadFields
                If d.IsValueDead() Then Return True
            Next
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Meaningful only once something is dead: True when at least one other visible field could
    ''' still be set to dead.
    ''' </summary>
    Public ReadOnly Property IsDeadInconsistent As Boolean
        Get
            If Not IsDead Then Return False
            For Each d In DeadFields
                If d.HasDeadInconsistent() Then Return True
            Next
            Return False
        End Get
    End Property

    ''' <summary>
    ''' When the user sets one of the DeadFields to a dead value, this lists the visible fields that
    ''' are not dead but offer a dead item and asks whether to set them too. A Yes sets every field
    ''' that has a dead item.
    ''' </summary>
    Private Sub Dead_PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles Me.PropertyChanged
        ' A Static local in an instance method is kept per instance; it stops this handler
        ' reacting to the changes it makes itself.
        Static isInvokingDeadNotDead As Boolean
        If isInvokingDeadNotDead Then Exit Sub
        ' Loading and a disabled CheckDeadInput setting both skip the check, so data read from
        ' storage never prompts.
        If IsLoading Then Exit Sub

        If Not arbDBStatic.Settings.CheckDeadInput Then Exit Sub

        Try
            Dim changedField As DeadField = Nothing
            For Each f In DeadFields
                If e.PropertyName = f.PropertyName Then
                    ' A tracked field changed to a value that is not dead ends here, so only
                    ' switching to dead prompts.
                    If Not f.IsValueDead Then Exit Sub
                    changedField = f
                    Exit For
                End If
            Next

            If changedField Is Nothing Then
                Exit Sub
            End If

            Dim inconsistent As New List(Of String)
            For Each f In DeadFields
                If f.HasDeadInconsistent() Then inconsistent.Add(f.Description)
            Next
            If inconsistent.Count = 0 Then
                Exit Sub
            End If

            ' The names are joined like "Quality & Crown Dieback"; a No leaves all fields as they
            ' are.
            If EH.MsgBox("Do you want to set " & ArrayToList(inconsistent) & " to dead as well?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question) = MsgBoxResult.No Then Exit Sub

            isInvokingDeadNotDead = True
            ' Every field is passed, including ones already dead or hidden; a field without a dead
            ' item is skipped inside SetDeadValue.
            For Each f In DeadFields
                f.SetDeadValue()
            Next


        Catch ex As Exception
            ex.Log
        Finally
            ' Cleared in Finally so a throwing setter cannot leave the handler switched off.
            isInvokingDeadNotDead = False
        End Try

    End Sub

    ''' <summary>
    ''' Builds the validation message from the dead fields and the ones that could still be set to
    ''' dead. Example: Age dead and Quality and Crown Dieback inconsistent give "Age shows the tree
    ''' is dead; Quality &amp; Crown Dieback show the tree is not dead."
    ''' </summary>
    Public ReadOnly Property DeadNotDead As String
        Get
            Dim sField As New List(Of String)
            Dim sNotField As New List(Of String)
            For Each f In DeadFields
                If f.IsValueDead Then
                    sField.Add(f.Description)
                ElseIf f.HasDeadInconsistent Then
                    sNotField.Add(f.Description)
                End If
            Next

            Dim sTree As String = ArrayToList(sField) & " show the tree is dead"
            ' The verb agrees with the count: one name takes "shows", two or more keep "show".
            If sField.Count = 1 Then
                sTree = sTree.Replace(" show ", " shows ")
            End If

            Dim sNotTree As String = ArrayToList(sNotField) & " show the tree is not dead."
            If sNotField.Count = 1 Then
                sNotTree = sNotTree.Replace(" show ", " shows ")
            End If

            Return sTree & "; " & sNotTree
        End Get
    End Property

    ''' <summary>
    ''' Joins items as "a, b &amp; c": the first item gets no separator, the last gets " &amp; ",
    ''' and the others ", ". An empty list returns Nothing, which joins as empty text.
    ''' </summary>
    Private Function ArrayToList(data As List(Of String)) As String
        Dim retVal As String
        For Each i In data
            If data.IndexOf(i) = 0 Then
                retVal = retVal & ""
            ElseIf data.IndexOf(i) = data.Count - 1 Then
                retVal = retVal & " & "
            Else
                retVal = retVal & ", "
            End If
            retVal = retVal & i
        Next
        Return retVal
    End Function
#End Region

#Region "CAVAT"

    ''' <summary>
    ''' Returns Nothing unless crown missing, crown dieback and safe remaining life expectancy are
    ''' all set. The value is summed over the RPA calculation rows of the tree's current survey's
    ''' trunks, each row giving area × unit factor × crown factor × SRLE factor × number of trees,
    ''' rounded.
    ''' </summary>
    Public ReadOnly Property CAVATValue As Double?
        Get

            If Me.CrownMissing Is Nothing OrElse Me.CrownDieback Is Nothing Then Return Nothing
            If Me.SafeRemainingLifeExpectancy Is Nothing Then Return Nothing
            Dim SRLE_Factor As Double = Me.SafeRemainingLifeExpectancy.CAVATValue
            Dim retVal As Double

            For Each r As TreeTrunk.Collection.RPACalculation In Me.Tree.CurrentTreeSurvey.Trunks.TrunksRPARadius
                Dim diameter As Double = r.Diameter
                ' A single zero diameter makes the whole result Nothing, even when other rows have
                ' values.
                If diameter = 0 Then Return Nothing

                Dim CTI_Factor As Double = Me.Survey.Site.CTIRating

                ' The diameter is halved and divided by 10; example: diameter 400 gives 20 and an
                ' area of π × 20² ≈ 1256.6 before the unit value factor from settings.
                Dim radius_m As Double = diameter / 2 / 10
                Dim radius_m_area As Double = Math.PI * radius_m ^ 2
                Dim unit_value As Double = radius_m_area * arbDBStatic.Settings.CAVATUnitValueFactor
                Dim CCM_Factor As Double = 1
                ' The product of the two crown values is bucketed: below 0.11 gives 0, below 0.25
                ' gives 0.25, below 0.5 gives 0.5, below 0.75 gives 0.75, and anything higher
                ' keeps the starting 1. Example: 0.9 × 0.8 = 0.72 gives 0.75.
                Dim miss_dieback As Double = Me.CrownMissing.CAVATValue * Me.CrownDieback.CAVATValue
                If miss_dieback < 0.11 Then
                    CCM_Factor = 0
                ElseIf miss_dieback < 0.25 Then
                    CCM_Factor = 0.25
                ElseIf miss_dieback < 0.5 Then
                    CCM_Factor = 0.5
                ElseIf miss_dieback < 0.75 Then
                    CCM_Factor = 0.75
                End If

                Dim UV_X_CCM As Double = unit_value * CCM_Factor
                Dim UV_X_CCM_X_CTI As Double = UV_X_CCM * SRLE_Factor
                ' Math.Round without a mode rounds halves to even, so 2.5 becomes 2 and 3.5
                ' becomes 4; the result is then added to the running total.
                Dim UV_X_CCM_X_CTI_roundedup As Double = Math.Round(UV_X_CCM_X_CTI * Me.Tree.NumberOfTrees, 0)

                retVal += UV_X_CCM_X_CTI_roundedup
            Next

            Return retVal
        End Get
    End Property

#End Region

#Region "Bat Roost"
    ''' <summary>
    ''' Bat roost potential lookup over BatRoostPotentialID, with no default rule attached.
    ''' </summary>
    Private _BatRoost As New ReferenceValue(Of BatRoostPotential)(Me, ArbStaticData.BatRoostPotentials, "BatRoostPotentialID")
    Public Property BatRoost() As BatRoostPotential
        Get
            Return _BatRoost("BatRoost")
        End Get
        Set(ByVal value As BatRoostPotential)
            _BatRoost.SetValue(value, "BatRoost")
        End Set
    End Property
    Public ReadOnly Property BatRoostPotentials As ComponentModel.ICollectionView
        Get
            Return ArbStaticData.BatRoostPotentials(Me.BatRoost)
        End Get
    End Property

#End Region

#Region "Incursions"
    ''' <summary>
    ''' RPA and canopy incursion share the IncursionPercentages list but are stored in separate ID
    ''' columns.
    ''' </summary>
    Private _RPAIncursionPercent As New ReferenceValue(Of IncursionPercentage)(Me, ArbStaticData.IncursionPercentages, "RPAIncursionPercentageID")
    Public Property RPAIncursionPercent() As IncursionPercentage
        Get
            Return _RPAIncursionPercent("RPAIncursionPercent")
        End Get
        Set(ByVal value As IncursionPercentage)
            _RPAIncursionPercent.SetValue(value, "RPAIncursionPercent")
        End Set
    End Property
    Public ReadOnly Property RPAIncursionPercentages As ComponentModel.ICollectionView
        Get
            Return ArbStaticData.IncursionPercentages(Me.RPAIncursionPercent)
        End Get
    End Property
    ''' <summary>
    ''' Reads the incursion item's short name as a percentage of the trunks' RPA area. Nothing when
    ''' no item is set or its short name is empty or not numeric.
    ''' </summary>
    Public ReadOnly Property RPAIncursionArea As Double?
        Get
            If Me.RPAIncursionPercent Is Nothing Then Return Nothing
            If String.IsNullOrEmpty(Me.RPAIncursionPercent.IncursionPercentageShortName) Then Return Nothing
            If Not IsNumeric(Me.RPAIncursionPercent.IncursionPercentageShortName) Then Return Nothing
            ' Example: short name "25" and an RPA area of 80 give 25 × 80 / 100 = 20.
            Return (Me.RPAIncursionPercent.IncursionPercentageShortName * Me.Trunks.RPAArea / 100)

        End Get
    End Property
    ''' <summary>
    ''' Canopy incursion has no derived area property; only the lookup and its pick list are
    ''' offered.
    ''' </summary>
    Private _CanopyIncursionPercent As New ReferenceValue(Of IncursionPercentage)(Me, ArbStaticData.IncursionPercentages, "CanopyIncursionPercentageID")
    Public Property CanopyIncursionPercent() As IncursionPercentage
        Get
            Return _CanopyIncursionPercent("CanopyIncursionPercent")
        End Get
        Set(ByVal value As IncursionPercentage)
            _CanopyIncursionPercent.SetValue(value, "CanopyIncursionPercent")
        End Set
    End Property
    Public ReadOnly Property CanopyIncursionPercentages As ComponentModel.ICollectionView
        Get
            Return ArbStaticData.IncursionPercentages(Me.CanopyIncursionPercent)
        End Get
    End Property

#End Region

#Region "Survey definition"

    ''' <summary>
    ''' Answers for the survey type's question definition; WithEvents lets AnswerChanged refresh
    ''' bindings.
    ''' </summary>
    Private WithEvents _SurveyDataInput As RiskAssessment.Collection
    Public Property SurveyDataInput As RiskAssessment.Collection
        Get
            ' Built on first read with one RiskAssessment per question of the survey type's
            ' definition; with no survey type it stays an empty list. Survey must be set at that
            ' first read.
            If _SurveyDataInput Is Nothing Then
                _SurveyDataInput = New RiskAssessment.Collection
                If Me.Survey.SurveyType IsNot Nothing Then
                    For Each i As RiskAssessmentQuestion In Me.Survey.SurveyType.SurveyDefinition
                        _SurveyDataInput.Add(New RiskAssessment(i, _SurveyDataInput))
                    Next
                End If
            End If
            Return _SurveyDataInput
        End Get
        Set(value As RiskAssessment.Collection)
            ' Replacing the list moves the WithEvents AnswerChanged subscription to the new one;
            ' Nothing makes the next read rebuild from the survey definition.
            _SurveyDataInput = value
        End Set
    End Property
    ''' <summary>
    ''' Any answer change re-raises SurveyDataInput so bound views refresh.
    ''' </summary>
    Private Sub _SurveyDataInput_AnswerChanged(sender As Object, e As EventArgs) Handles _SurveyDataInput.AnswerChanged
        OnPropertyChanged("SurveyDataInput")
    End Sub

    ''' <summary>
    ''' Failure potential lookup; the three risk lookups feed every score and description below.
    ''' </summary>
    Private _RiskFailure As New ReferenceValue(Of FailurePotential)(Me, ArbStaticData.FailurePotentials, "FailurePotentialID")
    Public Property RiskFailure() As FailurePotential
        Get
            Return _RiskFailure("RiskFailure")
        End Get
        Set(ByVal value As FailurePotential)
            _RiskFailure.SetValue(value, "RiskFailure")
            ' For TRAQ surveys, picking a failure item with score 1 also picks the first target
            ' and the first size item with score 1.
            If Me.Survey IsNot Nothing AndAlso Me.Survey.SurveyType IsNot Nothing AndAlso Me.Survey.SurveyType.MethodologyKey = "TRAQ" AndAlso value.Score = 1 Then

                ' RiskTargets and RiskSizes return views filtered by methodology, so these loops
                ' walk the TRAQ lists.
                For Each r As RiskTarget In RiskTargets
                    If r.Score = 1 Then
                        Me.RiskTarget = r
                        Exit For
                    End If
                Next
                For Each r As RiskSize In RiskSizes
                    If r.Score = 1 Then
                        Me.RiskSize = r
                        Exit For
                    End If
                Next
            End If
        End Set
    End Property
    ''' <summary>
    ''' The pick list depends on the methodology key: Traq for "TRAQ", Threat for "THREAT", Blank
    ''' for any other key.
    ''' </summary>
    ReadOnly Property FailurePotentials As ComponentModel.ICollectionView
        Get
            Select Case Me.Survey.SurveyType.MethodologyKey
                Case "TRAQ"
                    Return ArbStaticData.FailurePotentials.Traq(Me.RiskFailure)
                Case "THREAT"
                    Return ArbStaticData.FailurePotentials.Threat(Me.RiskFailure)
                Case Else
                    Return ArbStaticData.FailurePotentials.Blank(Me.RiskFailure)
            End Select
        End Get
    End Property
    ''' <summary>
    ''' Risk size lookup; its list is chosen by methodology the same way as failure potential.
    ''' </summary>
    Private _RiskSize As New ReferenceValue(Of RiskSize)(Me, ArbStaticData.RiskSizes, "RiskSizeID")
    Public Property RiskSize() As RiskSize
        Get
            Return _RiskSize("RiskSize")
        End Get
        Set(ByVal value As RiskSize)
            _RiskSize.SetValue(value, "RiskSize")
        End Set
    End Property
    ReadOnly Property RiskSizes As ComponentModel.ICollectionView
        Get
            Select Case Me.Survey.SurveyType.MethodologyKey
                Case "TRAQ"
                    Return ArbStaticData.RiskSizes.Traq(Me.RiskSize)
                Case "THREAT"
                    Return ArbStaticData.RiskSizes.Threat(Me.RiskSize)
                Case Else
                    Return ArbStaticData.RiskSizes.Blank(Me.RiskSize)
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Risk target lookup; its list is chosen by methodology the same way as failure potential.
    ''' </summary>
    Private _RiskTarget As New ReferenceValue(Of RiskTarget)(Me, ArbStaticData.RiskTargets, "RiskTargetID")
    Public Property RiskTarget() As RiskTarget
        Get
            Return _RiskTarget("RiskTarget")
        End Get
        Set(ByVal value As RiskTarget)
            _RiskTarget.SetValue(value, "RiskTarget")
        End Set
    End Property
    ReadOnly Property RiskTargets As ComponentModel.ICollectionView
        Get
            Select Case Me.Survey.SurveyType.MethodologyKey
                Case "TRAQ"
                    Return ArbStaticData.RiskTargets.Traq(Me.RiskTarget)
                Case "THREAT"
                    Return ArbStaticData.RiskTargets.Threat(Me.RiskTarget)
                Case Else
                    Return ArbStaticData.RiskTargets.Blank(Me.RiskTarget)
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Used where no survey type is at hand, so the label comes from the global ISAMethod setting
    ''' rather than a survey.
    ''' </summary>
    Public Shared ReadOnly Property RiskFailureLabelDefault() As String
        Get
            If arbDBStatic.Settings.ISAMethod Then
                Return "Failure"
            Else
                Return "Failure (risk)"
            End If
        End Get
    End Property

    ''' <summary>
    ''' TRAQ and THREAT both show "Failure"; other keys fall back to the setting-based default.
    ''' </summary>
    Public ReadOnly Property RiskFailureLabel() As String
        Get
            Select Case Me.Survey.SurveyType.MethodologyKey
                Case "TRAQ"
                    Return "Failure"
                Case "THREAT"
                    Return "Failure"
                Case Else
                    Return RiskFailureLabelDefault
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Guidance text exists only for THREAT; every other key leaves the Select without a Return and
    ''' yields Nothing.
    ''' </summary>
    Public ReadOnly Property RiskFailureNotes() As String
        Get
            Select Case Me.Survey.SurveyType.MethodologyKey
                Case "THREAT"
                    Return "Consider identified defects in relation to species/clone history, established failure criteria & time of year"
            End Select
        End Get
    End Property
    ''' <summary>
    ''' Global default for the RiskSize label: ISAMethod is checked before THREATMethod, so with
    ''' both on "Impact" wins.
    ''' </summary>
    Public Shared ReadOnly Property RiskSizeLabelDefault() As String
        Get
            If arbDBStatic.Settings.ISAMethod Then
                Return "Impact"
            ElseIf arbDBStatic.Settings.THREATMethod Then
                Return "Target"
            Else
                Return "Target use (risk)"
            End If
        End Get
    End Property

    ''' <summary>
    ''' The RiskSize lookup is shown as "Impact" under TRAQ and as "Target" under THREAT; other keys
    ''' use a fixed text, not the setting-based default.
    ''' </summary>
    Public ReadOnly Property RiskSizeLabel() As String
        Get
            Select Case Me.Survey.SurveyType.MethodologyKey
                Case "TRAQ"
                    Return "Impact"
                Case "THREAT"
                    Return "Target"
                Case Else
                    Return "Target use (risk)"
            End Select
        End Get
    End Property

    Public ReadOnly Property RiskSizeNotes() As String
        Get
            Select Case Me.Survey.SurveyType.MethodologyKey
                Case "THREAT"
                    Return "Consider impact radius of identified defect against potential targets. Consider forward visibility available to drivers (Poor Forward Visibility / Good Forward Visibility) & whether vehicles are likely to be stationary, e.g. at junctions. If targets liable to include unsupervised children &/or the elderly or infirm, upgrade target value by one category. For railway targets use THREATS NR"
            End Select
        End Get
    End Property
    ''' <summary>
    ''' Global default for the RiskTarget label, with the same setting order as the size label.
    ''' </summary>
    Public Shared ReadOnly Property RiskTargetLabelDefault() As String
        Get
            If arbDBStatic.Settings.ISAMethod Then
                Return "Consequence"
            ElseIf arbDBStatic.Settings.THREATMethod Then
                Return "Impact"
            Else
                Return "Consequence (risk)"
            End If
        End Get
    End Property
    ''' <summary>
    ''' The RiskTarget lookup is shown as "Consequence" under TRAQ and as "Impact" under THREAT.
    ''' </summary>
    Public ReadOnly Property RiskTargetLabel() As String
        Get
            Select Case Me.Survey.SurveyType.MethodologyKey
                Case "TRAQ"
                    Return "Consequence"
                Case "THREAT"
                    Return "Impact"
                Case Else
                    Return "Consequence (risk)"
            End Select
        End Get
    End Property
    ''' <summary>
    ''' THREAT-only guidance; other keys yield Nothing.
    ''' </summary>
    Public ReadOnly Property RiskTargetNotes() As String
        Get
            Select Case Me.Survey.SurveyType.MethodologyKey
                Case "THREAT"
                    Return "Consider height of fall/momentim & whether e.g. lower branches would impede agent's descent"
            End Select
        End Get
    End Property

    ''' <summary>
    ''' A missing selection scores 0, which makes TRAQ and THREAT products 0 and drops the term from
    ''' the plain sum.
    ''' </summary>
    Public ReadOnly Property RiskFailureScore As Double
        Get
            If Me.RiskFailure Is Nothing Then Return 0
            Return Me.RiskFailure.Score
        End Get
    End Property
    Public ReadOnly Property RiskSizeScore As Double
        Get
            If Me.RiskSize Is Nothing Then Return 0
            Return Me.RiskSize.Score
        End Get
    End Property
    Public ReadOnly Property RiskTargetScore As Double
        Get
            If Me.RiskTarget Is Nothing Then Return 0
            Return Me.RiskTarget.Score
        End Get
    End Property
    ''' <summary>
    ''' TRAQ only: failure and size scores are multiplied and the product is mapped to an index.
    ''' Other methodologies return 0.
    ''' </summary>
    Public ReadOnly Property RiskImpactFailureScore As Double
        Get
            If Me.Survey.SurveyType.MethodologyKey = "TRAQ" Then

                Dim ratingIndex As Integer = 0
                Dim failureImpact As Double = Me.RiskFailureScore * Me.RiskSizeScore

                ' Products 0 to 6 give 1, 8 to 9 give 2, 12 gives 3 and 16 gives 4; any other
                ' product keeps 0. Example: 3 × 4 = 12 gives 3.
                If failureImpact >= 0 AndAlso failureImpact <= 6 Then
                    ratingIndex = 1
                ElseIf failureImpact >= 8 AndAlso failureImpact <= 9 Then
                    ratingIndex = 2
                ElseIf failureImpact = 12 Then
                    ratingIndex = 3
                ElseIf failureImpact = 16 Then
                    ratingIndex = 4
                End If
                Return ratingIndex
            Else
                Return 0
            End If
        End Get
    End Property
    ''' <summary>
    ''' TRAQ: index × target score, e.g. 3 × 4 = 12. THREAT: product of the three scores, e.g. 2 × 5
    ''' × 10 = 100. Any other key: their sum, e.g. 2 + 3 + 1 = 6.
    ''' </summary>
    Public ReadOnly Property RiskTotalScore As Double
        Get
            If Me.Survey.SurveyType.MethodologyKey = "TRAQ" Then
                Return RiskImpactFailureScore * RiskTargetScore
            ElseIf Me.Survey.SurveyType.MethodologyKey = "THREAT" Then
                Return RiskFailureScore * RiskSizeScore * RiskTargetScore
            Else
                Return RiskFailureScore + RiskSizeScore + RiskTargetScore
            End If
        End Get
    End Property

    ''' <summary>
    ''' Integer views of the scores for THREAT output; the Double to Integer conversion rounds to
    ''' the nearest whole number, halves to even.
    ''' </summary>
    Public ReadOnly Property THREATS_FailureScore As Integer
        Get
            Return RiskFailureScore
        End Get
    End Property

    Public ReadOnly Property THREATS_TargetScore As Integer
        Get
            Return RiskTargetScore
        End Get
    End Property
    Public ReadOnly Property THREATS_ImpactScore As Integer
        Get
            Return RiskSizeScore
        End Get
    End Property

    Public ReadOnly Property THREATS_TotalScore As Integer
        Get
            Return RiskTotalScore
        End Get
    End Property

    ''' <summary>
    ''' Buckets the total for the additive method: up to 3 gives 0, up to 6 gives 1, up to 9 gives
    ''' 2, up to 12 gives 3. Example: a sum of 7 gives 2.
    ''' </summary>
    Public ReadOnly Property HazardRatingIndex As Integer
        Get
            Select Case RiskTotalScore
                Case Is <= 3
                    Return 0
                Case Is <= 6
                    Return 1
                Case Is <= 9
                    Return 2
                Case Is <= 12
                    Return 3
                ' Totals above 12 fall back to index 0, the same as the lowest band.
                Case Else
                    Return 0
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Maps the THREAT total to one of seven bands. Example: 2 × 5 × 10 = 100 lies in 50 to 159 and
    ''' gives "2-Minimal".
    ''' </summary>
    Public ReadOnly Property THREATSCategory As String
        Get
            Select Case RiskTotalScore
                Case 0 To 49
                    Return "1-Insignificant"
                Case 50 To 159
                    Return "2-Minimal"
                Case 160 To 329
                    Return "3-Slight"
                Case 330 To 999
                    Return "4-Moderate"
                Case 1000 To 2000
                    Return "5-Significant"
                Case 2001 To 3999
                    Return "6-Serious"
                Case Is >= 4000
                    Return "7-Extreme"
                ' Negative totals, and fractional totals that fall between the integer ranges,
                ' reach this empty branch and return Nothing.
                Case Else
            End Select
        End Get
    End Property
    ''' <summary>
    ''' Same bands as THREATSCategory, returning only the leading digit.
    ''' </summary>
    Public ReadOnly Property THREATSCode As String
        Get
            Select Case RiskTotalScore
                Case 0 To 49
                    Return "1"
                Case 50 To 159
                    Return "2"
                Case 160 To 329
                    Return "3"
                Case 330 To 999
                    Return "4"
                Case 1000 To 2000
                    Return "5"
                Case 2001 To 3999
                    Return "6"
                Case Is >= 4000
                    Return "7"
                Case Else
            End Select
        End Get
    End Property
    ''' <summary>
    ''' TRAQ gives "Failure &amp; Target: &lt;likelihood&gt;  RISK: &lt;score&gt; &lt;level&gt;",
    ''' with the likelihood from the index and the level from total bands 1–4 Low, 5–8 Moderate,
    ''' 9–12 High and 13–16 Extreme. Example: index 3 and total 12 give "Failure &amp; Target:
    ''' Likely  RISK: 12 High".
    ''' </summary>
    Public ReadOnly Property RiskTotalScoreDescription As String
        Get
            ' The total followed by a space; every branch below puts this in front of its word.
            Dim score As String = RiskTotalScore.ToString & " "

            If Me.Survey.SurveyType.MethodologyKey = "TRAQ" Then

                Dim sb As New System.Text.StringBuilder
                sb.Append("Failure & Target: ")
                Select Case RiskImpactFailureScore
                    Case 1
                        sb.Append("Unlikely")
                    Case 2
                        sb.Append("Somewhat likely")
                    Case 3
                        sb.Append("Likely")
                    Case 4
                        sb.Append("Very likely")
                    Case Else
                        sb.Append(RiskImpactFailureScore.ToString)
                End Select
                ' A TRAQ total of 0 matches no band, so the text ends after "RISK: ".
                sb.Append("  RISK: ")


                Select Case RiskTotalScore
                    Case 1 To 4
                        sb.Append(score & "Low")
                    Case 5 To 8
                        sb.Append(score & "Moderate")
                    Case 9 To 12
                        sb.Append(score & "High")
                    Case 13 To 16
                        sb.Append(score & "Extreme")
                End Select

                Return sb.ToString
            ElseIf Me.Survey.SurveyType.MethodologyKey = "THREAT" Then

                ' THREAT gives "RISK: <score> <category>", e.g. "RISK: 100 2-Minimal".
                Dim sb As New System.Text.StringBuilder

                sb.Append("RISK: ")
                sb.Append(score & THREATSCategory)

                Return sb.ToString
            Else
                ' The additive method pairs the score with the hazard word from HazardRatingIndex,
                ' e.g. a sum of 7 gives "7 Noticeable".
                Select Case HazardRatingIndex
                    Case 0
                        Return score & "Negligible"
                    Case 1
                        Return score & "Low"
                    Case 2
                        Return score & "Noticeable"
                    Case 3
                        Return score & "High"
                End Select

                Return ""
            End If

        End Get
    End Property

    ''' <summary>
    ''' Level word without the score. The band set is chosen by the global ISAMethod setting, not by
    ''' the survey's methodology key; score stays empty, so only the word is appended.
    ''' </summary>
    Public ReadOnly Property RiskTotalDescription As String
        Get
            Dim score As String = ""

            If arbDBStatic.Settings.ISAMethod Then
                Dim sb As New System.Text.StringBuilder

                Select Case RiskTotalScore
                    Case 1 To 4
                        sb.Append(score & "Low")
                    Case 5 To 8
                        sb.Append(score & "Moderate")
                    Case 9 To 12
                        sb.Append(score & "High")
                    Case 13 To 16
                        sb.Append(score & "Extreme")
                End Select

                Return sb.ToString
            Else
                Select Case HazardRatingIndex
                    Case 0
                        Return "Negligible"
                    Case 1
                        Return "Low"
                    Case 2
                        Return "Noticeable"
                    Case 3
                        Return "High"
                End Select

                Return ""
            End If
        End Get
    End Property

    ''' <summary>
    ''' Short code for the total's band: TRAQ gives L, M, H or E for the same bands as the
    ''' description; THREAT gives one code per band, from "3/5Y" for the lowest to "E".
    ''' </summary>
    Public ReadOnly Property RiskTotalScoreColour As String
        Get
            If Me.Survey.SurveyType.MethodologyKey = "TRAQ" Then

                Select Case RiskTotalScore
                    Case 1 To 4
                        Return "L"
                    Case 5 To 8
                        Return "M"
                    Case 9 To 12
                        Return "H"
                    Case 13 To 16
                        Return "E"
                End Select
            ElseIf Me.Survey.SurveyType.MethodologyKey = "THREAT" Then
                Select Case RiskTotalScore
                    Case 0 To 49
                        Return "3/5Y"
                    Case 50 To 159
                        Return "3Y"
                    Case 160 To 329
                        Return "A"
                    Case 330 To 999
                        Return "13W"
                    Case 1000 To 2000
                        Return "4W"
                    Case 2001 To 3999
                        Return "7D"
                    Case Is > 4000
                        Return "E"
                End Select
            End If

            ' Other methodologies, and totals that match no band, give an empty string.
            Return ""
        End Get
    End Property

#End Region

#Region "default data"
    ''' <summary>
    ''' Times of the last automatic assignment, compared with Now to tell a recent automatic value
    ''' from one the user set; Date.MinValue means none.
    ''' </summary>
    Private LastSetDefaultAge As Date
    Private LastSetDefaultStructure As Date

    ''' <summary>
    ''' Finds the first QVP check whose quality, landscape value and potential are the same objects
    ''' as this survey's, whose Size is below the equivalent trunk diameter, and whose age is unset
    ''' or the same. Unlike SetDefaultCategory, a check whose Size equals the diameter does not
    ''' match here.
    ''' </summary>
    Public Sub CheckDefaultCategory()
        Dim checkAverageDiameter As Integer = TrunksAverageDiameter()
        For Each check As QVPCheck In aEStatic.ArbStaticData.QVPChecks
            If (check.Quality Is Me.Quality) _
                And (check.LandscapeValue Is Me.LandscapeValue) _
                And (check.Potential Is Me.Potential) _
                And (check.Size < checkAverageDiameter) _
                And (check.LandscapeValue Is Me.LandscapeValue) _
                And ((check.Age Is Nothing) Or (check.Age Is Me.Age)) Then
                ' With a different current category the user is asked; a No stops the whole scan,
                ' and no current category applies the match without asking.
                If Me.Category IsNot Nothing AndAlso Me.Category IsNot check.Category AndAlso Me.Category.ID <> check.Category.ID Then
                    If EH.MsgBox("Do you want To change the category from '" & Me.Category.ID & "' to '" & check.Category.ID & "'?", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.No Then
                        Exit Sub
                    End If
                End If
                Me.Category = check.Category
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Derives an age from the first trunk's diameter, skipped while the tree loads.
    ''' </summary>
    Friend Sub SetDefaultAge()
        If Me.Tree.IsLoading Then Exit Sub

        ' With more than one trunk no age is derived: an automatic age set in the last three
        ' minutes is cleared and any other age is left as it is.
        If Me.Trunks.Count > 1 Then
            If LastSetDefaultAge > Now.AddMinutes(-3) Then
                Me.Age = Nothing
            End If
            Exit Sub
        ElseIf Me.Age IsNot Nothing AndAlso LastSetDefaultAge < Now.AddSeconds(-30) Then
            'Its set manually
            Exit Sub
        End If

        ' Picks the age with the largest positive DefaultMaximumTrunkSize that is not above the
        ' first trunk's diameter. Example: thresholds 100, 300 and 600 with a diameter of 450 give
        ' the 300 age.
        Dim sizeToCheck As Integer
        Dim ageToApply As Age
        For Each checkAge As Age In aEStatic.ArbStaticData.Ages
            If checkAge.DefaultMaximumTrunkSize > 0 AndAlso checkAge.DefaultMaximumTrunkSize <= Me.Trunks(0).Diameter AndAlso checkAge.DefaultMaximumTrunkSize > sizeToCheck Then
                sizeToCheck = checkAge.DefaultMaximumTrunkSize
                ageToApply = checkAge
            End If
        Next

        If ageToApply IsNot Nothing Then
            Me.Age = ageToApply
            ' Stamped after the assignment because the Age setter clears LastSetDefaultAge when
            ' the value changes.
            LastSetDefaultAge = Now
        End If

    End Sub

    ''' <summary>
    ''' Needs quality, landscape value and potential. It walks QVP checks in order for one matching
    ''' those three by reference whose Size is at most the equivalent trunk diameter.
    ''' </summary>
    Private Function SetDefaultCategory() As Category
        If Me.Tree.IsLoading Then Return Nothing
        If Me.Quality Is Nothing Then Return Nothing
        If Me.LandscapeValue Is Nothing Then Return Nothing
        If Me.Potential Is Nothing Then Return Nothing

        Dim TrunkAvgDiameter As Integer = TrunksAverageDiameter()
        ' A match equal to the current category is passed over; with no category the match is
        ' applied without asking; otherwise a Yes applies and returns it and a No moves on to
        ' later checks.
        For Each check As QVPCheck In aEStatic.ArbStaticData.QVPChecks
            If (check.Quality IsNot Me.Quality) Then
            ElseIf (check.LandscapeValue IsNot Me.LandscapeValue) Then
            ElseIf (check.Potential IsNot Me.Potential) Then
            ElseIf (check.Size > TrunkAvgDiameter) Then
            ElseIf (Me.Category IsNot Nothing AndAlso Me.Category.ID = check.Category.ID) Then
                'its the same
            ElseIf Me.Category Is Nothing OrElse EH.MsgBox("Do you want to change the category from '" & Me.Category.Description & "' to '" & check.Category.Description & "'?", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
                Me.Category = check.Category
                Return check.Category
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Needs quality, landscape value and the derived CulturalValue, and matches QVC checks on all
    ''' three by reference.
    ''' </summary>
    Private Function SetDefaultSubCategory() As SubCategory
        If Me.Tree.IsLoading Then Return Nothing
        If Me.Quality Is Nothing Then Return Nothing
        If Me.LandscapeValue Is Nothing Then Return Nothing
        If Me.CulturalValue Is Nothing Then Return Nothing


        ' A match that already equals the current sub-category is returned unchanged; with none
        ' set the match is applied without asking; otherwise a Yes applies it and a No moves on to
        ' later checks.
        For Each check As QVCCheck In aEStatic.ArbStaticData.QVCChecks
            If check.Quality IsNot Me.Quality Then
            ElseIf check.LandscapeValue IsNot Me.LandscapeValue Then
            ElseIf check.CulturalValue IsNot Me.CulturalValue Then
            ElseIf Me.SubCategory Is check.SubCategory Then
                Return check.SubCategory
            ElseIf Me.SubCategory Is Nothing OrElse EH.MsgBox("Do you want to change the subcategory from '" & Me.SubCategory.Description & "' to '" & check.SubCategory.Description & "'?", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
                Me.SubCategory = check.SubCategory
                Return check.SubCategory
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Adds or removes the standard comment for key. An unknown key or a loading tree does nothing,
    ''' and errors are logged rather than thrown.
    ''' </summary>
    Friend Sub SetDefaultComment(key As String, include As Boolean)
        Try
            If Me.Tree.IsLoading Then Exit Sub
            Dim defaultComment As Comment = aEStatic.ArbStaticData.Comments.CommentByKey(key)
            If defaultComment Is Nothing Then Exit Sub

            ' A comment counts as present when it equals the default text or one of its tree,
            ' group, woodland or trees forms; with include False such comments are removed in this
            ' pass.
            Dim commentAdded As Boolean = False
            For Each i As TreeComment In Me.Comments
                If DefaultCommentCompareAdapt(i.Comment, defaultComment.CommentDescription) Then
                    commentAdded = True
                    If include = False Then
                        Me.Comments.Remove(i)
                    End If
                End If
            Next

            ' With include True and nothing present, an adapted copy numbered with the tree's
            ' number is inserted at the top of the list.
            If commentAdded = False And include Then
                Dim addComment As New TreeComment(Me)
                addComment.Comment = DefaultCommentAdapt(defaultComment.CommentDescription)
                addComment.TreeNo = Me.Tree.TreeNo
                Me.Comments.Insert(0, addComment)
            ElseIf commentAdded And include = False Then
                For Each i As TreeComment In Me.Comments
                    If i.Comment = defaultComment.CommentDescription Then
                        Me.Comments.Remove(i)
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception
            ex.Log
        End Try

    End Sub

    ''' <summary>
    ''' Recognises the default text in each form DefaultCommentAdapt can produce, so a comment
    ''' adapted for a group or a woodland is still found.
    ''' </summary>
    Private Function DefaultCommentCompareAdapt(currentComment As String, defaultComment As String) As Boolean
        If currentComment = defaultComment Then
            Return True
        ElseIf currentComment = defaultComment.Replace("tree", "group of trees") Then
            Return True
        ElseIf currentComment = defaultComment.Replace("tree", "woodland") Then
            Return True
        ElseIf currentComment = defaultComment.Replace("tree", "trees") Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' For groups, "tree" is rewritten by tree type key: G gives "group of trees", W gives
    ''' "woodland", any other key gives "trees". Example: "tree is leaning" for type G becomes
    ''' "group of trees is leaning". Single trees keep the text.
    ''' </summary>
    Private Function DefaultCommentAdapt(commentText As String) As String
        If Me.IsGroupOfTrees Then
            If Me.Tree.TreeType.Key.ToUpper = "G" Then
                Return commentText.Replace("tree", "group of trees")
            ElseIf Me.Tree.TreeType.Key.ToUpper = "W" Then
                Return commentText.Replace("tree", "woodland")
            Else
                Return commentText.Replace("tree", "trees")
            End If
        Else
            Return commentText
        End If
    End Function

    ''' <summary>
    ''' Uses the first PSV check whose physiology and structure are the same objects as this
    ''' survey's, skipped while the tree loads.
    ''' </summary>
    Private Sub SetDefaultQuality()
        If Me.Tree.IsLoading Then Exit Sub

        ' Is compares references, so a check with no physiology also matches a survey with none,
        ' and the same holds for structure.
        For Each pvsCheck As PSVCheck In aEStatic.ArbStaticData.PSVChecks
            If (pvsCheck.Physiology Is Me.Physiology) _
                And (pvsCheck.Structural Is Me.Structural) Then
                ' A different existing quality is replaced only after a Yes; a No ends the method.
                If Me.Quality IsNot Nothing AndAlso Me.Quality IsNot pvsCheck.Quality AndAlso EH.MsgBox("Do you want to change the quality from '" & Me.Quality.Description & "' to '" & pvsCheck.Quality.Description & "'?", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.No Then
                    Exit Sub
                End If
                ' Assigning Quality runs its setter, which re-runs the category and sub-category
                ' defaults.
                Me.Quality = pvsCheck.Quality
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Runs only for one trunk and one height on a tree that is not loading.
    ''' </summary>
    Friend Sub SetDefaultStructure()
        If Me.Tree.IsLoading Then Exit Sub
        If Me.Trunks.Count <> 1 Then Exit Sub
        If Me.Heights.Count <> 1 Then Exit Sub
        ' If the tree is not etiolated or a structure is already set, it goes on only within 30
        ' seconds of the last automatic structure setting.
        If Me.Tree.Etiolated = False Or Me.Structural IsNot Nothing Then
            'its set manually
            If LastSetDefaultStructure < Now.AddSeconds(-30) Then
                Exit Sub
            End If
        End If

        ' The first structural flagged DefaultEtiolated is applied for an etiolated tree, or
        ' cleared when it is the current value of one that is not etiolated.
        For Each checkStructural As Structural In aEStatic.ArbStaticData.Structurals
            If checkStructural.DefaultEtiolated = True Then
                If Me.Tree.Etiolated Then
                    Me.Structural = checkStructural
                Else
                    If Me.Structural Is checkStructural Then Me.Structural = Nothing
                End If
                Exit For
            End If
        Next

        ' The "Gt50" default comment is included or removed to match Etiolated.
        SetDefaultComment("Gt50", Me.Tree.Etiolated)
    End Sub
#End Region '</default data>

#Region "PHOTOS"
    ''' <summary>
    ''' Photos of this survey; only the count is used in this class.
    ''' </summary>
    Private WithEvents _Photos As New TreePhoto.Collection(Me)
    Public ReadOnly Property Photos As TreePhoto.Collection
        Get
            Return _Photos
        End Get
    End Property

    ''' <summary>
    ''' "-" for none, "1 photo" for one, otherwise the count with group separators from the current
    ''' culture, e.g. "1,234 photos".
    ''' </summary>
    Public ReadOnly Property PhotosSummary As String
        Get
            If Photos.Count = 0 Then
                Return "-"
            ElseIf Photos.Count = 1 Then
                Return "1 photo"
            Else
                Return Photos.Count.ToString("#,##0") & " photos"
            End If
        End Get
    End Property

    ''' <summary>
    ''' Any change to the photo list can change the count, so the summary is raised every time.
    ''' </summary>
    Private Sub _Photos_CollectionChanged(ByVal sender As Object, ByVal e As System.Collections.Specialized.NotifyCollectionChangedEventArgs) Handles _Photos.CollectionChanged
        OnPropertyChanged("PhotosSummary")
    End Sub

#End Region


    ''' <summary>Set while the survey fills in default values, so the tree is not marked dirty.</summary>
    Public Property SettingDefaultValue As Boolean
    ''' <summary>
    ''' Set at the end of Clone.
    ''' </summary>
    Public Property IsClone As Boolean
    ''' <summary>
    ''' Copies an earlier survey of the same tree into this one for the survey current; Nothing or
    ''' this same instance does nothing.
    ''' </summary>
    Public Sub Clone(previous As TreeSurvey, current As Survey)
        If previous Is Nothing Then Exit Sub
        If previous Is Me Then Exit Sub
        With Me
            ' ID columns are assigned rather than the lookup properties, so the default rules
            ' attached to those property setters in this class are not run during the copy.
            .TreeID = previous.TreeID
            .SurveyID = current.ID
            .SurveyGUID = current.SurveyGUID

            .LocationID = previous.LocationID

            .RadialCrownSpreadO = previous.RadialCrownSpreadO
            .RadialCrownSpreadN = previous.RadialCrownSpreadN
            .RadialCrownSpreadNE = previous.RadialCrownSpreadNE
            .RadialCrownSpreadE = previous.RadialCrownSpreadE
            .RadialCrownSpreadSE = previous.RadialCrownSpreadSE
            .RadialCrownSpreadS = previous.RadialCrownSpreadS
            .RadialCrownSpreadSW = previous.RadialCrownSpreadSW
            .RadialCrownSpreadW = previous.RadialCrownSpreadW
            .RadialCrownSpreadNW = previous.RadialCrownSpreadNW

            .CrownBreakHeight = previous.CrownBreakHeight
            .CrownBreakDirectionID = previous.CrownBreakDirectionID

            .CrownClearanceO = previous.CrownClearanceO
            .CrownClearanceN = previous.CrownClearanceN
            .CrownClearanceNE = previous.CrownClearanceNE
            .CrownClearanceE = previous.CrownClearanceE
            .CrownClearanceSE = previous.CrownClearanceSE
            .CrownClearanceS = previous.CrownClearanceS
            .CrownClearanceSW = previous.CrownClearanceSW
            .CrownClearanceW = previous.CrownClearanceW
            .CrownClearanceNW = previous.CrownClearanceNW

            .AgeID = previous.AgeID
            .AgeCategoryID = previous.AgeCategoryID

            .OwnershipID = previous.OwnershipID

            .LiveCrownRatio = previous.LiveCrownRatio
            .DistanceToBuilding = previous.DistanceToBuilding

            .PhysiologyID = previous.PhysiologyID
            .PhysiologyStemID = previous.PhysiologyStemID
            .PhysiologyBasalID = previous.PhysiologyBasalID

            .CategoryID = previous.CategoryID
            .SubCategoryID = previous.SubCategoryID
            .JustifiableRemoval = previous.JustifiableRemoval

            .StructuralID = previous.StructuralID
            .FormID = previous.FormID
            .PotentialID = previous.PotentialID
            .VisibilityID = previous.VisibilityID
            .ConservationID = previous.ConservationID
            .HistoricalID = previous.HistoricalID
            .CommemorativeID = previous.CommemorativeID

            .Offsite = previous.Offsite

            .KeyArboriculturalFeatures = previous.KeyArboriculturalFeatures
            .IsRestrictedRooting = previous.IsRestrictedRooting

            .BatRoostPotentialID = previous.BatRoostPotentialID

            .QualityID = previous.QualityID
            .LandscapeValueID = previous.LandscapeValueID

            .FailurePotentialID = previous.FailurePotentialID
            .RiskSizeID = previous.RiskSizeID
            .RiskTargetID = previous.RiskTargetID

            .ReInspectionDate = previous.ReInspectionDate

            ' Child lists are copied only when this survey's list is still empty, and each item
            ' becomes a new object owned by this survey, so the two surveys never share child
            ' records. Photos and pest and disease records are not copied.
            If .Comments.Count = 0 Then
                For Each i As TreeComment In previous.Comments
                    Dim newComment As New TreeComment(Me)

                    newComment.TreeNo = i.TreeNo
                    newComment.CommentID = i.CommentID
                    newComment.Comment = i.Comment
                    newComment.CommentTypeID = i.CommentTypeID
                    .Comments.Add(newComment)

                Next
            End If
            ' Risk and inspection comments also carry their Area over; general comments do not.
            If .RiskComments.Count = 0 Then
                For Each i As TreeComment In previous.RiskComments
                    Dim newComment As New TreeComment(Me)

                    newComment.TreeNo = i.TreeNo
                    newComment.CommentID = i.CommentID
                    newComment.Comment = i.Comment
                    newComment.CommentTypeID = i.CommentTypeID
                    newComment.Area = i.Area
                    .RiskComments.Add(newComment)

                Next
            End If
            If .InspectionComments.Count = 0 Then
                For Each i As TreeComment In previous.InspectionComments
                    Dim newComment As New TreeComment(Me)

                    newComment.TreeNo = i.TreeNo
                    newComment.CommentID = i.CommentID
                    newComment.Comment = i.Comment
                    newComment.CommentTypeID = i.CommentTypeID
                    newComment.Area = i.Area
                    .InspectionComments.Add(newComment)

                Next
            End If
            ' Trunks keep tree number, diameter, flags, stem count, DbH height and compass; GUIDs
            ' are not copied.
            If .Trunks.Count = 0 Then
                For Each i As TreeTrunk In previous.Trunks
                    Dim trunk As New TreeTrunk(Me)
                    trunk.TreeNo = i.TreeNo
                    trunk.Diameter = i.Diameter
                    trunk.IsOverIvy = i.IsOverIvy
                    trunk.IsEstimated = i.IsEstimated
                    trunk.NoOfStems = i.NoOfStems
                    trunk.DbHHeightID = i.DbHHeightID
                    trunk.CompassID = i.CompassID

                    .Trunks.Add(trunk)
                Next
            End If

            If .Heights.Count = 0 Then
                For Each i As TreeHeight In previous.Heights
                    Dim t_Height As New TreeHeight(Me)
                    t_Height.TreeNo = i.TreeNo
                    t_Height.Height = i.Height
                    .Heights.Add(t_Height)
                Next
            End If

            ' Set last, after every field and list has been copied.
            .IsClone = True
        End With
    End Sub

    ''' <summary>
    ''' Checked by Dead_PropertyChanged; the default rules check Tree.IsLoading instead.
    ''' </summary>
    Public Property IsLoading As Boolean
    Public Property IsSynchronised As Boolean = False

#Region "validation"

    ''' <summary>
    ''' Answers IDataErrorInfo per column. Most lookups are required only for a present tree,
    ''' through ValidateRequired with the field key. Some cases write clamped values back while
    ''' validating. A case that does not return falls through to MyBase.Item.
    ''' </summary>
    Default Public Overloads ReadOnly Property Item(ByVal columnName As String) As String Implements IDataErrorInfo.Item
        Get

            Select Case columnName
                Case "Category"
                    'Only if the tree is still present will it require a category
                    If Me.Tree.IsTree And Me.Tree.IsRemoved = False Then
                        ' Removed trees and non-trees get no category message from this case.
                        Return ValidateRequired(FieldKeys.Category, "Category", Me.Category)
                    End If


                Case "CategorySummary"
                    'Only if the tree is still present will it require a category
                    If Me.Tree.IsNonTree Or Me.Tree.IsRemoved Then
                        'no need to check
                        Return ""
                    Else
                        'if the cat is a U then check the flag
                        If Me.Category IsNot Nothing AndAlso Me.Category.Description = "U" AndAlso aESettings.Settings.CatU123 = False Then
                            'the u option is turned off! use the category value
                            Return ValidateRequired(FieldKeys.Category, "Category", Me.Category)
                        Else
                            'else make sure sub is entered
                            Return ValidateRequired(FieldKeys.Category, "Category", Me.Category) & ValidateRequired(FieldKeys.SubCategory, "Sub-category", Me.SubCategory)
                        End If

                    End If

                Case "Commemorative"
                    If Me.Tree.IsTree And Me.Tree.IsRemoved = False Then
                        Return ValidateRequired(FieldKeys.Commemorative, "Commemorative", Me.Commemorative)
                    End If
                ' Comments and Photos are checked for any record that is not removed, non-trees
                ' included, by validating the summary text.
                Case "Comments"
                    If Me.Tree.IsRemoved = False Then Return ValidateRequired(FieldKeys.Comment, "Comments", Me.Comments.Summary, Me.Tree.IsRemoved)

                Case "Conservation"
                    If Me.Tree.IsTree And Me.Tree.IsRemoved = False Then
                        Return ValidateRequired(FieldKeys.Conservation, "Conservation", Me.Conservation)
                    End If

                ' Non-trees and removed trees return early only when TreeNo is not 0; in every
                ' other path the crown break is compared with the maximum height.
                Case "CrownBreakHeight"
                    If Me.Tree.TreeNo = 0 Then
                        'do nothing
                    Else
                        If Me.Tree.IsNonTree Then
                            'its not even a tree
                            Return ""
                        ElseIf Me.Tree.IsRemoved Then
                            Return ""
                        ElseIf Me.Tree.IsWoodlandOrHedge Then
                        End If
                    End If
                    If Me.CrownBreakHeight > Me.Heights.MaximumHeight Then
                        Return "The crown break is larger than the tree height"
                    End If

                ' Checks the height against the tallest height first, then requires the combined
                ' summary, so a direction alone satisfies the required check.
                Case "CrownBreakSummary"
                    If Me.Tree.IsTree And Me.Tree.IsRemoved = False Then
                        If Me.CrownBreakHeight > Me.Heights.MaximumHeight() Then
                            Return "The crown break is larger than the tree height"
                        End If
                        Return ValidateRequired(FieldKeys.CrownBreakHeight, "Crown break", Me.CrownBreakSummary, Me.Tree.IsRemoved)
                    End If
                Case "CrownClearance"
                    If Me.Tree.TreeNo = 0 Then
                        'do nothing
                    Else
                        If Me.Tree.IsNonTree Then
                            'its not even a tree
                        ElseIf Me.Tree.IsRemoved Then
                            Return ""
                        ElseIf Me.Tree.IsWoodlandOrHedge Then
                        ElseIf ValidateRequired(FieldKeys.CrownClearance, "Crown clearance", Me.CrownClearance.Summary, Me.Tree.IsRemoved) > "" Then
                            ' For trees other than woodland or hedges, a non-empty required-field
                            ' message for crown clearance is returned.
                            Dim v As String = ValidateRequired(FieldKeys.CrownClearance, "Crown clearance", Me.CrownClearance.Summary, Me.Tree.IsRemoved)
                            If v > "" Then Return v
                            v = ListErrors(Me.CrownClearance)
                            If v > "" Then Return v
                        End If
                    End If


                Case "CrownMissing"
                    If Me.Tree.IsTree And Me.Tree.IsRemoved = False Then
                        Return ValidateRequired(FieldKeys.CrownMissing, "CrownMissing", Me.CrownMissing)
                    End If
                Case "CrownDieback"
                    If Me.Tree.IsTree And Me.Tree.IsRemoved = False Then
                        Return ValidateRequired(FieldKeys.CrownDieback, "CrownDieback", Me.CrownDieback)
                    End If
                Case "CrownLightExposure"
                    If Me.Tree.IsTree And Me.Tree.IsRemoved = False Then
                        Return ValidateRequired(FieldKeys.CrownLightExposure, "CrownLightExposure", Me.CrownLightExposure)
                    End If
                ' Non-trees and removed trees are passed over before any value is touched.
                Case "DistanceToBuilding"
                    If Me.Tree.IsNonTree Or Me.Tree.IsRemoved Then
                        'no need to check
                        Return ""
                    End If

                    ' Negative distances are written back as 0 as a side effect of validation.
                    If Me.DistanceToBuilding < 0 Then Me.DistanceToBuilding = 0

                    If Me.Tree.IsTree Then
                        Return ValidateRequired(FieldKeys.DistanceToBuilding, "Distance To building", Me.DistanceToBuildingSummary, Me.Tree.IsRemoved)
                    End If


                Case "GroundCover"
                    If Me.Tree.IsTree And Me.Tree.IsRemoved = False Then
                        Return ValidateRequired(FieldKeys.GroundCover, "GroundCover", Me.GroundCover)
                    End If
                ' Height errors come from ListErrors over the collection; an empty result falls
                ' through to the base.
                Case "HeightSummary"
                    If Me.Tree.IsRemoved Then Return ""
                    Dim h As String = ListErrors(Heights)
                    If h > "" Then Return h


                Case "Historical"
                    If Me.Tree.IsTree And Me.Tree.IsRemoved = False Then
                        Return ValidateRequired(FieldKeys.Historical, "Historical", Me.Historical)
                    End If
                ' The message lists the dead fields and the visible ones that could still be set
                ' to dead.
                Case "IsDeadInconsistent"
                    If Me.IsDeadInconsistent Then Return Me.DeadNotDead


                Case "LandscapeValue"
                    If Me.Tree.IsTree And Me.Tree.IsRemoved = False Then
                        Return ValidateRequired(FieldKeys.LandscapeValue, "Landscape value", Me.LandscapeValue)
                    End If
                Case "LiveCrownRatio"
                    ' The ratio is clamped to 0..1 in place before checking; a clamped 0 then
                    ' summarises as blank.
                    If LiveCrownRatio < 0 Then LiveCrownRatio = 0
                    If LiveCrownRatio > 1 Then LiveCrownRatio = 1
                    If Me.Tree.IsTree And Me.Tree.IsRemoved = False Then
                        Return ValidateRequired(FieldKeys.LiveCrownRatio, "Live crown ratio", Me.LiveCrownRatioSummary, Me.Tree.IsRemoved)
                    End If



                Case "Potential"
                    If Me.Tree.IsTree And Me.Tree.IsRemoved = False Then
                        Return ValidateRequired(FieldKeys.Potential, "Potential", Me.Potential)
                    End If
                Case "Photos"
                    If Me.Tree.IsRemoved = False Then Return ValidateRequired(FieldKeys.Photos, "Photos", Me.Photos.Summary, Me.Tree.IsRemoved)

                Case "Physiology"
                    If Me.Tree.IsTree And Me.Tree.IsRemoved = False Then
                        Return ValidateRequired(FieldKeys.Physiology, "Physiology", Me.Physiology)
                    End If

                ' The required check uses the compass summary; if it passes, errors from the
                ' compass values themselves are returned.
                Case "RadialCrownSpread"
                    If Me.Tree.IsTree And Me.Tree.IsRemoved = False Then
                        Dim msg As String = ValidateRequired(FieldKeys.RadialCrownSpread, "Radial crown spread", Me.RadialCrownSpread.Summary, Me.Tree.IsRemoved)
                        If msg > "" Then Return msg
                        msg = ListErrors(Me.RadialCrownSpread)
                        If msg > "" Then Return msg
                        If Field.AllKeys(FieldKeys.RadialCrownSpread).IsMandatory And Me.RadialCrownSpread.O = -1 Then
                        End If
                    End If

                ' Both names validate the summary text, which falls back to the survey default
                ' date, so a site default satisfies the requirement.
                Case "ReInspectionDate", "ReInspectionDateSummary"
                    If Me.Tree.IsTree And Me.Tree.IsRemoved = False Then
                        Return ValidateRequired(FieldKeys.ReInspectionDate, "Re-inspection date", Me.ReInspectionDateSummary, Me.Tree.IsRemoved)
                    End If
                Case "SafeRemainingLifeExpectancy"
                    If Me.Tree.IsTree And Me.Tree.IsRemoved = False Then
                        Return ValidateRequired(FieldKeys.SafeRemainingLifeExpectancy, "SafeRemainingLifeExpectancy", Me.SafeRemainingLifeExpectancy)
                    End If

                Case "Structural"
                    If Me.Tree.IsTree And Me.Tree.IsRemoved = False Then
                        Return ValidateRequired(FieldKeys.Structural, "Structure", Me.Structural)
                    End If
                ' With category U and CatU123 off, no sub-category is required; other present
                ' trees must have one.
                Case "SubCategory"
                    If Me.Tree.IsNonTree Or Me.Tree.IsRemoved Then
                        'no need to check
                        Return ""
                    End If

                    'If the U option is off then check the flag
                    If Me.Category IsNot Nothing AndAlso Me.Category.Description = "U" AndAlso aESettings.Settings.CatU123 = False Then
                        'if u & catu flag off then no need to check
                        Return ""
                    End If
                    'in other cycles ensure a sub is entered
                    Return ValidateRequired(FieldKeys.SubCategory, "Sub category", Me.SubCategory)

                ' Trunk errors come from ListErrors over the collection; removed trees are not
                ' checked.
                Case "Trunks"
                    If Me.Tree.IsRemoved Then Return ""
                    Dim h As String = ListErrors(Trunks)
                    If h > "" Then Return h



                ' Unhandled names clear isValidatedProperty before delegating to the base.
                Case Else
                    isValidatedProperty = False
            End Select
            ' Every case that did not return, and every unhandled name, ends here.
            Return MyBase.Item(columnName)
        End Get
    End Property
    ''' <summary>
    ''' Cleared only for unhandled names; nothing in this class sets it True.
    ''' </summary>
    Friend isValidatedProperty As Boolean
#End Region

    ''' <summary>
    ''' Surveys of one tree, kept newest first by Add and Sort.
    ''' </summary>
    Public Class Collection
        Inherits DBClasses.DBC_TreeSurvey.Collection

        Public Sub New(tree As Tree)
            MyBase.New(tree)
        End Sub

        ''' <summary>
        ''' Each item is moved to its index in a copy sorted by SurveyDate descending.
        ''' OrderByDescending is stable, so equal dates keep their order, and surveys whose date is
        ''' Nothing sort last.
        ''' </summary>
        Public Overrides Sub Sort()
            Dim sorted As List(Of TreeSurvey) = Me.OrderByDescending(Function(t) t.SurveyDate).ToList
            For Each i As TreeSurvey In sorted
                ' Items are placed in sorted order from the top, so each Move leaves the items
                ' already placed above it untouched.
                Move(Me.IndexOf(i), sorted.IndexOf(i))
            Next
        End Sub

        ''' <summary>
        ''' Compares by reference, so a different Survey object with the same ID does not count.
        ''' </summary>
        Public Function Exists(survey As Survey) As Boolean
            For Each i As TreeSurvey In Me
                If i.Survey Is survey Then Return True
            Next
            Return False
        End Function

        ''' <summary>
        ''' Once there are two or more items the list is re-sorted after each add, keeping it newest
        ''' first.
        ''' </summary>
        Public Overloads Sub Add(item As TreeSurvey)
            MyBase.Add(item)
            If Me.Count > 1 Then Sort()
        End Sub

        ''' <summary>
        ''' Both overrides opt out: no new item is supplied and no property change counts as
        ''' new-item data.
        ''' </summary>
        Protected Overrides Function GetNewItem() As TreeSurvey
            Return Nothing
        End Function

        Protected Overrides Function NewItemHasData(e As PropertyChangedEventArgs) As Boolean
            Return False
        End Function

        ''' <summary>
        ''' HasMultiple is raised on every change so bindings that depend on the count refresh.
        ''' </summary>
        Private Sub Collection_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs) Handles MyBase.CollectionChanged
            OnPropertyChanged("HasMultiple")
        End Sub
    End Class

End Class
