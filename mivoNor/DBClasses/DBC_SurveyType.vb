' Base for a survey type lookup on IQStaticItem. It holds short name, description and key text, an
' IsActivated flag, default and deleted flags, a methodology key, TS and audit fields. Setters
' skip unchanged values and otherwise raise OnPropertyChanged under their own name. The four text
' properties are checked by Validation.ValidateText before being stored. GetAPIModel and
' SetAPIModel map all of these plus ID to and from webApi.SurveyType, with SetAPIModel writing
' through the setters.
Namespace DBClasses
Public MustInherit Class DBC_SurveyType
    Inherits IQStaticItem

#Region " Constructors "


#End Region

#Region " Propeties "
    Private _SurveyTypeShortName As String = ""
    ''' <summary>
    ''' Validated with bounds 0 and 50, the same as SurveyTypeKey. The description uses 0 and 100.
    ''' </summary>
    Public Property SurveyTypeShortName() As String
        Get
            Return Me._SurveyTypeShortName
        End Get
        Set(ByVal value As String)
            If _SurveyTypeShortName = value Then Exit Property
            Validation.ValidateText(value, "Survey Type Short Name", 0, 50)
            _SurveyTypeShortName = value
            OnPropertyChanged("SurveyTypeShortName")
        End Set
    End Property

    Private _SurveyTypeDescription As String = ""
    Public Property SurveyTypeDescription() As String
        Get
            Return Me._SurveyTypeDescription
        End Get
        Set(ByVal value As String)
            If _SurveyTypeDescription = value Then Exit Property
            Validation.ValidateText(value, "Survey Type Description", 0, 100)
            _SurveyTypeDescription = value
            OnPropertyChanged("SurveyTypeDescription")
        End Set
    End Property

    Private _SurveyTypeKey As String = ""
    Public Property SurveyTypeKey() As String
        Get
            Return Me._SurveyTypeKey
        End Get
        Set(ByVal value As String)
            If _SurveyTypeKey = value Then Exit Property
            Validation.ValidateText(value, "Survey Type Key", 0, 50)
            _SurveyTypeKey = value
            OnPropertyChanged("SurveyTypeKey")
        End Set
    End Property

    ''' <summary>
    ''' Starts True, while the other flags start False. So filling a new SurveyType from an api
    ''' whose isActivated is False raises an IsActivated change, and one with True raises nothing.
    ''' </summary>
    Private _IsActivated As Boolean = True
    Public Property IsActivated() As Boolean
        Get
            Return Me._IsActivated
        End Get
        Set(ByVal value As Boolean)
            If _IsActivated = value Then Exit Property
            _IsActivated = value
            OnPropertyChanged("IsActivated")
        End Set
    End Property

    Private _IsDefault As Boolean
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

    Private _MethodologyKey As String = ""
    ''' <summary>
    ''' Uses the tightest bounds in this class, 0 and 20. It is mapped after IsDeleted in both API
    ''' methods.
    ''' </summary>
    Public Property MethodologyKey() As String
        Get
            Return Me._MethodologyKey
        End Get
        Set(ByVal value As String)
            If _MethodologyKey = value Then Exit Property
            Validation.ValidateText(value, "Methodology Key", 0, 20)
            _MethodologyKey = value
            OnPropertyChanged("MethodologyKey")
        End Set
    End Property

    Private _TS As Byte()
    Public Property TS() As Byte()
        Get
            Return Me._TS
        End Get
        Set(ByVal value As Byte())
            ' A 0 from Validation.CompareByteArray means no change. Otherwise the new array is
            ' stored as given and TS is raised.
            If Validation.CompareByteArray(_TS, value) = 0 Then Exit Property
            _TS = value
            OnPropertyChanged("TS")
        End Set
    End Property

    ''' <summary>
    ''' Taken from Now at construction. ModifiedDate reads Now separately in its own initializer.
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
    ''' New instances start with 1 for both CreatedByUserID and ModifiedByUserID.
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

    Public Function GetAPIModel() As webApi.SurveyType
        Dim api As New webApi.SurveyType()
        api.id = ID
        api.surveyTypeShortName = SurveyTypeShortName
        api.surveyTypeDescription = SurveyTypeDescription
        api.surveyTypeKey = SurveyTypeKey
        api.isActivated = IsActivated
        api.isDefault = IsDefault
        api.isDeleted = IsDeleted
        api.methodologyKey = MethodologyKey
        api.tS = TS
        api.createdDate = CreatedDate
        api.createdByUserID = CreatedByUserID
        api.modifiedDate = ModifiedDate
        api.modifiedByUserID = ModifiedByUserID

        Return api
    End Function

    ''' <summary>
    ''' Creates a parameterless SurveyType and delegates to the overload below.
    ''' </summary>
    Public Shared Function SetAPIModel(api As webApi.SurveyType) As SurveyType
        Dim itm As New SurveyType()

        Return SetAPIModel(api, itm)
    End Function

    ''' <summary>
    ''' Fills the given item and returns it. If MethodologyKey fails validation, the ID, text,
    ''' activation, default and deleted values above it are already replaced, while TS and the audit
    ''' fields still hold their old values.
    ''' </summary>
    Public Shared Function SetAPIModel(api As webApi.SurveyType, itm As SurveyType) As SurveyType
        itm.ID = api.id
        itm.SurveyTypeShortName = api.surveyTypeShortName
        itm.SurveyTypeDescription = api.surveyTypeDescription
        itm.SurveyTypeKey = api.surveyTypeKey
        itm.IsActivated = api.isActivated
        itm.IsDefault = api.isDefault
        itm.IsDeleted = api.isDeleted
        itm.MethodologyKey = api.methodologyKey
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
    ''' Typed over SurveyType, the class SetAPIModel creates, and built on IQStaticItem.Collection.
    ''' </summary>
    Public MustInherit Class Collection
        Inherits IQStaticItem.Collection(Of SurveyType)

    End Class

#End Region

End Class

End Namespace
