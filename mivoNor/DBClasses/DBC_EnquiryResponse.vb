' Represents one enquiry response as a change-notifying object and converts it to and from
' webApi.EnquiryResponse. The response holds an EnquiryID, a sender user ID, a date, a subject and
' details. Its setters follow the same guard, validate, store and notify sequence as the other
' item classes. The class keeps no deleted flag, timestamp or audit fields, so GetAPIModel and
' SetAPIModel copy only six values, ID included.
Namespace DBClasses

    Public MustInherit Class DBC_EnquiryResponse
        Inherits IQItem

#Region "Private Data Members"

        Private _EnquiryID As Integer
        ''' <summary>
        ''' Assigning Nothing to a Date gives Date.MinValue, so a response never given a date
        ''' reports that value.
        ''' </summary>
        Private _ResponseDate As Date = Nothing
        Private _ResponseSenderUserID As Integer
        Private _ResponseSubject As String = ""
        Private _ResponseDetails As String = ""

#End Region

#Region "Constructor"

        Protected Sub New()

        End Sub

#End Region

#Region "Properties"

        Public Property EnquiryID As Integer
            Get
                Return _EnquiryID
            End Get
            Set
                If _EnquiryID = Value Then Exit Property
                _EnquiryID = Value
                OnPropertyChanged("EnquiryID")
            End Set
        End Property
        Public Property ResponseDate As Date
            Get
                Return _ResponseDate
            End Get
            Set
                If _ResponseDate = Value Then Exit Property
                _ResponseDate = Value
                OnPropertyChanged("ResponseDate")
            End Set
        End Property
        Public Property ResponseSenderUserID As Integer
            Get
                Return _ResponseSenderUserID
            End Get
            Set
                If _ResponseSenderUserID = Value Then Exit Property
                _ResponseSenderUserID = Value
                OnPropertyChanged("ResponseSenderUserID")
            End Set
        End Property
        Public Property ResponseSubject As String
            Get
                Return _ResponseSubject
            End Get
            Set
                ' The guard runs first, so assigning the current subject again skips validation
                ' and notification.
                If _ResponseSubject = Value Then Exit Property
                ' Runs before the write, so anything ValidateText raises leaves the old subject in
                ' place. The bounds are 0 to 250.
                Validation.ValidateText(Value, "Response Subject", 0, 250)
                _ResponseSubject = Value
                OnPropertyChanged("ResponseSubject")
            End Set
        End Property
        Public Property ResponseDetails As String
            Get
                Return _ResponseDetails
            End Get
            Set
                ' ResponseDetails has no ValidateText call, so this class applies no length bound
                ' to it.
                If _ResponseDetails = Value Then Exit Property
                _ResponseDetails = Value
                OnPropertyChanged("ResponseDetails")
            End Set
        End Property

#End Region

#Region "SetAPIModelMethods"

        Public Function GetAPIModel() As webApi.EnquiryResponse
            Dim api_itm As New webApi.EnquiryResponse

            api_itm.id = Me.ID
            api_itm.enquiryID = Me.EnquiryID
            api_itm.responseDate = Me.ResponseDate
            api_itm.responseSenderUserID = Me.ResponseSenderUserID
            api_itm.responseSubject = Me.ResponseSubject
            api_itm.responseDetails = Me.ResponseDetails

            Return api_itm
        End Function

        ''' <summary>
        ''' Creates a new EnquiryResponse and delegates the copying to the overload below.
        ''' </summary>
        Public Shared Function SetAPIModel(api As webApi.EnquiryResponse) As EnquiryResponse
            Dim itm As New EnquiryResponse
            Return SetAPIModel(api, itm)
        End Function

        ''' <summary>
        ''' Fills itm in place through the setters and returns it, so unchanged values raise no
        ''' notification. The subject is checked after ID, EnquiryID, date and sender are assigned,
        ''' so a failing subject check leaves those already applied.
        ''' </summary>
        Public Shared Function SetAPIModel(api As webApi.EnquiryResponse, itm As EnquiryResponse) As EnquiryResponse


            itm.ID = api.id
            itm.EnquiryID = api.enquiryID
            itm.ResponseDate = api.responseDate
            itm.ResponseSenderUserID = api.responseSenderUserID
            itm.ResponseSubject = api.responseSubject
            itm.ResponseDetails = api.responseDetails
            Return itm
        End Function

#End Region

#Region "Collection Class"

        ''' <summary>
        ''' The Protected constructor leaves creation of this typed EnquiryResponse collection to
        ''' derived classes.
        ''' </summary>
        Public MustInherit Class Collection
            Inherits IQItem.Collection(Of EnquiryResponse)

            Protected Sub New()
            End Sub

        End Class

#End Region

    End Class

End Namespace
