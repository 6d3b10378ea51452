' Defines two abstract data classes: a setting key with a description, a type number and a default
' value, and a setting value tied to a key and an optional user number. Each setter returns early
' when the new value equals the stored one. Otherwise it runs any length check, stores the value
' and raises OnPropertyChanged with the property's name. GetAPIModel copies the fields into a new
' webApi object, and the shared SetAPIModel pair copies one back through those same setters, into
' either a fresh concrete instance or one the caller supplies.
Imports mivoNor.webApi

Namespace DBClasses
Public MustInherit Class DBC_ArbEvolveSettingKey : Inherits IQItem

#Region "Declarations" '******************************************************************************************************

   ''' <summary>
   ''' String fields start as "" rather than Nothing. VB's string = treats Nothing and "" as equal,
   ''' so assigning Nothing to a fresh instance hits the no-change return and leaves "" in place.
   ''' </summary>
   Private _SettingKey As String = ""
   Private _SettingDescription As String = ""
   Private _SettingType As Integer
   Private _DefaultValue As String = ""

#End Region '****************************************************************************************************************

#Region "Properties" '********************************************************************************************************

   Public Property SettingKey() As String
      Get
         Return _SettingKey
      End Get
      Set(ByVal Value As String)
         ' The no-change test runs before validation, so re-assigning the current value skips
         ' Validation.ValidateText and raises no notification.
         If _SettingKey = Value Then Return ' no change
         ' Checked with bounds 0 and 100 before the field is written. SettingDescription and
         ' DefaultValue below get no such check.
         Validation.ValidateText(Value, "Setting Key", 0, 100)
         _SettingKey = Value
         OnPropertyChanged("SettingKey")
      End Set
   End Property

   Public Property SettingDescription() As String
      Get
         Return _SettingDescription
      End Get
      Set(ByVal Value As String)
         If _SettingDescription = Value Then Return ' no change
         _SettingDescription = Value
         OnPropertyChanged("SettingDescription")
      End Set
   End Property

   Public Property SettingType() As Integer
      Get
         Return _SettingType
      End Get
      Set(ByVal Value As Integer)
         If _SettingType = Value Then Return ' no change
         _SettingType = Value
         OnPropertyChanged("SettingType")
      End Set
   End Property

   Public Property DefaultValue() As String
      Get
         Return _DefaultValue
      End Get
      Set(ByVal Value As String)
         If _DefaultValue = Value Then Return ' no change
         _DefaultValue = Value
         OnPropertyChanged("DefaultValue")
      End Set
   End Property
#End Region '****************************************************************************************************************
#Region "API" '**************************************************************************************************************

   ''' <summary>
   ''' Builds a new transfer object filled from this instance, with ID taken from the base class.
   ''' Nothing on this instance changes.
   ''' </summary>
   Public Function GetAPIModel() As mivoNor.webApi.ArbEvolveSettingKey
      Dim api = New mivoNor.webApi.ArbEvolveSettingKey()

      api.id = Me.ID
      api.settingKey = Me.SettingKey
      api.settingDescription = Me.SettingDescription
      api.settingType = Me.SettingType
      api.defaultValue = Me.DefaultValue

      Return api
   End Function

   ''' <summary>
   ''' Makes a new concrete ArbEvolveSettingKey and hands it to the two-argument overload, so both
   ''' paths fill fields identically.
   ''' </summary>
   Public Shared Function SetAPIModel(
         ByVal api As mivoNor.webApi.ArbEvolveSettingKey
         ) As ArbEvolveSettingKey
      Dim itm As ArbEvolveSettingKey = New ArbEvolveSettingKey
		Return SetAPIModel(api, itm)
   End Function
   Public Shared Function SetAPIModel(
         ByVal api As mivoNor.webApi.ArbEvolveSettingKey, ByVal itm As ArbEvolveSettingKey
         ) As ArbEvolveSettingKey

      ' Fields go through the property setters in this order, so ID is already on itm when
      ' SettingKey's check runs. Each value that differs from itm's current one raises its own
      ' change notification.
      itm.ID = api.id
      itm.SettingKey = api.settingKey
      itm.SettingDescription = api.settingDescription
      itm.SettingType = api.settingType
      itm.DefaultValue = api.defaultValue

		' Returns the same itm that was passed in, now filled in place.
		Return itm
   End Function


