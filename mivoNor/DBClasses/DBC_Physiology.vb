' Holds a physiology lookup record and maps it to and from webApi.Physiology. The record has a
' short name, description, key, default and deleted flags, a row timestamp and audit values.
' Setters skip unchanged values, check strings with Validation.ValidateText, store the value and
' call OnPropertyChanged with the property's name. GetAPIModel reads every field into a new API
' object. The SetAPIModel overloads write one back through the setters, so incoming data is
' validated and announced the same way as a direct assignment.
Namespace DBClasses


  Public MustInherit Class DBC_Physiology
    Inherits IQStaticItem
    Private _PhysiologyShortName As String = ""
    Public Property PhysiologyShortName() As String
      Get
        Return _PhysiologyShortName
      End Get
      Set(ByVal value As String)
        If _PhysiologyShortName = value Then Exit Property
        Validation.ValidateText(value, "Physiology Short Name", 0, 50)
        _PhysiologyShortName = value
        OnPropertyChanged("PhysiologyShortName")
      End Set
    End Property


    Private _PhysiologyDescription As String = ""
    Public Property PhysiologyDescription() As String
      Get
        Return _PhysiologyDescription
      End Get
      Set(ByVal value As String)
        If _PhysiologyDescription = value Then Exit Property
        ' The description passes a maximum of 100, while the short name and key pass 50.
        Validation.ValidateText(value, "Physiology Description", 0, 100)
        _PhysiologyDescription = value
        OnPropertyChanged("PhysiologyDescription")
      End Set
    End Property


    Private _PhysiologyKey As String = ""
    Public Property PhysiologyKey() As String
      Get
        Return _PhysiologyKey
      End Get
      Set(ByVal value As String)
        If _PhysiologyKey = value Then Exit Property
        Validation.ValidateText(value, "Physiology Key", 0, 50)
        _PhysiologyKey = value
        OnPropertyChanged("PhysiologyKey")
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


    Private _TS() As Byte
    Public Property TS() As Byte()
      Get
        Return _TS
      End Get
      Set(ByVal value() As Byte)
        ' Equality is left to Validation.CompareByteArray. A result of 0 skips the update; any
        ' other result stores the new reference as is.
        If Validation.CompareByteArray(_TS, value) = 0 Then Exit Property
        _TS = value
        OnPropertyChanged("TS")
      End Set
    End Property


    ''' <summary>
    ''' A non-nullable DateTime set to the construction time, so the API side always receives a
    ''' date.
    ''' </summary>
    Private _CreatedDate As DateTime = Now
    Public Property CreatedDate() As DateTime
      Get
        Return _CreatedDate
      End Get
      Set(ByVal value As DateTime)
        ' DateTime = compares ticks and ignores Kind, so a UTC value with the same ticks as the
        ' stored local one is treated as unchanged.
        If _CreatedDate = value Then Exit Property
        _CreatedDate = value
        OnPropertyChanged("CreatedDate")
      End Set
    End Property


    ''' <summary>
    ''' Both user IDs start at 1 on a new instance. SetAPIModel replaces them with the API values.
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

    Public Function GetAPIModel() As webApi.Physiology
      Dim itm As New webApi.Physiology
      itm.id = ID
      itm.physiologyShortName = PhysiologyShortName
      itm.physiologyDescription = PhysiologyDescription
      itm.physiologyKey = PhysiologyKey
      itm.isDefault = IsDefault
      itm.isDeleted = IsDeleted
      ' Passes the stored byte array reference, so the API object and this item share one array.
      itm.tS = TS
      itm.createdDate = CreatedDate
      itm.createdByUserID = CreatedByUserID
      itm.modifiedDate = ModifiedDate
      itm.modifiedByUserID = ModifiedByUserID
      Return itm
    End Function

    Public Shared Function SetAPIModel(ByVal api As webApi.Physiology) As Physiology
      Dim itm As New Physiology
      Return SetAPIModel(api, itm)
    End Function

    ''' <summary>
    ''' Sets ID first and then each field through its setter. An exception from a string setter
    ''' stops the copy with only the earlier fields applied.
    ''' </summary>
    Public Shared Function SetAPIModel(ByVal api As webApi.Physiology, ByVal itm As Physiology) As Physiology
      itm.ID = api.id
      itm.PhysiologyShortName = api.physiologyShortName
      itm.PhysiologyDescription = api.physiologyDescription
      itm.PhysiologyKey = api.physiologyKey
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
    ''' An empty MustInherit binding of the IQStaticItem collection to Physiology; a concrete
    ''' subclass is needed to create one.
    ''' </summary>
    Public MustInherit Class Collection
      Inherits IQStaticItem.Collection(Of Physiology)


    End Class


  End Class

End Namespace
