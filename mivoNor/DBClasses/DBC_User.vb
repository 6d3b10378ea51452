Namespace DBClasses


  ''' <summary>
  ''' Base for users (surveyors). UserLogin may hold several logins separated by ";".
  ''' </summary>
  Public MustInherit Class DBC_User
    Inherits IQStaticItem
    ''' <summary>
    ''' Empty by default, which FullName trims away.
    ''' </summary>
    Private _FirstName As String = ""
    Public Property FirstName() As String
      Get
        Return _FirstName
      End Get
      Set(ByVal value As String)
        ' Equal values exit before validation. Because VB compares Nothing as equal to "",
        ' assigning Nothing to an empty name is ignored.
        If _FirstName = value Then Exit Property
        ' Checked before storing, so a rejected name leaves the old one in place and raises
        ' nothing.
        Validation.ValidateText(value, "First Name", 0, 50)
        _FirstName = value
        OnPropertyChanged("FirstName")
      End Set
    End Property

    Private _LastName As String = ""
    Public Property LastName() As String
      Get
        Return _LastName
      End Get
      Set(ByVal value As String)
        If _LastName = value Then Exit Property
        Validation.ValidateText(value, "Last Name", 0, 50)
        _LastName = value
        OnPropertyChanged("LastName")
      End Set
    End Property

    Private _UserInitials As String = ""
    Public Property UserInitials() As String
      Get
        Return _UserInitials
      End Get
      Set(ByVal value As String)
        If _UserInitials = value Then Exit Property
        ' Initials get the tightest bounds of this class's text fields, 0 to 10.
        Validation.ValidateText(value, "User Initials", 0, 10)
        _UserInitials = value
        OnPropertyChanged("UserInitials")
      End Set
    End Property

    Private _UserLogin As String = ""
    Public Property UserLogin() As String
      Get
        Return _UserLogin
      End Get
      Set(ByVal value As String)
        If _UserLogin = value Then Exit Property
        ' Login text is passed with bounds 0 to 200, the widest of this class's text fields.
        Validation.ValidateText(value, "User Login", 0, 200)
        _UserLogin = value
        OnPropertyChanged("UserLogin")
      End Set
    End Property

    Private _IsDefault As Boolean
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
    ''' Keeps the caller's array reference, so TS and the tS of a GetAPIModel result are the same
    ''' object.
    ''' </summary>
    Private _TS() As Byte
    Public Property TS() As Byte()
      Get
        Return _TS
      End Get
      Set(ByVal value As Byte())
        ' Only a CompareByteArray result of 0 is treated as no change.
        If Validation.CompareByteArray(_TS, value) = 0 Then Exit Property
        _TS = value
        OnPropertyChanged("TS")
      End Set
    End Property

    ''' <summary>
    ''' Set from Now, in local time, as the instance is built. This is separate from ModifiedDate's
    ''' own call to Now.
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
    ''' New users carry creator ID 1 until SetAPIModel or a caller sets it.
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
    ''' Computed on each read with no backing field. Setting FirstName or LastName raises
    ''' notification only under those names, not under "FullName".
    ''' </summary>
    Public ReadOnly Property FullName As String
      Get
        ' Trim removes the joining space when a part is empty: FirstName "Jo" and LastName "" give
        ' "Jo", and two empty names give "".
        Return (FirstName & " " & LastName).Trim
      End Get
    End Property

    ''' <summary>
    ''' Returns a fresh webApi.User filled from the getters, with no validation or notification.
    ''' FullName is not copied.
    ''' </summary>
    Public Function GetAPIModel() As webApi.User
      Dim itm As New webApi.User
      itm.id = ID
      itm.firstName = FirstName
      itm.lastName = LastName
      itm.userInitials = UserInitials
      itm.userLogin = UserLogin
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
    ''' Assigns through the setters in order, so each string is validated and each change announced.
    ''' If one throws, the values set before it remain. The same itm is returned.
    ''' </summary>
    Public Shared Function SetAPIModel(ByVal api As webApi.User, ByVal itm As User) As User
      itm.ID = api.id
      itm.FirstName = api.firstName
      itm.LastName = api.lastName
      itm.UserInitials = api.userInitials
      itm.UserLogin = api.userLogin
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
    ''' MustInherit; only a derived collection over User can be created.
    ''' </summary>
    Public MustInherit Class Collection
      Inherits IQStaticItem.Collection(Of User)
    End Class

  End Class

End Namespace
