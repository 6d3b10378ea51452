' Represents one issue tag for binding; its two commands pass the current Tag to Host for deletion
' or search.
Imports arb_Delegate = mivoNor

Public Class RallatecIssueTag
    Inherits IQItem
    Public Host As SEWeb.RallatecIssue      'required if arbeControl bound to this item - get links to search for related items

    Private _Tag As String
    Public Property Tag As String
        Get
            Return _Tag
        End Get
        Set(ByVal value As String)
            _Tag = value
            OnPropertyChanged("Tag")
        End Set
    End Property

    ''' <summary>
    ''' Tag is read when the command executes, not when it is created, so later edits to Tag are
    ''' honoured.
    ''' </summary>
    Public ReadOnly Property DeleteCommand As arb_Delegate.RelayCommand = New arb_Delegate.RelayCommand(Sub() Host.DeleteTag(Tag))
    Public ReadOnly Property SearchTagCommand As arb_Delegate.RelayCommand = New arb_Delegate.RelayCommand(Sub() Host.SearchTag(Tag))

    Public Overrides Function ToString() As String
        Return "#" + Tag
    End Function
End Class
