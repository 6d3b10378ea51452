' Help dialog model that searches help articles in the background as the user types, shows a
' single article on request and lets the user post a new question. Setting SearchText triggers
' tbwSearch. Its work callback fetches results into searchResults, and its second callback
' publishes them through Articles, which also selects the first article. IsSearchMode and
' IsArticleMode are notifying flags for the view. DontShowAgain writes its choice to application
' settings at once.
Imports System.ComponentModel
Imports mivoNor
Imports evriLio

Public Class HelpArticleVM
    Inherits BaseDialogVM

    Public Sub New()
        MyBase.New("arbEvolve Help", 600, 400)
        ' Replaces the 600/400 passed above with 70% of the primary screen's working area; for
        ' example, 1920 by 1040 gives 1344 by 728.
        Me.Width = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width * 0.7
        Me.Height = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height * 0.7
    End Sub

    Public Overrides ReadOnly Property UserControl As System.Windows.Controls.UserControl
        Get
            Return New SearchHelpUI
        End Get
    End Property

    Public Property SearchText As String
        Get
            Return _searchText
        End Get
        Set(value As String)
            ' Nothing and an empty string compare equal here, so clearing a box that was never set
            ' does nothing.
            If _searchText = value Then Exit Property
            _searchText = value
            Me.OnPropertyChanged(NameOf(SearchText))
            Try  ' do not bother the user with threading issues
                ' Only non-blank text starts a search, so clearing the box leaves the previous
                ' results listed.
                If SearchText > "" Then
                    tbwSearch.TriggerWork()
                    Me.IsSearchMode = True
                End If
            Catch ex As Exception
            End Try
        End Set
    End Property
    Private _searchText As String

    Public Property Articles As List(Of HelpArticle)
        Get
            Return _Articles
        End Get
        Set(value As List(Of HelpArticle))
            _Articles = value

            ' A null or empty list clears the selection; otherwise the first article is selected
            ' before Articles is announced.
            If value IsNot Nothing AndAlso value.Count > 0 Then
                Me.SelectedArticle = value(0)
            Else
                Me.SelectedArticle = Nothing
            End If

            OnPropertyChanged(NameOf(Articles))
        End Set
    End Property
    Private _Articles As List(Of HelpArticle)

    Public Property SelectedArticle As HelpArticle
        Get
            Return _SelectedArticle
        End Get
        Set(value As HelpArticle)
            _SelectedArticle = value
            OnPropertyChanged(NameOf(SelectedArticle))
        End Set
    End Property
    Private _SelectedArticle As HelpArticle

    Public ReadOnly Property MenuItems

    Public Sub ShowHelp(article As HelpArticle)

        ' The single article is wrapped in a list so that it passes through the Articles setter
        ' and becomes the selection.
        Dim l As New List(Of HelpArticle)
        l.Add(article)
        Me.Articles = l
        IsArticleMode = True
        IsSearchMode = True

    End Sub

    ''' <summary>
    ''' SearchHelp() stores its results in searchResults. Articles is assigned from searchResults
    ''' only in SearchHelp(ex).
    ''' </summary>
    Private tbwSearch As TimedBackgroundWorker = New TimedBackgroundWorker("HelpArticleVM.tbwSearch", AddressOf SearchHelp, AddressOf SearchHelp)

    Private searchResults As List(Of mivoNor.HelpArticle)

    Private Sub SearchHelp()
        ' Runs on the worker and only stores the results; updating Articles is left to the other
        ' callback.
        searchResults = mivoNor.arbHelp.HelpSearch(Settings.LicenseKey, Me.SearchText)

    End Sub

    Private Sub SearchHelp(ex As Exception)
        EH.Log(ex)
        ' The exception passed in is logged before whatever searchResults holds is published.
        Me.Articles = searchResults

    End Sub

    Public Property IsSearchMode As Boolean
        Get
            Return _IsSearchMode
        End Get
        Set(value As Boolean)
            _IsSearchMode = value
            OnPropertyChanged(NameOf(IsSearchMode))
        End Set
    End Property
    Private _IsSearchMode As Boolean = True
    Public Property IsArticleMode As Boolean
        Get
            Return _IsArticleMode
        End Get
        Set(value As Boolean)
            _IsArticleMode = value
            OnPropertyChanged(NameOf(IsArticleMode))
        End Set
    End Property
    Private _IsArticleMode As Boolean = False


    Public Property DontShowAgain As Boolean
        Get
            Return _DontShowAgain
        End Get
        Set(value As Boolean)
            _DontShowAgain = value

            ' True records the current time in HelpWhatsNew and False resets it. Settings are
            ' saved on every assignment, even when the value repeats.
            If value = True Then
                My.Settings.HelpWhatsNew = Now
            Else
                My.Settings.HelpWhatsNew = Nothing
            End If
            My.Settings.Save()

            OnPropertyChanged(NameOf(DontShowAgain))
        End Set
    End Property
    Private _DontShowAgain As Boolean

#Region "Post question"
    Public Property NewArticleTitle As String
    Public Property NewArticleBody As String
    Public Property NewArticleEmail As String

    Public Property ShowPostCommand As RelayCommand = New RelayCommand(AddressOf ShowPost)
    ''' <summary>
    ''' IsSearchMode false is the state that ShowPost enters and CancelPost leaves.
    ''' </summary>
    Private Sub ShowPost()
        Me.IsSearchMode = False
    End Sub
    Public Property CancelPostCommand As RelayCommand = New RelayCommand(AddressOf CancelPost)
    Private Sub CancelPost()
        Me.IsSearchMode = True
    End Sub
    Public Property PostCommand As RelayCommand = New RelayCommand(AddressOf Post)
    Private Sub Post()

        ' Title and body are required but email is not; a missing one throws ValidationException
        ' before anything is posted.
        If NewArticleTitle = "" Then Throw New ValidationException("You must enter a title for the question")
        If NewArticleBody = "" Then Throw New ValidationException("You must enter the details of the question")

        arbHelp.HelpPost(Settings.LicenseKey, NewArticleTitle, NewArticleBody, NewArticleEmail)

        MsgBox("Your question has been posted on the forum and will be responded to shortly", MsgBoxStyle.Information)

        ' Fields are cleared only after a successful post and message, so a failing HelpPost keeps
        ' the user's text. The auto-properties raise nothing themselves, which is why the
        ' notifications are raised explicitly.
        Me.NewArticleTitle = ""
        Me.NewArticleBody = ""
        Me.NewArticleEmail = ""
        OnPropertyChanged(NameOf(Me.NewArticleTitle))
        OnPropertyChanged(NameOf(Me.NewArticleBody))
        OnPropertyChanged(NameOf(Me.NewArticleEmail))
    End Sub
#End Region
End Class
