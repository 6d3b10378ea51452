' Holds one species lookup entry: English and Latin names, a key, links to plant type, aging code,
' water demand and attribute, a broadleaf flag, an ultimate height, sort order and delete flag,
' plus TS and audit values. Each setter skips an unchanged value, runs Validation.ValidateText on
' the three text fields, stores the value and raises OnPropertyChanged. GetAPIModel copies every
' value into a new webApi.Species. SetAPIModel reads them back through the same setters into a new
' or a supplied Species. The nested Collection narrows IQStaticItem's collection to Species.
Imports System.Collections.ObjectModel
Imports arbUpdateModelClasses
Imports arbUpdateModelClasses.DBClasses

Namespace DBClasses

    Public MustInherit Class DBC_Species
        Inherits IQStaticItem

        ' member variables
        Private _SpeciesEnglish As String = ""
        Private _SpeciesLatin As String = ""
        Private _SpeciesKey As String = ""
        Private _PlantTypeID As Integer?
        ''' <summary>
        ''' New species default to broadleaf, so a record whose flag is never set reports True.
        ''' </summary>
        Private _IsBroadleaf As Boolean = True
        ''' <summary>
        ''' UltimateHeight starts at 0 and has no range check in its setter, so negative values are
        ''' stored as given. Because NaN never equals itself under =, re-setting NaN notifies every
        ''' time.
        ''' </summary>
        Private _UltimateHeight As Double
        Private _AgingCodeID As Integer?
        Private _WaterDemandID As Integer?
        ''' <summary>
        ''' Unlike the other link IDs this one is a plain Integer, so an unset value is 0 rather
        ''' than Nothing, and GetAPIModel sends 0.
        ''' </summary>
        Private _SpeciesAttributeID As Integer
        Private _SortOrder As Integer?
        Private _IsDeleted As Boolean
        Private _TS() As Byte
        Private _CreatedDate As DateTime = Now
        ''' <summary>
        ''' The user IDs default to 1 and both dates to the construction time. SetAPIModel replaces
        ''' all four.
        ''' </summary>
        Private _CreatedByUserID As Integer = 1
        Private _ModifiedDate As DateTime = Now
        Private _ModifiedByUserID As Integer = 1

        ' properties
        Public Property SpeciesEnglish() As String
            Get
                Return _SpeciesEnglish
            End Get
            Set(ByVal value As String)
                If _SpeciesEnglish = value Then Exit Property
                ' The English and Latin names are each passed the bound 200, twice the description
                ' limit in the soil classes. The key is passed 50.
                Validation.ValidateText(value, "Species English", 0, 200)
                _SpeciesEnglish = value
                OnPropertyChanged("SpeciesEnglish")
            End Set
        End Property

        Public Property SpeciesLatin() As String
            Get
                Return _SpeciesLatin
            End Get
            Set(ByVal value As String)
                If _SpeciesLatin = value Then Exit Property
                Validation.ValidateText(value, "Species Latin", 0, 200)
                _SpeciesLatin = value
                OnPropertyChanged("SpeciesLatin")
            End Set
        End Property

        Public Property SpeciesKey() As String
            Get
                Return _SpeciesKey
            End Get
            Set(ByVal value As String)
                If _SpeciesKey = value Then Exit Property
                Validation.ValidateText(value, "Species Key", 0, 50)
                _SpeciesKey = value
                OnPropertyChanged("SpeciesKey")
            End Set
        End Property

        Public Property PlantTypeID() As Integer?
            Get
                Return _PlantTypeID
            End Get
            Set(ByVal value As Integer?)
                ' Nullable Equals counts two Nothing values as equal, so clearing a link that is
                ' already empty raises nothing.
                If _PlantTypeID.Equals(value) Then Exit Property
                _PlantTypeID = value
                OnPropertyChanged("PlantTypeID")
            End Set
        End Property

        Public Property IsBroadleaf() As Boolean
            Get
                Return _IsBroadleaf
            End Get
            Set(ByVal value As Boolean)
                If _IsBroadleaf = value Then Exit Property
                _IsBroadleaf = value
                OnPropertyChanged("IsBroadleaf")
            End Set
        End Property

        Public Property UltimateHeight() As Double
            Get
                Return _UltimateHeight
            End Get
            Set(ByVal value As Double)
                If _UltimateHeight = value Then Exit Property
                _UltimateHeight = value
                OnPropertyChanged("UltimateHeight")
            End Set
        End Property

        Public Property AgingCodeID() As Integer?
            Get
                Return _AgingCodeID
            End Get
            Set(ByVal value As Integer?)
                If _AgingCodeID.Equals(value) Then Exit Property
                _AgingCodeID = value
                OnPropertyChanged("AgingCodeID")
            End Set
        End Property

        Public Property WaterDemandID() As Integer?
            Get
                Return _WaterDemandID
            End Get
            Set(ByVal value As Integer?)
                If _WaterDemandID.Equals(value) Then Exit Property
                _WaterDemandID = value
                OnPropertyChanged("WaterDemandID")
            End Set
        End Property

        Public Property SpeciesAttributeID() As Integer
            Get
                Return _SpeciesAttributeID
            End Get
            Set(ByVal value As Integer)
                If _SpeciesAttributeID = value Then Exit Property
                _SpeciesAttributeID = value
                OnPropertyChanged("SpeciesAttributeID")
            End Set
        End Property

        ''' <summary>
        ''' This overrides the base SortOrder as an Integer?, so an entry can have no order at all.
        ''' Nothing against Nothing counts as equal and skips the notification.
        ''' </summary>
        Public Overrides Property SortOrder() As Integer?
            Get
                Return _SortOrder
            End Get
            Set(ByVal value As Integer?)
                If _SortOrder.Equals(value) Then Exit Property
                _SortOrder = value
                OnPropertyChanged("SortOrder")
            End Set
        End Property

        ''' <summary>
        ''' This overrides the base member so that IQStaticItem code reads this flag. The setter
        ''' only flips the value and notifies.
        ''' </summary>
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

        Public Property TS() As Byte()
            Get
                Return _TS
            End Get
            Set(ByVal value() As Byte)
                ' A 0 result from CompareByteArray means equal bytes and leaves the stored array
                ' untouched. Otherwise the caller's array is kept by reference.
                If Validation.CompareByteArray(_TS, value) = 0 Then Exit Property
                _TS = value
                OnPropertyChanged("TS")
            End Set
        End Property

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
        ''' Each call builds a new webApi.Species and copies all seventeen values. TS is shared by
        ''' reference with the new model.
        ''' </summary>
        Public Function GetAPIModel() As webApi.Species
            Dim apiM As New webApi.Species
            With apiM
                .id = Me.ID
                .speciesEnglish = Me.SpeciesEnglish
                .speciesLatin = Me.SpeciesLatin
                .speciesKey = Me.SpeciesKey
                .plantTypeID = Me.PlantTypeID
                .isBroadleaf = Me.IsBroadleaf
                .ultimateHeight = Me.UltimateHeight
                .agingCodeID = Me.AgingCodeID
                .waterDemandID = Me.WaterDemandID
                .speciesAttributeID = Me.SpeciesAttributeID
                .sortOrder = Me.SortOrder
                .isDeleted = Me.IsDeleted
                .tS = Me.TS
                .createdDate = Me.CreatedDate
                .createdByUserID = Me.CreatedByUserID
                .modifiedDate = Me.ModifiedDate
                .modifiedByUserID = Me.ModifiedByUserID
            End With
            Return apiM
        End Function

        ''' <summary>
        ''' Starts from a new Species, so the broadleaf True and user 1 defaults are overwritten by
        ''' whatever the API carries.
        ''' </summary>
        Public Shared Function SetAPIModel(ByVal api As webApi.Species) As Species
            Dim itm As New Species
            Return SetAPIModel(api, itm)
        End Function

        ''' <summary>
        ''' Assigns through the setters in the order shown and returns itm. If a text check throws,
        ''' for example on SpeciesLatin, then ID and SpeciesEnglish are already changed and
        ''' everything below keeps its old value.
        ''' </summary>
        Public Shared Function SetAPIModel(ByVal api As webApi.Species, ByVal itm As Species) As Species
            With itm
                .ID = api.id
                .SpeciesEnglish = api.speciesEnglish
                .SpeciesLatin = api.speciesLatin
                .SpeciesKey = api.speciesKey
                .PlantTypeID = api.plantTypeID
                .IsBroadleaf = api.isBroadleaf
                .UltimateHeight = api.ultimateHeight
                .AgingCodeID = api.agingCodeID
                .WaterDemandID = api.waterDemandID
                .SpeciesAttributeID = api.speciesAttributeID
                .SortOrder = api.sortOrder
                .IsDeleted = api.isDeleted
                .TS = api.tS
                .CreatedDate = api.createdDate
                .CreatedByUserID = api.createdByUserID
                .ModifiedDate = api.modifiedDate
                .ModifiedByUserID = api.modifiedByUserID
            End With
            Return itm
        End Function

        ''' <summary>
        ''' Shadows the base nested Collection so that DBC_Species.Collection is typed to Species.
        ''' It can only be created through a derived class.
        ''' </summary>
        Public MustInherit Shadows Class Collection
            Inherits IQStaticItem.Collection(Of Species)
        End Class

    End Class

End Namespace
