''' <summary>
''' Represents one option of a work item, serialised to XML as Option elements under a WorkOption
''' group keyed by Desc. It carries a description, a short name and input text, two separate
''' sub-option lists, and an output value chosen from those texts. Its collection finds options by
''' name and creates any that are missing.
''' </summary>
Public Class WorkOption
    Inherits DBClasses.DBC_WorkOption
    Public Overrides ReadOnly Property XMLGroupName As String = "WorkOption"
    Public Overrides ReadOnly Property XMLItemName As String = "Option"
    Public Overrides ReadOnly Property XMLKey As String = "Desc"
    Public Overrides Property Description As String
        Get
            Return WorkOptionDescription
        End Get
        Set(ByVal value As String)
            WorkOptionDescription = value
            OnPropertyChanged("Description")
        End Set
    End Property
    Public Property ShortName As String
        Get
            Return WorkOptionShortName
        End Get
        Set(ByVal value As String)
            WorkOptionShortName = value
            OnPropertyChanged("ShortName")
        End Set
    End Property
    Public Overrides ReadOnly Property Prefix As String
        Get
            Return "Wk"
        End Get
    End Property
    Public Overrides Property Key As String
        Get
            Return WorkOptionKey
        End Get
        Set(value As String)
            WorkOptionKey = value
        End Set
    End Property
    Public Property SubOptions1 As New WorkSubOption.Collection
    Public Property SubOptions2 As New WorkSubOption.Collection
    ''' <summary>
    ''' Uses the same fallback order as Work.XLOutput: input text, then description, then short
    ''' name, skipping values that are empty or "-".
    ''' </summary>
    Public ReadOnly Property XLOutput As String
        Get
            If WorkOptionInput > "" Then Return WorkOptionInput
            If WorkOptionDescription > "" And WorkOptionDescription <> "-" Then Return WorkOptionDescription
            If WorkOptionShortName > "" And WorkOptionShortName <> "-" Then Return WorkOptionShortName
            Return WorkOptionInput
        End Get
    End Property
    ''' <summary>
    ''' Prefers the short name, unlike XLOutput, which prefers the input text and then the
    ''' description; a short name of "-" is returned as it is.
    ''' </summary>
    Public Overrides Function ToString() As String
        If WorkOptionShortName > "" Then Return WorkOptionShortName
        If WorkOptionDescription > "" Then Return WorkOptionDescription
        Return WorkOptionInput
    End Function
    Class Collection
        Inherits DBClasses.DBC_WorkOption.Collection
        ''' <summary>
        ''' Matches description or short name without regard to case. A miss adds and returns a new
        ''' option named after the input, while an empty name returns Nothing.
        ''' </summary>
        Public Function ItemByName(ByVal name As String) As WorkOption
            If name = "" Then Return Nothing
            For Each wk As WorkOption In Me
                If wk.WorkOptionDescription.ToLower = name.ToLower Then Return wk
                If wk.WorkOptionShortName.ToLower = name.ToLower Then Return wk
            Next
            'if not found, create a new one
            Dim newwk As New WorkOption With {.WorkOptionDescription = name, .WorkOptionShortName = name}
            Add(newwk)
            Return newwk
        End Function
    End Class
End Class
