' Holds a report definition with a title, description, key, SQL text, criteria, options, a
' template file name, a public-use flag and audit fields, and maps it to and from
' mivoNor.webApi.Report. Unlike the other classes shown, these setters store the value directly,
' with no equality check, no ValidateText call and no OnPropertyChanged. Changes made through them
' are therefore not announced. GetAPIModel and the SetAPIModel overloads copy all thirteen values
' across in the same order.
Namespace DBClasses
Public MustInherit Class DBC_Report
    Inherits mivoNor.IQStaticItem

#Region "Private Variables"
    ''' <summary>
    ''' Text fields start as "". A setter stores Nothing as given, because there is no comparison
    ''' that would keep the old "".
    ''' </summary>
    Private _ReportTitle As String = ""
    Private _ReportDescription As String = ""
    Private _ReportKey As String = ""
    Private _ReportSQL As String = ""
    Private _ReportCriteria As String = ""
    Private _ReportOptions As String = ""
    Private _TemplateFile As String = ""
    Private _PublicUse As Boolean
    ''' <summary>
    ''' The dates take Now at construction. The user IDs are left at the Integer default of 0, not
    ''' the 1 used by the other audited classes here.
    ''' </summary>
    Private _CreatedDate As System.DateTime = Now
    Private _CreatedByUserID As Integer
    Private _ModifiedDate As System.DateTime = Now
    Private _ModifiedByUserID As Integer
#End Region

#Region "Standard Properties"
    ''' <summary>
    ''' Plain storage, so assigning the same title twice simply overwrites it and triggers nothing.
    ''' </summary>
    Public Property ReportTitle() As String
        Get
            Return _ReportTitle
        End Get
        Set (ByVal Value As String)
            _ReportTitle = Value
        End Set
    End Property

    Public Property ReportDescription() As String
        Get
            Return _ReportDescription
        End Get
        Set (ByVal Value As String)
            _ReportDescription = Value
        End Set
    End Property

    Public Property ReportKey() As String
        Get
            Return _ReportKey
        End Get
        Set (ByVal Value As String)
            _ReportKey = Value
        End Set
    End Property

    ''' <summary>
    ''' The SQL text is held and copied unchanged. Nothing in this class parses or checks it.
    ''' </summary>
    Public Property ReportSQL() As String
        Get
            Return _ReportSQL
        End Get
        Set (ByVal Value As String)
            _ReportSQL = Value
        End Set
    End Property

    Public Property ReportCriteria() As String
        Get
            Return _ReportCriteria
        End Get
        Set (ByVal Value As String)
            _ReportCriteria = Value
        End Set
    End Property

    Public Property ReportOptions() As String
        Get
            Return _ReportOptions
        End Get
        Set (ByVal Value As String)
            _ReportOptions = Value
        End Set
    End Property

    Public Property TemplateFile() As String
        Get
            Return _TemplateFile
        End Get
        Set (ByVal Value As String)
            _TemplateFile = Value
        End Set
    End Property

    ''' <summary>
    ''' PublicUse is an ordinary property and does not override a base member.
    ''' </summary>
    Public Property PublicUse() As Boolean
        Get
            Return _PublicUse
        End Get
        Set (ByVal Value As Boolean)
            _PublicUse = Value
        End Set
    End Property

    Public Property CreatedDate() As System.DateTime
        Get
            Return _CreatedDate
        End Get
        Set (ByVal Value As System.DateTime)
            _CreatedDate = Value
        End Set
    End Property

    Public Property CreatedByUserID() As Integer
        Get
            Return _CreatedByUserID
        End Get
        Set (ByVal Value As Integer)
            _CreatedByUserID = Value
        End Set
    End Property

    Public Property ModifiedDate() As System.DateTime
        Get
            Return _ModifiedDate
        End Get
        Set (ByVal Value As System.DateTime)
            _ModifiedDate = Value
        End Set
    End Property

    Public Property ModifiedByUserID() As Integer
        Get
            Return _ModifiedByUserID
        End Get
        Set (ByVal Value As Integer)
            _ModifiedByUserID = Value
        End Set
    End Property
#End Region

#Region "Standard Methods"
        ''' <summary>
        ''' Builds a new transfer model on every call, carrying the SQL, criteria and options
        ''' strings alongside the audit values.
        ''' </summary>
        Public Function GetAPIModel() As mivoNor.webApi.Report
            Dim m As New mivoNor.webApi.Report
            With m
                .id = Me.ID
                .reportTitle = Me.ReportTitle
                .reportDescription = Me.ReportDescription
                .reportKey = Me.ReportKey
                .reportSQL = Me.ReportSQL
                .reportCriteria = Me.ReportCriteria
                .reportOptions = Me.ReportOptions
                .templateFile = Me.TemplateFile
                .publicUse = Me.PublicUse
                .createdDate = Me.CreatedDate
                .createdByUserID = Me.CreatedByUserID
                .modifiedDate = Me.ModifiedDate
                .modifiedByUserID = Me.ModifiedByUserID
            End With
            Return m
        End Function

        Public Shared Function SetAPIModel(ByVal api As mivoNor.webApi.Report) As mivoNor.Report
            Dim d As New mivoNor.Report
            Return SetAPIModel(api, d)
        End Function

        ''' <summary>
        ''' Because the setters raise no notifications, refreshing an existing item this way updates
        ''' it silently.
        ''' </summary>
        Public Shared Function SetAPIModel(ByVal api As mivoNor.webApi.Report, ByVal itm As mivoNor.Report) As mivoNor.Report
            With itm
                .ID = api.id
                .ReportTitle = api.reportTitle
                .ReportDescription = api.reportDescription
                .ReportKey = api.reportKey
                .ReportSQL = api.reportSQL
                .ReportCriteria = api.reportCriteria
                .ReportOptions = api.reportOptions
                .TemplateFile = api.templateFile
                .PublicUse = api.publicUse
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
    ''' Binds the generic base collection to the concrete mivoNor.Report type and adds no members.
    ''' </summary>
    Public MustInherit Class Collection
        Inherits IQStaticItem.Collection(Of mivoNor.Report)

    End Class
#End Region

End Class
End Namespace
