' Handles the works side of a tree and a few helpers that build keys, names and copies for it. The
' works collection is created on first use for the current survey. Its collection and item events
' are routed into one handler pair that raises change notifications for the summary properties,
' asks for a re-plot, and moves TreeStatusID between 1 and 3 depending on whether any work carries
' a "fell" comment. The remaining members build photo file names, sort keys, the display string,
' and a copy of the tree with its survey measurements. The copy includes comments and works only
' if the user agrees when asked.
Imports System.ComponentModel
Imports System.Device
Imports System.Globalization
Imports System.Transactions
Imports System.Web.UI
Imports System.Windows.Media.Animation
Imports devDept.GraphicsMapping
Imports System.ServiceModel.Syndication
Imports System.Data.SqlTypes
Imports System.IO
Imports System.ServiceModel.Security
Imports devDept.Geometry
Imports System.Windows.Markup

Partial Public Class Tree
    Inherits mivoNor.DBClasses.DBC_Tree
    Implements IDataErrorInfo
    Implements IDisposable

    ''WORKS
    Public ReadOnly Property TreeWorks() As TreeWork.Collection
        Get
            ' Created lazily and bound to whatever CurrentTreeSurvey is at first access, so that
            ' survey must already be set before anything reads TreeWorks.
            If _TreeWorks Is Nothing Then

                _TreeWorks = New TreeWork.Collection(CurrentTreeSurvey)

            End If
            Return _TreeWorks
        End Get
    End Property
    Public ReadOnly Property FirstTreeWorks() As TreeWork
        Get
            ' Returns Nothing for an empty collection rather than letting the indexer throw.
            If TreeWorks.Count = 0 Then Return Nothing
            Return TreeWorks(0)
        End Get
    End Property

    ''' <summary>
    ''' Returns tree state, false if marked to be felled
    ''' </summary>
    Public ReadOnly Property IsRetained() As Boolean
        Get
            ' One comment anywhere whose type description equals "fell", ignoring case, makes the
            ' tree not retained. The earlier checks skip comments with no type ID, no type object
            ' or an empty description before ToLower is called.
            For Each twWork In TreeWorks
                For Each comm In twWork.Comments
                    If comm.CommentTypeID IsNot Nothing AndAlso comm.CommentType IsNot Nothing _
                        AndAlso comm.CommentType.CommentTypeDescription > "" AndAlso comm.CommentType.CommentTypeDescription.ToLower = "fell" Then Return False
                Next
            Next
            Return True
        End Get
    End Property
    ''' <summary>
    ''' Runs on add and remove. It attaches the item-level overload below to each new work so that
    ''' edits inside a work reach the tree, and detaches it from removed works so they stop
    ''' notifying this tree. WorksSummary is raised even if the wiring throws, because the exception
    ''' is only logged.
    ''' </summary>
    Private Sub _TreeWorks_Changed(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs) Handles _TreeWorks.CollectionChanged
        Try

            ' NewItems and OldItems are Nothing for actions that carry no items on that side, so
            ' each list is checked separately.
            If Not e.NewItems Is Nothing Then
                For Each nItem As TreeWork In e.NewItems
                    AddHandler nItem.PropertyChanged, AddressOf _TreeWorks_Changed
                Next
            End If

            If Not e.OldItems Is Nothing Then
                For Each nItem As TreeWork In e.OldItems
                    RemoveHandler nItem.PropertyChanged, AddressOf _TreeWorks_Changed
                Next
            End If
        Catch ex As Exception
            EH.Log(ex)
        End Try
        OnPropertyChanged("WorksSummary")
    End Sub
    ''' <summary>
    ''' Item-level handler, matched by AddressOf through its PropertyChanged signature. Changes to
    ''' identity, edit-mode and timestamp properties return early because they do not alter any
    ''' works summary or the retained state.
    ''' </summary>
    Private Sub _TreeWorks_Changed(sender As Object, e As ComponentModel.PropertyChangedEventArgs)
        If e.PropertyName = "ID" Then
            Return
        End If
        If e.PropertyName = "IsEditMode" Then
            Return
        End If
        If e.PropertyName = "IsNotEditMode" Then
            Return
        End If
        If e.PropertyName = "TreeSurveyID" Then
            Return
        End If
        If e.PropertyName = "TreeSurveyGUID" Then
            Return
        End If
        If e.PropertyName = "TS" Then
            Return
        End If
        ' Only an IsOutstanding change raises WorksOutstanding, and this happens even while
        ' loading.
        If e.PropertyName = "IsOutstanding" Then
            OnPropertyChanged("WorksOutstanding")
        End If
        ' Notifications and re-plotting are suppressed while IsLoading, but the status sync below
        ' still runs.
        If IsLoading = False Then
            OnPropertyChanged("WorksSummary")
            OnPropertyChanged("WorksInspectionStatusKey")
            TriggerReplot()
        End If
        ' Only statuses 1 and 3 are switched; any other value is left alone. Example: status 1, a
        ' "fell" comment is added to a work, IsRetained turns False and the status becomes 3;
        ' removing that comment sets it back to 1. Adding or removing a whole work goes through
        ' the collection handler above, which does not touch TreeStatusID.
        If IsRetained = False Then
            If TreeStatusID = 1 Then TreeStatusID = 3
        Else
            If TreeStatusID = 3 Then TreeStatusID = 1
        End If
    End Sub
    Public ReadOnly Property WorksOnly As String
        Get
            ' These read-only properties pass straight through to the collection, so their text
            ' and values come from TreeWork.Collection.
            Return TreeWorks.WorksOnly
        End Get
    End Property
    Public ReadOnly Property WorksSummary As String
        Get
            Return TreeWorks.Summary
        End Get
    End Property
    Public ReadOnly Property WorksDetails As String
        Get
            Return TreeWorks.Details
        End Get
    End Property
    Public ReadOnly Property WorksOutstanding As Boolean
        Get
            Return TreeWorks.IsOutstanding
        End Get
    End Property
    Public ReadOnly Property WorksSummaryOutstanding As String
        Get
            Return TreeWorks.SummaryOutstanding
        End Get
    End Property
    Public ReadOnly Property WorksPriority As String
        Get
            Dim twPriority As WorkPriority = TreeWorks.Priority
            ' No priority gives an empty string instead of a null.
            If twPriority Is Nothing Then Return ""
            Return twPriority.ToString
        End Get
    End Property
    Public ReadOnly Property WorksTotalEstimate As String
        Get
            Dim tsEstimate As TimeSpan = TreeWorks.TotalEstimate
            ' The day count is shown only when positive. Example: 1 day 3 h 5 min gives "1 days
            ' 03:05"; 2 h 30 min gives "02:30". Hours stay below 24 because whole days are split
            ' out by TimeSpan.
            If tsEstimate.Days > 0 Then Return tsEstimate.Days.ToString("#,##0") & " days " & tsEstimate.Hours.ToString("00") & ":" & tsEstimate.Minutes.ToString("00")
            Return tsEstimate.Hours.ToString("00") & ":" & tsEstimate.Minutes.ToString("00")
        End Get
    End Property
    Public ReadOnly Property PhotoFileName() As String
        Get
            Return GetPhotoFileName(Me)
        End Get
    End Property

    ''' <summary>
    ''' Picks one of four name patterns. A configured shared photo folder adds a "Site_" part, with
    ''' the site name included when a tree is given. Example: site "North", tree 12 gives
    ''' "Site_NorthTree_12_" followed by a yyyyMMddHHmmss stamp and ".jpg". There is no separator
    ''' between the site name and "Tree_". Names depend only on these values and the current second,
    ''' so two calls for the same tree within one second give the same name.
    ''' </summary>
    Public Shared Function GetPhotoFileName(ByVal tree As Tree) As String
        If Not String.IsNullOrEmpty(aESettings.Settings.SharedPhotoFolder) And tree Is Nothing Then
            Return CleanFilePath("Site_" & Now.ToString("yyyyMMddHHmmss") & ".jpg")
        ElseIf Not String.IsNullOrEmpty(aESettings.Settings.SharedPhotoFolder) Then
            Return CleanFilePath("Site_" & tree.SiteName & "Tree_" & tree.TreeNo & "_" & Now.ToString("yyyyMMddHHmmss") & ".jpg")
        ElseIf tree Is Nothing Then
            Return CleanFilePath("Site_" & Now.ToString("yyyyMMddHHmmss") & ".jpg")
        Else
            Return CleanFilePath("Tree_" & tree.TreeNo & "_" & Now.ToString("yyyyMMddHHmmss") & ".jpg")
        End If
    End Function
    ''' <summary>
    ''' Strips CR, LF and tab, then every character that is invalid in a file name, including path
    ''' separators. The result is therefore a bare file name with no folder part.
    ''' </summary>
    Private Shared Function CleanFilePath(ByVal fileName As String) As String
        fileName = fileName.Replace(vbCr, "")
        fileName = fileName.Replace(vbLf, "")
        fileName = fileName.Replace(vbTab, "")
        For Each cInvalidChar As Char In IO.Path.GetInvalidFileNameChars()
            fileName = fileName.Replace(cInvalidChar, "")
        Next
        Return fileName
    End Function
    Public Sub ZoomToTree()
        ' Zooming is not done here; it is requested through the RePlot event for whichever
        ' listener handles plotting.
        RaiseEvent RePlot(Me, New RePlotEventArgs() With {.Plot = RePlotEventArgs.PlotArgs.ZoomToTree})
    End Sub
    ''' <summary>
    ''' Status for use as key to order sublists by number only
    ''' </summary>
    ReadOnly Property SortKey As String
        Get
            Try
                ' Uses the default indexed property below with unique ID 0. If that throws, the
                ' catch breaks into the debugger only when EH.IsAccordPC is set, and the property
                ' then returns Nothing.
                Return Me(Settings.SortTreesByType, 0)
            Catch ex As Exception
                If EH.IsAccordPC Then Debugger.Break()
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Plain stored value with no logic attached in this part of the class.
    ''' </summary>
    Private _SortedTreeNumber As Double
    Public Property SortedTreeNumber() As Double
        Get
            Return _SortedTreeNumber
        End Get
        Set(ByVal value As Double)
            _SortedTreeNumber = value
        End Set
    End Property


    ''' <summary>
    ''' Status for use as key to order sublists by number only
    ''' </summary>
    Default Public ReadOnly Property SortKeyUnique(sortTreesByType As Boolean, uniqueID As Integer) As String
        Get
            ' Pads TreeNo to 8 digits so that text order matches numeric order. An unnumbered tree
            ' (0) becomes 99999999 and therefore sorts after all numbered trees.
            Dim treeNoText As String = TreeNo.ToString("00000000")
            If TreeNo = 0 Then treeNoText = "99999999"

            ' By type, the prefix leads the key and "T" is replaced by a space, which sorts ahead
            ' of letter prefixes in ordinal order. Example: TreeNo 42, unique ID 7 gives "
            ' 00000042.00000007" for "T" and "G00000042.00000007" for "G". Otherwise the number
            ' leads: "00000042.00000007" for "T" and "00000042G.00000007" for "G", so the prefixed
            ' tree follows the plain one of the same number.
            If sortTreesByType = True Then
                Select Case TreeNoPrefix
                    Case "T"
                        Return " " & treeNoText & "." & uniqueID.ToString("00000000")
                    Case Else
                        Return TreeNoPrefix & treeNoText & "." & uniqueID.ToString("00000000")
                End Select
            Else
                Select Case TreeNoPrefix
                    Case "T"
                        Return treeNoText & "." & uniqueID.ToString("00000000")
                    Case Else
                        Return treeNoText & TreeNoPrefix & "." & uniqueID.ToString("00000000")
                End Select

            End If

        End Get
    End Property
    ''' <summary>
    ''' Used to produce alphanumeric sort order based on treeNo property (handles 1, 1a, 1b etc ... ) up to 99 items with pre/post fixes
    ''' </summary>
    ''' <returns>Tab delimited string: alpha text, 10 numeric characters, suitably formated tree number to permit sort, final string representing treeNo as alphanumeric - not designed to be displayed</returns>
    Public ReadOnly Property TreeNoSort() As String
        Get
            ' digit starts as "0" so CInt always receives at least one digit, even when TreeNo has
            ' none.
            Dim digit As String = "0"
            Dim text As String = ""
            Dim tnString As String = TreeNo.ToString
            For Each c As Char In tnString
                If c >= "0" And c <= "9" Then
                    digit &= c
                Else
                    text &= c
                End If
            Next
            ' Produces the text part, a tab, the number padded to 10 digits followed directly by
            ' the raw TreeNo, a tab, and TreeNo2. Example: TreeNo 15, TreeNo2 2 gives "" & tab &
            ' "000000001515" & tab & "2".
            Return text & vbTab & CInt(digit).ToString("0000000000") & TreeNo & vbTab & TreeNo2

        End Get
    End Property
    Public Overrides Function ToString() As String
        Try
            Dim trnText As String = TreeNo.ToString
            ' The "-TreeNo2" suffix appears only when TreeNo2 is positive.
            If TreeNo2 > 0 Then
                trnText &= "-" & TreeNo2 & " "
            Else

                trnText &= " "
            End If
            ' Example: TreeNo 12, TreeNo2 3, species Oak and Ash builds "12-3 Oak, Ash, ". Trim
            ' and TrimEnd then give "12-3 Oak, Ash". Species entries without a species object are
            ' skipped, and any exception yields an empty string.
            If Species.Count > 0 Then
                For Each trSp In Species
                    If Not trSp.Species Is Nothing Then
                        trnText &= trSp.Species.Description & ", "
                    End If
                Next
                Return trnText.Trim.TrimEnd(",")
            Else
                Return trnText.Trim
            End If
        Catch ex As Exception
            Return ""
        End Try

    End Function
    ''' <summary>
    ''' Creates an identical copy that's saveable
    ''' </summary>
    Public Function Copy() As Tree
        ' Initialise runs before any field is set. The new survey is assigned at 277, before
        ' TreeWorks is first touched at 406, so the copied works collection binds to the new
        ' survey rather than to none. TreeNo and TreeNo2 are not assigned, so the copy keeps
        ' whatever Initialise leaves.
        Dim nTree As New Tree

        nTree.Initialise()

        Dim nTS As New TreeSurvey(nTree)
        ' The new survey points at the same Survey object as the source. Likewise each new
        ' TreeSpecies refers to the source's Species object, while the TreeSpecies wrapper itself
        ' is new.
        nTS.Survey = CurrentTreeSurvey.Survey
        nTree.CurrentTreeSurvey = nTS
        For Each TS1 In Species
            Dim nTS2 As New TreeSpecies(nTree)
            nTS2.Species = TS1.Species
            nTree.Species.Add(nTS2)
        Next
        nTree.IsToPlot = IsToPlot
        nTree.Location = Location
        nTree.CurrentTreeSurvey.JustifiableRemoval = CurrentTreeSurvey.JustifiableRemoval
        nTree.CurrentTreeSurvey.KeyArboriculturalFeatures = CurrentTreeSurvey.KeyArboriculturalFeatures
        nTree.CurrentTreeSurvey.LandscapeValue = CurrentTreeSurvey.LandscapeValue
        nTree.CurrentTreeSurvey.LiveCrownRatio = CurrentTreeSurvey.LiveCrownRatio
        nTree.CurrentTreeSurvey.Age = CurrentTreeSurvey.Age
        nTree.CurrentTreeSurvey.AgeCategory = CurrentTreeSurvey.AgeCategory
        nTree.CurrentTreeSurvey.Commemorative = CurrentTreeSurvey.Commemorative
        nTree.CurrentTreeSurvey.Conservation = CurrentTreeSurvey.Conservation
        nTree.CurrentTreeSurvey.CrownBreakDirection = CurrentTreeSurvey.CrownBreakDirection
        nTree.CurrentTreeSurvey.RiskFailure = CurrentTreeSurvey.RiskFailure
        nTree.CurrentTreeSurvey.Form = CurrentTreeSurvey.Form
        nTree.CurrentTreeSurvey.Historical = CurrentTreeSurvey.Historical
        nTree.CurrentTreeSurvey.LandscapeValue = CurrentTreeSurvey.LandscapeValue
        nTree.CurrentTreeSurvey.LiveCrownRatio = CurrentTreeSurvey.LiveCrownRatio
        nTree.CurrentTreeSurvey.Offsite = CurrentTreeSurvey.Offsite
        nTree.CurrentTreeSurvey.RiskSize = CurrentTreeSurvey.RiskSize
        nTree.CurrentTreeSurvey.RiskTarget = CurrentTreeSurvey.RiskTarget
        nTree.CurrentTreeSurvey.Structural = CurrentTreeSurvey.Structural
        nTree.CurrentTreeSurvey.Visibility = CurrentTreeSurvey.Visibility
        nTree.CurrentTreeSurvey.Physiology = CurrentTreeSurvey.Physiology
        nTree.CurrentTreeSurvey.Potential = CurrentTreeSurvey.Potential
        nTree.CurrentTreeSurvey.Quality = CurrentTreeSurvey.Quality
        nTree.CurrentTreeSurvey.RadialCrownSpreadN = CurrentTreeSurvey.RadialCrownSpreadN
        nTree.CurrentTreeSurvey.RadialCrownSpreadNE = CurrentTreeSurvey.RadialCrownSpreadNE
        nTree.CurrentTreeSurvey.RadialCrownSpreadE = CurrentTreeSurvey.RadialCrownSpreadE
        nTree.CurrentTreeSurvey.RadialCrownSpreadSE = CurrentTreeSurvey.RadialCrownSpreadSE
        nTree.CurrentTreeSurvey.RadialCrownSpreadS = CurrentTreeSurvey.RadialCrownSpreadS
        nTree.CurrentTreeSurvey.RadialCrownSpreadSW = CurrentTreeSurvey.RadialCrownSpreadSW
        nTree.CurrentTreeSurvey.RadialCrownSpreadW = CurrentTreeSurvey.RadialCrownSpreadW
        nTree.CurrentTreeSurvey.RadialCrownSpreadNW = CurrentTreeSurvey.RadialCrownSpreadNW
        nTree.CurrentTreeSurvey.RadialCrownSpreadO = CurrentTreeSurvey.RadialCrownSpreadO
        nTree.CurrentTreeSurvey.CrownClearanceN = CurrentTreeSurvey.CrownClearanceN
        nTree.CurrentTreeSurvey.CrownClearanceNE = CurrentTreeSurvey.CrownClearanceNE
        nTree.CurrentTreeSurvey.CrownClearanceE = CurrentTreeSurvey.CrownClearanceE
        nTree.CurrentTreeSurvey.CrownClearanceSE = CurrentTreeSurvey.CrownClearanceSE
        nTree.CurrentTreeSurvey.CrownClearanceS = CurrentTreeSurvey.CrownClearanceS
        nTree.CurrentTreeSurvey.CrownClearanceSW = CurrentTreeSurvey.CrownClearanceSW
        nTree.CurrentTreeSurvey.CrownClearanceW = CurrentTreeSurvey.CrownClearanceW
        nTree.CurrentTreeSurvey.CrownClearanceNW = CurrentTreeSurvey.CrownClearanceNW
        nTree.CurrentTreeSurvey.CrownClearanceO = CurrentTreeSurvey.CrownClearanceO
        nTree.CurrentTreeSurvey.CrownBreakHeight = CurrentTreeSurvey.CrownBreakHeight
        nTree.CurrentTreeSurvey.CrownBreakDirectionID = CurrentTreeSurvey.CrownBreakDirectionID
        nTree.CurrentTreeSurvey.Category = CurrentTreeSurvey.Category
        nTree.CurrentTreeSurvey.SubCategory = CurrentTreeSurvey.SubCategory
        nTree.CurrentTreeSurvey.RiskTarget = CurrentTreeSurvey.RiskTarget
        nTree.CurrentTreeSurvey.RiskSize = CurrentTreeSurvey.RiskSize
        nTree.CurrentTreeSurvey.RiskFailure = CurrentTreeSurvey.RiskFailure
        nTree.CurrentTreeSurvey.BatRoost = CurrentTreeSurvey.BatRoost
        ' Heights and trunks are rebuilt as new child objects owned by the new survey. Only Height
        ' and Diameter are carried over.
        For Each sH In CurrentTreeSurvey.Heights
            Dim nTH As New TreeHeight(nTree.CurrentTreeSurvey)
            nTH.Height = sH.Height
            nTree.CurrentTreeSurvey.Heights.Add(nTH)
        Next
        For Each sT In CurrentTreeSurvey.Trunks
            Dim nTT As New TreeTrunk(nTree.CurrentTreeSurvey)
            nTT.Diameter = sT.Diameter
            nTree.CurrentTreeSurvey.Trunks.Add(nTT)
        Next
        ' Copy shows a modal Yes/No question, so it needs an interactive session. Answering No
        ' returns a tree without survey comments, inspection comments, risk comments or works.
        If EH.MsgBox("Do you want to copy comments and works as well?", System.Windows.MessageBoxButton.YesNo, System.Windows.MessageBoxImage.Question, "arbEvolve - tree copy") = System.Windows.MessageBoxResult.Yes Then
            ' Each comment is recreated under the new survey, copying only the text, type and
            ' area.
            For Each tM In CurrentTreeSurvey.Comments
                Dim nTM1 As New TreeComment(nTree.CurrentTreeSurvey)
                nTM1.Comment = tM.Comment
                nTM1.CommentType = tM.CommentType
                nTM1.Area = tM.Area
                nTree.CurrentTreeSurvey.Comments.Add(nTM1)
            Next
            For Each tM In CurrentTreeSurvey.InspectionComments
                Dim nTM1 As New TreeComment(nTree.CurrentTreeSurvey)
                nTM1.Comment = tM.Comment
                nTM1.CommentType = tM.CommentType
                nTM1.Area = tM.Area
                nTree.CurrentTreeSurvey.InspectionComments.Add(nTM1)
            Next
            For Each tM In CurrentTreeSurvey.RiskComments
                Dim nTM1 As New TreeComment(nTree.CurrentTreeSurvey)
                nTM1.Comment = tM.Comment
                nTM1.CommentType = tM.CommentType
                nTM1.Area = tM.Area
                nTree.CurrentTreeSurvey.RiskComments.Add(nTM1)
            Next
            For Each tW In TreeWorks

                ' Each work gets a new TreeWork parented to the new survey, but keeps the source's
                ' SurveyGUID.
                Dim nTW As New TreeWork(nTree.CurrentTreeSurvey)
                nTW.SurveyGUID = tW.SurveyGUID
                nTW.WorkOption = tW.WorkOption
                ' Sub-options are copied only when a work option is present on the new work.
                If nTW.WorkOption IsNot Nothing Then
                    nTW.SubOption1 = tW.SubOption1
                    nTW.SubOption2 = tW.SubOption2
                End If
                nTW.WorkPriority = tW.WorkPriority
                nTW.WorkDistance = tW.WorkDistance
                nTW.WorkPurpose = tW.WorkPurpose
                nTW.WorkRequiredByDate = tW.WorkRequiredByDate
                nTW.WorkRecommendedStart = tW.WorkRecommendedStart
                nTW.RecommendedStartDate = tW.RecommendedStartDate
                nTW.AgreedStartDate = tW.AgreedStartDate
                nTW.ActualStartDate = tW.ActualStartDate
                nTW.WorkCompletedDate = tW.WorkCompletedDate
                nTW.Contractor = tW.Contractor

                nTW.EstimatedTimeHours = tW.EstimatedTimeHours
                nTW.EstimatedCost = tW.EstimatedCost

                nTW.ActualTimeHours = tW.ActualTimeHours
                nTW.IsFixedTimeCharge = tW.IsFixedTimeCharge
                nTW.FixedTimeCharge = tW.FixedTimeCharge
                nTW.ExpensesNotes = tW.ExpensesNotes
                nTW.EstimatedExpenseCosts = tW.EstimatedExpenseCosts
                nTW.ActualExpenseCosts = tW.ActualExpenseCosts
                nTW.ExpenseCharge = tW.ExpenseCharge
                nTW.WorkRepeatOption = tW.WorkRepeatOption
                nTW.WorksComments = tW.WorksComments
                nTW.CompletionComments = tW.CompletionComments
                nTW.WorkStatus = tW.WorkStatus
                ' Work comments are parented to the new survey but added to the new work's own
                ' Comments list.
                For Each tM In tW.Comments
                    Dim nTM1 As New TreeComment(nTree.CurrentTreeSurvey)
                    nTM1.Comment = tM.Comment
                    nTM1.CommentType = tM.CommentType
                    nTM1.Area = tM.Area
                    nTW.Comments.Add(nTM1)
                Next
                ' Adding the work fires the collection handler on the copy, which attaches its
                ' item-level PropertyChanged handler.
                nTree.TreeWorks.Add(nTW)
            Next
        End If
        ' IsOffsite is set on the tree itself here. The survey's Offsite value was copied
        ' separately earlier.
        nTree.IsOffsite = IsOffsite
        Return nTree
    End Function
End Class
