' Represents a potential record with a short name, description, key, default and deleted flags, a
' byte-array TS value and creation and modification audit fields, and maps it to and from
' mivoNor.webApi.Potential. Before a new text value is stored, it is passed to
' Validation.ValidateText. Each setter skips a value equal to the current one; otherwise it stores
' the value and raises OnPropertyChanged with its own name. GetAPIModel copies every field out to
' a new transfer object. SetAPIModel copies every field back in through the setters, and creates a
' new mivoNor.Potential when no target is supplied.
Namespace DBClasses
''' <summary>
''' Abstract base for a potential record; the shared factories build the concrete
''' mivoNor.Potential.
''' </summary>
Public MustInherit Class DBC_Potential
    Inherits mivoNor.IQStaticItem

#Region "Private Variables"
    ''' <summary>
    ''' Strings start as "" rather than Nothing. With VB's = operator, Nothing compares equal to "",
    ''' so assigning Nothing to an empty field hits the early exit and the field stays "".
    ''' </summary>
    Private _PotentialShortName As String = ""
    Private _PotentialDescription As String = ""
    Private _PotentialKey As String = ""
    Private _IsDefault As Boolean
    Private _IsDeleted As Boolean
    ''' <summary>
    ''' Stays Nothing until assigned. The TS setter decides change by Validation.CompareByteArray
    ''' rather than by reference.
    ''' </summary>
    Private _TS() As Byte
    ''' <summary>
    ''' Now is evaluated as each instance is constructed, so a new item carries its construction
    ''' time and a user ID of 1 until SetAPIModel or a caller overwrites them.
    ''' </summary>
    Private _CreatedDate As System.DateTime = Now
    Private _CreatedByUserID As Integer = 1
    Private _ModifiedDate As System.DateTime = Now
    Private _ModifiedByUserID As Integer = 1
#End Region

#Region "Standard Properties"
    Public Property PotentialShortName() As String
        Get
            Return _PotentialShortName
        End Get
        Set (ByVal Value As String)
            If _PotentialShortName = Value Then
                Exit Property
            End If
            ' Validation runs before the assignment, so if it throws, the old value is kept and no
            ' notification is raised. This field is validated with limits 0 and 50.
            Validation.ValidateText(Value, "Potential Short Name", 0, 50)
            _PotentialShortName = Value
            OnPropertyChanged("PotentialShortName")
        End Set
    End Property

    Public Property PotentialDescription() As String
        Get
            Return _PotentialDescription
        End Get
        Set (ByVal Value As String)
            If _PotentialDescription = Value Then
                Exit Property
            End If
            ' The description is given an upper limit of 100, against 50 for the short name and
            ' key.
            Validation.ValidateText(Value, "Potential Description", 0, 100)
            _PotentialDescription = Value
            OnPropertyChanged("PotentialDescription")
        End Set
    End Property

    Public Property PotentialKey() As String
        Get
            Return _PotentialKey
        End Get
        Set (ByVal Value As String)
            If _PotentialKey = Value Then
                Exit Property
            End If
            Validation.ValidateText(Value, "Potential Key", 0, 50)
            _PotentialKey = Value
            OnPropertyChanged("PotentialKey")
        End Set
    End Property

    ''' <summary>
    ''' Overrides a base-class member, so code that holds the item as IQStaticItem reads and writes
    ''' this backing field.
    ''' </summary>
    Public Overrides Property IsDefault() As Boolean
        Get
            Return _IsDefault
        End Get
        Set (ByVal Value As Boolean)
            If _IsDefault = Value Then
                Exit Property
            End If
            _IsDefault = Value
            OnPropertyChanged("IsDefault")
        End Set
    End Property

    Public Overrides Property IsDeleted() As Boolean
        Get
            Return _IsDeleted
        End Get
        Set (ByVal Value As Boolean)
            If _IsDeleted = Value Then
                Exit Property
            End If
            _IsDeleted = Value
            OnPropertyChanged("IsDeleted")
        End Set
    End Property

    Public Property TS() As Byte()
        Get
            Return _TS
        End Get
        Set (ByVal Value As Byte())
             ' A new array is treated as unchanged whenever CompareByteArray returns 0, even if it
             ' is a different instance. In that case nothing is stored and no notification is
             ' raised.
             If Validation.CompareByteArray(_TS, Value) = 0 Then 
                Exit Property
            End If
            _TS = Value
            OnPropertyChanged("TS")
        End Set
    End Property

    Public Property CreatedDate() As System.DateTime
        Get
            Return _CreatedDate
        End Get
        Set (ByVal Value As System.DateTime)
            If _CreatedDate = Value Then
                Exit Property
            End If
            _CreatedDate = Value
            OnPropertyChanged("CreatedDate")
        End Set
    End Property

    Public Property CreatedByUserID() As Integer
        Get
            Return _CreatedByUserID
        End Get
        Set (ByVal Value As Integer)
            If _CreatedByUserID = Value Then
                Exit Property
            End If
            _CreatedByUserID = Value
            OnPropertyChanged("CreatedByUserID")
        End Set
    End Property

    Public Property ModifiedDate() As System.DateTime
        Get
            Return _ModifiedDate
        End Get
        Set (ByVal Value As System.DateTime)
            If _ModifiedDate = Value Then
                Exit Property
            End If
            _ModifiedDate = Value
            OnPropertyChanged("ModifiedDate")
        End Set
    End Property

    Public Property ModifiedByUserID() As Integer
        Get
            Return _ModifiedByUserID
        End Get
        Set (ByVal Value As Integer)
            If _ModifiedByUserID = Value Then
                Exit Property
            End If
            _ModifiedByUserID = Value
            OnPropertyChanged("ModifiedByUserID")
        End Set
    End Property
