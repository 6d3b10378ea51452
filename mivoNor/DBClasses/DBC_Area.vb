' Defines three abstract data classes on IQStaticItem: an area with site, rating, soil,
' conservation and file-name fields, and two records that each carry a short name, description,
' key and default flag. All three add a deleted flag, a byte-array TS, and created and modified
' dates and user numbers. Every setter returns early on an unchanged value and otherwise checks
' length where a limit is set, stores the value and raises OnPropertyChanged. Change detection
' uses = for plain values, Equals for nullables and Validation.CompareByteArray for TS.
' GetAPIModel and the two SetAPIModel overloads map each class field by field to and from its
' webApi counterpart.
Imports mivoNor.webApi

Namespace DBClasses
Public MustInherit Class DBC_Area : Inherits IQStaticItem


#Region "Declarations" '******************************************************************************************************

	''' <summary>
	''' Nullable, so Nothing is distinct from Guid.Empty. The setter's Equals test treats Nothing
	''' against Guid.Empty as a change.
	''' </summary>
	Private _AreaGUID As Guid?
	Private _AreaName As String = ""
	Private _SiteID As Integer
	Private _RiskRatingID As Integer?
	Private _SoilTypeID As Integer?
	''' <summary>
	''' Explicitly starts as Nothing, a third state beside True and False, until a value is
	''' assigned.
	''' </summary>
	Private _IsConservationArea As Boolean? = Nothing
	Private _MapFileName As String = ""
	Private _ImageFileName As String = ""
	Private _IsDeleted As Boolean
	''' <summary>
	''' Starts as Nothing until assigned; the setter compares contents through
	''' Validation.CompareByteArray.
	''' </summary>
	Private _TS() As Byte
	''' <summary>
	''' Both dates take the local time at which the instance is constructed, so a new Area carries
	''' that time until a caller or SetAPIModel overwrites it. The two user numbers start at 0.
	''' </summary>
	Private _CreatedDate As Date = Now
	Private _CreatedByUserID As Integer
	Private _ModifiedDate As Date = Now
	Private _ModifiedByUserID As Integer
#End Region '****************************************************************************************************************

