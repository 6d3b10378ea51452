' Holds one DbHHeight lookup record as a change-notifying object and converts it to and from
' webApi.DbHHeight. Each setter compares the incoming value with the stored one and exits if they
' are equal, runs Validation.ValidateText on text values, stores the value, then calls
' OnPropertyChanged with the property name. GetAPIModel copies the eleven values, ID included,
' into a new transfer object. SetAPIModel copies them back through the setters, so loaded data
' passes the same checks and raises the same notifications. The class and its nested Collection
' are MustInherit with Protected constructors, so only derived types create instances.
Namespace DBClasses

    Public MustInherit Class DBC_DbHHeight
        Inherits IQStaticItem

#Region "Private Data Members"

        ''' <summary>
        ''' Starting at "" matters for the guards. VB string equality treats Nothing and "" as
        ''' equal, so assigning Nothing to an unset field does nothing and the getter still returns
        ''' "".
        ''' </summary>
        Private _DbHHeightShortName As String = ""
        Private _DbHHeightDescription As String = ""
        Private _DbHHeightKey As String = ""
        Private _IsDefault As Boolean
        Private _IsDeleted As Boolean
        Private _TS As Byte()
        ''' <summary>
        ''' Audit defaults: both dates hold the construction time and both user IDs are 1 until a
        ''' caller sets them.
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

        Public Property DbHHeightShortName As String
            Get
                Return _DbHHeightShortName
            End Get
            Set
                ' Because this check comes first, assigning the current text again skips both
                ' validation and notification.
                If _DbHHeightShortName = Value Then Exit Property
                ' Runs before the field is written, so anything ValidateText raises leaves the old
                ' text in place. The bounds are 0 and 50 for the short name and key, and 0 and 100
                ' for the description.
                Validation.ValidateText(Value, "Db H Height Short Name", 0, 50)
                _DbHHeightShortName = Value
                OnPropertyChanged("DbHHeightShortName")
            End Set
        End Property
        Public Property DbHHeightDescription As String
            Get
                Return _DbHHeightDescription
            End Get
            Set
                If _DbHHeightDescription = Value Then Exit Property
                Validation.ValidateText(Value, "Db H Height Description", 0, 100)
                _DbHHeightDescription = Value
                OnPropertyChanged("DbHHeightDescription")
            End Set
        End Property
        Public Property DbHHeightKey As String
            Get
                Return _DbHHeightKey
            End Get
            Set
                If _DbHHeightKey = Value Then Exit Property
                Validation.ValidateText(Value, "Db H Height Key", 0, 50)
                _DbHHeightKey = Value
                OnPropertyChanged("DbHHeightKey")
            End Set
        End Property
        ''' <summary>
        ''' Overrides the IQStaticItem member, so base-typed code reading IsDefault or IsDeleted
        ''' sees these fields.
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
                ' Only a 0 result from Validation.CompareByteArray is treated as no change. Any
                ' other result replaces the array and raises the TS notification.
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
        ''' Creates a separate transfer object on every call, so changes made to it later do not go
        ''' through this object's setters.
        ''' </summary>
        Public Function GetAPIModel() As webApi.DbHHeight
            Dim api_itm As New webApi.DbHHeight

            api_itm.id = Me.ID
            api_itm.dbHHeightShortName = Me.DbHHeightShortName
            api_itm.dbHHeightDescription = Me.DbHHeightDescription
            api_itm.dbHHeightKey = Me.DbHHeightKey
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
        ''' Creates a new DbHHeight and leaves the copying to the overload below.
        ''' </summary>
        Public Shared Function SetAPIModel(api As webApi.DbHHeight) As DbHHeight
            Dim itm As New DbHHeight
            Return SetAPIModel(api, itm)
        End Function

        ''' <summary>
        ''' Updates itm in place and returns it, so a caller can refresh an object it already holds.
        ''' Every assignment goes through a setter, so identical values raise nothing. A validation
        ''' error partway through leaves the earlier assignments applied.
        ''' </summary>
        Public Shared Function SetAPIModel(api As webApi.DbHHeight, itm As DbHHeight) As DbHHeight


            itm.ID = api.id
            itm.DbHHeightShortName = api.dbHHeightShortName
            itm.DbHHeightDescription = api.dbHHeightDescription
            itm.DbHHeightKey = api.dbHHeightKey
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
        ''' Typed collection of DbHHeight items; its Protected constructor leaves creation to
        ''' derived classes.
        ''' </summary>
        Public MustInherit Class Collection
            Inherits IQStaticItem.Collection(Of DbHHeight)

            Protected Sub New()
            End Sub

        End Class

#End Region

    End Class

End Namespace
