' Holds a pest-and-disease lookup record and maps it to and from webApi.PestAndDisease. The record
' has short, botanical and common names, a key, an optional type ID, a timestamp and nullable
' audit dates. Each setter ignores an unchanged value, validates strings through
' Validation.ValidateText, stores the value and calls OnPropertyChanged. GetAPIModel copies fields
' out to a new API object. SetAPIModel either builds a new PestAndDisease or fills a given one
' through the setters, so validation and change events run for imported data. Unlike Ownership,
' Physiology and PlantType, the audit dates here are nullable and the user IDs default to 0.
Namespace DBClasses


  Public MustInherit Class DBC_PestAndDisease
    Inherits IQStaticItem
    Private _PestAndDiseaseShortName As String = ""
    Public Property PestAndDiseaseShortName() As String
      Get
        Return _PestAndDiseaseShortName
      End Get
      Set(ByVal value As String)
        If _PestAndDiseaseShortName = value Then Exit Property
        Validation.ValidateText(value, "Pest And Disease Short Name", 0, 50)
        _PestAndDiseaseShortName = value
        OnPropertyChanged("PestAndDiseaseShortName")
      End Set
    End Property


    Private _PestAndDiseaseBotanicalName As String = ""
    Public Property PestAndDiseaseBotanicalName() As String
      Get
        Return _PestAndDiseaseBotanicalName
      End Get
      Set(ByVal value As String)
        If _PestAndDiseaseBotanicalName = value Then Exit Property
        ' The botanical and common names pass a maximum of 100, where the short name and key pass
        ' 50.
        Validation.ValidateText(value, "Pest And Disease Botanical Name", 0, 100)
        _PestAndDiseaseBotanicalName = value
        OnPropertyChanged("PestAndDiseaseBotanicalName")
      End Set
    End Property


    Private _PestAndDiseaseCommonName As String = ""
    Public Property PestAndDiseaseCommonName() As String
      Get
        Return _PestAndDiseaseCommonName
      End Get
      Set(ByVal value As String)
        If _PestAndDiseaseCommonName = value Then Exit Property
        Validation.ValidateText(value, "Pest And Disease Common Name", 0, 100)
        _PestAndDiseaseCommonName = value
        OnPropertyChanged("PestAndDiseaseCommonName")
      End Set
    End Property


    Private _PestAndDiseaseKey As String = ""
    Public Property PestAndDiseaseKey() As String
      Get
        Return _PestAndDiseaseKey
      End Get
      Set(ByVal value As String)
        If _PestAndDiseaseKey = value Then Exit Property
        Validation.ValidateText(value, "Pest And Disease Key", 0, 50)
        _PestAndDiseaseKey = value
        OnPropertyChanged("PestAndDiseaseKey")
      End Set
    End Property


    ''' <summary>
    ''' Holds Nothing until a type ID is assigned.
    ''' </summary>
    Private _PestAndDiseaseTypeID As Integer?
    Public Property PestAndDiseaseTypeID() As Integer?
      Get
        Return _PestAndDiseaseTypeID
      End Get
      Set(ByVal value As Integer?)
        ' Uses Equals instead of =. On two Integer? values, = yields Nothing when either side is
        ' Nothing, and If treats that as False. With Equals, Nothing against Nothing returns True
        ' and exits, while Nothing against 5, or 5 against Nothing, returns False and proceeds.
        If _PestAndDiseaseTypeID.Equals(value) Then Exit Property
        _PestAndDiseaseTypeID = value
        OnPropertyChanged("PestAndDiseaseTypeID")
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
        If Validation.CompareByteArray(_TS, value) = 0 Then Exit Property
        _TS = value
        OnPropertyChanged("TS")
      End Set
    End Property


    ''' <summary>
    ''' Starts as the local time at construction rather than Nothing. It only becomes Nothing when
    ''' Nothing is assigned.
    ''' </summary>
    Private _CreatedDate As DateTime? = Now
    Public Property CreatedDate() As DateTime?
      Get
        Return _CreatedDate
      End Get
      Set(ByVal value As DateTime?)
        ' Equals on DateTime? treats two Nothing values as equal and a value against Nothing as
        ' different. Two present values are compared by ticks.
        If _CreatedDate.Equals(value) Then Exit Property
        _CreatedDate = value
        OnPropertyChanged("CreatedDate")
      End Set
    End Property


    ''' <summary>
    ''' Defaults to 0 because there is no initialiser, unlike the classes that start their user IDs
    ''' at 1.
    ''' </summary>
    Private _CreatedByUserID As Integer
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


    Private _ModifiedDate As DateTime? = Now
    Public Property ModifiedDate() As DateTime?
      Get
        Return _ModifiedDate
      End Get
      Set(ByVal value As DateTime?)
        If _ModifiedDate.Equals(value) Then Exit Property
        _ModifiedDate = value
        OnPropertyChanged("ModifiedDate")
      End Set
    End Property


    Private _ModifiedByUserID As Integer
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

    Public Function GetAPIModel() As webApi.PestAndDisease
      Dim itm As New webApi.PestAndDisease
      itm.id = ID
      itm.pestAndDiseaseShortName = PestAndDiseaseShortName
      itm.pestAndDiseaseBotanicalName = PestAndDiseaseBotanicalName
      itm.pestAndDiseaseCommonName = PestAndDiseaseCommonName
      itm.pestAndDiseaseKey = PestAndDiseaseKey
      itm.pestAndDiseaseTypeID = PestAndDiseaseTypeID
      itm.isDefault = IsDefault
      itm.isDeleted = IsDeleted
      itm.tS = TS
      itm.createdDate = CreatedDate
      itm.createdByUserID = CreatedByUserID
      itm.modifiedDate = ModifiedDate
      itm.modifiedByUserID = ModifiedByUserID
      Return itm
    End Function

    Public Shared Function SetAPIModel(ByVal api As webApi.PestAndDisease) As PestAndDisease
      Dim itm As New PestAndDisease
      Return SetAPIModel(api, itm)
    End Function

    ''' <summary>
    ''' Setters run in field order, so a string that fails validation stops the copy with the
    ''' earlier fields already on itm. The returned object is the same itm instance that was passed
    ''' in.
    ''' </summary>
    Public Shared Function SetAPIModel(ByVal api As webApi.PestAndDisease, ByVal itm As PestAndDisease) As PestAndDisease
      itm.ID = api.id
      itm.PestAndDiseaseShortName = api.pestAndDiseaseShortName
      itm.PestAndDiseaseBotanicalName = api.pestAndDiseaseBotanicalName
      itm.PestAndDiseaseCommonName = api.pestAndDiseaseCommonName
      itm.PestAndDiseaseKey = api.pestAndDiseaseKey
      itm.PestAndDiseaseTypeID = api.pestAndDiseaseTypeID
      itm.IsDefault = api.isDefault
      itm.IsDeleted = api.isDeleted
      ' TS takes the API object's array reference, so both share one array.
      itm.TS = api.tS
      itm.CreatedDate = api.createdDate
      itm.CreatedByUserID = api.createdByUserID
      itm.ModifiedDate = api.modifiedDate
      itm.ModifiedByUserID = api.modifiedByUserID
      Return itm
    End Function


    ''' <summary>
    ''' Left empty and MustInherit, so a concrete subclass supplies the list type for PestAndDisease
    ''' items.
    ''' </summary>
    Public MustInherit Class Collection
      Inherits IQStaticItem.Collection(Of PestAndDisease)


    End Class


  End Class

End Namespace