#Region "Properties" '********************************************************************************************************

	Public Property AreaGUID() As Guid?
		Get
			Return _AreaGUID
		End Get
		Set(ByVal Value As Guid?)
			' Equals is used rather than = because = on nullables yields Nothing when either side
			' lacks a value. Equals treats two Nothing values as equal, and Nothing against any
			' Guid as a change.
			If _AreaGUID.Equals(Value) Then Return ' no change
			_AreaGUID = Value
			OnPropertyChanged("AreaGUID")
		End Set
	End Property

	Public Property AreaName() As String
		Get
			Return _AreaName
		End Get
		Set(ByVal Value As String)
			If _AreaName = Value Then Return ' no change
			' AreaName is the only length-checked field in Area, with bounds 0 and 400;
			' MapFileName and ImageFileName are stored without a check.
			Validation.ValidateText(Value, "Area Name", 0, 400)
			_AreaName = Value
			OnPropertyChanged("AreaName")
		End Set
	End Property

	Public Property SiteID() As Integer
		Get
			Return _SiteID
		End Get
		Set(ByVal Value As Integer)
			If _SiteID = Value Then Return ' no change
			_SiteID = Value
			OnPropertyChanged("SiteID")
		End Set
	End Property

	Public Property RiskRatingID() As Integer?
		Get
			Return _RiskRatingID
		End Get
		Set(ByVal Value As Integer?)
			If _RiskRatingID.Equals(Value) Then Return ' no change
			_RiskRatingID = Value
			OnPropertyChanged("RiskRatingID")
		End Set
	End Property

	Public Property SoilTypeID() As Integer?
		Get
			Return _SoilTypeID
		End Get
		Set(ByVal Value As Integer?)
			If _SoilTypeID.Equals(Value) Then Return ' no change
			_SoilTypeID = Value
			OnPropertyChanged("SoilTypeID")
		End Set
	End Property

	Public Property IsConservationArea() As Boolean?
		Get
			Return _IsConservationArea
		End Get
		Set(ByVal Value As Boolean?)
			' Equals distinguishes all three states. Nothing against Nothing is no change, but
			' Nothing against False is a change, so clearing the flag back to Nothing also
			' notifies.
			If _IsConservationArea.Equals(Value) Then Return ' no change
			_IsConservationArea = Value
			OnPropertyChanged("IsConservationArea")
		End Set
	End Property

	Public Property MapFileName() As String
		Get
			Return _MapFileName
		End Get
		Set(ByVal Value As String)
			If _MapFileName = Value Then Return ' no change
			_MapFileName = Value
			OnPropertyChanged("MapFileName")
		End Set
	End Property

	Public Property ImageFileName() As String
		Get
			Return _ImageFileName
		End Get
		Set(ByVal Value As String)
			If _ImageFileName = Value Then Return ' no change
			 _ImageFileName = Value
			OnPropertyChanged("ImageFileName")
		End Set
	End Property

	''' <summary>
	''' Overrides the base member, so any caller going through the base type reads and writes this
	''' class's field and gets the change notification.
	''' </summary>
	Public Overrides Property IsDeleted() As Boolean
		Get
			Return _IsDeleted
		End Get
		Set(ByVal Value As Boolean)
			If _IsDeleted = Value Then Return ' no change
			_IsDeleted = Value
			OnPropertyChanged("IsDeleted")
		End Set
	End Property

	Public Property TS() As Byte()
		Get
			Return _TS
		End Get
		Set(ByVal Value As Byte())
			' Arrays cannot be compared with =, so the test delegates to
			' Validation.CompareByteArray and treats a result of 0 as unchanged. Any other result
			' stores the new array and notifies.
			If Validation.CompareByteArray(_TS, Value) = 0 Then Return ' no change
			_TS = Value
			OnPropertyChanged("TS")
		End Set
	End Property

	Public Property CreatedDate() As Date
		Get
			Return _CreatedDate
		End Get
		Set(ByVal Value As Date)
			' Date = compares the full date and time, so values that differ by a single tick still
			' count as a change.
			If _CreatedDate = Value Then Return ' no change
			_CreatedDate = Value
			OnPropertyChanged("CreatedDate")
		End Set
	End Property

	Public Property CreatedByUserID() As Integer
		Get
			Return _CreatedByUserID
		End Get
		Set(ByVal Value As Integer)
			If _CreatedByUserID = Value Then Return ' no change
			_CreatedByUserID = Value
			OnPropertyChanged("CreatedByUserID")
		End Set
	End Property

	Public Property ModifiedDate() As Date
		Get
			Return _ModifiedDate
		End Get
		Set(ByVal Value As Date)
			If _ModifiedDate = Value Then Return ' no change
			_ModifiedDate = Value
			OnPropertyChanged("ModifiedDate")
		End Set
	End Property

	Public Property ModifiedByUserID() As Integer
		Get
			Return _ModifiedByUserID
		End Get
		Set(ByVal Value As Integer)
			If _ModifiedByUserID = Value Then Return ' no change
			_ModifiedByUserID = Value
			OnPropertyChanged("ModifiedByUserID")
		End Set
	End Property


