' Represents a responsible team with short name, description, key, default and deleted flags, a
' byte-array TS and audit fields, and maps it to and from mivoNor.webApi.ResponsibleTeam. Text
' setters run Validation.ValidateText before storing. Every setter skips an unchanged value and
' otherwise raises OnPropertyChanged. The base-class Description and Key overrides read and write
' the description and key properties, and XMLGroupName and Prefix return fixed strings.
' GetAPIModel copies out to a new model; SetAPIModel copies in through the setters, first
' constructing a mivoNor.ResponsibleTeam when no target is passed.
Namespace DBClasses
Public MustInherit Class DBC_ResponsibleTeam
    Inherits mivoNor.IQStaticItem

#Region "Private Variables"
    ''' <summary>
    ''' Strings start as "". Since VB's = treats Nothing and "" as equal, assigning Nothing to an
    ''' empty field exits early and leaves "" in place.
    ''' </summary>
    Private _ResponsibleTeamShortName As String = ""
    Private _ResponsibleTeamDescription As String = ""
    Private _ResponsibleTeamKey As String = ""
    Private _IsDefault As Boolean
    Private _IsDeleted As Boolean
    ''' <summary>
    ''' TS remains Nothing until assigned. The setter relies on Validation.CompareByteArray, not on
    ''' reference identity, to detect change.
    ''' </summary>
    Private _TS() As Byte
    ''' <summary>
    ''' Now is read at construction, and both user IDs start at 1. SetAPIModel replaces all four
    ''' with the values from the api.
    ''' </summary>
    Private _CreatedDate As System.DateTime = Now
    Private _CreatedByUserID As Integer = 1
    Private _ModifiedDate As System.DateTime = Now
    Private _ModifiedByUserID As Integer = 1
#End Region

#Region "Standard Properties"
    Public Property ResponsibleTeamShortName() As String
        Get
            Return _ResponsibleTeamShortName
        End Get
        Set (ByVal Value As String)
            If _ResponsibleTeamShortName = Value Then
                Exit Property
            End If
            ' Validation precedes the store, so if it throws, the previous name is kept and
            ' nothing is announced. The limits passed are 0 and 50.
            Validation.ValidateText(Value, "Responsible Team Short Name", 0, 50)
            _ResponsibleTeamShortName = Value
            OnPropertyChanged("ResponsibleTeamShortName")
        End Set
    End Property

    Public Property ResponsibleTeamDescription() As String
        Get
            Return _ResponsibleTeamDescription
        End Get
        Set (ByVal Value As String)
            If _ResponsibleTeamDescription = Value Then
                Exit Property
            End If
            ' The description is validated with an upper limit of 100, twice that of the short
            ' name and key.
            Validation.ValidateText(Value, "Responsible Team Description", 0, 100)
            _ResponsibleTeamDescription = Value
            OnPropertyChanged("ResponsibleTeamDescription")
        End Set
    End Property

    Public Property ResponsibleTeamKey() As String
        Get
            Return _ResponsibleTeamKey
        End Get
        Set (ByVal Value As String)
            If _ResponsibleTeamKey = Value Then
                Exit Property
            End If
            Validation.ValidateText(Value, "Responsible Team Key", 0, 50)
            _ResponsibleTeamKey = Value
            OnPropertyChanged("ResponsibleTeamKey")
        End Set
    End Property

    ''' <summary>
    ''' Overrides the base member, so base-typed code such as the collection sees this flag and its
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
             ' When CompareByteArray returns 0, the incoming array is treated as unchanged even if
             ' it is a different instance, so _TS is not replaced.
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
        ''' Creates a new transfer model on each call with all eleven values, including TS and the
        ''' audit fields.
        ''' </summary>
        Public Function GetAPIModel() As mivoNor.webApi.ResponsibleTeam
            Dim m As New mivoNor.webApi.ResponsibleTeam
            With m
                .id = Me.ID
                .responsibleTeamShortName = Me.ResponsibleTeamShortName
                .responsibleTeamDescription = Me.ResponsibleTeamDescription
                .responsibleTeamKey = Me.ResponsibleTeamKey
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

        Public Shared Function SetAPIModel(ByVal api As mivoNor.webApi.ResponsibleTeam) As mivoNor.ResponsibleTeam
            Dim d As New mivoNor.ResponsibleTeam
            Return SetAPIModel(api, d)
        End Function

        ''' <summary>
        ''' Fields are written in the listed order through the setters. If an incoming string fails
        ''' validation by throwing, ID and the fields before it are already changed on itm.
        ''' </summary>
        Public Shared Function SetAPIModel(ByVal api As mivoNor.webApi.ResponsibleTeam, ByVal itm As mivoNor.ResponsibleTeam) As mivoNor.ResponsibleTeam
            With itm
                .ID = api.id
                .ResponsibleTeamShortName = api.responsibleTeamShortName
                .ResponsibleTeamDescription = api.responsibleTeamDescription
                .ResponsibleTeamKey = api.responsibleTeamKey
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

#Region "Particular XML Methods"
    ''' <summary>
    ''' Fixed values for the XML group name and prefix, exposed read-only to base-class code.
    ''' </summary>
    Public Overrides ReadOnly Property XMLGroupName() As String = "ResponsibleTeam"

    ''' <summary>
    ''' Wraps ResponsibleTeamDescription, so the 100 limit applies. "Description" is raised on every
    ''' set, even when the inner setter returned early because the value matched.
    ''' </summary>
    Public Overrides Property Description() As String
        Get
            Return ResponsibleTeamDescription
        End Get
        Set (ByVal Value As String)
            ResponsibleTeamDescription = Value
            OnPropertyChanged("Description")
        End Set
    End Property

    Public Overrides ReadOnly Property Prefix() As String = "RT"

    ''' <summary>
    ''' Reads and writes ResponsibleTeamKey. Changes are announced only under "ResponsibleTeamKey",
    ''' never under "Key".
    ''' </summary>
    Public Overrides Property Key() As String
        Get
            Return ResponsibleTeamKey
        End Get
        Set (ByVal Value As String)
            ResponsibleTeamKey = Value
        End Set
    End Property
#End Region

#Region "Inherited Collection Class"
    ''' <summary>
    ''' Binds the generic base collection to the concrete mivoNor.ResponsibleTeam type and adds no
    ''' members.
    ''' </summary>
    Public MustInherit Class Collection
        Inherits IQStaticItem.Collection(Of mivoNor.ResponsibleTeam)

    End Class
#End Region

End Class
End Namespace
