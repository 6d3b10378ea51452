' Describes one work repeat option with short name, description, key, default and deleted flags, a
' TS byte array, and creation and modification stamps. Each setter first compares with the stored
' value and returns if equal. Otherwise it validates text through Validation.ValidateText, stores
' the value and raises a change notification. GetAPIModel exports every member plus the inherited
' ID to a webApi.WorkRepeatOption. SetAPIModel imports one through the setters into a new or
' supplied item. The nested Collection is an abstract typed list of WorkRepeatOption items.
Namespace DBClasses

    Public MustInherit Class DBC_WorkRepeatOption
        Inherits IQStaticItem

#Region " Members "

        ''' <summary>
        ''' Member names use WorkRepeat while the type is WorkRepeatOption; the API mapping below
        ''' uses the same WorkRepeat names on both sides.
        ''' </summary>
        Private _WorkRepeatShortName As String = ""
        Private _WorkRepeatDescription As String = ""
        Private _WorkRepeatKey As String = ""
        Private _IsDefault As Boolean
        Private _IsDeleted As Boolean
        Private _TS As Byte()
        ''' <summary>
        ''' Both dates are taken from Now() when an instance is constructed, and both user IDs start
        ''' at 1.
        ''' </summary>
        Private _CreatedDate As DateTime = Now()
        Private _CreatedByUserID As Int32 = 1
        Private _ModifiedDate As DateTime = Now()
        Private _ModifiedByUserID As Int32 = 1

#End Region

#Region " Properties "

        Public Property WorkRepeatShortName() As String
            Get
                Return _WorkRepeatShortName
            End Get
            Set(ByVal value As String)
                If _WorkRepeatShortName = value Then Return
                ' A rejected value raises before the assignment below, leaving the previous short
                ' name in place. The bounds here are 0 and 50.
                Validation.ValidateText(value, "Work Repeat Short Name", 0, 50)
                _WorkRepeatShortName = value
                OnPropertyChanged("WorkRepeatShortName")
            End Set
        End Property

        Public Property WorkRepeatDescription() As String
            Get
                Return _WorkRepeatDescription
            End Get
            Set(ByVal value As String)
                If _WorkRepeatDescription = value Then Return
                ' The description gets an upper bound of 100, twice that of the short name and
                ' key.
                Validation.ValidateText(value, "Work Repeat Description", 0, 100)
                _WorkRepeatDescription = value
                OnPropertyChanged("WorkRepeatDescription")
            End Set
        End Property

        Public Property WorkRepeatKey() As String
            Get
                Return _WorkRepeatKey
            End Get
            Set(ByVal value As String)
                If _WorkRepeatKey = value Then Return
                Validation.ValidateText(value, "Work Repeat Key", 0, 50)
                _WorkRepeatKey = value
                OnPropertyChanged("WorkRepeatKey")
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

        ''' <summary>
        ''' Overrides the base flag; the unchanged check means setting it to its current value
        ''' raises no notification.
        ''' </summary>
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
                ' A 0 from CompareByteArray counts as equal and returns. Otherwise the incoming
                ' array is stored and TS is announced as changed.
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
                ' Date setters compare ticks, so re-setting the same instant does nothing.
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
        ''' Builds a fresh API object on each call, copying all members and the ID through their
        ''' getters.
        ''' </summary>
        Function GetAPIModel() As webApi.WorkRepeatOption
            Dim p As New webApi.WorkRepeatOption

            p.id = Me.ID
            p.workRepeatShortName = Me.WorkRepeatShortName
            p.workRepeatDescription = Me.WorkRepeatDescription
            p.workRepeatKey = Me.WorkRepeatKey
            p.isDefault = Me.IsDefault
            p.isDeleted = Me.IsDeleted
            p.tS = Me.TS
            p.createdDate = Me.CreatedDate
            p.createdByUserID = Me.CreatedByUserID
            p.modifiedDate = Me.ModifiedDate
            p.modifiedByUserID = Me.ModifiedByUserID

            Return p
        End Function

        ''' <summary>
        ''' Starts from a newly constructed WorkRepeatOption, so its construction-time stamps are
        ''' overwritten by the API values.
        ''' </summary>
        Shared Function SetAPIModel(ByVal api As webApi.WorkRepeatOption) As WorkRepeatOption
            Return DBC_WorkRepeatOption.SetAPIModel(api, New WorkRepeatOption)
        End Function

        ''' <summary>
        ''' Fills and returns the given item rather than a copy. Every assignment goes through a
        ''' setter, so an invalid string raises after earlier members have already been changed.
        ''' </summary>
        Shared Function SetAPIModel(ByVal api As webApi.WorkRepeatOption, itm As WorkRepeatOption) As WorkRepeatOption
            Dim p As WorkRepeatOption = itm

            p.ID = api.id
            p.WorkRepeatShortName = api.workRepeatShortName
            p.WorkRepeatDescription = api.workRepeatDescription
            p.WorkRepeatKey = api.workRepeatKey
            p.IsDefault = api.isDefault
            p.IsDeleted = api.isDeleted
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
        ''' Typed WorkRepeatOption collection that only subclasses can create.
        ''' </summary>
        Public MustInherit Class Collection
            Inherits IQStaticItem.Collection(Of WorkRepeatOption)

            Protected Sub New()

            End Sub

        End Class
#End Region

    End Class

End Namespace
