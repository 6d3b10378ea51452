Namespace DBClasses
Public MustInherit Class DBC_TreeType
Inherits IQStaticItem

#Region " Property Declarations "

    ''' <summary>
    ''' Starts as an empty string; VB's = treats Nothing as equal to "", so assigning Nothing to a
    ''' still-empty field exits early and the field keeps "".
    ''' </summary>
    Private _TreeTypeShortName As String = ""
    Private _TreeTypeDescription As String = ""
    Private _TreeTypeKey As String = ""
    Private _IsDefault As Boolean
    Private _IsDeleted As Boolean

#End Region

#Region " Properties "

    Public Property TreeTypeShortName() As String
        Get
            Return _TreeTypeShortName
        End Get
        Set(ByVal value As String)
            If _TreeTypeShortName = value Then Exit Property
            ' Because the equality check comes first, reassigning the current value never reaches
            ' ValidateText, and any new value is validated before it is stored.
            Validation.ValidateText(value, "Tree Type Short Name", 0, 50)
            _TreeTypeShortName = value
            OnPropertyChanged("TreeTypeShortName")
        End Set
    End Property
    Public Property TreeTypeDescription() As String
        Get
            Return _TreeTypeDescription
        End Get
        Set(ByVal value As String)
            If _TreeTypeDescription = value Then Exit Property
            Validation.ValidateText(value, "Tree Type Description", 0, 100)
            _TreeTypeDescription = value
            OnPropertyChanged("TreeTypeDescription")
        End Set
    End Property
    Public Property TreeTypeKey() As String
        Get
            Return _TreeTypeKey
        End Get
        Set(ByVal value As String)
            If _TreeTypeKey = value Then Exit Property
            Validation.ValidateText(value, "Tree Type Key", 0, 50)
            _TreeTypeKey = value
            OnPropertyChanged("TreeTypeKey")
        End Set
    End Property

    ''' <summary>
    ''' Overrides the base flag with a field of its own; setting it notifies only when the value
    ''' actually changes.
    ''' </summary>
    Public Overrides Property IsDefault() As Boolean
        Get
            Return _IsDefault
        End Get
        Set(ByVal value As Boolean)
            If _IsDefault = value Then Exit Property
            _IsDefault = value
            OnPropertyChanged("IsDefault")
        End Set
    End Property
    Public Overrides Property IsDeleted() As Boolean
        Get
            Return _IsDeleted
        End Get
        Set(ByVal value As Boolean)
            If _IsDeleted = value Then Exit Property
            _IsDeleted = value
            OnPropertyChanged("IsDeleted")
        End Set
    End Property

#End Region

#Region " Constructors "

    Protected Sub New()
    End Sub

#End Region

#Region " Conversion Methods "

    Public Function GetAPIModel() As webApi.TreeType
        Dim _api As New webApi.TreeType
        _api.id = Me.ID
        _api.treeTypeShortName = Me.TreeTypeShortName
        _api.treeTypeDescription = Me.TreeTypeDescription
        _api.treeTypeKey = Me.TreeTypeKey
        _api.isDefault = Me.IsDefault
        _api.isDeleted = Me.IsDeleted

        Return _api
    End Function
    Public Shared Function SetAPIModel(ByVal api As webApi.TreeType) As TreeType

        Dim _itm As New TreeType
        ' Builds a blank TreeType and fills it through the overload below, so the new item's text
        ' fields go through the same validation as any other assignment.
        Return SetAPIModel(api, _itm)

    End Function
    Public Shared Function SetAPIModel(ByVal api As webApi.TreeType,
                         ByVal itm As TreeType) As TreeType

        itm.ID = api.id
        itm.TreeTypeShortName = api.treeTypeShortName
        itm.TreeTypeDescription = api.treeTypeDescription
        itm.TreeTypeKey = api.treeTypeKey
        itm.IsDefault = api.isDefault
        itm.IsDeleted = api.isDeleted

        Return itm

    End Function

#End Region

    Public MustInherit Class Collection
        Inherits IQStaticItem.Collection(Of TreeType)

        Protected Sub New()
        End Sub

    End Class
End Class
End Namespace