#End Region '****************************************************************************************************************
#Region "API" '**************************************************************************************************************

	''' <summary>
	''' Copies ID plus all fourteen declared fields into a new webApi.Area, leaving this instance
	''' untouched.
	''' </summary>
	Public Function GetAPIModel() As mivoNor.webApi.Area
		Dim api = New mivoNor.webApi.Area()

		api.id = Me.ID
		api.areaGUID = Me.AreaGUID
		api.areaName = Me.AreaName
		api.siteID = Me.SiteID
		api.riskRatingID = Me.RiskRatingID
		api.soilTypeID = Me.SoilTypeID
		api.isConservationArea = Me.IsConservationArea
		api.mapFileName = Me.MapFileName
		api.imageFileName = Me.ImageFileName
		api.isDeleted = Me.IsDeleted
		api.tS = Me.TS
		api.createdDate = Me.CreatedDate
		api.createdByUserID = Me.CreatedByUserID
		api.modifiedDate = Me.ModifiedDate
		api.modifiedByUserID = Me.ModifiedByUserID

		Return api
	End Function
	''' <summary>
	''' Creates a new concrete Area and delegates to the two-argument overload, so both entry points
	''' fill fields the same way.
	''' </summary>
	Public Shared Function SetAPIModel(
         ByVal api As mivoNor.webApi.Area
         ) As Area
		Dim itm As Area = New Area
		Return SetAPIModel(api, itm)
	End Function
	Public Shared Function SetAPIModel(
	ByVal api As mivoNor.webApi.Area, ByVal itm As Area
	) As Area
		' ID is assigned first, so AreaName's check runs with ID already set on itm. On a fresh
		' Area the date assignments nearly always notify, because the defaults hold construction
		' time.
		itm.ID = api.id
		itm.AreaGUID = api.areaGUID
		itm.AreaName = api.areaName
		itm.SiteID = api.siteID
		itm.RiskRatingID = api.riskRatingID
		itm.SoilTypeID = api.soilTypeID
		itm.IsConservationArea = api.isConservationArea
		itm.MapFileName = api.mapFileName
		itm.ImageFileName = api.imageFileName
		itm.IsDeleted = api.isDeleted
		itm.TS = api.tS
		itm.CreatedDate = api.createdDate
		itm.CreatedByUserID = api.createdByUserID
		itm.ModifiedDate = api.modifiedDate
		itm.ModifiedByUserID = api.modifiedByUserID
		' Returns the itm that was passed in, filled in place.
		Return itm
	End Function
#End Region ' ***


