Imports System.Collections.ObjectModel
Imports System.ComponentModel

''' <summary>
''' Issue log read from the WebDB service. Issues is the one log the program shows.
''' </summary>
Public Class SEWeb
    Implements INotifyPropertyChanged

    Public Shared ReadOnly Property Issues As New SEWeb

    Public Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged
    Private Sub OnPropertyChanged(name As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(name))
    End Sub

    ''' <summary>
    ''' A client for the WebDB service at the address in My.Settings.
    ''' </summary>
    Friend Shared Function WebDB() As RallatecWebDB.WebDBClient
        Return New RallatecWebDB.WebDBClient(New ServiceModel.BasicHttpBinding With {.MaxReceivedMessageSize = Integer.MaxValue}, New ServiceModel.EndpointAddress(My.Settings.mivoNor_RallatecWebDB_WebDB))
    End Function

    Private _List As New List(Of RallatecIssue)
    ''' <summary>
    ''' The loaded issues; while Search is set, only those carrying that tag.
    ''' </summary>
    Public ReadOnly Property List As List(Of RallatecIssue)
        Get
            If _Search = "" Then Return _List
            Return _List.Where(Function(i) i.Tags.Any(Function(t) t.Tag = _Search)).ToList
        End Get
    End Property

    Private _Search As String
    Public Property Search As String
        Get
            Return _Search
        End Get
        Set(value As String)
            _Search = value
            OnPropertyChanged("Search")
            OnPropertyChanged("List")
        End Set
    End Property

    ''' <summary>
    ''' Replaces the issues with those the service lists for the application.
    ''' </summary>
    Public Sub LoadIssues(application As String)
        Dim client = WebDB()
        Dim result = client.ListIssues(application)
        client.Close()
        Dim l As New List(Of RallatecIssue)
        If result.Issues IsNot Nothing Then
            For Each i In result.Issues
                l.Add(New RallatecIssue(i))
            Next
        End If
        _List = l
        OnPropertyChanged("List")
    End Sub

    ''' <summary>
    ''' One issue, with its tags as RallatecIssueTag items hosted by it.
    ''' </summary>
    Public Class RallatecIssue
        Public ReadOnly Property Issue As RallatecWebDB.SERallatecIssue
        Public ReadOnly Property Tags As New ObservableCollection(Of RallatecIssueTag)

        Public Sub New(issue As RallatecWebDB.SERallatecIssue)
            Me.Issue = issue
            If issue.Tags Is Nothing Then Exit Sub
            For Each t In issue.Tags
                Tags.Add(New RallatecIssueTag With {.Tag = t, .Host = Me})
            Next
        End Sub

        ''' <summary>
        ''' Removes the tag from this issue as loaded; the service is not told.
        ''' </summary>
        Public Sub DeleteTag(tag As String)
            Tags.Remove(Tags.FirstOrDefault(Function(t) t.Tag = tag))
            Issue.Tags = Tags.Select(Function(t) t.Tag).ToArray
        End Sub

        ''' <summary>
        ''' Shows only the shared log's issues that carry the tag.
        ''' </summary>
        Public Sub SearchTag(tag As String)
            Issues.Search = tag
        End Sub
    End Class
End Class
