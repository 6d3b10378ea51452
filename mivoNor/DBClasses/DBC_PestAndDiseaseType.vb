' Holds a pest-and-disease type lookup record and converts it to and from
' webApi.PestAndDiseaseType. The record has names, a key, flags, a timestamp and nullable audit
' values. All property setters share one pattern: return when the new value matches, validate
' strings, store, then call OnPropertyChanged, so listeners only hear about real changes.
' GetAPIModel builds a fresh API object from the current fields. SetAPIModel runs the other way
' through the setters, so the checks and events also apply when loading.
Namespace DBClasses


  Public MustInherit Class DBC_PestAndDiseaseType
    Inherits IQStaticItem
    Private _PestAndDiseaseTypeShortName As String = ""
    Public Property PestAndDiseaseTypeShortName() As String
      Get
        Return _PestAndDiseaseTypeShortName
      End Get
      Set(ByVal value As String)
        If _PestAndDiseaseTypeShortName = value Then Exit Property
        ' If the validator throws, the assignment below never runs, so the property keeps its
        ' previous text.
        Validation.ValidateText(value, "Pest And Disease Type Short Name", 0, 50)
        _PestAndDiseaseTypeShortName = value
        OnPropertyChanged("PestAndDiseaseTypeShortName")
      End Set
    End Property


    Private _PestAndDiseaseTypeDescription As String = ""
    Public Property PestAndDiseaseTypeDescription() As String
      Get
        Return _PestAndDiseaseTypeDescription
      End Get
      Set(ByVal value As String)
        If _PestAndDiseaseTypeDescription = value Then Exit Property
        Validation.ValidateText(value, "Pest And Disease Type Description", 0, 100)
        _PestAndDiseaseTypeDescription = value
        OnPropertyChanged("PestAndDiseaseTypeDescription")
      End Set
    End Property


    Private _PestAndDiseaseTypeKey As String = ""
    Public Property PestAndDiseaseTypeKey() As String
      Get
        Return _PestAndDiseaseTypeKey
      End Get
      Set(ByVal value As String)
        If _PestAndDiseaseTypeKey = value Then Exit Property
        Validation.ValidateText(value, "Pest And Disease Type Key", 0, 50)
        _PestAndDiseaseTypeKey = value
        OnPropertyChanged("PestAndDiseaseTypeKey")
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
        ' A result of 0 from CompareByteArray leaves the field alone. Any other result replaces
        ' the stored reference, and the array is not copied.
        If Validation.CompareByteArray(_TS, value) = 0 Then Exit Property
        _TS = value
        OnPropertyChanged("TS")
      End Set
    End Property


    ''' <summary>
    ''' Initialised to Now at construction, so it is not Nothing unless Nothing is assigned later,
    ''' for example by SetAPIModel.
    ''' </summary>
    Private _CreatedDate As DateTime? = Now
    Public Property CreatedDate() As DateTime?
      Get
        Return _CreatedDate
      End Get
      Set(ByVal value As DateTime?)
        ' Equals avoids the nullable = operator. That operator's Nothing result would make If fall
        ' through and raise a change even when both sides are Nothing.
        If _CreatedDate.Equals(value) Then Exit Property
        _CreatedDate = value
        OnPropertyChanged("CreatedDate")
      End Set
    End Property


    ''' <summary>
    ''' Starts at 0 because no initialiser is given.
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

    Public Function GetAPIModel() As webApi.PestAndDiseaseType
      Dim itm As New webApi.PestAndDiseaseType
      itm.id = ID
      itm.pestAndDiseaseTypeShortName = PestAndDiseaseTypeShortName
      itm.pestAndDiseaseTypeDescription = PestAndDiseaseTypeDescription
      itm.pestAndDiseaseTypeKey = PestAndDiseaseTypeKey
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
    ''' Creates a new PestAndDiseaseType and fills it through the two-argument overload, so both
    ''' overloads map fields identically.
    ''' </summary>
    Public Shared Function SetAPIModel(ByVal api As webApi.PestAndDiseaseType) As PestAndDiseaseType
      Dim itm As New PestAndDiseaseType
      Return SetAPIModel(api, itm)
    End Function

    ''' <summary>
    ''' Overwrites every mapped field on itm and returns that same instance. Because the assignments
    ''' pass through the setters, unchanged fields raise no event and a validation failure leaves
    ''' itm partly filled.
    ''' </summary>
    Public Shared Function SetAPIModel(ByVal api As webApi.PestAndDiseaseType, ByVal itm As PestAndDiseaseType) As PestAndDiseaseType
      itm.ID = api.id
      itm.PestAndDiseaseTypeShortName = api.pestAndDiseaseTypeShortName
      itm.PestAndDiseaseTypeDescription = api.pestAndDiseaseTypeDescription
      itm.PestAndDiseaseTypeKey = api.pestAndDiseaseTypeKey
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
    ''' Declares no members and only binds the IQStaticItem collection to PestAndDiseaseType.
    ''' </summary>
    Public MustInherit Class Collection
      Inherits IQStaticItem.Collection(Of PestAndDiseaseType)


    End Class


  End Class

End Namespace