#Region "Collection Class" '*************************************************************************************************

	''' <summary>
	''' Empty abstract collection typed over the concrete Area.
	''' </summary>
	MustInherit Class Collection : Inherits IQStaticItem.Collection(Of Area)
	End Class

#End Region ' *

End Class
End Namespace

Namespace DBClasses
Public MustInherit Class DBC_Attribute : Inherits IQStaticItem

#Region "Declarations" '******************************************************************************************************

	Private _AttributeshortName As String = ""
	Private _AttributeDescription As String = ""
	Private _AttributeKey As String = ""
	Private _IsDefault As Boolean
	Private _IsDeleted As Boolean
	Private _TS() As System.Byte
	Private _CreatedDate As Date = Now
	''' <summary>
	''' The creator and modifier user numbers default to 1 here, whereas Area starts them at 0; both
	''' dates start at construction time.
	''' </summary>
	Private _CreatedByUserID As Integer = 1
	Private _ModifiedDate As Date = Now
	Private _ModifiedByUserID As Integer = 1

#End Region '****************************************************************************************************************

#Region "Properties" '********************************************************************************************************

	Public Property AttributeshortName() As String
			Get
				Return _AttributeshortName
			End Get
			Set(ByVal Value As String)
				If _AttributeshortName = Value Then Return ' no change
				' Bounds 0 and 50 for the short name and the key, and 0 and 100 for the
				' description.
				Validation.ValidateText(Value, "Attributeshort Name", 0, 50)
				_AttributeshortName = Value
				OnPropertyChanged("AttributeshortName")
			End Set
		End Property

		Public Property AttributeDescription() As String
			Get
				Return _AttributeDescription
			End Get
			Set(ByVal Value As String)
				If _AttributeDescription = Value Then Return ' no change
				Validation.ValidateText(Value, "Attribute Description", 0, 100)
				_AttributeDescription = Value
				OnPropertyChanged("AttributeDescription")
			End Set
		End Property
      Public Property AttributeKey() As String
         Get
            Return _AttributeKey
         End Get
         Set(ByVal Value As String)
            If _AttributeKey = Value Then Return ' no change
            Validation.ValidateText(Value, "Attribute Key", 0, 50)
            _AttributeKey = Value
            OnPropertyChanged("AttributeKey")
         End Set
      End Property


		''' <summary>
		''' IsDefault and IsDeleted both override base members, so reads through the base type see
		''' these fields.
		''' </summary>
		Public Overrides Property IsDefault() As Boolean
			Get
				Return _IsDefault
			End Get
			Set(ByVal Value As Boolean)
				If _IsDefault = Value Then Return ' no change
				_IsDefault = Value
				OnPropertyChanged("IsDefault")
			End Set
		End Property
		Public Overrides Property IsDeleted() As Boolean
			Get
				Return _IsDeleted
			End Get
			Set(ByVal Value As Boolean)
				If _IsDeleted = Value Then Return ' no change
				_IsDeleted = Value
				OnPropertyChanged("IsDeleted")
			End Set
		End Property

		Public Property TS() As System.Byte()
			Get
				Return _TS
			End Get
			Set(ByVal Value As System.Byte())
				' Same content comparison as Area's TS: a CompareByteArray result of 0 means no
				' change and no notification.
				If Validation.CompareByteArray(_TS, Value) = 0 Then Return ' no change
				_TS = Value
				OnPropertyChanged("TS")
			End Set
		End Property
		Public Property CreatedDate() As Date
			Get
				Return _CreatedDate
			End Get
			Set(ByVal Value As Date)
				If _CreatedDate = Value Then Return ' no change
				_CreatedDate = Value
				OnPropertyChanged("CreatedDate")
			End Set
		End Property
		Public Property CreatedByUserID() As Integer
			Get
				Return _CreatedByUserID
			End Get
			Set(ByVal Value As Integer)
				If _CreatedByUserID = Value Then Return ' no change
				_CreatedByUserID = Value
				OnPropertyChanged("CreatedByUserID")
			End Set
		End Property
		Public Property ModifiedDate() As Date
			Get
				Return _ModifiedDate
			End Get
			Set(ByVal Value As Date)
				If _ModifiedDate = Value Then Return ' no change
				_ModifiedDate = Value
				OnPropertyChanged("ModifiedDate")
			End Set
		End Property
		Public Property ModifiedByUserID() As Integer
			Get
				Return _ModifiedByUserID
			End Get
			Set(ByVal Value As Integer)
				If _ModifiedByUserID = Value Then Return ' no change
				_ModifiedByUserID = Value
				OnPropertyChanged("ModifiedByUserID")
			End Set
		End Property


#End Region '****************************************************************************************************************
#Region "API" '**************************************************************************************************************

	''' <summary>
	''' Maps ID plus all ten declared fields, with AttributeKey carried in both directions.
	''' </summary>
	Public Function GetAPIModel() As mivoNor.webApi.Attribute
		Dim api = New mivoNor.webApi.Attribute()

		api.id = Me.ID
		api.attributeshortName = Me.AttributeshortName
		api.attributeDescription = Me.AttributeDescription
      api.attributeKey = Me.AttributeKey
		api.isDefault = Me.IsDefault
		api.isDeleted = Me.IsDeleted
		api.tS = Me.TS
		api.createdDate = Me.CreatedDate
		api.createdByUserID = Me.CreatedByUserID
		api.modifiedDate = Me.ModifiedDate
		api.modifiedByUserID = Me.ModifiedByUserID

		Return api
	End Function
	Public Shared Function SetAPIModel(
        ByVal api As mivoNor.webApi.Attribute
        ) As Attribute
		Dim itm As Attribute = New Attribute
		Return SetAPIModel(api, itm)
	End Function
	Public Shared Function SetAPIModel(
	   ByVal api As mivoNor.webApi.Attribute, ByVal itm As Attribute
	   ) As Attribute
		' Assigned through the setters, so after ID the three text fields are length-checked in
		' order: short name, description, key.
		itm.ID = api.id
		itm.AttributeshortName = api.attributeshortName
		itm.AttributeDescription = api.attributeDescription
      itm.AttributeKey = api.attributeKey
		itm.IsDefault = api.isDefault
		itm.IsDeleted = api.isDeleted
		itm.TS = api.tS
		itm.CreatedDate = api.createdDate
		itm.CreatedByUserID = api.createdByUserID
		itm.ModifiedDate = api.modifiedDate
		itm.ModifiedByUserID = api.modifiedByUserID

		' Returns the same itm that was passed in.
		Return itm
	End Function

