' Models a TPO application attached to a Tree. It holds the tree's ID and number, an optional TPO
' and conservation area, submission and validation dates, and two optional file IDs, with mapping
' to and from webApi.TPOApplication. None of these setters validates input; each only skips an
' unchanged value and otherwise stores it and raises OnPropertyChanged with the property name.
' GetAPIModel snapshots the fields into a new transfer object. SetAPIModel either builds a fresh
' TPOApplication for a tree or refills an existing one through the setters.
Namespace DBClasses
Public MustInherit Class DBC_TPOApplication
  Inherits TreeItem

  Public Sub New(ByVal tree As Tree)
    MyBase.New(tree)
  End Sub

  Private _TreeID As Integer
  Public Property TreeID() As Integer
    Get
      Return _TreeID
    End Get
    Set(ByVal value As Integer)
      If _TreeID = value Then Exit Property
      _TreeID = value
      OnPropertyChanged("TreeID")
    End Set
  End Property

  ''' <summary>
  ''' A plain Double compared with =, so NaN never equals itself and re-assigning NaN raises a
  ''' notification every time.
  ''' </summary>
  Private _TreeNo As Double
  Public Property TreeNo() As Double
    Get
      Return _TreeNo
    End Get
    Set(ByVal value As Double)
      If _TreeNo = value Then Exit Property
      _TreeNo = value
      OnPropertyChanged("TreeNo")
    End Set
  End Property

  Private _TPOID As Integer?
  Public Property TPOID() As Integer?
    Get
      Return _TPOID
    End Get
    Set(ByVal value As Integer?)
      If Me._TPOID.Equals(value) Then Exit Property
      Me._TPOID = value
      Me.OnPropertyChanged("TPOID")
    End Set
  End Property

  Private _ConservationAreaID As Integer?
  Public Property ConservationAreaID() As Integer?
    Get
      Return _ConservationAreaID
    End Get
    Set(ByVal value As Integer?)
      If Me._ConservationAreaID.Equals(value) Then Exit Property
      Me._ConservationAreaID = value
      Me.OnPropertyChanged("ConservationAreaID")
    End Set
  End Property

  ''' <summary>
  ''' Starts as Nothing, meaning no submission date, so an unset date round-trips through the API as
  ''' null rather than as DateTime.MinValue.
  ''' </summary>
  Private _SubmissionDate As Date? = Nothing
  Public Property SubmissionDate() As Date?
    Get
      Return _SubmissionDate
    End Get
    Set(ByVal value As Date?)
      ' Example: with the field null, assigning Nothing returns early. Assigning a date stores it
      ' and notifies, and assigning that same date again returns early.
      If Me._SubmissionDate.Equals(value) Then Exit Property
      Me._SubmissionDate = value
      Me.OnPropertyChanged("SubmissionDate")
    End Set
  End Property

  Private _ValidatedDate As Date? = Nothing
  Public Property ValidatedDate() As Date?
    Get
      Return _ValidatedDate
    End Get
    Set(ByVal value As Date?)
      If Me._ValidatedDate.Equals(value) Then Exit Property
      Me._ValidatedDate = value
      Me.OnPropertyChanged("ValidatedDate")
    End Set
  End Property

  Private _LPAFileID As Integer?
  Public Property LPAFileID() As Integer?
    Get
      Return _LPAFileID
    End Get
    Set(ByVal value As Integer?)
      If Me._LPAFileID.Equals(value) Then Exit Property
      Me._LPAFileID = value
      Me.OnPropertyChanged("LPAFileID")
    End Set
  End Property

  Private _DecisionNoticeFileID As Integer?
  Public Property DecisionNoticeFileID() As Integer?
    Get
      Return _DecisionNoticeFileID
    End Get
    Set(ByVal value As Integer?)
      If Me._DecisionNoticeFileID.Equals(value) Then Exit Property
      Me._DecisionNoticeFileID = value
      Me.OnPropertyChanged("DecisionNoticeFileID")
    End Set
  End Property

  Function GetAPIModel() As webApi.TPOApplication
    Dim result As New webApi.TPOApplication
    result.id = Me.ID
    result.treeID = Me.TreeID
    result.treeNo = Me.TreeNo
    result.tPOID = Me.TPOID
    result.conservationAreaID = Me.ConservationAreaID
    result.submissionDate = Me.SubmissionDate
    result.validatedDate = Me.ValidatedDate
    result.lPAFileID = Me.LPAFileID
    result.decisionNoticeFileID = Me.DecisionNoticeFileID
    Return result
  End Function

  ''' <summary>
  ''' Creates a new item under the given tree and delegates to the overload below, so both paths
  ''' share one field mapping.
  ''' </summary>
  Shared Function SetAPIModel(ByVal api As webApi.TPOApplication, ByVal tree As Tree) As TPOApplication
    Dim item As New TPOApplication(tree)
    Return SetAPIModel(api, item)
  End Function

  ''' <summary>
  ''' Writes the nine API values through the setters, so each one that differs raises its own
  ''' notification and unchanged ones raise none.
  ''' </summary>
  Shared Function SetAPIModel(ByVal api As webApi.TPOApplication, ByVal itm As TPOApplication) As TPOApplication
    itm.ID = api.id
    itm.TreeID = api.treeID
    itm.TreeNo = api.treeNo
    itm.TPOID = api.tPOID
    itm.ConservationAreaID = api.conservationAreaID
    itm.SubmissionDate = api.submissionDate
    itm.ValidatedDate = api.validatedDate
    itm.LPAFileID = api.lPAFileID
    itm.DecisionNoticeFileID = api.decisionNoticeFileID
    Return itm
  End Function

  Public MustInherit Class Collection
    Inherits TreeItemCollection(Of TPOApplication)

    Public Sub New(ByVal tree As Tree)
      MyBase.New(tree)
    End Sub

  End Class


End Class
End Namespace
