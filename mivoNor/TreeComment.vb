''' <summary>
''' Holds one free-text comment for a tree survey, optionally tied to a tree number. It corrects
''' common misspellings as the user types and offers commands that copy the comment text into the
''' survey's saved comments or the shared static comment list. The nested Collection keeps a
''' survey's comments for one area and supplies the suggestion list, type filters and a combined
''' summary sentence. Typing flows from CommentInput through the typo correction into Comment. The
''' collection's new item then copies that text into CommentsSearch, which filters ListComments.
''' </summary>
Public Class TreeComment
    Inherits DBClasses.DBC_TreeComment

    ''' <summary>
    ''' Shared flag read by no member shown here.
    ''' </summary>
    Public Shared Disengage As Boolean = False
    ''' <summary>
    ''' Maps a misspelling to its correction; keys are matched case-insensitively, so "Sparce" and
    ''' "sparce" both hit one entry.
    ''' </summary>
    Private Shared dicCommonTypos As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) 'ordinalignorecase means that 'usA' is the same as 'Usa' when used as a string comparer.
    Shared Sub New()
        ' Runs once per type, before any instance exists, so the typo dictionary below is loaded
        ' before the first CommentInput set.
        AddLink(New StackFrame, "TreeNo", "Summary", "TreeNoID")
        AddLink(New StackFrame, "Comment", "Summary", "CommentInput")
        InitialiseCommonTypos()
    End Sub


    Public Sub New(treeSurvey As TreeSurvey)
        MyBase.New(treeSurvey)
    End Sub
    Public Sub New()
        MyBase.New(Nothing)
    End Sub

    ''' <summary>
    ''' Setting Nothing stores tree number 0, which Summary and the collection treat as "no specific
    ''' tree".
    ''' </summary>
    Public Property TreeNoID() As TreeNumber
        Get
            Return TreeNos.ItemByTreeNo(TreeNo)
        End Get
        Set(ByVal value As TreeNumber)
            If (value Is Nothing) Then
                TreeNo = 0
            Else
                TreeNo = value.TreeNo
            End If
        End Set
    End Property

    Private _Area As Comment.CommentAreas
    Public Property Area() As Comment.CommentAreas
        Get
            Return _Area
        End Get
        Set(value As Comment.CommentAreas)
            _Area = value
        End Set
    End Property

    Public Overrides ReadOnly Property Summary() As String
        Get
            ' Only comments on a numbered group of trees get a prefix: TreeNo 12 with "Dead wood"
            ' gives "#12 Dead wood". A Nothing Tree makes the nullable test fail, so no prefix is
            ' added.
            If TreeNo > 0 AndAlso Tree?.IsGroupOfTrees Then Return "#" & TreeNo & " " & Comment
            Return Comment
        End Get
    End Property


    ''' <summary>
    ''' Asks the default indexer for an error for every public property and throws on the first
    ''' non-empty one, so later properties are not checked.
    ''' </summary>
    Public Sub Validate()
        Dim props() = Me.GetType.GetProperties
        For Each prop As Reflection.PropertyInfo In props
            Dim error1 As String = Me(prop.Name)
            If error1 > "" Then Throw New ValidationException(error1)
        Next
    End Sub

    ''' <summary>
    ''' Backs CommentType with the CommentTypeID field, resolving values from
    ''' ArbStaticData.CommentTypes.
    ''' </summary>
    Private _CommentType As New IQItem.ReferenceValue(Of CommentType)(Me, ArbStaticData.CommentTypes, "CommentTypeID")
    Public Property CommentType As CommentType
        Set(value As CommentType)
            _CommentType.SetValue(value, "CommentType")
        End Set
        Get
            Return _CommentType.Value("CommentType")
        End Get
    End Property
    Private _CommentClearCommand As RelayCommand

    ReadOnly Property CommentClearCommand As RelayCommand
        Get
            ' Each command is created lazily on first read and then reused, so bindings always get
            ' the same instance.
            If _CommentClearCommand Is Nothing Then _CommentClearCommand = New RelayCommand(AddressOf CommentClear)
            Return _CommentClearCommand
        End Get
    End Property
    Private Sub CommentClear()
        Comment = ""
    End Sub

    Property CommentInput As String
        Set(value As String)
            ' Correction runs only when the last typed character ends a word (space or
            ' punctuation), so a word still being typed is never replaced mid-way. The whole text
            ' is rescanned, not only the last word.
            If (Not String.IsNullOrWhiteSpace(value)) AndAlso (" .,;:\/?!".Contains(value.Substring(value.Length - 1, 1))) Then
                ' The value is passed ByRef, so the corrected text is what gets stored in Comment
                ' below.
                CommentInputComplete(value)
            End If
            Comment = value
            OnPropertyChanged("CommentInput")
        End Set
        Get
            Return Comment
        End Get
    End Property
    Public Sub CommentInputComplete()
        ' Comment is a property passed ByRef, so VB copies the corrected result back into Comment
        ' after the call.
        CommentInputComplete(Comment)
    End Sub

    ''' <summary>
    ''' Splits the text at the delimiter characters and looks each word up in the typo dictionary.
    ''' Delimiters are kept in place and words without an entry are copied unchanged. It does
    ''' nothing unless the dyslexia setting is on.
    ''' </summary>
    Private Sub CommentInputComplete(ByRef value As String)
        If Not arbDBStatic.Settings.DyslexiaSpellChecking Then Exit Sub
        If String.IsNullOrEmpty(value) Then Exit Sub
        Dim str2 As String = ""
        Dim strWordStart As Integer = 0

        ' The loop runs one step past the last character so that a final word with no trailing
        ' delimiter is still flushed and checked.
        For i As Integer = 0 To value.Length
            Dim strphrase As String = ""
            If i < value.Length Then strphrase = value.Substring(i, 1)
            ' Once the last word has been consumed, the remaining step just appends the empty
            ' end-of-text phrase.
            If strWordStart = value.Length Then str2 = str2 & strphrase : Continue For
            If i = value.Length OrElse " .,;:\/?!".Contains(strphrase) Then
                Dim strWord As String = value.Substring(strWordStart, i - strWordStart)
                If dicCommonTypos.ContainsKey(strWord) Then
                    Dim strWordnew As String = dicCommonTypos(strWord)
                    ' Dictionary values are stored lowercase, so only the first letter's case is
                    ' carried over: "Brake" becomes "Break". Other capitals inside the word are
                    ' lost.
                    If strWord.Substring(0, 1).ToUpper = strWord.Substring(0, 1) Then strWordnew = strWordnew.Substring(0, 1).ToUpper & strWordnew.Substring(1) 'Keep same capitalisation.
                    strWord = strWordnew
                End If
                str2 = str2 & strWord & strphrase
                strWordStart = i + 1
            End If
        Next
        value = str2
    End Sub

    ''' <summary>
    ''' Rebuilds the dictionary from scratch and can be called again to reload it. A dictionary file
    ''' beside the application replaces the built-in list.
    ''' </summary>
    Public Shared Sub InitialiseCommonTypos()
        dicCommonTypos.Clear()
        Dim kvpText As String
        If IO.File.Exists(EH.AppPath() & "\aEDictionary.kvp") Then
            kvpText = IO.File.ReadAllText(EH.AppPath() & "\aEDictionary.kvp")
        Else
            ' Built-in fallback, one "typo|correction" pair per line.
            kvpText = "brake|break
