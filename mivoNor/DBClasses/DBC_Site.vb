' Holds one site record as a mutable object whose fields each sit behind a property. Every setter
' leaves early when the new value matches the stored one, calls Validation.ValidateText on the
' length-limited text fields, stores the value, and then calls OnPropertyChanged with the
' property's name. GetAPIModel copies every property into a new webApi.Site to send out. The two
' SetAPIModel overloads do the reverse: they feed a webApi.Site back through the same setters, so
' the checks and notifications also run when data comes in. The nested Collection gives derived
' code a collection narrowed to Site on top of IQStaticItem's collection.
Imports System.Collections.ObjectModel
Imports arbUpdateModelClasses
Imports arbUpdateModelClasses.DBClasses

Namespace DBClasses

    Public MustInherit Class DBC_Site
        Inherits IQStaticItem

        ' member variables
        Private _SiteGUID As Guid?
        ''' <summary>
        ''' Text fields start as empty strings rather than Nothing. VB's string = treats Nothing and
        ''' "" as equal, so a setter handed Nothing while the field still holds "" exits early and
        ''' the field stays "". Nothing is stored only when the field held other text before.
        ''' </summary>
        Private _SiteName As String = ""
        Private _Location As String = ""
        Private _Address1 As String = ""
        Private _Address2 As String = ""
        Private _Address3 As String = ""
        Private _Address4 As String = ""
        Private _PostCode As String = ""
        Private _LocationNotes As String = ""
        ''' <summary>
        ''' The link IDs are Integer? so that an unset link stays Nothing instead of 0. Their
        ''' setters compare with Nullable Equals, under which two Nothing values count as equal and
        ''' raise no change.
        ''' </summary>
        Private _RiskRatingID As Integer?
        Private _ResponsibleTeamID As Integer?
        Private _OrganisationID As Integer?
        Private _SoilTypeID As Integer?
        Private _IsConservationArea As Boolean
        ''' <summary>
        ''' A new site starts with CTIRating 100, not 0. GetAPIModel sends that 100 out unless a
        ''' setter or SetAPIModel has replaced it.
        ''' </summary>
        Private _CTIRating As Double = 100
        Private _MapFileName As String = ""
        Private _ImageFileName As String = ""
        Private _SiteMapLocation As String = ""
        Private _GridReference As String = ""
        Private _IsDeleted As Boolean
        ''' <summary>
        ''' TS is kept as a byte array. VB's = is not defined for arrays, so its setter decides
        ''' sameness through Validation.CompareByteArray instead.
        ''' </summary>
        Private _TS() As Byte
        ''' <summary>
        ''' CreatedDate and ModifiedDate take the clock time when the object is built. SetAPIModel
        ''' overwrites them with the incoming values.
        ''' </summary>
        Private _CreatedDate As DateTime = Now
        ''' <summary>
        ''' The user IDs start at 0 here. The lookup classes in this folder start theirs at 1.
        ''' </summary>
        Private _CreatedByUserID As Integer
        Private _ModifiedDate As DateTime = Now
        Private _ModifiedByUserID As Integer

        ' properties
        Public Property SiteGUID() As Guid?
            Get
                Return _SiteGUID
            End Get
            Set(ByVal value As Guid?)
                ' Nullable Equals returns true for two Nothing values or for equal GUIDs. In both
                ' cases the setter leaves here without raising a change for a no-op assignment.
                If _SiteGUID.Equals(value) Then Exit Property
                _SiteGUID = value
                OnPropertyChanged("SiteGUID")
            End Set
        End Property

        Public Property SiteName() As String
            Get
                Return _SiteName
            End Get
            Set(ByVal value As String)
                ' The early exit comes before validation, so re-assigning the current name is
                ' neither checked again nor notified.
                If _SiteName = value Then Exit Property
                ' The check runs before the store and is passed the label and the bounds 0 and
                ' 400. If it raises an exception, the old name stays and no notification fires.
                Validation.ValidateText(value, "Site Name", 0, 400)
                _SiteName = value
                OnPropertyChanged("SiteName")
            End Set
        End Property

        Public Property Location() As String
            Get
                Return _Location
            End Get
            Set(ByVal value As String)
                ' Location has no length check in its setter, and neither do LocationNotes,
                ' MapFileName, ImageFileName and SiteMapLocation. Text of any length is stored as
                ' given.
                If _Location = value Then Exit Property
                _Location = value
                OnPropertyChanged("Location")
            End Set
        End Property

        Public Property Address1() As String
            Get
                Return _Address1
            End Get
            Set(ByVal value As String)
                If _Address1 = value Then Exit Property
                ' Address1 through Address4 are each passed the same bounds, 0 and 100, so
                ' changing one line's limit leaves the other three as they were.
                Validation.ValidateText(value, "Address 1", 0, 100)
                _Address1 = value
                OnPropertyChanged("Address1")
            End Set
        End Property

        Public Property Address2() As String
            Get
                Return _Address2
            End Get
            Set(ByVal value As String)
                If _Address2 = value Then Exit Property
                Validation.ValidateText(value, "Address 2", 0, 100)
                _Address2 = value
                OnPropertyChanged("Address2")
            End Set
        End Property

        Public Property Address3() As String
            Get
                Return _Address3
            End Get
            Set(ByVal value As String)
                If _Address3 = value Then Exit Property
                Validation.ValidateText(value, "Address 3", 0, 100)
                _Address3 = value
                OnPropertyChanged("Address3")
            End Set
        End Property

        Public Property Address4() As String
            Get
                Return _Address4
            End Get
            Set(ByVal value As String)
                If _Address4 = value Then Exit Property
                Validation.ValidateText(value, "Address 4", 0, 100)
                _Address4 = value
                OnPropertyChanged("Address4")
            End Set
        End Property

        Public Property PostCode() As String
            Get
                Return _PostCode
            End Get
            Set(ByVal value As String)
                If _PostCode = value Then Exit Property
                ' PostCode is passed the smallest upper bound in this class, 10, against 100 for
                ' the address lines and 400 for the name.
                Validation.ValidateText(value, "Post Code", 0, 10)
                _PostCode = value
                OnPropertyChanged("PostCode")
            End Set
        End Property

        Public Property LocationNotes() As String
            Get
                Return _LocationNotes
            End Get
            Set(ByVal value As String)
                If _LocationNotes = value Then Exit Property
                _LocationNotes = value
                OnPropertyChanged("LocationNotes")
            End Set
        End Property

        Public Property RiskRatingID() As Integer?
            Get
                Return _RiskRatingID
            End Get
            Set(ByVal value As Integer?)
                If _RiskRatingID.Equals(value) Then Exit Property
                _RiskRatingID = value
                OnPropertyChanged("RiskRatingID")
            End Set
        End Property

        Public Property ResponsibleTeamID() As Integer?
            Get
                Return _ResponsibleTeamID
            End Get
            Set(ByVal value As Integer?)
                If _ResponsibleTeamID.Equals(value) Then Exit Property
                _ResponsibleTeamID = value
                OnPropertyChanged("ResponsibleTeamID")
            End Set
        End Property

        Public Property OrganisationID() As Integer?
            Get
                Return _OrganisationID
            End Get
            Set(ByVal value As Integer?)
                If _OrganisationID.Equals(value) Then Exit Property
                _OrganisationID = value
                OnPropertyChanged("OrganisationID")
            End Set
        End Property

        Public Property SoilTypeID() As Integer?
            Get
                Return _SoilTypeID
            End Get
            Set(ByVal value As Integer?)
                If _SoilTypeID.Equals(value) Then Exit Property
                _SoilTypeID = value
                OnPropertyChanged("SoilTypeID")
            End Set
        End Property

        Public Property IsConservationArea() As Boolean
            Get
                Return _IsConservationArea
            End Get
            Set(ByVal value As Boolean)
                If _IsConservationArea = value Then Exit Property
                _IsConservationArea = value
                OnPropertyChanged("IsConservationArea")
            End Set
        End Property

        Public Property CTIRating() As Double
            Get
                Return _CTIRating
            End Get
            Set(ByVal value As Double)
                ' This is plain = on Double. NaN never equals itself, so assigning NaN stores and
                ' notifies every time, even when the field already holds NaN.
                If _CTIRating = value Then Exit Property
                _CTIRating = value
                OnPropertyChanged("CTIRating")
            End Set
        End Property

        Public Property MapFileName() As String
            Get
                Return _MapFileName
            End Get
            Set(ByVal value As String)
                If _MapFileName = value Then Exit Property
                _MapFileName = value
                OnPropertyChanged("MapFileName")
            End Set
        End Property

        Public Property ImageFileName() As String
            Get
                Return _ImageFileName
            End Get
            Set(ByVal value As String)
                If _ImageFileName = value Then Exit Property
                _ImageFileName = value
                OnPropertyChanged("ImageFileName")
            End Set
        End Property

        Public Property SiteMapLocation() As String
            Get
                Return _SiteMapLocation
            End Get
            Set(ByVal value As String)
                If _SiteMapLocation = value Then Exit Property
                _SiteMapLocation = value
                OnPropertyChanged("SiteMapLocation")
            End Set
        End Property

        Public Property GridReference() As String
            Get
                Return _GridReference
            End Get
            Set(ByVal value As String)
                If _GridReference = value Then Exit Property
                ' Grid references are passed the same 0 to 100 bounds as the address lines.
                Validation.ValidateText(value, "Grid Reference", 0, 100)
                _GridReference = value
                OnPropertyChanged("GridReference")
            End Set
        End Property

        ''' <summary>
        ''' This overrides the base member, so code working through IQStaticItem reads and writes
        ''' this flag. The setter only changes the flag and raises the notification.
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
                ' A CompareByteArray result of 0 counts as equal content. An array that is a
                ' different object but holds the same bytes is therefore ignored, and the old
                ' reference is kept.
                If Validation.CompareByteArray(_TS, value) = 0 Then Exit Property
                ' The caller's array itself is stored, not a copy. Later writes by the caller into
                ' that array change this TS without any notification.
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
        ''' Each call builds a fresh webApi.Site and copies every property, including ID from the
        ''' base class. The TS array is handed over by reference, so the model and this object share
        ''' the same bytes.
        ''' </summary>
        Public Function GetAPIModel() As webApi.Site
            Dim apiM As New webApi.Site
            With apiM
                .id = Me.ID
                .siteGUID = Me.SiteGUID
                .siteName = Me.SiteName
                .location = Me.Location
                .address1 = Me.Address1
                .address2 = Me.Address2
                .address3 = Me.Address3
                .address4 = Me.Address4
                .postCode = Me.PostCode
                .locationNotes = Me.LocationNotes
                .riskRatingID = Me.RiskRatingID
                .responsibleTeamID = Me.ResponsibleTeamID
                .organisationID = Me.OrganisationID
                .soilTypeID = Me.SoilTypeID
                .isConservationArea = Me.IsConservationArea
                .cTIRating = Me.CTIRating
                .mapFileName = Me.MapFileName
                .imageFileName = Me.ImageFileName
                .siteMapLocation = Me.SiteMapLocation
                .gridReference = Me.GridReference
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
        ''' This overload starts from a new Site. Its field defaults, such as CTIRating 100 and the
        ''' construction-time dates, are then replaced by the incoming values in the two-argument
        ''' overload.
        ''' </summary>
        Public Shared Function SetAPIModel(ByVal api As webApi.Site) As Site
            Dim itm As New Site
            Return SetAPIModel(api, itm)
        End Function

        ''' <summary>
        ''' Fills itm in place and returns the same instance. Each assignment goes through the
        ''' property setter: unchanged fields are skipped, changed ones notify, and limited text is
        ''' checked. If a check throws partway through, the fields assigned above it are already
        ''' updated and those below keep their old values. For example, a failure on SiteName leaves
        ''' ID and SiteGUID changed.
        ''' </summary>
        Public Shared Function SetAPIModel(ByVal api As webApi.Site, ByVal itm As Site) As Site
            With itm
                .ID = api.id
                .SiteGUID = api.siteGUID
                ' When api.siteName is Nothing and itm.SiteName is "", the setter sees the two as
                ' equal and "" stays in place.
                .SiteName = api.siteName
                .Location = api.location
                .Address1 = api.address1
                .Address2 = api.address2
                .Address3 = api.address3
                .Address4 = api.address4
                .PostCode = api.postCode
                .LocationNotes = api.locationNotes
                .RiskRatingID = api.riskRatingID
                .ResponsibleTeamID = api.responsibleTeamID
                .OrganisationID = api.organisationID
                .SoilTypeID = api.soilTypeID
                .IsConservationArea = api.isConservationArea
                .CTIRating = api.cTIRating
                .MapFileName = api.mapFileName
                .ImageFileName = api.imageFileName
                .SiteMapLocation = api.siteMapLocation
                .GridReference = api.gridReference
                .IsDeleted = api.isDeleted
                ' When CompareByteArray finds different bytes, itm keeps api.tS itself, so the API
                ' model and itm then share one array.
                .TS = api.tS
                .CreatedDate = api.createdDate
                .CreatedByUserID = api.createdByUserID
                .ModifiedDate = api.modifiedDate
                .ModifiedByUserID = api.modifiedByUserID
            End With
            Return itm
        End Function

        ''' <summary>
        ''' Shadows the base class's nested Collection, so that DBC_Site.Collection names a
        ''' collection typed to Site. Being MustInherit, it cannot be created directly; only a class
        ''' derived from it can be instantiated.
        ''' </summary>
        Public MustInherit Shadows Class Collection
            Inherits IQStaticItem.Collection(Of Site)
        End Class

    End Class

End Namespace
