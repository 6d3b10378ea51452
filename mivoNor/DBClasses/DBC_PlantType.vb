' Holds a plant-type lookup record and converts it to and from webApi.PlantType. The record has a
' short name, description, key, flags, a row timestamp and created/modified audit values. Each
' setter returns on an unchanged value, validates strings, stores the value and calls
' OnPropertyChanged, so binding code sees only real changes. GetAPIModel copies the fields into a
' new API object, and SetAPIModel copies an API object back through the setters. The
' single-argument overload creates the PlantType and hands it to the two-argument one.
Namespace DBClasses


  Public MustInherit Class DBC_PlantType
    Inherits IQStaticItem
    Private _PlantTypeShortName As String = ""
    Public Property PlantTypeShortName() As String
      Get
        Return _PlantTypeShortName
      End Get
      Set(ByVal value As String)
        If _PlantTypeShortName = value Then Exit Property
        Validation.ValidateText(value, "Plant Type Short Name", 0, 50)
        _PlantTypeShortName = value
        OnPropertyChanged("PlantTypeShortName")
      End Set
    End Property


    Private _PlantTypeDescription As String = ""
    Public Property PlantTypeDescription() As String
      Get
        Return _PlantTypeDescription
      End Get
      Set(ByVal value As String)
        If _PlantTypeDescription = value Then Exit Property
        ' The description passes a maximum of 250, above the 100 used for descriptions in the
        ' other lookup classes here.
        Validation.ValidateText(value, "Plant Type Description", 0, 250)
        _PlantTypeDescription = value
        OnPropertyChanged("PlantTypeDescription")
      End Set
    End Property


    Private _PlantTypeKey As String = ""
    Public Property PlantTypeKey() As String
      Get
        Return _PlantTypeKey
      End Get
      Set(ByVal value As String)
        If _PlantTypeKey = value Then Exit Property
        Validation.ValidateText(value, "Plant Type Key", 0, 50)
        _PlantTypeKey = value
        OnPropertyChanged("PlantTypeKey")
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
        ' Only a 0 result from CompareByteArray skips the update. Otherwise the new reference is
        ' stored without copying.
        If Validation.CompareByteArray(_TS, value) = 0 Then Exit Property
        _TS = value
        OnPropertyChanged("TS")
      End Set
    End Property


    ''' <summary>
    ''' Field initialisers run for each instance, so every new PlantType takes its own construction
    ''' time for both CreatedDate and ModifiedDate.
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
    ''' Defaults to 1 for both creator and modifier until set from the API or by caller code.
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

    Public Function GetAPIModel() As webApi.PlantType
      Dim itm As New webApi.PlantType
      ' ID comes from the base class; the rest are read through this class's properties.
      itm.id = ID
      itm.plantTypeShortName = PlantTypeShortName
      itm.plantTypeDescription = PlantTypeDescription
      itm.plantTypeKey = PlantTypeKey
      itm.isDefault = IsDefault
      itm.isDeleted = IsDeleted
      ' The API object receives the same array reference that TS holds.
      itm.tS = TS
      itm.createdDate = CreatedDate
      itm.createdByUserID = CreatedByUserID
      itm.modifiedDate = ModifiedDate
      itm.modifiedByUserID = ModifiedByUserID
      Return itm
    End Function

    Public Shared Function SetAPIModel(ByVal api As webApi.PlantType) As PlantType
      Dim itm As New PlantType
      Return SetAPIModel(api, itm)
    End Function

    ''' <summary>
    ''' Assigns through the setters in order and returns the passed itm. This lets an existing item
    ''' be refreshed in place, raising events only for fields that differ.
    ''' </summary>
    Public Shared Function SetAPIModel(ByVal api As webApi.PlantType, ByVal itm As PlantType) As PlantType
      itm.ID = api.id
      itm.PlantTypeShortName = api.plantTypeShortName
      itm.PlantTypeDescription = api.plantTypeDescription
      itm.PlantTypeKey = api.plantTypeKey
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
    ''' Has no members; a concrete subclass of this MustInherit class holds the PlantType list.
    ''' </summary>
    Public MustInherit Class Collection
      Inherits IQStaticItem.Collection(Of PlantType)


    End Class


  End Class

End Namespace