crow|crown
graph|graft
seen|scene
sparce|sparse
spas|sparse
dyeing|dying
sighs|signs
diying|dying
apocopate|appropriate
micanical|mechanical
spass|sparse
dencity|density
heaverly|heavily
specimin|specimen
folage|foliage
reasinable|Reasonable
prescent|present
colapsed|collapsed
boundry|boundary
indercation|indication
existent|extent
visable|visible
evidant|evident
brakets|brackets
consistant|consistent
bure|burr
biosed|biased
prescient|present
mettle|metal
elda|elder"
        End If


        ' Splitting on both CR and LF characters leaves empty entries between them; those are
        ' skipped next, as are lines with no pipe.
        For Each str As String In kvpText.Split(vbCrLf.ToCharArray)
            If String.IsNullOrEmpty(str) Then Continue For
            Dim kvp() As String = str.Split("|")
            If kvp.Length < 2 Then Continue For
            Dim key As String = kvp(0).ToLower
            Dim value As String = kvp(1).ToLower
            ' When a misspelling appears twice, the first pair wins; both sides are lowercased
            ' first.
            If Not dicCommonTypos.ContainsKey(key) Then dicCommonTypos.Add(key, value)
        Next
    End Sub

    Public ReadOnly Property IsGoingOn() As String
        Get
            If IsNewItem Then Return "New"
            Return "Old"
        End Get
    End Property

    Private _ReUseCommentCommand As RelayCommand
    Public ReadOnly Property ReUseCommentCommand() As RelayCommand
        Get
            If _ReUseCommentCommand Is Nothing Then _ReUseCommentCommand = New RelayCommand(AddressOf ReUseComment)
            Return _ReUseCommentCommand
        End Get
    End Property
    ''' <summary>
    ''' Two steps. First, a comment already saved on the survey can be promoted to the shared static
    ''' list, saved to disk and removed from the survey's own list. Then it can be added again as a
    ''' survey comment for this area. Either prompt can stop it with No, and errors are only logged.
    ''' </summary>
    Private Sub ReUseComment()
        Try
            If Comment = "" Then Exit Sub
            If IsSavedComment Then
                If EH.MsgBox("This comment is already available for use on other trees. Do you want to add it to the general comment list for other surveys?", Windows.MessageBoxButton.YesNo, Windows.MessageBoxImage.Question) = Windows.MessageBoxResult.No Then Exit Sub
                ArbStaticData.Comments.Add(New Comment With {.CommentDescription = Comment})
                XmlDataFile.SaveStatic(ArbStaticData)  'Save comments so rest of aE can use them. Note search for ArbStaticData.Comments.Add if there are other places to save comments.
                Tree.Survey.RemoveComment(Comment)
            End If

            If EH.MsgBox("Do you want to re-use this comment on other trees?", Windows.MessageBoxButton.YesNo, Windows.MessageBoxImage.Question) = Windows.MessageBoxResult.No Then Exit Sub
            Tree.Survey.AddComment(Comment, Area)

            OnPropertyChanged("IsSavedComment")
        Catch ex As Exception
            EH.Log(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Compares against the survey's saved comments case-insensitively. It is false when the tree
    ''' has no survey.
    ''' </summary>
    Public ReadOnly Property IsSavedComment As Boolean
        Get
            If Tree.Survey Is Nothing Then Return False
            For Each savedComment As SurveyComment In Tree.Survey.CustomComments
                If savedComment.Comment.ToLower = Me.Comment.ToLower Then Return True
            Next
            Return False
        End Get
    End Property
    ''' <summary>
    ''' True when the text matches no shared static comment, ignoring case, meaning the user typed
    ''' it rather than picked it.
    ''' </summary>
    Public ReadOnly Property IsCustomComment As Boolean
        Get
            For Each static_comment In ArbStaticData.Comments 'No DB access so not slow.
                If static_comment.CommentDescription.ToLower = Me.Comment.ToLower Then Return False
            Next
            Return True
        End Get
    End Property
    ''' <summary>
    ''' Same case-insensitive test as IsSavedComment, but reached through the tree's current tree
    ''' survey.
    ''' </summary>
    Public ReadOnly Property IsSaved() As Boolean
        Get
            For Each savedComment As SurveyComment In Tree.CurrentTreeSurvey.Survey.CustomComments
                If savedComment.Comment.ToLower = Me.Comment.ToLower Then Return True
            Next
            Return False
        End Get
    End Property
    Public ReadOnly Property CanAddComment() As Boolean
        Get
            Return Not IsSaved
        End Get
    End Property
    Public ReadOnly Property CanDeleteComment() As Boolean
        Get
            Return IsSaved
        End Get
    End Property

    Private _AddCustomCommentCommand As RelayCommand
    Public ReadOnly Property AddCustomCommentCommand() As RelayCommand
        Get
            If _AddCustomCommentCommand Is Nothing Then _AddCustomCommentCommand = New RelayCommand(AddressOf AddCustomComment)
            Return _AddCustomCommentCommand
        End Get
    End Property
    Private Sub AddCustomComment()
        Try
            ' When the comment is already saved, nothing is added. The three notifications only
            ' refresh the bound button states.
            If IsSaved Then OnPropertyChanged("IsSaved") : OnPropertyChanged("CanAddComment") : OnPropertyChanged("CanDeleteComment") : Exit Sub
            Tree.CurrentTreeSurvey.Survey.CustomComments.Add(New SurveyComment With {.Comment = Me.Comment})
            XmlDataFile.SaveCustomComments(Tree.CurrentTreeSurvey.Survey)
        Catch ex As Exception
            EH.Log(ex)
        End Try
    End Sub

    Private _DeleteCustomCommentCommand As RelayCommand
    Public ReadOnly Property DeleteCustomCommentCommand() As RelayCommand
        Get
            If _DeleteCustomCommentCommand Is Nothing Then _DeleteCustomCommentCommand = New RelayCommand(AddressOf DeleteCustomComment)
            Return _DeleteCustomCommentCommand
        End Get
    End Property
    ''' <summary>
    ''' Removes the first saved comment whose text matches ignoring case, then writes the survey's
    ''' custom comments back to the data file.
    ''' </summary>
    Private Sub DeleteCustomComment()
        Try
            If Not IsSaved Then OnPropertyChanged("IsSaved") : OnPropertyChanged("CanAddComment") : OnPropertyChanged("CanDeleteComment") : Exit Sub
            For Each customComment As SurveyComment In Tree.CurrentTreeSurvey.Survey.CustomComments
                ' Exit For right after Remove stops enumerating a collection that has just
                ' changed.
                If customComment.Comment.ToLower = Me.Comment.ToLower Then Tree.CurrentTreeSurvey.Survey.CustomComments.Remove(customComment) : Exit For
            Next
            XmlDataFile.SaveCustomComments(Tree.CurrentTreeSurvey.Survey)
        Catch ex As Exception
            EH.Log(ex)
        End Try
    End Sub
#Region "Collection"
    ''' <summary>
    ''' A tree survey's comments for one area, plus the lookup lists and summary text that the
    ''' comment entry screen binds to.
    ''' </summary>
    Class Collection
        Inherits DBClasses.DBC_TreeComment.Collection
        Implements System.ComponentModel.IDataErrorInfo
#Region "Variables"
        Shared Sub New()
            AddItemName = "Comment"
        End Sub
        Public Sub New(treeSurvey As TreeSurvey, area As Comment.CommentAreas)
            MyBase.New(treeSurvey)
            Me.Area = area
        End Sub

        Public Property SavedXMLData As String
        ''' <summary>
        ''' Skips a comment whose exact text and tree number match an existing entry, so the same
        ''' remark on the same tree is stored once.
        ''' </summary>
        Public Overloads Sub Add(comment As TreeComment)
            Dim blnExists As Boolean = False
            For Each comment1 As TreeComment In Me
                If comment1.Comment = comment.Comment AndAlso comment1.TreeNo = comment.TreeNo Then blnExists = True
                If comment1.Comment = comment.Comment AndAlso comment1.TreeNo Is Nothing AndAlso
                        comment.TreeNo Is Nothing Then blnExists = True
            Next
            If blnExists = False Then MyBase.Add(comment)
        End Sub
        ''' <summary>
        ''' Each instance gets its own value, so two collections never look identical to a binding
        ''' that compares them.
        ''' </summary>
        Public ReadOnly Property GUID As System.Guid = System.Guid.NewGuid 'To ensure collectionchanged is fired.  Needs to be in Collection class (not DBCollection) so each instance has its own GUID.
        Private Area As Comment.CommentAreas
        Public ReadOnly Property ShowCommentTypes() As Boolean
            Get
                ' Comment type filters are shown only for the General area.
                Select Case Area
                    Case mivoNor.Comment.CommentAreas.General
                        Return True
                    Case Else
                        Return False
                End Select
            End Get
        End Property
        Private _commentTypes As List(Of CommentType)

#End Region
#Region "new constructor"
        ''' <summary>
        ''' Only a change to Comment can make the pending new item count as real data. It needs at
        ''' least 5 characters and must not already be in the collection, so short fragments typed
        ''' on the way are not auto-added.
        ''' </summary>
        Protected Overrides Function NewItemHasData(e As System.ComponentModel.PropertyChangedEventArgs) As Boolean
            If e.PropertyName = "Comment" Then
                If NewItem.Comment = "" Then Return False
                If NewItem.Comment.Length < 5 Then Return False
                If Me.Contains(NewItem) Then Return False
                Return True
            Else
                Return False
            End If
        End Function
        Protected Overrides Function GetNewItem() As TreeComment
            ' The new item takes this collection's area, so AllComments and the saved survey
            ' comments stay in the same area.
            Return New TreeComment(TreeSurvey) With {.Area = Me.Area}
        End Function

        Protected Overrides Sub BeforeAddItem()
            MyBase.BeforeAddItem()
            With NewItem
                ' Validate throws on the first property error, which stops the add.
                .Validate()
            End With
        End Sub
        Protected Overrides Sub AfterAddItem(auto As Boolean)
            MyBase.AfterAddItem(auto)
            ' After a manual add, the search text and the entry box are cleared so the suggestion
            ' list resets. An automatic add keeps them.
            If auto = False Then
                CommentsSearch = ""
                NewItem.Comment = ""
            End If
        End Sub
