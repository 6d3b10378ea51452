Namespace DBClasses


  ''' <summary>
  ''' Base for the options under a work item.
  ''' </summary>
  Public MustInherit Class DBC_WorkOption
    Inherits IQStaticItem
    ''' <summary>
    ''' Starts as "" so no property here reads Nothing before it is set.
    ''' </summary>
    Private _WorkOptionShortName As String = ""
    Public Property WorkOptionShortName() As String
      Get
        Return _WorkOptionShortName
      End Get
      Set(ByVal value As String)
        ' Unchanged values exit before validation and notification, so SetAPIModel on identical
        ' data stays silent.
        If _WorkOptionShortName = value Then Exit Property
        ' Bounds 0 and 50 go to the validator before the write, so a rejected value leaves the old
        ' one.
        Validation.ValidateText(value, "Work Option Short Name", 0, 50)
        _WorkOptionShortName = value
        OnPropertyChanged("WorkOptionShortName")
      End Set
    End Property

    Private _WorkOptionDescription As String = ""
    Public Property WorkOptionDescription() As String
      Get
        Return _WorkOptionDescription
      End Get
      Set(ByVal value As String)
        If _WorkOptionDescription = value Then Exit Property
        ' Description bounds are 0 and 100.
        Validation.ValidateText(value, "Work Option Description", 0, 100)
        _WorkOptionDescription = value
        OnPropertyChanged("WorkOptionDescription")
      End Set
    End Property

    Private _WorkOptionInput As String = ""
    Public Property WorkOptionInput() As String
      Get
        Return _WorkOptionInput
      End Get
      Set(ByVal value As String)
        If _WorkOptionInput = value Then Exit Property
        ' Input allows the widest range of this class's text fields, 0 to 200.
        Validation.ValidateText(value, "Work Option Input", 0, 200)
        _WorkOptionInput = value
        OnPropertyChanged("WorkOptionInput")
      End Set
    End Property

    Private _WorkOptionKey As String = ""
    Public Property WorkOptionKey() As String
      Get
        Return _WorkOptionKey
      End Get
      Set(ByVal value As String)
        If _WorkOptionKey = value Then Exit Property
        ' Validated with bounds 0 and 50, like the short name.
        Validation.ValidateText(value, "Work Option Key", 0, 50)
        _WorkOptionKey = value
        OnPropertyChanged("WorkOptionKey")
      End Set
    End Property

    ''' <summary>
    ''' Defaults to False. Any Boolean is accepted with no check and no link to IsDefault or
    ''' IsDeleted.
    ''' </summary>
    Private _NoFurtherAction As Boolean
    Public Property NoFurtherAction() As Boolean
      Get
        Return _NoFurtherAction
      End Get
      Set(ByVal value As Boolean)
        If _NoFurtherAction = value Then Exit Property
        _NoFurtherAction = value
        OnPropertyChanged("NoFurtherAction")
      End Set
    End Property

    Private _IsDefault As Boolean
    ''' <summary>
    ''' Overrides the base member, so code in IQStaticItem that reads IsDefault sees this field.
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
    ''' Holds the reference passed to the setter, so TS and the array the caller kept are one
    ''' object.
    ''' </summary>
    Private _TS() As Byte
    Public Property TS() As Byte()
      Get
        Return _TS
      End Get
      Set(ByVal value As Byte())
        ' A CompareByteArray result of 0 counts as unchanged and skips both storing and the "TS"
        ' notification.
        If Validation.CompareByteArray(_TS, value) = 0 Then Exit Property
        _TS = value
        OnPropertyChanged("TS")
      End Set
    End Property

    ''' <summary>
    ''' Initialised from Now, in local time, when the item is built. ModifiedDate calls Now
    ''' separately, so the two may differ by ticks.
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
    ''' New options carry user ID 1 in both audit user fields until set.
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
    ''' Returns a new webApi.WorkOption on each call, filled from the getters with no validation or
    ''' notification. NoFurtherAction goes across as a Boolean and TS as the same array.
    ''' </summary>
    Public Function GetAPIModel() As webApi.WorkOption
      Dim itm As New webApi.WorkOption
      itm.id = ID
      itm.workOptionShortName = WorkOptionShortName
      itm.workOptionDescription = WorkOptionDescription
      itm.workOptionInput = WorkOptionInput
      itm.workOptionKey = WorkOptionKey
      itm.noFurtherAction = NoFurtherAction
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
    ''' Writes the service values through the setters in declaration order, so the four strings are
    ''' validated and each change announced. If any setter throws, earlier fields stay updated. The
    ''' same itm comes back.
    ''' </summary>
    Public Shared Function SetAPIModel(ByVal api As webApi.WorkOption, ByVal itm As WorkOption) As WorkOption
      itm.ID = api.id
      itm.WorkOptionShortName = api.workOptionShortName
      itm.WorkOptionDescription = api.workOptionDescription
      itm.WorkOptionInput = api.workOptionInput
      itm.WorkOptionKey = api.workOptionKey
      itm.NoFurtherAction = api.noFurtherAction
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
    ''' MustInherit; only a derived collection over WorkOption can be created.
    ''' </summary>
    Public MustInherit Class Collection
      Inherits IQStaticItem.Collection(Of WorkOption)
    End Class

  End Class

End Namespace
