' Base for a target area lookup on IQStaticItem, holding a target area name, a categories string,
' TS and created/modified audit fields. Setters skip unchanged values and otherwise raise
' OnPropertyChanged; the two text properties pass through Validation.ValidateText first.
' GetAPIModel and SetAPIModel map these properties plus ID to and from webApi.TargetArea. Unlike
' Structural and SubCategory, no IsDefault or IsDeleted override is declared or mapped here.
Namespace DBClasses
Public MustInherit Class DBC_TargetArea
    Inherits IQStaticItem

#Region " Constructors "


#End Region

#Region " Propeties "
    Private _TargetArea As String = ""
    Public Property TargetArea() As String
        Get
            Return Me._TargetArea
        End Get
        Set(ByVal value As String)
            If _TargetArea = value Then Exit Property
            Validation.ValidateText(value, "Target Area", 0, 100)
            _TargetArea = value
            OnPropertyChanged("TargetArea")
        End Set
    End Property

    Private _TargetAreaCategories As String = ""
    ''' <summary>
    ''' Holds the categories as one string, checked with bounds 0 and 500. Nothing here splits or
    ''' parses it.
    ''' </summary>
    Public Property TargetAreaCategories() As String
        Get
            Return Me._TargetAreaCategories
        End Get
        Set(ByVal value As String)
            If _TargetAreaCategories = value Then Exit Property
            Validation.ValidateText(value, "Target Area Categories", 0, 500)
            _TargetAreaCategories = value
            OnPropertyChanged("TargetAreaCategories")
        End Set
    End Property

    Private _TS As Byte()
    Public Property TS() As Byte()
        Get
            Return Me._TS
        End Get
        Set(ByVal value As Byte())
            ' A 0 from Validation.CompareByteArray counts as unchanged and skips the TS event.
            If Validation.CompareByteArray(_TS, value) = 0 Then Exit Property
            _TS = value
            OnPropertyChanged("TS")
        End Set
    End Property

    ''' <summary>
    ''' Now is taken when the object is built. SetAPIModel replaces it with api.createdDate.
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
    ''' Both audit user IDs start at 1 on a new instance.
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

    Public Function GetAPIModel() As webApi.TargetArea
        Dim api As New webApi.TargetArea()
        api.id = ID
        ' Me. makes TargetArea mean the property rather than the TargetArea type that the
        ' SetAPIModel methods construct.
        api.targetArea = Me.TargetArea
        api.targetAreaCategories = TargetAreaCategories
        api.tS = TS
        api.createdDate = CreatedDate
        api.createdByUserID = CreatedByUserID
        api.modifiedDate = ModifiedDate
        api.modifiedByUserID = ModifiedByUserID

        Return api
    End Function

    ''' <summary>
    ''' Creates a new TargetArea and delegates to the overload below.
    ''' </summary>
    Public Shared Function SetAPIModel(api As webApi.TargetArea) As TargetArea
        Dim itm As New TargetArea()

        Return SetAPIModel(api, itm)
    End Function

    ''' <summary>
    ''' Overwrites the given item through its setters, ID first, and returns it. If the targetArea
    ''' text fails validation, only ID has changed.
    ''' </summary>
    Public Shared Function SetAPIModel(api As webApi.TargetArea, itm As TargetArea) As TargetArea
        itm.ID = api.id
        itm.TargetArea = api.targetArea
        itm.TargetAreaCategories = api.targetAreaCategories
        itm.TS = api.tS
        itm.CreatedDate = api.createdDate
        itm.CreatedByUserID = api.createdByUserID
        itm.ModifiedDate = api.modifiedDate
        itm.ModifiedByUserID = api.modifiedByUserID

        Return itm
    End Function

#End Region

#Region " Collection "

    ''' <summary>
    ''' Typed over TargetArea, the class SetAPIModel creates, and built on IQStaticItem.Collection.
    ''' </summary>
    Public MustInherit Class Collection
        Inherits IQStaticItem.Collection(Of TargetArea)

    End Class

#End Region

End Class

End Namespace