#End Region


        ''' <summary>
        ''' Whole-word, case-insensitive test over each comment's Summary. Periods become spaces
        ''' before splitting, so "#3 Dead wood." matches "wood" but not "woo".
        ''' </summary>
        Default Public ReadOnly Property ContainsWord(ByVal word As String) As Boolean
            Get
                For Each treeComment1 As TreeComment In Me
                    If treeComment1.Summary.Replace(".", " ").ToLower.Split(" ").Contains(word.ToLower) Then Return True
                Next
                Return False
            End Get
        End Property

        Public Overrides ReadOnly Property CloneProperties() As String()
            Get
                Return {"TreeSurveyID", "TreeNo", "CommentID", "Comment"}
            End Get
        End Property

        Private _CommentTypeFilter As CommentType
        ''' <summary>
        ''' The getter is private, and setting a filter drops the cached AllComments so the next
        ''' read rebuilds it with the new type.
        ''' </summary>
        Public Property CommentTypeFilter() As CommentType
            Private Get
                Return _CommentTypeFilter
            End Get
            Set(ByVal value As CommentType)
                _CommentTypeFilter = value
                _allComments = Nothing
                OnPropertyChanged("CommentTypeFilter")
                OnPropertyChanged("ListComments")
                OnPropertyChanged("ShowCommentsList")
            End Set
        End Property

        Private _allComments As Comment.Collection
        Private _staticCommentsSubscribed As Boolean = False
