''' <summary>
''' Maps the generated failure potential record onto the common lookup members, and also exposes it
''' as an IQStatisRiskItem through private members that forward to the public ones. Its unique key
''' includes the methodology, so the same wording can exist once per methodology. The collection
''' adds an in-place sort by score and three filtered views by methodology key.
''' </summary>
Public Class FailurePotential
    Inherits DBClasses.DBC_FailurePotential
    Implements IUniqueKey, IQStatisRiskItem

    Public Overrides ReadOnly Property XMLGroupName As String = "HazardRiskFailure"

    Public Overrides Property Description() As String
        Get
            Return FailurePotentialDescription
        End Get
        Set(ByVal value As String)
            FailurePotentialDescription = value
            OnPropertyChanged("Description")
        End Set
    End Property

    Public Overrides ReadOnly Property Prefix() As String
        Get
            Return "RF"
        End Get
    End Property

    Public Overrides Property Key() As String
        Get
            Return FailurePotentialKey
        End Get
        Set(ByVal value As String)
            FailurePotentialKey = value
        End Set
    End Property

    Public ReadOnly Property UniqueKey As String Implements IUniqueKey.UniqueKey
        Get
            ' Joining with a tab keeps equal descriptions apart across methodologies. For example,
            ' "TRAQ" plus a tab plus "Low" differs from "THREAT" plus a tab plus "Low".
            Return MethodologyKey & vbTab & Description
        End Get
    End Property

    'This should be deprecated but leave for now
    Public ReadOnly Property IsTRAQ As Boolean
        Get
            ' Goes through SurveyType.GetMethodology, unlike the Traq and Threat collection views
            ' below, which compare the raw key text.
            Return SurveyType.GetMethodology(MethodologyKey) = SurveyType.Methodologies.TRAQ
        End Get
    End Property
    Public ReadOnly Property IsTHREAT As Boolean
        Get
            Return SurveyType.GetMethodology(MethodologyKey) = SurveyType.Methodologies.THREAT
        End Get
    End Property

    ''' <summary>
    ''' Private explicit implementations that read and write the same public members, so interface
    ''' callers and direct callers see the same values.
    ''' </summary>
    Private Property MethodologyKey1 As String Implements IQStatisRiskItem.MethodologyKey
        Get
            Return Me.MethodologyKey
        End Get
        Set(value As String)
            Me.MethodologyKey = value
        End Set
    End Property

    Private Property Score1 As Double Implements IQStatisRiskItem.Score
        Get
            Return Me.Score
        End Get
        Set(value As Double)
            Me.Score = value
        End Set
    End Property

    Private Property Description1 As String Implements IQStatisRiskItem.Description
        Get
            Return Me.Description
        End Get
        Set(value As String)
            ' Goes through the public Description setter, so writes made through the interface
            ' also raise the change notice.
            Me.Description = value
        End Set
    End Property

    Public Class Collection
        Inherits DBClasses.DBC_FailurePotential.Collection

        Public ReadOnly Property ShowScore() As Boolean
            Get
                ' Reads a global setting, so every collection gives the same answer at a given
                ' moment.
                Return arbDBStatic.Settings.ISAMethod
            End Get
        End Property

        Public Sub Sort()
            Dim i As Integer = 0
            ' Order By reads all items into a sorted buffer before yielding the first one, so
            ' moving items inside Me during the loop does not upset the walk. Scores [3, 1, 2]
            ' become [1, 3, 2] when i = 0, then [1, 2, 3] when i = 1, and the item scored 3 is
            ' already in place when i = 2. Equal scores keep their earlier relative order.
            For Each item As FailurePotential In From rf As FailurePotential In Me Order By rf.Score
                If Not Me.IndexOf(item) = i Then
                    Me.Remove(item)
                    Me.Insert(i, item)
                End If
                i += 1
            Next
        End Sub

        Public ReadOnly Property Blank() As FailurePotential.Collection
            Get
                Dim retVal As New FailurePotential.Collection
                For Each item As FailurePotential In Me
                    ' Visual Basic treats Nothing as equal to "", so items whose key is null are
                    ' counted as blank too.
                    If item.MethodologyKey = "" Then
                        retVal.Add(item)
                    End If
                Next
                Return retVal
            End Get
        End Property
        Public ReadOnly Property Traq() As FailurePotential.Collection
            Get
                ' Returns a new collection holding the same item objects, so changes to an item
                ' show in this collection as well.
                Dim retVal As New FailurePotential.Collection
                For Each item As FailurePotential In Me
                    If item.MethodologyKey = "TRAQ" Then
                        retVal.Add(item)
                    End If
                Next
                Return retVal
            End Get
        End Property
        Public ReadOnly Property Threat() As FailurePotential.Collection
            Get
                Dim retVal As New FailurePotential.Collection
                For Each item As FailurePotential In Me
                    If item.MethodologyKey = "THREAT" Then
                        retVal.Add(item)
                    End If
                Next
                Return retVal
            End Get
        End Property

    End Class

End Class
