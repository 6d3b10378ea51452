' Holds one enquiry-type lookup record as a change-notifying object and converts it to and from
' webApi.EnquiryType. Each setter exits when the value is unchanged, checks text through
' Validation.ValidateText, stores the value, then calls OnPropertyChanged with the property name.
' GetAPIModel copies eleven values, ID included, into a new transfer object. SetAPIModel copies
' them back through the setters, so loaded data gets the same checks and notifications. The class
' matches the other IQStaticItem-based classes here except that its creator and modifier IDs are
' Integer? and start empty.
Namespace DBClasses

    Public MustInherit Class DBC_EnquiryType
        Inherits IQStaticItem

#Region "Private Data Members"

        ''' <summary>
        ''' Text starts as "". Because VB string equality treats Nothing and "" as equal, assigning
        ''' Nothing to an untouched field exits at the guard and the getter keeps returning "".
        ''' </summary>
        Private _EnquiryTypeShortName As String = ""
        Private _EnquiryTypeDescription As String = ""
        Private _EnquiryTypeKey As String = ""
        Private _IsDefault As Boolean
        Private _IsDeleted As Boolean
        Private _TS As Byte()
        ''' <summary>
        ''' The dates take the construction time. The nullable user IDs start with no value, unlike
        ''' the classes above that default them to 1.
        ''' </summary>
        Private _CreatedDate As Date = Now()
        Private _CreatedByUserID? As Integer
        Private _ModifiedDate As Date = Now()
        Private _ModifiedByUserID? As Integer

#End Region

#Region "Constructor"


        Protected Sub New()

        End Sub

#End Region

#Region "Properties"

        Public Property EnquiryTypeShortName As String
            Get
                Return _EnquiryTypeShortName
            End Get
            Set
                ' The guard comes before validation, so assigning the current value again is
                ' neither checked nor announced.
                If _EnquiryTypeShortName = Value Then Exit Property
                ' Validation precedes the write and notification, so anything it raises leaves the
                ' old value. The bounds are 0 and 50 for the short name and key, and 0 and 100 for
                ' the description.
                Validation.ValidateText(Value, "Enquiry Type Short Name", 0, 50)
                _EnquiryTypeShortName = Value
                OnPropertyChanged("EnquiryTypeShortName")
            End Set
        End Property
        Public Property EnquiryTypeDescription As String
            Get
                Return _EnquiryTypeDescription
            End Get
            Set
                If _EnquiryTypeDescription = Value Then Exit Property
                Validation.ValidateText(Value, "Enquiry Type Description", 0, 100)
                _EnquiryTypeDescription = Value
                OnPropertyChanged("EnquiryTypeDescription")
            End Set
        End Property
        Public Property EnquiryTypeKey As String
            Get
                Return _EnquiryTypeKey
            End Get
            Set
                If _EnquiryTypeKey = Value Then Exit Property
                Validation.ValidateText(Value, "Enquiry Type Key", 0, 50)
                _EnquiryTypeKey = Value
                OnPropertyChanged("EnquiryTypeKey")
            End Set
        End Property
        ''' <summary>
        ''' Overrides the IQStaticItem member, so base-typed code reads these flags.
        ''' </summary>
        Public Overrides Property IsDefault As Boolean
            Get
                Return _IsDefault
            End Get
            Set
                If _IsDefault = Value Then Exit Property
                _IsDefault = Value
                OnPropertyChanged("IsDefault")
            End Set
        End Property
        Public Overrides Property IsDeleted As Boolean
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
                ' Only a 0 from Validation.CompareByteArray counts as no change. Any other result
                ' stores the array and raises the TS notification.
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
                ' Equals gives a plain Boolean, whereas = between Integer? values yields Nothing
                ' when either is empty, and If treats Nothing as False. So assigning Nothing to an
                ' empty ID exits here instead of raising a notification.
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
        ''' Builds a new transfer object on each call. The nullable user IDs are copied as they
        ''' stand, empty ones included.
        ''' </summary>
        Public Function GetAPIModel() As webApi.EnquiryType
            Dim api_itm As New webApi.EnquiryType

            api_itm.id = Me.ID
            api_itm.enquiryTypeShortName = Me.EnquiryTypeShortName
            api_itm.enquiryTypeDescription = Me.EnquiryTypeDescription
            api_itm.enquiryTypeKey = Me.EnquiryTypeKey
            api_itm.isDefault = Me.IsDefault
            api_itm.isDeleted = Me.IsDeleted
            api_itm.tS = Me.TS
            api_itm.createdDate = Me.CreatedDate
            api_itm.createdByUserID = Me.CreatedByUserID
            api_itm.modifiedDate = Me.ModifiedDate
            api_itm.modifiedByUserID = Me.ModifiedByUserID

            Return api_itm
        End Function

        ''' <summary>
        ''' Creates a new EnquiryType and hands it to the two-argument overload.
        ''' </summary>
        Public Shared Function SetAPIModel(api As webApi.EnquiryType) As EnquiryType
            Dim itm As New EnquiryType
            Return SetAPIModel(api, itm)
        End Function

        ''' <summary>
        ''' Fills itm in place and returns it. Each assignment runs a setter, so values equal to the
        ''' current ones raise nothing, and a validation error partway leaves the earlier
        ''' assignments applied.
        ''' </summary>
        Public Shared Function SetAPIModel(api As webApi.EnquiryType, itm As EnquiryType) As EnquiryType


            itm.ID = api.id
            itm.EnquiryTypeShortName = api.enquiryTypeShortName
            itm.EnquiryTypeDescription = api.enquiryTypeDescription
            itm.EnquiryTypeKey = api.enquiryTypeKey
            itm.IsDefault = api.isDefault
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
        ''' Typed collection of EnquiryType items; its Protected constructor leaves creation to
        ''' derived classes.
        ''' </summary>
        Public MustInherit Class Collection
            Inherits IQStaticItem.Collection(Of EnquiryType)

            Protected Sub New()
            End Sub

        End Class

#End Region

    End Class

End Namespace