#Region "Public Properties"
        ''' <summary>
        ''' Built lazily and cached. It starts with the survey's custom comments for this area, then
        ''' adds static comments matching the type filter and area. A static comment is skipped when
        ''' it is specific to a category other than the tree's, or when its flag for this survey
        ''' type is off.
        ''' </summary>
        Public ReadOnly Property AllComments As Comment.Collection
            Get
                If _allComments Is Nothing Then
                    _allComments = New Comment.Collection
                    If Tree IsNot Nothing AndAlso Tree.CurrentTreeSurvey.Survey IsNot Nothing Then
                        For Each surveyComment1 As SurveyComment In Tree.CurrentTreeSurvey.Survey.CustomComments
                            If surveyComment1.Area = Me.Area Then _allComments.Add(New Comment With {.CommentDescription = surveyComment1.Comment})
                        Next
                    End If
                    Dim survey1 As Survey = Me.TreeSurvey.Survey
                    ' With no survey, only the survey comments gathered so far are returned, and
                    ' the static-list subscription below is not made yet.
                    If survey1 Is Nothing Then Return _allComments
                    ' Position of the survey's type within the survey type list, used to index
                    ' each static comment's per-type flags.
                    Dim intSurveyTypeIDForComments As Integer = ArbStaticData.SurveyTypesExclFull.IndexOf(survey1.SurveyType)
                    For Each staticComment As Comment In ArbStaticData.Comments.CommentsByType(Me.CommentTypeFilter, Me.Area)
                        ' A comment passes when it is not category-specific, or the tree has no
                        ' category, or its semicolon-separated CommentTypes contain the tree's
                        ' category.
                        If Not (staticComment.IsCategorySpecific AndAlso Not String.IsNullOrEmpty(Tree.Category)) OrElse staticComment.CommentTypes.Split(";").Contains(Tree.Category) Then
                            If staticComment(intSurveyTypeIDForComments) Then
                                _allComments.Add(staticComment)
                            End If
                        End If
                    Next
                    ' Subscribes once per collection. A change to the shared static list clears
                    ' the cache, and the timed worker then raises ListComments.
                    If Not _staticCommentsSubscribed Then
                        _staticCommentsSubscribed = True
                        AddHandler ArbStaticData.Comments.CollectionChanged, Sub(sender As Object, e As EventArgs)
                                                                                 _allComments = Nothing
                                                                                 tbwCommentsChanged.TriggerWork()
                                                                             End Sub
                    End If
                End If
                Return _allComments
            End Get
        End Property
        ''' <summary>
        ''' Builds a new list on every read from AllComments. It keeps those whose description
        ''' contains the new item's text, ignoring case; empty text keeps all of them.
        ''' </summary>
        Public ReadOnly Property ListComments As Comment.Collection
            Get
                Dim col As New Comment.Collection
                For Each staticComment As Comment In AllComments
                    If String.IsNullOrEmpty(NewItem.Comment) OrElse staticComment.Description.ToLower.Contains(NewItem.Comment.ToLower) Then col.Add(staticComment)
                Next
                Return col
            End Get
        End Property
        Public ReadOnly Property ShowCommentsList As Boolean
            Get
                ' Hides the list once the search text exactly equals the only remaining match,
                ' meaning the user has picked it.
                If CommentsSearch > "" AndAlso ListComments.Count = 1 AndAlso ListComments(0).CommentDescription = CommentsSearch Then Return False
                If CommentsSearch > "" Then Return True
                If CommentTypeFilter IsNot Nothing Then Return True
                Dim coms = ArbStaticData.Comments.CommentsByType(Nothing, Me.Area)
                ' With no search and no filter, the list shows up front only for areas with 1 to
                ' 24 static comments. Larger areas rely on ShowSearchBox instead.
                Return coms.Count > 0 AndAlso coms.Count < 25
            End Get
        End Property
        Public ReadOnly Property ShowSearchBox As Boolean
            Get
                Dim coms = ArbStaticData.Comments.CommentsByType(Nothing, Me.Area)
                ' Only 25 or more comments bring up the search box.
                Return coms.Count >= 25
            End Get
        End Property


        ''' <summary>
        ''' Moves the PropertyChanged subscription from removed items to added ones, so edits to any
        ''' current comment refresh Summary and removed comments no longer do.
        ''' </summary>
        Private Sub WhenCollectionChanged(sender As Object, e As System.Collections.Specialized.NotifyCollectionChangedEventArgs) Handles MyBase.CollectionChanged
            If e.OldItems IsNot Nothing Then
                For Each com As TreeComment In e.OldItems
                    RemoveHandler com.PropertyChanged, AddressOf Comments_PropertyChanged
                Next
            End If
            If e.NewItems IsNot Nothing Then
                For Each com As TreeComment In e.NewItems
                    AddHandler com.PropertyChanged, AddressOf Comments_PropertyChanged
                Next
            End If
            OnPropertyChanged("Summary")
        End Sub
        Private Sub Comments_PropertyChanged(ByVal sender As System.Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
            OnPropertyChanged("Summary")
        End Sub

        ''' <summary>
        ''' Joins every comment into one sentence and then appends matching summary phrases. For
        ''' example, "Dead wood." and "Ivy" become "Dead wood;" then "Dead wood; ivy;", then the
        ''' trailing punctuation is trimmed and one period added: "Dead wood; ivy.".
        ''' </summary>
        Public ReadOnly Property Summary() As String
            Get
                If Count = 0 Then Return ""
                Dim strSummary As New Text.StringBuilder
                For Each treeComment1 As TreeComment In Me
                    Dim strPrefix As String = ""
                    ' The "#n " prefix is used only when both the comment's tree number and the
                    ' tree's TreeNo2 are non-zero.
                    If treeComment1.TreeNo = 0 Or treeComment1.Tree.TreeNo2 = 0 Then
                        'Do nothing
                    Else
                        strPrefix = "#" & treeComment1.TreeNo & " "
                    End If
                    If treeComment1.Comment = "" Then
                        strSummary.Append(strPrefix)
                    ElseIf strSummary.Length > 0 AndAlso treeComment1.Comment.Length > 1 AndAlso Not treeComment1.Comment.Substring(1, 1) = treeComment1.Comment.Substring(1, 1).ToUpper Then
                        strSummary.Append(" " & strPrefix & (treeComment1.Comment.Substring(0, 1).ToLower & treeComment1.Comment.Substring(1)).TrimEnd("."c) & ";")
                    ElseIf strSummary.Length > 0 Then
                        strSummary.Append(" " & strPrefix & treeComment1.Comment.TrimEnd(".".ToCharArray) & ";")
                    Else
                        strSummary.Append(strPrefix & treeComment1.Comment.TrimEnd(".".ToCharArray).Trim) : strSummary.Append(";")
                    End If
                Next
                For Each commentSummary1 In ArbStaticData.CommentSummaries
                    ' A summary phrase applies only when each criterion it sets matches the
                    ' survey's value by reference; a criterion left as Nothing matches anything.
                    If commentSummary1.Quality IsNot Nothing AndAlso Not commentSummary1.Quality Is TreeSurvey.Quality Then Continue For
                    If commentSummary1.Potential IsNot Nothing AndAlso Not commentSummary1.Potential Is TreeSurvey.Potential Then Continue For
                    If commentSummary1.LandscapeValue IsNot Nothing AndAlso Not commentSummary1.LandscapeValue Is TreeSurvey.LandscapeValue Then Continue For
                    If commentSummary1.CulturalValue IsNot Nothing AndAlso Not commentSummary1.CulturalValue Is TreeSurvey.CulturalValue Then Continue For
                    If strSummary.Length > 0 Then strSummary.Append(" " & commentSummary1.CommentSummary.Substring(0, 1).ToLower & commentSummary1.CommentSummary.Substring(1)) Else strSummary.Append(commentSummary1.CommentSummary)
                Next
                If strSummary.Length = 0 Then Return ""
                Return strSummary.ToString.TrimEnd("; .".ToCharArray) & "."
            End Get
        End Property
        ''' <summary>
        ''' The collection reports no validation errors of its own; item errors surface through
        ''' TreeComment.Validate.
        ''' </summary>
        Public ReadOnly Property Item(ByVal columnName As String) As String Implements System.ComponentModel.IDataErrorInfo.Item
            Get
                Return ""
            End Get
        End Property

        Public ReadOnly Property [Error]() As String Implements System.ComponentModel.IDataErrorInfo.Error
            Get
                Return ""
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return Summary
        End Function

#End Region

#Region "Types"
        Sub New(treeSurvey As TreeSurvey)
            MyBase.New(treeSurvey)
        End Sub
#End Region

#Region "Filters"
        Private Sub CommentTypeSelected(ByVal sender As Object, ByVal e As EventArgs)
            Try
                ' Toggle: choosing the type that is already the filter clears it, and any other
                ' choice replaces it.
                If Me.CommentTypeFilter Is sender Then Me.CommentTypeFilter = Nothing Else Me.CommentTypeFilter = sender
            Catch ex As Exception
                EH.Log(ex)
            End Try
        End Sub

        Private _CommentsSearch As String = ""
        Public Property CommentsSearch() As String
            Get
                If _CommentsSearch Is Nothing Then _CommentsSearch = ""
                Return _CommentsSearch
            End Get
            Set(value As String)
                ' Equal values exit early to avoid repeated notifications; VB treats Nothing and
                ' "" as equal here.
                If _CommentsSearch = value Then Exit Property
                _CommentsSearch = value

                OnPropertyChanged("CommentsSearch")
                OnPropertyChanged("ListComments")
                OnPropertyChanged("ShowCommentsList")
            End Set
        End Property


        Private Sub NewItem_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Handles _newItem.PropertyChanged
            ' Copies the new item's text into the search as the user types, which refilters
            ' ListComments and ShowCommentsList.
            If e.PropertyName = "Comment" Then CommentsSearch = Me._newItem.Comment
        End Sub
        ''' <summary>
        ''' Built once per collection. "All" comes first at key 0, and the A, B, C and U keys are
        ''' excluded. Types without a description, and types with no static comments in this area,
        ''' are dropped.
        ''' </summary>
        Public ReadOnly Property CommentTypes() As List(Of CommentType)
            Get
                If _commentTypes Is Nothing Then
                    Dim dictCommentTypes As New SortedList(Of Integer, CommentType)
                    dictCommentTypes.Add(0, New CommentType With {.Description = "All"})
                    For Each commType As CommentType In ArbStaticData.CommentTypes
                        If Area = commType.AreaType Then
                            If {"A", "B", "C", "U"}.Contains(commType.CommentTypeKey) Then Continue For
                            If commType.ID = 0 Then
                                ' Types with ID 0 get keys above 100000, so they sort after real
                                ' IDs and do not clash with "All". With three entries already
                                ' present the key is 100004.
                                dictCommentTypes.Add(100000 + dictCommentTypes.Count + 1, commType)
                            Else
                                dictCommentTypes.Add(commType.ID, commType)
                            End If
                        End If
                    Next

                    _commentTypes = New List(Of CommentType)
                    For Each commType2 As CommentType In dictCommentTypes.Values
                        If commType2.Description > "" AndAlso ArbStaticData.Comments.CommentsByType(commType2, Me.Area).Count > 0 Then
                            _commentTypes.Add(commType2)
                            If commType2.Description.ToLower = "all" Then commType2.IsSelected = True
                            ' Selecting a type clears every other selection and makes it the
                            ' filter; deselecting clears the filter.
                            AddHandler commType2.PropertyChanged, Sub(sender, e)
                                                                      If CType(sender, CommentType).IsSelected Then
                                                                          For Each commType1 In _commentTypes
                                                                              If commType1.CommentTypeKey <> CType(sender, CommentType).CommentTypeKey Then
                                                                                  commType1.IsSelected = False
                                                                              End If
                                                                          Next
                                                                          Me.CommentTypeFilter = sender
                                                                      Else
                                                                          Me.CommentTypeFilter = Nothing
                                                                      End If
                                                                  End Sub
                        End If
                    Next
                End If
                Return _commentTypes
            End Get
        End Property
#End Region

        ''' <summary>
        ''' Raises ListComments from the worker after the shared static comment list changes.
        ''' </summary>
        Private tbwCommentsChanged As New TimedBackgroundWorker("tbwCommentsChanged", Nothing, Sub() OnPropertyChanged("ListComments"))
    End Class
#End Region

End Class
