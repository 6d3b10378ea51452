' Keeps one work purpose record: short name, description, key, default and deleted flags, a TS
' byte array, and creation and modification stamps. These sit behind setters that store a value
' only when it differs and then raise a change notification. Text passes through
' Validation.ValidateText first, and TS is compared with Validation.CompareByteArray. GetAPIModel
' copies all members plus the inherited ID into a webApi.WorkPurpose. SetAPIModel maps one back,
' either into a new WorkPurpose or into an existing item. The nested Collection is an abstract
' typed list of WorkPurpose items.
Namespace DBClasses

    Public MustInherit Class DBC_WorkPurpose
        Inherits IQStaticItem

#Region " Members "

        ''' <summary>
        ''' Strings default to empty text, so a new item passes empty values to the API model rather
        ''' than Nothing.
        ''' </summary>
        Private _WorkPurposeShortName As String = ""
        Private _WorkPurposeDescription As String = ""
        Private _WorkPurposeKey As String = ""
        Private _IsDefault As Boolean
        Private _IsDeleted As Boolean
        Private _TS As Byte()
        ''' <summary>
        ''' Each new instance stamps both dates with Now() at construction and both user IDs with 1.
        ''' SetAPIModel overwrites all four from the API object.
        ''' </summary>
        Private _CreatedDate As DateTime = Now()
        Private _CreatedByUserID As Int32 = 1
        Private _ModifiedDate As DateTime = Now()
        Private _ModifiedByUserID As Int32 = 1

#End Region

#Region " Properties "

        Public Property WorkPurposeShortName() As String
            Get
                Return _WorkPurposeShortName
            End Get
            Set(ByVal value As String)
                ' An identical value returns before validation, so reassigning existing text never
                ' raises from ValidateText or notifies listeners.
                If _WorkPurposeShortName = value Then Return
                Validation.ValidateText(value, "Work Purpose Short Name", 0, 50)
                _WorkPurposeShortName = value
                OnPropertyChanged("WorkPurposeShortName")
            End Set
        End Property

        Public Property WorkPurposeDescription() As String
            Get
                Return _WorkPurposeDescription
            End Get
            Set(ByVal value As String)
                If _WorkPurposeDescription = value Then Return
                ' Bounds 0 and 100 are passed for the description. If ValidateText raises, the old
                ' description stays and no notification is sent.
                Validation.ValidateText(value, "Work Purpose Description", 0, 100)
                _WorkPurposeDescription = value
                OnPropertyChanged("WorkPurposeDescription")
            End Set
        End Property

        Public Property WorkPurposeKey() As String
            Get
                Return _WorkPurposeKey
            End Get
            Set(ByVal value As String)
                If _WorkPurposeKey = value Then Return
                Validation.ValidateText(value, "Work Purpose Key", 0, 50)
                _WorkPurposeKey = value
                OnPropertyChanged("WorkPurposeKey")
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
        ''' Overrides the base flag; setting it only stores the value and notifies, with no
        ''' validation.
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
                ' When CompareByteArray returns 0, the stored array is kept and no notification is
                ' raised; any other result replaces it.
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
        ''' Returns a new API object on each call, so later edits to this item's strings, flags,
        ''' numbers and dates do not alter an earlier result.
        ''' </summary>
        Function GetAPIModel() As webApi.WorkPurpose
            Dim p As New webApi.WorkPurpose

            p.id = Me.ID
            p.workPurposeShortName = Me.WorkPurposeShortName
            p.workPurposeDescription = Me.WorkPurposeDescription
            p.workPurposeKey = Me.WorkPurposeKey
            p.isDefault = Me.IsDefault
            p.isDeleted = Me.IsDeleted
            p.tS = Me.TS
            p.createdDate = Me.CreatedDate
            p.createdByUserID = Me.CreatedByUserID
            p.modifiedDate = Me.ModifiedDate
            p.modifiedByUserID = Me.ModifiedByUserID

            Return p
        End Function

        Shared Function SetAPIModel(ByVal api As webApi.WorkPurpose) As WorkPurpose
            Return DBC_WorkPurpose.SetAPIModel(api, New WorkPurpose)
        End Function

        ''' <summary>
        ''' Returns the same item it was given. Every member goes through its setter, so one
        ''' over-limit string stops the mapping with earlier members already changed.
        ''' </summary>
        Shared Function SetAPIModel(ByVal api As webApi.WorkPurpose, itm As WorkPurpose) As WorkPurpose
            Dim p As WorkPurpose = itm

            p.ID = api.id
            p.WorkPurposeShortName = api.workPurposeShortName
            p.WorkPurposeDescription = api.workPurposeDescription
            p.WorkPurposeKey = api.workPurposeKey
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
        ''' Only subclasses can construct this collection, as it is MustInherit and its constructor
        ''' is protected.
        ''' </summary>
        Public MustInherit Class Collection
            Inherits IQStaticItem.Collection(Of WorkPurpose)

            Protected Sub New()

            End Sub

        End Class
#End Region

    End Class

End Namespace
