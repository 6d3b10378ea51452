' Holds a static lookup record on top of IQStaticItem: short name, description, key, default and
' deleted flags, a TS byte array, and created/modified audit fields. Each setter returns early on
' an unchanged value and otherwise raises OnPropertyChanged with its own name. The three text
' setters first pass the value to Validation.ValidateText. GetAPIModel and the two SetAPIModel
' overloads map every one of these properties plus ID to and from webApi.Structural, field for
' field.
Namespace DBClasses
Public MustInherit Class DBC_Structural
    Inherits IQStaticItem

#Region " Constructors "


#End Region

#Region " Propeties "
    Private _StructuralShortName As String = ""
    ''' <summary>
    ''' ValidateText is called with the bounds 0 and 50 before assignment, so if it throws, the
    ''' stored name is left untouched and listeners hear nothing.
    ''' </summary>
    Public Property StructuralShortName() As String
        Get
            Return Me._StructuralShortName
        End Get
        Set(ByVal value As String)
            If _StructuralShortName = value Then Exit Property
            Validation.ValidateText(value, "Structural Short Name", 0, 50)
            _StructuralShortName = value
            OnPropertyChanged("StructuralShortName")
        End Set
    End Property

    Private _StructuralDescription As String = ""
    Public Property StructuralDescription() As String
        Get
            Return Me._StructuralDescription
        End Get
        Set(ByVal value As String)
            If _StructuralDescription = value Then Exit Property
            Validation.ValidateText(value, "Structural Description", 0, 100)
            _StructuralDescription = value
            OnPropertyChanged("StructuralDescription")
        End Set
    End Property

    Private _StructuralKey As String = ""
    Public Property StructuralKey() As String
        Get
            Return Me._StructuralKey
        End Get
        Set(ByVal value As String)
            If _StructuralKey = value Then Exit Property
            Validation.ValidateText(value, "Structural Key", 0, 50)
            _StructuralKey = value
            OnPropertyChanged("StructuralKey")
        End Set
    End Property

    Private _IsDefault As Boolean
    ''' <summary>
    ''' Overrides the IQStaticItem member, so base-class code that reads IsDefault sees this backing
    ''' field.
    ''' </summary>
    Public Overrides Property IsDefault() As Boolean
        Get
            Return Me._IsDefault
        End Get
        Set(ByVal value As Boolean)
            If _IsDefault = value Then Exit Property
            _IsDefault = value
            OnPropertyChanged("IsDefault")
        End Set
    End Property

    Private _IsDeleted As Boolean
    Public Overrides Property IsDeleted() As Boolean
        Get
            Return Me._IsDeleted
        End Get
        Set(ByVal value As Boolean)
            If _IsDeleted = value Then Exit Property
            _IsDeleted = value
            OnPropertyChanged("IsDeleted")
        End Set
    End Property

    Private _TS As Byte()
    Public Property TS() As Byte()
        Get
            Return Me._TS
        End Get
        Set(ByVal value As Byte())
            ' Arrays go through Validation.CompareByteArray instead of =. A result of 0 counts as
            ' no change, so no TS event is raised.
            If Validation.CompareByteArray(_TS, value) = 0 Then Exit Property
            _TS = value
            OnPropertyChanged("TS")
        End Set
    End Property

    ''' <summary>
    ''' Now is read when the instance is constructed, so a new item carries its creation time until
    ''' SetAPIModel or a caller overwrites it.
    ''' </summary>
    Private _CreatedDate As DateTime = Now
    Public Property CreatedDate() As DateTime
        Get
            Return Me._CreatedDate
        End Get
        Set(ByVal value As DateTime)
            If _CreatedDate = value Then Exit Property
            _CreatedDate = value
            OnPropertyChanged("CreatedDate")
        End Set
    End Property

    ''' <summary>
    ''' Defaults to 1 for a new instance. ModifiedByUserID has the same starting value.
    ''' </summary>
    Private _CreatedByUserID As Integer = 1
    Public Property CreatedByUserID() As Integer
        Get
            Return Me._CreatedByUserID
        End Get
        Set(ByVal value As Integer)
            If _CreatedByUserID = value Then Exit Property
            _CreatedByUserID = value
            OnPropertyChanged("CreatedByUserID")
        End Set
    End Property

    Private _ModifiedDate As DateTime = Now
    Public Property ModifiedDate() As DateTime
        Get
            Return Me._ModifiedDate
        End Get
        Set(ByVal value As DateTime)
            If _ModifiedDate = value Then Exit Property
            _ModifiedDate = value
            OnPropertyChanged("ModifiedDate")
        End Set
    End Property

    Private _ModifiedByUserID As Integer = 1
    Public Property ModifiedByUserID() As Integer
        Get
            Return Me._ModifiedByUserID
        End Get
        Set(ByVal value As Integer)
            If _ModifiedByUserID = value Then Exit Property
            _ModifiedByUserID = value
            OnPropertyChanged("ModifiedByUserID")
        End Set
    End Property


#End Region ' " Properties "

#Region " API "

    Public Function GetAPIModel() As webApi.Structural
        Dim api As New webApi.Structural()
        api.id = ID
        api.structuralShortName = StructuralShortName
        api.structuralDescription = StructuralDescription
        api.structuralKey = StructuralKey
        api.isDefault = IsDefault
        api.isDeleted = IsDeleted
        api.tS = TS
        api.createdDate = CreatedDate
        api.createdByUserID = CreatedByUserID
        api.modifiedDate = ModifiedDate
        api.modifiedByUserID = ModifiedByUserID

        Return api
    End Function

    ''' <summary>
    ''' Builds a fresh Structural and hands it to the two-argument overload, so both paths share one
    ''' mapping.
    ''' </summary>
    Public Shared Function SetAPIModel(api As webApi.Structural) As Structural
        Dim itm As New Structural()

        Return SetAPIModel(api, itm)
    End Function

    ''' <summary>
    ''' Fills an existing item in place through its setters, ID first, and each differing value
    ''' raises its own change event. If a text setter throws, the properties assigned before it keep
    ''' their new values. Example: an api whose structuralShortName equals the item's current name
    ''' raises nothing for that property.
    ''' </summary>
    Public Shared Function SetAPIModel(api As webApi.Structural, itm As Structural) As Structural
        itm.ID = api.id
        itm.StructuralShortName = api.structuralShortName
        itm.StructuralDescription = api.structuralDescription
        itm.StructuralKey = api.structuralKey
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

#Region " Collection "

    Public MustInherit Class Collection
        Inherits IQStaticItem.Collection(Of Structural)

    End Class

#End Region

End Class

End Namespace