#End Region

#Region "Standard Methods"
        ''' <summary>
        ''' Builds a new transfer model on each call, carrying the audit fields and TS along with
        ''' the descriptive fields.
        ''' </summary>
        Public Function GetAPIModel() As mivoNor.webApi.Potential
            Dim m As New mivoNor.webApi.Potential
            With m
                .id = Me.ID
                .potentialShortName = Me.PotentialShortName
                .potentialDescription = Me.PotentialDescription
                .potentialKey = Me.PotentialKey
                .isDefault = Me.IsDefault
                .isDeleted = Me.IsDeleted
                .tS = Me.TS
                .createdDate = Me.CreatedDate
                .createdByUserID = Me.CreatedByUserID
                .modifiedDate = Me.ModifiedDate
                .modifiedByUserID = Me.ModifiedByUserID
            End With
            Return m
        End Function

        ''' <summary>
        ''' Convenience overload. It starts from a newly constructed item, so any field the api
        ''' leaves unset is still overwritten by the copy that follows.
        ''' </summary>
        Public Shared Function SetAPIModel(ByVal api As mivoNor.webApi.Potential) As mivoNor.Potential
            Dim d As New mivoNor.Potential
            Return SetAPIModel(api, d)
        End Function

        ''' <summary>
        ''' Values go through the setters in the order listed. If ValidateText throws on an incoming
        ''' string, the call stops there, and ID and any fields above it have already been written
        ''' to itm.
        ''' </summary>
        Public Shared Function SetAPIModel(ByVal api As mivoNor.webApi.Potential, ByVal itm As mivoNor.Potential) As mivoNor.Potential
            With itm
                .ID = api.id
                .PotentialShortName = api.potentialShortName
                .PotentialDescription = api.potentialDescription
                .PotentialKey = api.potentialKey
                .IsDefault = api.isDefault
                .IsDeleted = api.isDeleted
                .TS = api.tS
                .CreatedDate = api.createdDate
                .CreatedByUserID = api.createdByUserID
                .ModifiedDate = api.modifiedDate
                .ModifiedByUserID = api.modifiedByUserID
            End With
            Return itm
        End Function
#End Region

#Region "Inherited Collection Class"
    ''' <summary>
    ''' Binds the generic base collection to the concrete mivoNor.Potential type and adds no
    ''' members.
    ''' </summary>
    Public MustInherit Class Collection
        Inherits IQStaticItem.Collection(Of mivoNor.Potential)

    End Class
#End Region

End Class
End Namespace
