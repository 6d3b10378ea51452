' Base for a survey record on IQItem. It holds a GUID, a date range, integer IDs named for site,
' surveying user, weather, leaf type and survey type, a job number, an instruction date, four
' free-text definition fields, a deleted flag, TS and audit fields. Every setter skips unchanged
' values and otherwise raises OnPropertyChanged under its own name. Only JobNo goes through
' ValidateText. GetAPIModel copies all of these plus ID into webApi.Survey, and SetAPIModel copies
' them back through the setters onto a Survey, creating one with New Survey(True) when none is
' given.
Namespace DBClasses
Public MustInherit Class DBC_Survey
    Inherits IQItem

#Region " Constructors "


#End Region

#Region " Propeties "
    Private _SurveyGUID As Guid
    Public Property SurveyGUID() As Guid
        Get
            Return Me._SurveyGUID
        End Get
        Set(ByVal value As Guid)
            If _SurveyGUID = value Then Exit Property
            _SurveyGUID = value
            OnPropertyChanged("SurveyGUID")
        End Set
    End Property

    Private _SurveyDate As Nullable(Of DateTime) = Nothing
    ''' <summary>
    ''' Nullable values are compared with Equals, which is true when both are Nothing or both hold
    ''' the same DateTime, so clearing an already empty date raises nothing. This setter does not
    ''' compare the date with SurveyDateTo.
    ''' </summary>
    Public Property SurveyDate() As Nullable(Of DateTime)
        Get
            Return Me._SurveyDate
        End Get
        Set(ByVal value As Nullable(Of DateTime))
            If _SurveyDate.Equals(value) Then Exit Property
            _SurveyDate = value
            OnPropertyChanged("SurveyDate")
        End Set
    End Property

    Private _SurveyDateTo As Nullable(Of DateTime) = Nothing
    Public Property SurveyDateTo() As Nullable(Of DateTime)
        Get
            Return Me._SurveyDateTo
        End Get
        Set(ByVal value As Nullable(Of DateTime))
            If _SurveyDateTo.Equals(value) Then Exit Property
            _SurveyDateTo = value
            OnPropertyChanged("SurveyDateTo")
        End Set
    End Property

    Private _SiteID As Integer
    Public Property SiteID() As Integer
        Get
            Return Me._SiteID
        End Get
        Set(ByVal value As Integer)
            If _SiteID = value Then Exit Property
            _SiteID = value
            OnPropertyChanged("SiteID")
        End Set
    End Property

    Private _SurveyedByUserID As Integer
    Public Property SurveyedByUserID() As Integer
        Get
            Return Me._SurveyedByUserID
        End Get
        Set(ByVal value As Integer)
            If _SurveyedByUserID = value Then Exit Property
            _SurveyedByUserID = value
            OnPropertyChanged("SurveyedByUserID")
        End Set
    End Property

    Private _WeatherID As Nullable(Of Integer)
    ''' <summary>
    ''' Nullable, so it can be left empty. SiteID, SurveyedByUserID and SurveyTypeID are plain
    ''' Integers that start at 0 instead.
    ''' </summary>
    Public Property WeatherID() As Nullable(Of Integer)
        Get
            Return Me._WeatherID
        End Get
        Set(ByVal value As Nullable(Of Integer))
            If _WeatherID.Equals(value) Then Exit Property
            _WeatherID = value
            OnPropertyChanged("WeatherID")
        End Set
    End Property

    Private _LeafTypeID As Nullable(Of Integer)
    Public Property LeafTypeID() As Nullable(Of Integer)
        Get
            Return Me._LeafTypeID
        End Get
        Set(ByVal value As Nullable(Of Integer))
            If _LeafTypeID.Equals(value) Then Exit Property
            _LeafTypeID = value
            OnPropertyChanged("LeafTypeID")
        End Set
    End Property

    Private _SurveyTypeID As Integer
    Public Property SurveyTypeID() As Integer
        Get
            Return Me._SurveyTypeID
        End Get
        Set(ByVal value As Integer)
            If _SurveyTypeID = value Then Exit Property
            _SurveyTypeID = value
            OnPropertyChanged("SurveyTypeID")
        End Set
    End Property

    Private _JobNo As String = ""
    ''' <summary>
    ''' The only Survey setter that calls ValidateText, with bounds 0 and 50. A throw there leaves
    ''' the old JobNo in place and raises no event.
    ''' </summary>
    Public Property JobNo() As String
        Get
            Return Me._JobNo
        End Get
        Set(ByVal value As String)
            If _JobNo = value Then Exit Property
            Validation.ValidateText(value, "Job No", 0, 50)
            _JobNo = value
            OnPropertyChanged("JobNo")
        End Set
    End Property

    Private _InstructionDate As Nullable(Of DateTime) = Nothing
    Public Property InstructionDate() As Nullable(Of DateTime)
        Get
            Return Me._InstructionDate
        End Get
        Set(ByVal value As Nullable(Of DateTime))
            If _InstructionDate.Equals(value) Then Exit Property
            _InstructionDate = value
            OnPropertyChanged("InstructionDate")
        End Set
    End Property

    Private _DataDefinition As String = ""
    ''' <summary>
    ''' Unlike JobNo, the four definition strings get no ValidateText call, so the setter stores
    ''' whatever string it is given.
    ''' </summary>
    Public Property DataDefinition() As String
        Get
            Return Me._DataDefinition
        End Get
        Set(ByVal value As String)
            If _DataDefinition = value Then Exit Property
            _DataDefinition = value
            OnPropertyChanged("DataDefinition")
        End Set
    End Property

    Private _RiskAssessmentDefinition As String = ""
    Public Property RiskAssessmentDefinition() As String
        Get
            Return Me._RiskAssessmentDefinition
        End Get
        Set(ByVal value As String)
            If _RiskAssessmentDefinition = value Then Exit Property
            _RiskAssessmentDefinition = value
            OnPropertyChanged("RiskAssessmentDefinition")
        End Set
    End Property

    Private _DescriptionDefinition As String = ""
    Public Property DescriptionDefinition() As String
        Get
            Return Me._DescriptionDefinition
        End Get
        Set(ByVal value As String)
            If _DescriptionDefinition = value Then Exit Property
            _DescriptionDefinition = value
            OnPropertyChanged("DescriptionDefinition")
        End Set
    End Property

    Private _SurveyDefinition As String = ""
    Public Property SurveyDefinition() As String
        Get
            Return Me._SurveyDefinition
        End Get
        Set(ByVal value As String)
            If _SurveyDefinition = value Then Exit Property
            _SurveyDefinition = value
            OnPropertyChanged("SurveyDefinition")
        End Set
    End Property

    Private _IsDeleted As Boolean
    Public Property IsDeleted() As Boolean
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
    ''' <summary>
    ''' Compared through Validation.CompareByteArray. Only a nonzero result stores the new array and
    ''' raises TS.
    ''' </summary>
    Public Property TS() As Byte()
        Get
            Return Me._TS
        End Get
        Set(ByVal value As Byte())
            If Validation.CompareByteArray(_TS, value) = 0 Then Exit Property
            _TS = value
            OnPropertyChanged("TS")
        End Set
    End Property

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

    Private _CreatedByUserID As Integer
    ''' <summary>
    ''' Starts at 0, whereas Structural, SurveyType and TargetArea start their audit user IDs at 1.
    ''' </summary>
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

    Private _ModifiedByUserID As Integer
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

    ''' <summary>
    ''' Builds a new webApi.Survey on every call from the current property values.
    ''' </summary>
    Public Function GetAPIModel() As webApi.Survey
        Dim api As New webApi.Survey()
        api.id = ID
        api.surveyGUID = SurveyGUID
        api.surveyDate = SurveyDate
        api.surveyDateTo = SurveyDateTo
        api.siteID = SiteID
        api.surveyedByUserID = SurveyedByUserID
        api.weatherID = WeatherID
        api.leafTypeID = LeafTypeID
        api.surveyTypeID = SurveyTypeID
        api.jobNo = JobNo
        api.instructionDate = InstructionDate
        api.dataDefinition = DataDefinition
        api.riskAssessmentDefinition = RiskAssessmentDefinition
        api.descriptionDefinition = DescriptionDefinition
        api.surveyDefinition = SurveyDefinition
        api.isDeleted = IsDeleted
        api.tS = TS
        api.createdDate = CreatedDate
        api.createdByUserID = CreatedByUserID
        api.modifiedDate = ModifiedDate
        api.modifiedByUserID = ModifiedByUserID

        Return api
    End Function

    ''' <summary>
    ''' Passes True to the Survey constructor, whereas the other SetAPIModel overloads here use a
    ''' parameterless one. The new item then goes through the shared mapping.
    ''' </summary>
    Public Shared Function SetAPIModel(api As webApi.Survey) As Survey
        Dim itm As New Survey(True)

        Return SetAPIModel(api, itm)
    End Function

    ''' <summary>
    ''' Writes ID first, then every property in declaration order, through the setters. Example: if
    ''' api.jobNo makes ValidateText throw, ID through SurveyTypeID are already updated, while
    ''' InstructionDate onward keep their old values.
    ''' </summary>
    Public Shared Function SetAPIModel(api As webApi.Survey, itm As Survey) As Survey
        itm.ID = api.id
        itm.SurveyGUID = api.surveyGUID
        itm.SurveyDate = api.surveyDate
        itm.SurveyDateTo = api.surveyDateTo
        itm.SiteID = api.siteID
        itm.SurveyedByUserID = api.surveyedByUserID
        itm.WeatherID = api.weatherID
        itm.LeafTypeID = api.leafTypeID
        itm.SurveyTypeID = api.surveyTypeID
        itm.JobNo = api.jobNo
        itm.InstructionDate = api.instructionDate
        itm.DataDefinition = api.dataDefinition
        itm.RiskAssessmentDefinition = api.riskAssessmentDefinition
        itm.DescriptionDefinition = api.descriptionDefinition
        itm.SurveyDefinition = api.surveyDefinition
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

    ''' <summary>
    ''' Typed over Survey rather than DBC_Survey, matching the type SetAPIModel produces.
    ''' </summary>
    Public MustInherit Class Collection
        Inherits IQItem.Collection(Of Survey)

    End Class

#End Region

End Class

End Namespace
