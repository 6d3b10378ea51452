' Holds one work priority record: three text fields, a time unit validated with an upper bound of
' 1, three integer settings, default and deleted flags, a TS byte array and created/modified audit
' stamps. Every setter compares against the stored value first and raises a change notification
' only when something changed. Text passes through Validation.ValidateText and TS through
' Validation.CompareByteArray. GetAPIModel and the SetAPIModel pair map each of these members,
' plus the inherited ID, to and from webApi.WorkPriority. The two-argument form writes through the
' setters, so validation applies to API input.
Namespace DBClasses

    Public MustInherit Class DBC_WorkPriority
        Inherits IQStaticItem

#Region " Members "

        Private _WorkPriorityShortName As String = ""
        Private _WorkPriorityDescription As String = ""
        Private _WorkPriorityKey As String = ""
        Private _WorkPriorityTimeUnit As String = ""
        ''' <summary>
        ''' The integer settings start at 0, and their setters do no range checks, so negative or
        ''' zero values are stored as given.
        ''' </summary>
        Private _WorkPriorityTimeQuantity As Int32
        Private _RedStatusDays As Int32
        Private _AmberStatusDays As Int32
        Private _IsDefault As Boolean
        Private _IsDeleted As Boolean
        ''' <summary>
        ''' TS starts as Nothing and is filled only when assigned, for example from the API model.
        ''' </summary>
        Private _TS As Byte()
        ''' <summary>
        ''' Now() runs as each instance is constructed, giving new items local creation and
        ''' modification times. The two initializers call Now() separately, so the values can differ
        ''' slightly.
        ''' </summary>
        Private _CreatedDate As DateTime = Now()
        ''' <summary>
        ''' Both user IDs start at 1 until a caller or SetAPIModel overwrites them.
        ''' </summary>
        Private _CreatedByUserID As Int32 = 1
        Private _ModifiedDate As DateTime = Now()
        Private _ModifiedByUserID As Int32 = 1

#End Region

#Region " Properties "

        Public Property WorkPriorityShortName() As String
            Get
                Return _WorkPriorityShortName
            End Get
            Set(ByVal value As String)
                If _WorkPriorityShortName = value Then Return
                Validation.ValidateText(value, "Work Priority Short Name", 0, 50)
                _WorkPriorityShortName = value
                OnPropertyChanged("WorkPriorityShortName")
            End Set
        End Property

        Public Property WorkPriorityDescription() As String
            Get
                Return _WorkPriorityDescription
            End Get
            Set(ByVal value As String)
                If _WorkPriorityDescription = value Then Return
                Validation.ValidateText(value, "Work Priority Description", 0, 100)
                _WorkPriorityDescription = value
                OnPropertyChanged("WorkPriorityDescription")
            End Set
        End Property

        Public Property WorkPriorityKey() As String
            Get
                Return _WorkPriorityKey
            End Get
            Set(ByVal value As String)
                If _WorkPriorityKey = value Then Return
                Validation.ValidateText(value, "Work Priority Key", 0, 50)
                _WorkPriorityKey = value
                OnPropertyChanged("WorkPriorityKey")
            End Set
        End Property

        Public Property WorkPriorityTimeUnit() As String
            Get
                Return _WorkPriorityTimeUnit
            End Get
            Set(ByVal value As String)
                If _WorkPriorityTimeUnit = value Then Return
                ' This setter passes an upper bound of 1 rather than the 50 used for the short
                ' name and key. Nothing is stored unless ValidateText returns normally.
                Validation.ValidateText(value, "Work Priority Time Unit", 0, 1)
                _WorkPriorityTimeUnit = value
                OnPropertyChanged("WorkPriorityTimeUnit")
            End Set
        End Property

        Public Property WorkPriorityTimeQuantity() As Int32
            Get
                Return _WorkPriorityTimeQuantity
            End Get
            Set(ByVal value As Int32)
                ' Numeric setters skip validation and only suppress the notification for an
                ' identical value; for example, setting 5 twice raises one change.
                If _WorkPriorityTimeQuantity = value Then Return
                _WorkPriorityTimeQuantity = value
                OnPropertyChanged("WorkPriorityTimeQuantity")
            End Set
        End Property

        Public Property RedStatusDays() As Int32
            Get
                Return _RedStatusDays
            End Get
            Set(ByVal value As Int32)
                If _RedStatusDays = value Then Return
                _RedStatusDays = value
                OnPropertyChanged("RedStatusDays")
            End Set
        End Property

        Public Property AmberStatusDays() As Int32
            Get
                Return _AmberStatusDays
            End Get
            Set(ByVal value As Int32)
                If _AmberStatusDays = value Then Return
                _AmberStatusDays = value
                OnPropertyChanged("AmberStatusDays")
            End Set
        End Property

        Public Overrides Property IsDefault() As Boolean
            Get
                Return _IsDefault
            End Get
            Set(ByVal value As Boolean)
                If _IsDefault = value Then Return
                _IsDefault = value
                OnPropertyChanged("IsDefault")
            End Set
        End Property

        Public Overrides Property IsDeleted() As Boolean
            Get
                Return _IsDeleted
            End Get
            Set(ByVal value As Boolean)
                If _IsDeleted = value Then Return
                _IsDeleted = value
                OnPropertyChanged("IsDeleted")
            End Set
        End Property

        Public Property TS() As Byte()
            Get
                Return _TS
            End Get
            Set(ByVal value As Byte())
                ' Arrays go through Validation.CompareByteArray, and a result of 0 is treated as
                ' no change. Any other result stores the new array and notifies; reference
                ' equality of the arrays is never checked here.
                If Validation.CompareByteArray(_TS, value) = 0 Then Return
                _TS = value
                OnPropertyChanged("TS")
            End Set
        End Property

        Public Property CreatedDate() As DateTime
            Get
                Return _CreatedDate
            End Get
            Set(ByVal value As DateTime)
                ' DateTime equality compares ticks only, so a value differing only in Kind counts
                ' as unchanged.
                If _CreatedDate = value Then Return
                _CreatedDate = value
                OnPropertyChanged("CreatedDate")
            End Set
        End Property

        Public Property CreatedByUserID() As Int32
            Get
                Return _CreatedByUserID
            End Get
            Set(ByVal value As Int32)
                If _CreatedByUserID = value Then Return
                _CreatedByUserID = value
                OnPropertyChanged("CreatedByUserID")
            End Set
        End Property

        Public Property ModifiedDate() As DateTime
            Get
                Return _ModifiedDate
            End Get
            Set(ByVal value As DateTime)
                If _ModifiedDate = value Then Return
                _ModifiedDate = value
                OnPropertyChanged("ModifiedDate")
            End Set
        End Property

        Public Property ModifiedByUserID() As Int32
            Get
                Return _ModifiedByUserID
            End Get
            Set(ByVal value As Int32)
                If _ModifiedByUserID = value Then Return
                _ModifiedByUserID = value
                OnPropertyChanged("ModifiedByUserID")
            End Set
        End Property



#End Region

#Region " API Methods "
        ''' <summary>
        ''' Unlike the plain Work model, this mapping carries TS and the four audit members as well
        ''' as the priority settings, all read through their properties.
        ''' </summary>
        Function GetAPIModel() As webApi.WorkPriority
            Dim p As New webApi.WorkPriority

            p.id = Me.ID
            p.workPriorityShortName = Me.WorkPriorityShortName
            p.workPriorityDescription = Me.WorkPriorityDescription
            p.workPriorityKey = Me.WorkPriorityKey
            p.workPriorityTimeUnit = Me.WorkPriorityTimeUnit
            p.workPriorityTimeQuantity = Me.WorkPriorityTimeQuantity
            p.redStatusDays = Me.RedStatusDays
            p.amberStatusDays = Me.AmberStatusDays
            p.isDefault = Me.IsDefault
            p.isDeleted = Me.IsDeleted
            p.tS = Me.TS
            p.createdDate = Me.CreatedDate
            p.createdByUserID = Me.CreatedByUserID
            p.modifiedDate = Me.ModifiedDate
            p.modifiedByUserID = Me.ModifiedByUserID

            Return p
        End Function

        Shared Function SetAPIModel(ByVal api As webApi.WorkPriority) As WorkPriority
            ' Creates a new WorkPriority, whose audit fields begin at their construction defaults,
            ' and delegates to the filling overload.
            Return DBC_WorkPriority.SetAPIModel(api, New WorkPriority)
        End Function

        ''' <summary>
        ''' Writes into the supplied item and returns it. Audit dates, user IDs and TS are replaced
        ''' by whatever the API object carries, so the construction defaults remain only on items
        ''' never filled this way. A validation failure midway leaves earlier members already
        ''' updated.
        ''' </summary>
        Shared Function SetAPIModel(ByVal api As webApi.WorkPriority, itm As WorkPriority) As WorkPriority
            Dim p As WorkPriority = itm

            p.ID = api.id
            p.WorkPriorityShortName = api.workPriorityShortName
            p.WorkPriorityDescription = api.workPriorityDescription
            p.WorkPriorityKey = api.workPriorityKey
            p.WorkPriorityTimeUnit = api.workPriorityTimeUnit
            p.WorkPriorityTimeQuantity = api.workPriorityTimeQuantity
            p.RedStatusDays = api.redStatusDays
            p.AmberStatusDays = api.amberStatusDays
            p.IsDefault = api.isDefault
            p.IsDeleted = api.isDeleted
            ' Going through the setter means the CompareByteArray check decides whether this
            ' counts as a change.
            p.TS = api.tS
            p.CreatedDate = api.createdDate
            p.CreatedByUserID = api.createdByUserID
            p.ModifiedDate = api.modifiedDate
            p.ModifiedByUserID = api.modifiedByUserID

            Return p
        End Function
#End Region


#Region " Collection "
        ''' <summary>
        ''' Abstract typed collection of WorkPriority items; the protected constructor limits
        ''' creation to subclasses.
        ''' </summary>
        Public MustInherit Class Collection
            Inherits IQStaticItem.Collection(Of WorkPriority)

            Protected Sub New()

            End Sub

        End Class
#End Region

    End Class

End Namespace