#End Region ' ***


#Region "Collection Class" '*************************************************************************************************

	''' <summary>
	''' Empty abstract collection typed over the concrete Attribute.
	''' </summary>
	MustInherit Class Collection : Inherits IQStaticItem.Collection(Of Attribute)
	End Class

#End Region ' *

End Class
End Namespace

Namespace DBClasses
''' <summary>
''' Same shape as DBC_Attribute. The short name and key have bounds 0 and 50, the description 0 and
''' 100, and the class adds default and deleted flags, TS and the audit fields.
''' </summary>
Public MustInherit Class DBC_BatRoostPotential : Inherits IQStaticItem

#Region "Declarations" '******************************************************************************************************

	Private _BatRoostPotentialShortName As String = ""
	Private _BatRoostPotentialDescription As String = ""
	Private _BatRoostPotentialKey As String = ""
	Private _IsDefault As Boolean
	Private _IsDeleted As Boolean
	Private _TS() As System.Byte
	Private _CreatedDate As Date = Now
	''' <summary>
	''' As in DBC_Attribute, the user numbers default to 1 and the dates to construction time.
	''' </summary>
	Private _CreatedByUserID As Integer = 1
	Private _ModifiedDate As Date = Now
	Private _ModifiedByUserID As Integer = 1

#End Region '****************************************************************************************************************

#Region "Properties" '********************************************************************************************************

	Public Property BatRoostPotentialShortName() As String
		Get
			Return _BatRoostPotentialShortName
		End Get
		Set(ByVal Value As String)
			If _BatRoostPotentialShortName = Value Then Return ' no change
			' The no-change return comes first, so an unchanged value is never re-validated.
			Validation.ValidateText(Value, "Bat Roost Potential Short Name", 0, 50)
			_BatRoostPotentialShortName = Value
			OnPropertyChanged("BatRoostPotentialShortName")
		End Set
	End Property

	Public Property BatRoostPotentialDescription() As String
		Get
			Return _BatRoostPotentialDescription
		End Get
		Set(ByVal Value As String)
			If _BatRoostPotentialDescription = Value Then Return ' no change
			Validation.ValidateText(Value, "Bat Roost Potential Description", 0, 100)
			_BatRoostPotentialDescription = Value
			OnPropertyChanged("BatRoostPotentialDescription")
		End Set
	End Property
	Public Property BatRoostPotentialKey() As String
		Get
			Return _BatRoostPotentialKey
		End Get
		Set(ByVal Value As String)
			If _BatRoostPotentialKey = Value Then Return ' no change
			Validation.ValidateText(Value, "Bat Roost Potential Key", 0, 50)
			_BatRoostPotentialKey = Value
			OnPropertyChanged("BatRoostPotentialKey")
		End Set
	End Property

	Public Overrides Property IsDefault() As Boolean
		Get
			Return _IsDefault
		End Get
		Set(ByVal Value As Boolean)
			If _IsDefault = Value Then Return ' no change
			_IsDefault = Value
			OnPropertyChanged("IsDefault")
		End Set
	End Property
	Public Overrides Property IsDeleted() As Boolean
		Get
			Return _IsDeleted
		End Get
		Set(ByVal Value As Boolean)
			If _IsDeleted = Value Then Return ' no change
			_IsDeleted = Value
			OnPropertyChanged("IsDeleted")
		End Set
	End Property

	Public Property TS() As System.Byte()
		Get
			Return _TS
		End Get
		Set(ByVal Value As System.Byte())
			' Content comparison via CompareByteArray; a result of 0 leaves the field and raises
			' no event.
			If Validation.CompareByteArray(_TS, Value) = 0 Then Return ' no change
			_TS = Value
			OnPropertyChanged("TS")
		End Set
	End Property
	Public Property CreatedDate() As Date
		Get
			Return _CreatedDate
		End Get
		Set(ByVal Value As Date)
			If _CreatedDate = Value Then Return ' no change
			_CreatedDate = Value
			OnPropertyChanged("CreatedDate")
		End Set
	End Property
	Public Property CreatedByUserID() As Integer
		Get
			Return _CreatedByUserID
		End Get
		Set(ByVal Value As Integer)
			If _CreatedByUserID = Value Then Return ' no change
			_CreatedByUserID = Value
			OnPropertyChanged("CreatedByUserID")
		End Set
	End Property
	Public Property ModifiedDate() As Date
		Get
			Return _ModifiedDate
		End Get
		Set(ByVal Value As Date)
			If _ModifiedDate = Value Then Return ' no change
			_ModifiedDate = Value
			OnPropertyChanged("ModifiedDate")
		End Set
	End Property
	Public Property ModifiedByUserID() As Integer
		Get
			Return _ModifiedByUserID
		End Get
		Set(ByVal Value As Integer)
			If _ModifiedByUserID = Value Then Return ' no change
			_ModifiedByUserID = Value
			OnPropertyChanged("ModifiedByUserID")
		End Set
	End Property


