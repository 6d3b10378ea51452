' Represents the outcome recorded against a TPO application: a date, a consent flag, notes and an
' optional tree work ID, plus conversion to and from webApi.TPOApplicationOutcome. Every property
' follows one pattern: compare with the stored value, exit if equal, otherwise store and raise
' OnPropertyChanged. SetAPIModel is the inbound path and GetAPIModel the outbound one, and both
' copy the same six fields.
Namespace DBClasses
Public MustInherit Class DBC_TPOApplicationOutcome
  Inherits TPOApplicationItem

  Public Sub New(ByVal tPOApplication As TPOApplication)
    MyBase.New(tPOApplication)
  End Sub

  Private _TPOApplicationID As Integer
  Public Property TPOApplicationID() As Integer
    Get
      Return _TPOApplicationID
    End Get
    Set(ByVal value As Integer)
      If _TPOApplicationID = value Then Exit Property
      _TPOApplicationID = value
      OnPropertyChanged("TPOApplicationID")
    End Set
  End Property

  ''' <summary>
  ''' Declared as Date but exposed as DateTime, which is the same type in VB. The Nothing
  ''' initialiser gives DateTime.MinValue, so a new outcome holds that date rather than no date.
  ''' </summary>
  Private _OutcomeDate As Date = Nothing
  Public Property OutcomeDate() As DateTime
    Get
      Return _OutcomeDate
    End Get
    Set(ByVal value As DateTime)
      ' DateTime = compares ticks only, so two values with equal ticks but different Kind count as
      ' equal and raise no notification.
      If _OutcomeDate = value Then Exit Property
      _OutcomeDate = value
      OnPropertyChanged("OutcomeDate")
    End Set
  End Property

  Private _TreeWorkID As Integer?
  Public Property TreeWorkID() As Integer?
    Get
      Return _TreeWorkID
    End Get
    Set(ByVal value As Integer?)
      If Me._TreeWorkID.Equals(value) Then Exit Property
      Me._TreeWorkID = value
      Me.OnPropertyChanged("TreeWorkID")
    End Set
  End Property

  Private _OutcomeConsent As Boolean
  Public Property OutcomeConsent() As Boolean
    Get
      Return _OutcomeConsent
    End Get
    Set(ByVal value As Boolean)
      If _OutcomeConsent = value Then Exit Property
      _OutcomeConsent = value
      OnPropertyChanged("OutcomeConsent")
    End Set
  End Property

  Private _OutcomeNotes As String = ""
  Public Property OutcomeNotes() As String
    Get
      Return _OutcomeNotes
    End Get
    Set(ByVal value As String)
      ' Notes get no length validation. Because Nothing and "" compare equal, switching between
      ' them is not treated as a change.
      If _OutcomeNotes = value Then Exit Property
      _OutcomeNotes = value
      OnPropertyChanged("OutcomeNotes")
    End Set
  End Property

  Function GetAPIModel() As webApi.TPOApplicationOutcome
    Dim result As New webApi.TPOApplicationOutcome
    result.id = Me.ID
    result.tPOApplicationID = Me.TPOApplicationID
    result.outcomeDate = Me.OutcomeDate
    result.treeWorkID = Me.TreeWorkID
    result.outcomeConsent = Me.OutcomeConsent
    result.outcomeNotes = Me.OutcomeNotes
    Return result
  End Function

  Shared Function SetAPIModel(ByVal api As webApi.TPOApplicationOutcome, ByVal tPOApplication As TPOApplication) As TPOApplicationOutcome
    Dim item As New TPOApplicationOutcome(tPOApplication)
    Return SetAPIModel(api, item)
  End Function

  ''' <summary>
  ''' Notifications fire only for fields whose incoming value differs, so re-applying the same API
  ''' object to an item raises none.
  ''' </summary>
  Shared Function SetAPIModel(ByVal api As webApi.TPOApplicationOutcome, ByVal itm As TPOApplicationOutcome) As TPOApplicationOutcome
    itm.ID = api.id
    itm.TPOApplicationID = api.tPOApplicationID
    itm.OutcomeDate = api.outcomeDate
    itm.TreeWorkID = api.treeWorkID
    itm.OutcomeConsent = api.outcomeConsent
    itm.OutcomeNotes = api.outcomeNotes
    Return itm
  End Function

  Public MustInherit Class Collection
    Inherits TreeItemCollection(Of TPOApplicationOutcome)

    Public Sub New(ByVal tPOApplication As TPOApplication)
      MyBase.New(tPOApplication)
    End Sub

  End Class


End Class
End Namespace
