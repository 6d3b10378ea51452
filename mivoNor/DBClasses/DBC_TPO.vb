' Defines the abstract base for a TPO record owned by a Site. It holds a reference, a title, a
' type and an optional file ID, and maps them to and from webApi.TPO. Every setter returns early
' when the value is unchanged, so OnPropertyChanged fires only on real changes. GetAPIModel copies
' the fields out. The SetAPIModel overloads copy them back in through the setters, so loading also
' runs text validation and raises change notifications.
Namespace DBClasses
Public MustInherit Class DBC_TPO
  Inherits SiteItem

  Public Sub New(ByVal site As Site)
    MyBase.New(site)
  End Sub

  Private _SiteID As Integer
  Public Property SiteID() As Integer
    Get
      Return _SiteID
    End Get
    Set(ByVal value As Integer)
      If _SiteID = value Then Exit Property
      _SiteID = value
      OnPropertyChanged("SiteID")
    End Set
  End Property

  Private _TPOReference As String = ""
  Public Property TPOReference() As String
    Get
      Return _TPOReference
    End Get
    Set(ByVal value As String)
      ' VB string equality treats Nothing and "" as equal, so assigning Nothing to an empty
      ' reference exits here with no notification.
      If _TPOReference = value Then Exit Property
      Validation.ValidateText(value, "T P O Reference", 0, 100)
      _TPOReference = value
      OnPropertyChanged("TPOReference")
    End Set
  End Property

  Private _TPOTitle As String = ""
  Public Property TPOTitle() As String
    Get
      Return _TPOTitle
    End Get
    Set(ByVal value As String)
      If _TPOTitle = value Then Exit Property
      Validation.ValidateText(value, "T P O Title", 0, 500)
      _TPOTitle = value
      OnPropertyChanged("TPOTitle")
    End Set
  End Property

  Private _TPOType As String = ""
  Public Property TPOType() As String
    Get
      Return _TPOType
    End Get
    Set(ByVal value As String)
      If _TPOType = value Then Exit Property
      ' Limits of 0 and 1 make this the tightest text rule in the class: at most a single
      ' character.
      Validation.ValidateText(value, "T P O Type", 0, 1)
      _TPOType = value
      OnPropertyChanged("TPOType")
    End Set
  End Property

  Private _TPOFileID As Integer?
  Public Property TPOFileID() As Integer?
    Get
      Return _TPOFileID
    End Get
    Set(ByVal value As Integer?)
      ' Nullable Equals is used because VB's = yields Nothing when either side is null, and If
      ' treats that as False, so a null-to-null assignment would fall through and notify. Equals
      ' returns True for two nulls.
      If Me._TPOFileID.Equals(value) Then Exit Property
      Me._TPOFileID = value
      Me.OnPropertyChanged("TPOFileID")
    End Set
  End Property

  Function GetAPIModel() As webApi.TPO
    Dim result As New webApi.TPO
    result.id = Me.ID
    result.siteID = Me.SiteID
    result.tPOReference = Me.TPOReference
    result.tPOTitle = Me.TPOTitle
    result.tPOType = Me.TPOType
    result.tPOFileID = Me.TPOFileID
    Return result
  End Function

  Shared Function SetAPIModel(ByVal api As webApi.TPO, ByVal site As Site) As TPO
    Dim item As New TPO(site)
    Return SetAPIModel(api, item)
  End Function

  ''' <summary>
  ''' Copies through the public setters, so an existing item gets PropertyChanged only for fields
  ''' that differ. If ValidateText throws on a text value, the fields assigned before it keep their
  ''' new values.
  ''' </summary>
  Shared Function SetAPIModel(ByVal api As webApi.TPO, ByVal itm As TPO) As TPO
    itm.ID = api.id
    itm.SiteID = api.siteID
    itm.TPOReference = api.tPOReference
    itm.TPOTitle = api.tPOTitle
    itm.TPOType = api.tPOType
    itm.TPOFileID = api.tPOFileID
    Return itm
  End Function

  Public MustInherit Class Collection
    Inherits TreeItemCollection(Of TPO)

    Public Sub New(ByVal site As Site)
      MyBase.New(site)
    End Sub

  End Class


End Class
End Namespace
