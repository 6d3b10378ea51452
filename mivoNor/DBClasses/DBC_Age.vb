' Base classes for two static reference records, age categories and ages. Each holds text codes,
' default and deleted flags, a TS byte array and created/modified audit stamps. Each setter other
' than TS stores and raises OnPropertyChanged only when the new value differs from the stored one,
' so assigning the same value again is silent; text setters also run Validation.ValidateText
' first. GetAPIModel flattens a record into its webApi model, and the SetAPIModel pair goes the
' other way through those same setters, so incoming data is validated and change-notified field by
' field. Each class nests an abstract Collection over its concrete type.
Imports System.ComponentModel
Imports mivoNor.webApi

Namespace DBClasses
''' <summary>
''' Age-category record; IsDefault and IsDeleted override members of IQStaticItem.
''' </summary>
Public MustInherit Class DBC_AgeCategory
    Inherits IQStaticItem

    ''' <summary>
    ''' Backing fields are written directly only by the constructor, so setting the defaults raises
    ''' no change notifications; every later write in this class goes through the properties.
    ''' </summary>
    Private _AgeCategoryShortName As String
    Private _AgeCategoryDescription As String
    Private _AgeCategoryKey As String
    Private _IsDefault As Boolean
    Private _IsDeleted As Boolean
    Private _TS As Byte()
    Private _CreatedDate As Date
    Private _CreatedByUserID As Integer
    Private _ModifiedDate As Date
    Private _ModifiedByUserID As Integer

    ''' <summary>
    ''' Starts a new record with empty strings rather than Nothing, both stamps at the current local
    ''' time and both user IDs at 1. IsDefault and IsDeleted start False, and TS stays Nothing.
    ''' </summary>
    Protected Sub New()

        _AgeCategoryShortName = ""
        _AgeCategoryDescription = ""
        _AgeCategoryKey = ""

        _CreatedDate = Now()
        _CreatedByUserID = 1
        _ModifiedDate = Now()
        _ModifiedByUserID = 1
    End Sub

    Public Property AgeCategoryShortName() As String

        Get

            Return _AgeCategoryShortName
        End Get
        Set(ByVal Value As String)

            ' VB string comparison treats Nothing as equal to "", so assigning Nothing to an empty
            ' name is ignored and never reaches validation.
            If _AgeCategoryShortName <> Value Then
                ' Validation runs before the store, so if it throws, the old value is kept and no
                ' PropertyChanged is raised; the bounds passed here are 0 and 50.
                Validation.ValidateText(Value, "Age Category Short Name", 0, 50)
                _AgeCategoryShortName = Value
                OnPropertyChanged("AgeCategoryShortName")
            End If
        End Set
    End Property
    Public Property AgeCategoryDescription() As String

        Get

            Return _AgeCategoryDescription
        End Get
        Set(ByVal Value As String)

            If _AgeCategoryDescription <> Value Then
                ' The description is checked against bounds 0 and 100, wider than the 50 used for
                ' the short name and key.
                Validation.ValidateText(Value, "Age Category Description", 0, 100)
                _AgeCategoryDescription = Value
                OnPropertyChanged("AgeCategoryDescription")
            End If
        End Set
    End Property
    Public Property AgeCategoryKey() As String

        Get

            Return _AgeCategoryKey
        End Get
        Set(ByVal Value As String)

            If _AgeCategoryKey <> Value Then
                Validation.ValidateText(Value, "Age Category Key", 0, 50)
                _AgeCategoryKey = Value
                OnPropertyChanged("AgeCategoryKey")
            End If
        End Set
    End Property
    Public Overrides Property IsDefault() As Boolean

        Get

            Return _IsDefault
        End Get
        Set(ByVal Value As Boolean)


            ' Flags notify only on a real flip; for example, setting False when the flag is
            ' already False raises nothing.
            If _IsDefault <> Value Then
                _IsDefault = Value
                OnPropertyChanged("IsDefault")
            End If
        End Set
    End Property
    Public Overrides Property IsDeleted() As Boolean

        Get

            Return _IsDeleted
        End Get
        Set(ByVal Value As Boolean)


            If _IsDeleted <> Value Then
                _IsDeleted = Value
                OnPropertyChanged("IsDeleted")
            End If
        End Set
    End Property
    Public Property TS() As Byte()

        Get

            Return _TS
        End Get
        Set(ByVal Value As Byte())


            ' Unlike the other setters, storing and notifying here depend on
            ' Validation.CompareByteArray returning True for the stored and incoming arrays, not
            ' on a plain inequality.
            If Validation.CompareByteArray(_TS, Value) Then
                _TS = Value
                OnPropertyChanged("TS")
            End If
        End Set
    End Property
    Public Property CreatedDate() As Date

        Get

            Return _CreatedDate
        End Get
        Set(ByVal Value As Date)


            ' Dates compare by exact ticks, so a value that differs by only a millisecond still
            ' counts as a change and notifies.
            If _CreatedDate <> Value Then
                _CreatedDate = Value
                OnPropertyChanged("CreatedDate")
            End If
        End Set
    End Property
    Public Property CreatedByUserID() As Integer

        Get

            Return _CreatedByUserID
        End Get
        Set(ByVal Value As Integer)


            If _CreatedByUserID <> Value Then
                _CreatedByUserID = Value
                OnPropertyChanged("CreatedByUserID")
            End If
        End Set
    End Property
    Public Property ModifiedDate() As Date

        Get

            Return _ModifiedDate
        End Get
        Set(ByVal Value As Date)


            If _ModifiedDate <> Value Then
                _ModifiedDate = Value
                OnPropertyChanged("ModifiedDate")
            End If
        End Set
    End Property
    Public Property ModifiedByUserID() As Integer

        Get

            Return _ModifiedByUserID
        End Get
        Set(ByVal Value As Integer)


            If _ModifiedByUserID <> Value Then
                _ModifiedByUserID = Value
                OnPropertyChanged("ModifiedByUserID")
            End If
        End Set
    End Property


    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '' Public Methods
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

    Public Function GetAPIModel() As webApi.AgeCategory
        ' Copies every property, including TS and the audit stamps, into a new webApi.AgeCategory;
        ' this record itself is not changed.
        Dim retModel As New webApi.AgeCategory
        retModel.id = Me.ID
        retModel.ageCategoryShortName = Me.AgeCategoryShortName
        retModel.ageCategoryDescription = Me.AgeCategoryDescription
        retModel.ageCategoryKey = Me.AgeCategoryKey
        retModel.isDefault = Me.IsDefault
        retModel.isDeleted = Me.IsDeleted
        retModel.tS = Me.TS
        retModel.createdDate = Me.CreatedDate
        retModel.createdByUserID = Me.CreatedByUserID
        retModel.modifiedDate = Me.ModifiedDate
        retModel.modifiedByUserID = Me.ModifiedByUserID
        Return retModel
    End Function

    ''' <summary>
    ''' Builds a fresh AgeCategory and fills it through the two-argument overload, so API values
    ''' overwrite the constructor defaults.
    ''' </summary>
    Public Shared Function SetAPIModel(api As webApi.AgeCategory) As AgeCategory
        Dim retItm As New AgeCategory
        Return SetAPIModel(api, retItm)
    End Function

    Public Shared Function SetAPIModel(api As webApi.AgeCategory, itm As AgeCategory) As AgeCategory
        ' Values go through the property setters in this order, so only fields that really differ
        ' from itm raise PropertyChanged. If a text setter's validation throws, the fields before
        ' it are already updated and the rest are not.
        itm.ID = api.id
        itm.AgeCategoryShortName = api.ageCategoryShortName
        itm.AgeCategoryDescription = api.ageCategoryDescription
        itm.AgeCategoryKey = api.ageCategoryKey
        itm.IsDefault = api.isDefault
        itm.IsDeleted = api.isDeleted
        ' Whether api.tS is stored depends on the CompareByteArray test inside the TS setter.
        itm.TS = api.tS
        itm.CreatedDate = api.createdDate
        itm.CreatedByUserID = api.createdByUserID
        itm.ModifiedDate = api.modifiedDate
        itm.ModifiedByUserID = api.modifiedByUserID
        Return itm
    End Function


    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '' Collection Class
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public MustInherit Class Collection
        Inherits IQStaticItem.Collection(Of AgeCategory)

        '''''''''''''''''''''''''''''''''''''''''''''''''

        Protected Sub New()
            ' Because the constructor is protected, the collection can only be created through a
            ' derived type.
            MyBase.New()
        End Sub
    End Class

End Class
''' <summary>
''' Age record with the same shape as DBC_AgeCategory, using Age-prefixed text fields plus
''' DefaultMaximumTrunkSize.
''' </summary>
Public MustInherit Class DBC_Age
    Inherits IQStaticItem

    Private _AgeShortName As String
    Private _AgeDescription As String
    Private _AgeKey As String
    Private _IsDefault As Boolean
    Private _IsDeleted As Boolean
    ''' <summary>
    ''' Starts at 0 because the constructor leaves it unset.
    ''' </summary>
    Private _DefaultMaximumTrunkSize As Integer
    Private _TS As Byte()
    Private _CreatedDate As Date
    Private _CreatedByUserID As Integer
    Private _ModifiedDate As Date
    Private _ModifiedByUserID As Integer

    ''' <summary>
    ''' Same defaults as the age-category constructor: empty text, current time for both stamps and
    ''' user ID 1, with no notifications.
    ''' </summary>
    Protected Sub New()

        _AgeShortName = ""
        _AgeDescription = ""
        _AgeKey = ""

        _CreatedDate = Now()
        _CreatedByUserID = 1
        _ModifiedDate = Now()
        _ModifiedByUserID = 1
    End Sub

    Public Property AgeShortName() As String

        Get

            Return _AgeShortName
        End Get
        Set(ByVal Value As String)

            If _AgeShortName <> Value Then
                Validation.ValidateText(Value, "Age Short Name", 0, 50)
                _AgeShortName = Value
                OnPropertyChanged("AgeShortName")
            End If
        End Set
    End Property
    Public Property AgeDescription() As String

        Get

            Return _AgeDescription
        End Get
        Set(ByVal Value As String)

            If _AgeDescription <> Value Then
                ' Bounds here are 0 and 100, compared with 0 and 50 for AgeShortName and AgeKey.
                Validation.ValidateText(Value, "Age Description", 0, 100)
                _AgeDescription = Value
                OnPropertyChanged("AgeDescription")
            End If
        End Set
    End Property
    Public Property AgeKey() As String

        Get

            Return _AgeKey
        End Get
        Set(ByVal Value As String)

            If _AgeKey <> Value Then
                Validation.ValidateText(Value, "Age Key", 0, 50)
                _AgeKey = Value
                OnPropertyChanged("AgeKey")
            End If
        End Set
    End Property
    Public Overrides Property IsDefault() As Boolean

        Get

            Return _IsDefault
        End Get
        Set(ByVal Value As Boolean)


            If _IsDefault <> Value Then
                _IsDefault = Value
                OnPropertyChanged("IsDefault")
            End If
        End Set
    End Property
    Public Overrides Property IsDeleted() As Boolean

        Get

            Return _IsDeleted
        End Get
        Set(ByVal Value As Boolean)


            If _IsDeleted <> Value Then
                _IsDeleted = Value
                OnPropertyChanged("IsDeleted")
            End If
        End Set
    End Property
    Public Property DefaultMaximumTrunkSize() As Integer

        Get

            Return _DefaultMaximumTrunkSize
        End Get
        Set(ByVal Value As Integer)


            ' Any Integer is accepted, including 0 and negatives; only a change from the stored
            ' value triggers notification.
            If _DefaultMaximumTrunkSize <> Value Then
                _DefaultMaximumTrunkSize = Value
                OnPropertyChanged("DefaultMaximumTrunkSize")
            End If
        End Set
    End Property
    Public Property TS() As Byte()

        Get

            Return _TS
        End Get
        Set(ByVal Value As Byte())


            ' As in the age-category TS, the store happens only when CompareByteArray returns
            ' True.
            If Validation.CompareByteArray(_TS, Value) Then
                _TS = Value
                OnPropertyChanged("TS")
            End If
        End Set
    End Property
    Public Property CreatedDate() As Date

        Get

            Return _CreatedDate
        End Get
        Set(ByVal Value As Date)


            If _CreatedDate <> Value Then
                _CreatedDate = Value
                OnPropertyChanged("CreatedDate")
            End If
        End Set
    End Property
    Public Property CreatedByUserID() As Integer

        Get

            Return _CreatedByUserID
        End Get
        Set(ByVal Value As Integer)


            If _CreatedByUserID <> Value Then
                _CreatedByUserID = Value
                OnPropertyChanged("CreatedByUserID")
            End If
        End Set
    End Property
    Public Property ModifiedDate() As Date

        Get

            Return _ModifiedDate
        End Get
        Set(ByVal Value As Date)


            If _ModifiedDate <> Value Then
                _ModifiedDate = Value
                OnPropertyChanged("ModifiedDate")
            End If
        End Set
    End Property
    Public Property ModifiedByUserID() As Integer

        Get

            Return _ModifiedByUserID
        End Get
        Set(ByVal Value As Integer)


            If _ModifiedByUserID <> Value Then
                _ModifiedByUserID = Value
                OnPropertyChanged("ModifiedByUserID")
            End If
        End Set
    End Property


    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '' Public Methods
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

    Public Function GetAPIModel() As webApi.Age
        ' Mirrors the age-category mapping and also carries defaultMaximumTrunkSize.
        Dim retModel As New webApi.Age
        retModel.id = Me.ID
        retModel.ageShortName = Me.AgeShortName
        retModel.ageDescription = Me.AgeDescription
        retModel.ageKey = Me.AgeKey
        retModel.isDefault = Me.IsDefault
        retModel.isDeleted = Me.IsDeleted
        retModel.defaultMaximumTrunkSize = Me.DefaultMaximumTrunkSize
        retModel.tS = Me.TS
        retModel.createdDate = Me.CreatedDate
        retModel.createdByUserID = Me.CreatedByUserID
        retModel.modifiedDate = Me.ModifiedDate
        retModel.modifiedByUserID = Me.ModifiedByUserID
        Return retModel
    End Function

    Public Shared Function SetAPIModel(api As webApi.Age) As Age
        Dim retItm As New Age
        Return SetAPIModel(api, retItm)
    End Function

    ''' <summary>
    ''' The trunk size is copied with no range check, while the three text fields are validated on
    ''' the way in. If one throws, the earlier fields are already set.
    ''' </summary>
    Public Shared Function SetAPIModel(api As webApi.Age, itm As Age) As Age
        itm.ID = api.id
        itm.AgeShortName = api.ageShortName
        itm.AgeDescription = api.ageDescription
        itm.AgeKey = api.ageKey
        itm.IsDefault = api.isDefault
        itm.IsDeleted = api.isDeleted
        itm.DefaultMaximumTrunkSize = api.defaultMaximumTrunkSize
        itm.TS = api.tS
        itm.CreatedDate = api.createdDate
        itm.CreatedByUserID = api.createdByUserID
        itm.ModifiedDate = api.modifiedDate
        itm.ModifiedByUserID = api.modifiedByUserID
        Return itm
    End Function


    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '' Collection Class
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public MustInherit Class Collection
        Inherits IQStaticItem.Collection(Of Age)

        '''''''''''''''''''''''''''''''''''''''''''''''''

        Protected Sub New()
            MyBase.New()
        End Sub


    End Class

End Class
End Namespace
