' Represents a quality record with short name, description, key, default and deleted flags, a
' byte-array TS and audit fields, and converts it to and from mivoNor.webApi.Quality. New string
' values are handed to Validation.ValidateText before they are stored. Every setter ignores a
' value equal to the current one and otherwise raises OnPropertyChanged. GetAPIModel copies all
' fields into a new transfer model. SetAPIModel copies them back through the setters, constructing
' a mivoNor.Quality first when the caller gives no target.
Namespace DBClasses
''' <summary>
''' Abstract base for a quality record; SetAPIModel creates the concrete mivoNor.Quality.
''' </summary>
Public MustInherit Class DBC_Quality
    Inherits mivoNor.IQStaticItem

#Region "Private Variables"
    ''' <summary>
    ''' Initialised to "" rather than Nothing. Because VB's = treats Nothing and "" as equal,
    ''' assigning Nothing to an empty field returns early and leaves "".
    ''' </summary>
    Private _QualityShortName As String = ""
    Private _QualityDescription As String = ""
    Private _QualityKey As String = ""
    Private _IsDefault As Boolean
    Private _IsDeleted As Boolean
    ''' <summary>
    ''' TS starts as Nothing. Its setter uses Validation.CompareByteArray to decide whether the
    ''' incoming array counts as a change.
    ''' </summary>
    Private _TS() As Byte
    ''' <summary>
    ''' Now is read when the object is constructed, and both user IDs start at 1. These values stand
    ''' until SetAPIModel or a caller replaces them.
    ''' </summary>
    Private _CreatedDate As System.DateTime = Now
    Private _CreatedByUserID As Integer = 1
    Private _ModifiedDate As System.DateTime = Now
    Private _ModifiedByUserID As Integer = 1
#End Region

#Region "Standard Properties"
    Public Property QualityShortName() As String
        Get
            Return _QualityShortName
        End Get
        Set (ByVal Value As String)
            If _QualityShortName = Value Then
                Exit Property
            End If
            ' Validation happens before the assignment, so if it throws, the stored text and the
            ' notification state are left as they were. Limits 0 and 50 are passed here.
            Validation.ValidateText(Value, "Quality Short Name", 0, 50)
            _QualityShortName = Value
            OnPropertyChanged("QualityShortName")
        End Set
    End Property

    Public Property QualityDescription() As String
        Get
            Return _QualityDescription
        End Get
        Set (ByVal Value As String)
            If _QualityDescription = Value Then
                Exit Property
            End If
            ' The description is validated against an upper limit of 100, while the short name and
            ' key use 50.
            Validation.ValidateText(Value, "Quality Description", 0, 100)
            _QualityDescription = Value
            OnPropertyChanged("QualityDescription")
        End Set
    End Property

    Public Property QualityKey() As String
        Get
            Return _QualityKey
        End Get
        Set (ByVal Value As String)
            If _QualityKey = Value Then
                Exit Property
            End If
            Validation.ValidateText(Value, "Quality Key", 0, 50)
            _QualityKey = Value
            OnPropertyChanged("QualityKey")
        End Set
    End Property

    ''' <summary>
    ''' Overrides the base property, so base-typed code works against this backing field and its
    ''' notification.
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
             ' A result of 0 from CompareByteArray is taken as equal, so the array is not replaced
             ' and TS is not announced even when a different instance is passed.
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
        ''' Returns a new model each call with all eleven values, including TS and the audit fields.
        ''' </summary>
        Public Function GetAPIModel() As mivoNor.webApi.Quality
            Dim m As New mivoNor.webApi.Quality
            With m
                .id = Me.ID
                .qualityShortName = Me.QualityShortName
                .qualityDescription = Me.QualityDescription
                .qualityKey = Me.QualityKey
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
        ''' Constructs the target first, so the freshly defaulted CreatedDate and user IDs are
        ''' overwritten by whatever the api carries.
        ''' </summary>
        Public Shared Function SetAPIModel(ByVal api As mivoNor.webApi.Quality) As mivoNor.Quality
            Dim d As New mivoNor.Quality
            Return SetAPIModel(api, d)
        End Function

        ''' <summary>
        ''' Assignments run in the listed order through the setters. If validation of an incoming
        ''' string throws, ID and the fields before it are already updated on itm.
        ''' </summary>
        Public Shared Function SetAPIModel(ByVal api As mivoNor.webApi.Quality, ByVal itm As mivoNor.Quality) As mivoNor.Quality
            With itm
                .ID = api.id
                .QualityShortName = api.qualityShortName
                .QualityDescription = api.qualityDescription
                .QualityKey = api.qualityKey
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
    ''' Binds the generic base collection to the concrete mivoNor.Quality type and adds no members.
    ''' </summary>
    Public MustInherit Class Collection
        Inherits IQStaticItem.Collection(Of mivoNor.Quality)

    End Class
#End Region

End Class
End Namespace