#End Region ' ***
#Region "Collection Class" '*************************************************************************************************

   ''' <summary>
   ''' Empty abstract collection typed over the concrete ArbEvolveSettingKey; its behaviour comes
   ''' from IQItem.Collection.
   ''' </summary>
   MustInherit Class Collection : Inherits IQItem.Collection(Of ArbEvolveSettingKey)
	End Class

#End Region ' *
End Class
End Namespace

Namespace DBClasses
Public MustInherit Class DBC_ArbEvolveSetting : Inherits IQStaticItem

#Region "Declarations" '******************************************************************************************************

   Private _SettingKey As String = ""
   Private _SettingValue As String = ""
   ''' <summary>
   ''' Nullable, so Nothing (no user number) is distinct from 0.
   ''' </summary>
   Private _UserID As Integer?

#End Region '****************************************************************************************************************

#Region "Properties" '********************************************************************************************************

   Public Property SettingKey() As String
      Get
         Return _SettingKey
      End Get
      Set(ByVal Value As String)
         If _SettingKey = Value Then Return ' no change
         Validation.ValidateText(Value, "Setting Key", 0, 100)
         _SettingKey = Value
         OnPropertyChanged("SettingKey")
      End Set
   End Property

   Public Property SettingValue() As String
      Get
         Return _SettingValue
      End Get
      Set(ByVal Value As String)
         If _SettingValue = Value Then Return ' no change
         _SettingValue = Value
         OnPropertyChanged("SettingValue")
      End Set
   End Property

   Public Property UserID() As Integer?
      Get
         Return _UserID
      End Get
      Set(ByVal Value As Integer?)
         ' Equals is used instead of = because = on two Nullable(Of Integer) values yields Nothing
         ' when either side is empty, and If treats that as false. With Equals, Nothing against
         ' Nothing is no change, while Nothing against 5, or 5 against 7, goes on to store and
         ' notify.
         If _UserID.Equals(Value) Then Return ' no change
         _UserID = Value
         OnPropertyChanged("UserID")
      End Set
   End Property

#End Region '****************************************************************************************************************
#Region "API" '**************************************************************************************************************

	Public Function GetAPIModel() As mivoNor.webApi.ArbEvolveSetting
		Dim api = New mivoNor.webApi.ArbEvolveSetting()

		api.id = Me.ID
		api.settingKey = Me.SettingKey
		api.settingValue = Me.SettingValue
		api.userID = Me.UserID

		Return api
	End Function
	Public Shared Function SetAPIModel(
         ByVal api As mivoNor.webApi.ArbEvolveSetting
         ) As ArbEvolveSetting
		Dim itm As ArbEvolveSetting = New ArbEvolveSetting
		Return SetAPIModel(api, itm)
	End Function
	Public Shared Function SetAPIModel(
         ByVal api As mivoNor.webApi.ArbEvolveSetting, ByVal itm As ArbEvolveSetting
         ) As ArbEvolveSetting
		' ID is set first, then SettingKey with its length check, then the value and user number
		' through their setters; the passed itm is returned.
		itm.ID = api.id
		itm.SettingKey = api.settingKey
		itm.SettingValue = api.settingValue
		itm.UserID = api.userID

		Return itm
	End Function

#End Region ' ***
#Region "Collection Class" '*************************************************************************************************

	''' <summary>
	''' Empty abstract collection typed over the concrete ArbEvolveSetting, built on
	''' IQStaticItem.Collection.
	''' </summary>
	MustInherit Class Collection : Inherits IQStaticItem.Collection(Of ArbEvolveSetting)
	End Class

#End Region ' *
End Class

End Namespace
