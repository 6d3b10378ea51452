Namespace DBClasses


  ''' <summary>
  ''' Base for organisations. OrganisationTypeFlag holds OrgTypeValues bits; Key is kept by the
  ''' subclass.
  ''' </summary>
  Public MustInherit Class DBC_Organisation
    Inherits IQStaticItem

    ''' <summary>
    ''' Flags marks the values as bits to be combined; OrganisationTypeFlag stores them as a plain
    ''' Integer.
    ''' </summary>
    <Flags>
    Public Enum OrgTypeValues
      ''' <summary>
      ''' Bit value 1. Test it with (OrganisationTypeFlag And OrgTypeValues.Contractor) &lt;&gt; 0,
      ''' so a flag of 3 counts as a contractor and a flag of 2 does not.
      ''' </summary>
      Contractor = 1
    End Enum

    Private _OrganisationName As String = ""
    Public Property OrganisationName() As String
      Get
        Return _OrganisationName
      End Get
      Set(ByVal value As String)
        ' An unchanged name exits before validation, so only new text is checked against the
        ' bounds 0 and 100 and announced.
        If _OrganisationName = value Then Exit Property
        Validation.ValidateText(value, "Organisation Name", 0, 100)
        _OrganisationName = value
        OnPropertyChanged("OrganisationName")
      End Set
    End Property

    ''' <summary>
    ''' Defaults to 0, meaning no bits set.
    ''' </summary>
    Private _OrganisationTypeFlag As Integer
    Public Property OrganisationTypeFlag() As Integer
      Get
        Return _OrganisationTypeFlag
      End Get
      Set(ByVal value As Integer)
        ' No validation here, so any Integer is stored, including bits that OrgTypeValues does not
        ' name.
        If _OrganisationTypeFlag = value Then Exit Property
        _OrganisationTypeFlag = value
        OnPropertyChanged("OrganisationTypeFlag")
      End Set
    End Property

    Private _IsDefault As Boolean
    ''' <summary>
    ''' Overrides the base member, so base-class code reading IsDefault sees this field.
    ''' </summary>
    Public Overrides Property IsDefault() As Boolean
      Get
        Return _IsDefault
      End Get
      Set(ByVal value As Boolean)
        If _IsDefault = value Then Exit Property
        _IsDefault = value
        OnPropertyChanged("IsDefault")
      End Set
    End Property

    Private _IsDeleted As Boolean
    Public Overrides Property IsDeleted() As Boolean
      Get
        Return _IsDeleted
      End Get
      Set(ByVal value As Boolean)
        If _IsDeleted = value Then Exit Property
        _IsDeleted = value
        OnPropertyChanged("IsDeleted")
      End Set
    End Property

    ''' <summary>
    ''' Holds the array reference from the setter rather than a copy.
    ''' </summary>
    Private _TS() As Byte
    Public Property TS() As Byte()
      Get
        Return _TS
      End Get
      Set(ByVal value As Byte())
        ' A CompareByteArray result of 0 is treated as equal and skips both the write and the "TS"
        ' notification.
        If Validation.CompareByteArray(_TS, value) = 0 Then Exit Property
        _TS = value
        OnPropertyChanged("TS")
      End Set
    End Property

    ''' <summary>
    ''' Initialised from Now, in local time, when the instance is built. ModifiedDate calls Now
    ''' separately, so the two can differ slightly.
    ''' </summary>
    Private _CreatedDate As DateTime = Now
    Public Property CreatedDate() As DateTime
      Get
        Return _CreatedDate
      End Get
      Set(ByVal value As DateTime)
        If _CreatedDate = value Then Exit Property
        _CreatedDate = value
        OnPropertyChanged("CreatedDate")
      End Set
    End Property

    ''' <summary>
    ''' A new organisation carries user ID 1 until it is overwritten.
    ''' </summary>
    Private _CreatedByUserID As Integer = 1
    Public Property CreatedByUserID() As Integer
      Get
        Return _CreatedByUserID
      End Get
      Set(ByVal value As Integer)
        If _CreatedByUserID = value Then Exit Property
        _CreatedByUserID = value
        OnPropertyChanged("CreatedByUserID")
      End Set
    End Property

    Private _ModifiedDate As DateTime = Now
    Public Property ModifiedDate() As DateTime
      Get
        Return _ModifiedDate
      End Get
      Set(ByVal value As DateTime)
        If _ModifiedDate = value Then Exit Property
        _ModifiedDate = value
        OnPropertyChanged("ModifiedDate")
      End Set
    End Property

    Private _ModifiedByUserID As Integer = 1
    Public Property ModifiedByUserID() As Integer
      Get
        Return _ModifiedByUserID
      End Get
      Set(ByVal value As Integer)
        If _ModifiedByUserID = value Then Exit Property
        _ModifiedByUserID = value
        OnPropertyChanged("ModifiedByUserID")
      End Set
    End Property

    ''' <summary>
    ''' Builds a new webApi.Organisation on each call. The flag goes across as its raw Integer and
    ''' TS as the same array.
    ''' </summary>
    Public Function GetAPIModel() As webApi.Organisation
      Dim itm As New webApi.Organisation
      itm.id = ID
      itm.organisationName = OrganisationName
      itm.organisationTypeFlag = OrganisationTypeFlag
      itm.isDefault = IsDefault
      itm.isDeleted = IsDeleted
      itm.tS = TS
      itm.createdDate = CreatedDate
      itm.createdByUserID = CreatedByUserID
      itm.modifiedDate = ModifiedDate
      itm.modifiedByUserID = ModifiedByUserID
      Return itm
    End Function

    ''' <summary>
    ''' Goes through the setters, so the name is validated and each changed value raises its own
    ''' notification. A failing setter leaves the earlier fields already updated. Returns the same
    ''' itm.
    ''' </summary>
    Public Shared Function SetAPIModel(ByVal api As webApi.Organisation, ByVal itm As Organisation) As Organisation
      itm.ID = api.id
      itm.OrganisationName = api.organisationName
      itm.OrganisationTypeFlag = api.organisationTypeFlag
      itm.IsDefault = api.isDefault
      itm.IsDeleted = api.isDeleted
      itm.TS = api.tS
      itm.CreatedDate = api.createdDate
      itm.CreatedByUserID = api.createdByUserID
      itm.ModifiedDate = api.modifiedDate
      itm.ModifiedByUserID = api.modifiedByUserID
      Return itm
    End Function

    ''' <summary>
    ''' Cannot be created directly; a derived collection supplies Organisation as the element type.
    ''' </summary>
    Public MustInherit Class Collection
      Inherits IQStaticItem.Collection(Of Organisation)
    End Class

  End Class

End Namespace
