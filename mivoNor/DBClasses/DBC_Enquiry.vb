' Represents one enquiry record as a change-notifying object and converts it to and from
' webApi.Enquiry. The record holds the enquirer's contact details, a subject and body, tree, area
' and type IDs, and audit values. Each setter exits when the value is unchanged, checks bounded
' text through Validation.ValidateText, stores the value, then calls OnPropertyChanged with the
' property name. GetAPIModel and the SetAPIModel pair copy the same twenty-two values in opposite
' directions; SetAPIModel goes through the setters, so loaded data passes the same checks and
' notifications. Unlike the IQStaticItem-based classes, this type derives from IQItem and its
' creator and modifier IDs are nullable.
Namespace DBClasses

    Public MustInherit Class DBC_Enquiry
        Inherits IQItem

#Region "Private Data Members"

        ''' <summary>
        ''' Assigning Nothing to a Date gives Date.MinValue. An enquiry whose date was never set
        ''' therefore reports that value, not the construction time used for the audit dates.
        ''' </summary>
        Private _EnquiryDate As Date = Nothing
        ''' <summary>
        ''' The ID fields default to 0, and no setter here range-checks them, so a 0 TreeID, AreaID
        ''' or EnquiryTypeID is stored like any other number.
        ''' </summary>
        Private _TreeID As Integer
        Private _AreaID As Integer
        ''' <summary>
        ''' Text starts as "". VB string equality counts Nothing and "" as equal, so assigning
        ''' Nothing to an untouched field exits at the guard and leaves "".
        ''' </summary>
        Private _EnquirerName As String = ""
        Private _Address1 As String = ""
        Private _Address2 As String = ""
        Private _Address3 As String = ""
        Private _Address4 As String = ""
        Private _PostCode As String = ""
        Private _TelephoneNumber As String = ""
        Private _MobileNumber As String = ""
        Private _EmailAddress As String = ""
        Private _EnquirySubject As String = ""
        Private _EnquiryDetails As String = ""
        Private _EnquiryTypeID As Integer
        Private _IsDeleted As Boolean
        Private _TS As Byte()
        Private _CreatedDate As Date = Now()
        ''' <summary>
        ''' Nullable, so these start with no value, unlike the audit dates, which take the
        ''' construction time. A new enquiry has no creator or modifier ID until one is assigned.
        ''' </summary>
        Private _CreatedByUserID? As Integer
        Private _ModifiedDate As Date = Now()
        Private _ModifiedByUserID? As Integer

#End Region

#Region "Constructor"

        Protected Sub New()

        End Sub

#End Region

