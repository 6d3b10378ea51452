' Represents one cultural-value lookup record as a change-notifying object and converts it to and
' from the webApi.CulturalValue transfer model. Every setter runs the same sequence: it stops if
' the new value equals the stored one, passes text through Validation.ValidateText with a label
' and length bounds, stores the value, then calls OnPropertyChanged with the property name.
' GetAPIModel copies all eleven values, including the ID that this class does not declare, into a
' fresh transfer object. SetAPIModel writes them back through the setters, so incoming data gets
' the same checks and notifications as edits. Only derived types can create this class or its
' nested Collection, because both are MustInherit with Protected constructors.
Namespace DBClasses

    Public MustInherit Class DBC_CulturalValue
        Inherits IQStaticItem

#Region "Private Data Members"

        ''' <summary>
        ''' Strings start as "" rather than Nothing. VB string equality treats Nothing and "" as
        ''' equal, so assigning Nothing to an untouched field exits at the guard and the getter
        ''' keeps returning "".
        ''' </summary>
        Private _CulturalValueShortName As String = ""
        Private _CulturalValueDescription As String = ""
        Private _CulturalValueKey As String = ""
        Private _IsDefault As Boolean
        Private _IsDeleted As Boolean
        Private _TS As Byte()
        ''' <summary>
        ''' Both dates take the current time at construction and both user IDs start at 1, so a new
        ''' record carries these audit values until a caller sets them.
        ''' </summary>
        Private _CreatedDate As Date = Now()
        Private _CreatedByUserID As Integer = 1
        Private _ModifiedDate As Date = Now()
        Private _ModifiedByUserID As Integer = 1

#End Region

#Region "Constructor"

        Protected Sub New()

        End Sub

#End Region

#Region "Properties"

        Public Property CulturalValueShortName As String
            Get
                Return _CulturalValueShortName
            End Get
            Set
                ' The guard comes before validation, so assigning the current value again is
                ' neither checked nor announced. Setting "A" twice raises one change notification.
                If _CulturalValueShortName = Value Then Exit Property
                ' Validation comes before the write and the notification, so anything it raises
                ' leaves the old value in place and tells no listener. The bounds are 0 and 50
                ' here and for the key, and 0 and 100 for the description.
                Validation.ValidateText(Value, "Cultural Value Short Name", 0, 50)
                _CulturalValueShortName = Value
                OnPropertyChanged("CulturalValueShortName")
            End Set
        End Property
        Public Property CulturalValueDescription As String
            Get
                Return _CulturalValueDescription
            End Get
            Set
                If _CulturalValueDescription = Value Then Exit Property
                Validation.ValidateText(Value, "Cultural Value Description", 0, 100)
                _CulturalValueDescription = Value
                OnPropertyChanged("CulturalValueDescription")
            End Set
        End Property
        Public Property CulturalValueKey As String
            Get
                Return _CulturalValueKey
            End Get
            Set
                If _CulturalValueKey = Value Then Exit Property
                Validation.ValidateText(Value, "Cultural Value Key", 0, 50)
                _CulturalValueKey = Value
                OnPropertyChanged("CulturalValueKey")
            End Set
        End Property
        ''' <summary>
        ''' Overrides the base member, so code working through IQStaticItem reads these IsDefault
        ''' and IsDeleted fields.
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
                ' A result of 0 from Validation.CompareByteArray counts as no change and skips the
                ' write. Any other result stores the new array and raises the TS notification.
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
        Public Property CreatedByUserID As Integer
            Get
                Return _CreatedByUserID
            End Get
            Set
                If _CreatedByUserID = Value Then Exit Property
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
        Public Property ModifiedByUserID As Integer
            Get
                Return _ModifiedByUserID
            End Get
            Set
                If _ModifiedByUserID = Value Then Exit Property
                _ModifiedByUserID = Value
                OnPropertyChanged("ModifiedByUserID")
            End Set
        End Property

#End Region

#Region "SetAPIModelMethods"

        ''' <summary>
        ''' Builds a new transfer object on each call and copies the values in field order, starting
        ''' with the inherited ID.
        ''' </summary>
        Public Function GetAPIModel() As webApi.CulturalValue
            Dim api_itm As New webApi.CulturalValue

            api_itm.id = Me.ID
            api_itm.culturalValueShortName = Me.CulturalValueShortName
            api_itm.culturalValueDescription = Me.CulturalValueDescription
            api_itm.culturalValueKey = Me.CulturalValueKey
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
        ''' Creates a new CulturalValue and hands it to the two-argument overload, which does the
        ''' copying.
        ''' </summary>
        Public Shared Function SetAPIModel(api As webApi.CulturalValue) As CulturalValue
            Dim itm As New CulturalValue
            Return SetAPIModel(api, itm)
        End Function

        ''' <summary>
        ''' Fills the supplied item in place and returns that same instance. Each line goes through
        ''' a property setter, so unchanged values raise no notification. If a validation call
        ''' throws, the values assigned above it stay on itm.
        ''' </summary>
        Public Shared Function SetAPIModel(api As webApi.CulturalValue, itm As CulturalValue) As CulturalValue


            itm.ID = api.id
            itm.CulturalValueShortName = api.culturalValueShortName
            itm.CulturalValueDescription = api.culturalValueDescription
            itm.CulturalValueKey = api.culturalValueKey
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
        ''' The Protected constructor means only derived classes can create this typed collection of
        ''' CulturalValue items.
        ''' </summary>
        Public MustInherit Class Collection
            Inherits IQStaticItem.Collection(Of CulturalValue)

            Protected Sub New()
            End Sub

        End Class

#End Region

    End Class

End Namespace