#End Region '****************************************************************************************************************
#Region "API" '**************************************************************************************************************

	''' <summary>
	''' Copies ID and all ten declared fields into a new webApi.BatRoostPotential.
	''' </summary>
	Public Function GetAPIModel() As mivoNor.webApi.BatRoostPotential
		Dim api = New mivoNor.webApi.BatRoostPotential()

		api.id = Me.ID
		api.batRoostPotentialShortName = Me.BatRoostPotentialShortName
		api.batRoostPotentialDescription = Me.BatRoostPotentialDescription
		api.batRoostPotentialKey = Me.BatRoostPotentialKey
		api.isDefault = Me.IsDefault
		api.isDeleted = Me.IsDeleted
		api.tS = Me.TS
		api.createdDate = Me.CreatedDate
		api.createdByUserID = Me.CreatedByUserID
		api.modifiedDate = Me.ModifiedDate
		api.modifiedByUserID = Me.ModifiedByUserID

		Return api
	End Function
	Public Shared Function SetAPIModel(
    ByVal api As mivoNor.webApi.BatRoostPotential
    ) As BatRoostPotential
		Dim itm As BatRoostPotential = New BatRoostPotential
		Return SetAPIModel(api, itm)
	End Function
	Public Shared Function SetAPIModel(
	   ByVal api As mivoNor.webApi.BatRoostPotential, ByVal itm As BatRoostPotential
	   ) As BatRoostPotential
		' ID first, then the three length-checked text fields, then the flags, TS and audit
		' values, each through its setter with its own notification.
		itm.ID = api.id
		itm.BatRoostPotentialShortName = api.batRoostPotentialShortName
		itm.BatRoostPotentialDescription = api.batRoostPotentialDescription
		itm.BatRoostPotentialKey = api.batRoostPotentialKey
		itm.IsDefault = api.isDefault
		itm.IsDeleted = api.isDeleted
		itm.TS = api.tS
		itm.CreatedDate = api.createdDate
		itm.CreatedByUserID = api.createdByUserID
		itm.ModifiedDate = api.modifiedDate
		itm.ModifiedByUserID = api.modifiedByUserID

		' Returns the passed itm after filling it in place.
		Return itm
	End Function

#End Region ' ***


#Region "Collection Class" '*************************************************************************************************

	''' <summary>
	''' Empty abstract collection typed over the concrete BatRoostPotential.
	''' </summary>
	MustInherit Class Collection : Inherits IQStaticItem.Collection(Of BatRoostPotential)
	End Class

#End Region ' *

End Class
End Namespace