#Region "Properties"

        Public Property EnquiryDate As Date
            Get
                Return _EnquiryDate
            End Get
            Set
                If _EnquiryDate = Value Then Exit Property
                _EnquiryDate = Value
                OnPropertyChanged("EnquiryDate")
            End Set
        End Property
        Public Property TreeID As Integer
            Get
                Return _TreeID
            End Get
            Set
                If _TreeID = Value Then Exit Property
                _TreeID = Value
                OnPropertyChanged("TreeID")
            End Set
        End Property
        Public Property AreaID As Integer
            Get
                Return _AreaID
            End Get
            Set
                If _AreaID = Value Then Exit Property
                _AreaID = Value
                OnPropertyChanged("AreaID")
            End Set
        End Property
        Public Property EnquirerName As String
            Get
                Return _EnquirerName
            End Get
            Set
                ' The guard runs before validation, so assigning the current name again skips both
                ' the check and the notification.
                If _EnquirerName = Value Then Exit Property
                ' Validation comes before the write and the notification, so anything it raises
                ' leaves the previous value. The bounds are 0 and 100 here, the same as for the
                ' four address lines and the email address.
                Validation.ValidateText(Value, "Enquirer Name", 0, 100)
                _EnquirerName = Value
                OnPropertyChanged("EnquirerName")
            End Set
        End Property
        Public Property Address1 As String
            Get
                Return _Address1
            End Get
            Set
                If _Address1 = Value Then Exit Property
                Validation.ValidateText(Value, "Address 1", 0, 100)
                _Address1 = Value
                OnPropertyChanged("Address1")
            End Set
        End Property
        Public Property Address2 As String
            Get
                Return _Address2
            End Get
            Set
                If _Address2 = Value Then Exit Property
                Validation.ValidateText(Value, "Address 2", 0, 100)
                _Address2 = Value
                OnPropertyChanged("Address2")
            End Set
        End Property
        Public Property Address3 As String
            Get
                Return _Address3
            End Get
            Set
                If _Address3 = Value Then Exit Property
                Validation.ValidateText(Value, "Address 3", 0, 100)
                _Address3 = Value
                OnPropertyChanged("Address3")
            End Set
        End Property
        Public Property Address4 As String
            Get
                Return _Address4
            End Get
            Set
                If _Address4 = Value Then Exit Property
                Validation.ValidateText(Value, "Address 4", 0, 100)
                _Address4 = Value
                OnPropertyChanged("Address4")
            End Set
        End Property
        Public Property PostCode As String
            Get
                Return _PostCode
            End Get
            Set
                If _PostCode = Value Then Exit Property
                ' PostCode has the tightest bound in this class, 0 to 10. The phone numbers allow
                ' 50 and the subject allows 250.
                Validation.ValidateText(Value, "Post Code", 0, 10)
                _PostCode = Value
                OnPropertyChanged("PostCode")
            End Set
        End Property
        Public Property TelephoneNumber As String
            Get
                Return _TelephoneNumber
            End Get
            Set
                If _TelephoneNumber = Value Then Exit Property
                Validation.ValidateText(Value, "Telephone Number", 0, 50)
                _TelephoneNumber = Value
                OnPropertyChanged("TelephoneNumber")
            End Set
        End Property
        Public Property MobileNumber As String
            Get
                Return _MobileNumber
            End Get
            Set
                If _MobileNumber = Value Then Exit Property
                Validation.ValidateText(Value, "Mobile Number", 0, 50)
                _MobileNumber = Value
                OnPropertyChanged("MobileNumber")
            End Set
        End Property
        Public Property EmailAddress As String
            Get
                Return _EmailAddress
            End Get
            Set
                If _EmailAddress = Value Then Exit Property
                Validation.ValidateText(Value, "Email Address", 0, 100)
                _EmailAddress = Value
                OnPropertyChanged("EmailAddress")
            End Set
        End Property
        Public Property EnquirySubject As String
            Get
                Return _EnquirySubject
            End Get
            Set
                If _EnquirySubject = Value Then Exit Property
                Validation.ValidateText(Value, "Enquiry Subject", 0, 250)
                _EnquirySubject = Value
                OnPropertyChanged("EnquirySubject")
            End Set
        End Property
        Public Property EnquiryDetails As String
            Get
                Return _EnquiryDetails
            End Get
            Set
                ' EnquiryDetails is the only text property here with no ValidateText call, so this
                ' class applies no length bound to it.
                If _EnquiryDetails = Value Then Exit Property
                _EnquiryDetails = Value
                OnPropertyChanged("EnquiryDetails")
            End Set
        End Property
        Public Property EnquiryTypeID As Integer
            Get
                Return _EnquiryTypeID
            End Get
            Set
                If _EnquiryTypeID = Value Then Exit Property
                _EnquiryTypeID = Value
                OnPropertyChanged("EnquiryTypeID")
            End Set
        End Property
        ''' <summary>
        ''' A plain property here, not an override as in the IQStaticItem-based classes.
        ''' </summary>
        Public Property IsDeleted As Boolean
            Get
                Return _IsDeleted
            End Get
            Set
                If _IsDeleted = Value Then Exit Property
                _IsDeleted = Value
                OnPropertyChanged("IsDeleted")
            End Set
        End Property
        Public Property TS As Byte()
            Get
                Return _TS
            End Get
            Set
                ' A 0 from Validation.CompareByteArray is read as no change. Any other result
                ' stores the new array and raises the TS notification.
                If Validation.CompareByteArray(_TS, Value) = 0 Then Exit Property
                _TS = Value
                OnPropertyChanged("TS")
            End Set
        End Property
        Public Property CreatedDate As Date
            Get
                Return _CreatedDate
            End Get
            Set
                If _CreatedDate = Value Then Exit Property
                _CreatedDate = Value
                OnPropertyChanged("CreatedDate")
            End Set
        End Property
        Public Property CreatedByUserID As Integer?
            Get
                Return _CreatedByUserID
            End Get
            Set
                ' Equals is used instead of = because = on two Integer? values yields Nothing when
                ' either lacks a value, and If treats that as False. Equals returns True for two
                ' empty values. So with the field empty, assigning Nothing exits here; with the
                ' field at 5, assigning Nothing stores it and notifies.
                If _CreatedByUserID.Equals(Value) Then Exit Property
                _CreatedByUserID = Value
                OnPropertyChanged("CreatedByUserID")
            End Set
        End Property
        Public Property ModifiedDate As Date
            Get
                Return _ModifiedDate
            End Get
            Set
                If _ModifiedDate = Value Then Exit Property
                _ModifiedDate = Value
                OnPropertyChanged("ModifiedDate")
            End Set
        End Property
        Public Property ModifiedByUserID As Integer?
            Get
                Return _ModifiedByUserID
            End Get
            Set
                If _ModifiedByUserID.Equals(Value) Then Exit Property
                _ModifiedByUserID = Value
                OnPropertyChanged("ModifiedByUserID")
            End Set
        End Property

#End Region

#Region "SetAPIModelMethods"

        ''' <summary>
        ''' Builds a fresh transfer object on each call. The nullable user IDs are passed as they
        ''' stand, empty ones included.
        ''' </summary>
        Public Function GetAPIModel() As webApi.Enquiry
            Dim api_itm As New webApi.Enquiry

            api_itm.id = Me.ID
            api_itm.enquiryDate = Me.EnquiryDate
            api_itm.treeID = Me.TreeID
            api_itm.areaID = Me.AreaID
            api_itm.enquirerName = Me.EnquirerName
            api_itm.address1 = Me.Address1
            api_itm.address2 = Me.Address2
            api_itm.address3 = Me.Address3
            api_itm.address4 = Me.Address4
            api_itm.postCode = Me.PostCode
            api_itm.telephoneNumber = Me.TelephoneNumber
            api_itm.mobileNumber = Me.MobileNumber
            api_itm.emailAddress = Me.EmailAddress
            api_itm.enquirySubject = Me.EnquirySubject
            api_itm.enquiryDetails = Me.EnquiryDetails
            api_itm.enquiryTypeID = Me.EnquiryTypeID
            api_itm.isDeleted = Me.IsDeleted
            api_itm.tS = Me.TS
            api_itm.createdDate = Me.CreatedDate
            api_itm.createdByUserID = Me.CreatedByUserID
            api_itm.modifiedDate = Me.ModifiedDate
            api_itm.modifiedByUserID = Me.ModifiedByUserID

            Return api_itm
        End Function

        ''' <summary>
        ''' Creates a new Enquiry and lets the two-argument overload copy the values into it.
        ''' </summary>
        Public Shared Function SetAPIModel(api As webApi.Enquiry) As Enquiry
            Dim itm As New Enquiry
            Return SetAPIModel(api, itm)
        End Function

        ''' <summary>
        ''' Fills itm in place and returns it. Every assignment runs a setter, so values equal to
        ''' the current ones raise nothing. If a validation call throws, the assignments above it
        ''' remain on itm; ID and EnquiryDate are set before any checked text.
        ''' </summary>
        Public Shared Function SetAPIModel(api As webApi.Enquiry, itm As Enquiry) As Enquiry


            itm.ID = api.id
            itm.EnquiryDate = api.enquiryDate
            itm.TreeID = api.treeID
            itm.AreaID = api.areaID
            itm.EnquirerName = api.enquirerName
            itm.Address1 = api.address1
            itm.Address2 = api.address2
            itm.Address3 = api.address3
            itm.Address4 = api.address4
            itm.PostCode = api.postCode
            itm.TelephoneNumber = api.telephoneNumber
            itm.MobileNumber = api.mobileNumber
            itm.EmailAddress = api.emailAddress
            itm.EnquirySubject = api.enquirySubject
            itm.EnquiryDetails = api.enquiryDetails
            itm.EnquiryTypeID = api.enquiryTypeID
            itm.IsDeleted = api.isDeleted
            itm.TS = api.tS
            itm.CreatedDate = api.createdDate
            itm.CreatedByUserID = api.createdByUserID
            itm.ModifiedDate = api.modifiedDate
            itm.ModifiedByUserID = api.modifiedByUserID
            Return itm
        End Function

#End Region

#Region "Collection Class"

        ''' <summary>
        ''' Typed collection of Enquiry items built on IQItem.Collection; the Protected constructor
        ''' leaves creation to derived classes.
        ''' </summary>
        Public MustInherit Class Collection
            Inherits IQItem.Collection(Of Enquiry)

            Protected Sub New()
            End Sub

        End Class

#End Region

    End Class

End Namespace
