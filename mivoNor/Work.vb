''' <summary>
''' Represents a work item with a description, a short name and input text, along with its own list
''' of work options. The collection looks items up by name and creates missing ones on demand, so a
''' lookup with a non-empty name always returns an item.
''' </summary>
Public Class Work
    Inherits DBClasses.DBC_Work
    Implements IUniqueKey
    Public Overrides ReadOnly Property XMLGroupName As String = "Work"
    Public Overrides Property Description As String
        Get
            Return WorkDescription
        End Get
        Set(value As String)
            WorkDescription = value
            OnPropertyChanged("Description")
        End Set
    End Property
    Public Overrides ReadOnly Property Prefix As String = "Wk"
    Public Overrides Property Key As String
        Get
            Return WorkKey
        End Get
        Set(value As String)
            WorkKey = value
        End Set
    End Property
    Public ReadOnly Property UniqueKey As String Implements IUniqueKey.UniqueKey
        Get
            Return Description
        End Get
    End Property
    Public Property ShortName As String
        Get
            Return WorkShortName
        End Get
        Set(ByVal value As String)
            WorkShortName = value
            OnPropertyChanged("ShortName")
        End Set
    End Property
    Public ReadOnly Property Options As New WorkOption.Collection
    Public Property Custom As Boolean = False
    ''' <summary>
    ''' Text for output: the input text if set; otherwise the description unless it is empty or "-";
    ''' otherwise the short name under the same rule; and finally the input text. For example, an
    ''' empty input, description "-" and short name "Fell" give "Fell".
    ''' </summary>
    Public ReadOnly Property XLOutput As String
        Get
            If WorkInput > "" Then Return WorkInput
            If WorkDescription > "" And WorkDescription <> "-" Then Return WorkDescription
            If WorkShortName > "" And WorkShortName <> "-" Then Return WorkShortName
            Return WorkInput
        End Get
    End Property
    Public Overrides Function ToString() As String
        Return WorkDescription
    End Function
    Class Collection
        Inherits DBClasses.DBC_Work.Collection
        ''' <summary>
        ''' Matches on description or short name, ignoring case. When nothing matches, a new Work
        ''' with both set to the name is added and returned, so an unknown name grows the
        ''' collection. An empty name returns Nothing without adding anything.
        ''' </summary>
        Public Function ItemByName(ByVal name As String) As Work
            If name = "" Then Return Nothing
            For Each wk As Work In Me
                If wk.WorkDescription.ToLower = name.ToLower Then Return wk
                If wk.WorkShortName.ToLower = name.ToLower Then Return wk
            Next
            'if not found, create a new one
            Dim newwk As New Work With {.WorkDescription = name, .WorkShortName = name}
            Add(newwk)
            Return newwk
        End Function
    End Class
End Class
