Namespace webApi

    Public Class Response
        ''' <summary>
        ''' Stays 0 until the service sets it.
        ''' </summary>
        Public Property success As Integer = 0
        Public Property errorMessage As String
        Public Property stackTrace As String
    End Class

    Public Class ReportRun
        Implements IDataRequest
        Public Property user As New UserAuthentication Implements IDataRequest.user
        ''' <summary>
        ''' Only user starts as a new object; respone stays Nothing until assigned, so check it
        ''' before reading its fields.
        ''' </summary>
        Public Property respone As Response Implements IDataRequest.respone

        ''' <summary>
        ''' Report to be run
        ''' </summary>
        Public Property reportID As Integer

        ''' <summary>
        ''' Criteria used to run the report 
        ''' For example:   htmlwriter=1&amp;[@certnumcontains]=26733&amp;[@whatfilter]=Initial Training Issue&amp;[@whatrefilter]="NOT IN (ISSUE.ISSUE_OT_ISSUE_TITLE)"&amp;[@whyfilter]=Administrative
        ''' </summary>
        Public Property criteria As String

        ''' <summary>
        ''' yet to be implemented in report engine, but should be for both xml and sql reports
        ''' </summary>
        Public Property data As DataSet

    End Class
    Public Class LicenseCheck
        Implements IDataRequest
        Public Property user As New UserAuthentication Implements IDataRequest.user
        Public Property respone As Response Implements IDataRequest.respone

        Public Property licenseData As String

        ''' <summary>
        ''' 0=Valid License, value will start with '1' for following values:
        ''' 20=Error: No License,
        ''' 21=Error: Invalid License,
        ''' 22=Error: Expired License,
        ''' 23=Error: Duplicate License,
        ''' 24=Error: Unknown Version,
        ''' 25=Expiring Within 30 days
        ''' </summary>
        Public Property licenseResponse As String

        ''' <summary>
        ''' Defaults to 0 when no key has been set.
        ''' </summary>
        Public Property licenseKey As Integer

        ''' <summary>
        ''' Starts as an empty list, so files can be added without a null check, unlike
        ''' DataGet.commonFiles.
        ''' </summary>
        Public Property commonFiles As New List(Of CommonFile)

    End Class
    Public Class DataGet
        Implements IDataRequest
        Public Property user As New UserAuthentication Implements IDataRequest.user
        ''' <summary>
        ''' Left Nothing until assigned, as are site, basic and full below.
        ''' </summary>
        Public Property respone As Response Implements IDataRequest.respone

        ''' <summary>
        ''' Id of the queue message
        ''' </summary>
        Public Property id As Integer


        ''' <summary>
        ''' Returns all the reference data for the requested site
        ''' </summary>
        Public Property site As Site

        ''' <summary>
        ''' Returns the basic reference data for the requested root company
        ''' </summary>
        Public Property basic As SqlReferenceData

        ''' <summary>
        ''' basic + banners
        ''' </summary>
        Public Property full As AllReferenceData

        ''' <summary>
        ''' Not initialised: this stays Nothing until a list is assigned.
        ''' </summary>
        Public Property commonFiles As List(Of CommonFile)
    End Class
    Public Class SqlReferenceData
        Implements IDataRequest

        ''' <summary>
        ''' Every member, including respone and each collection, is created here, so a new instance
        ''' has no Nothing members.
        ''' </summary>
        Public Sub New()
            Me.user = New UserAuthentication
            Me.respone = New Response

            Me.reports = New Report.Collection
            Me.sites = New Site.Collection
            Me.searches = New Search.Collection
            Me.searchFields = New SearchField.Collection
        End Sub

        Public Property user As UserAuthentication Implements IDataRequest.user
        Public Property respone As Response Implements IDataRequest.respone


        ''' <summary>
        ''' Reports the user has access to 
        ''' </summary>
        Public Property reports As Report.Collection


        ''' <summary>
        ''' Sites legacy complaint api (sql)
        ''' Prefered netApi
        ''' </summary>
        Public Property sites As Site.Collection


        ''' <summary>
        ''' legacy complaint api (sql)
        ''' </summary>
        Public Property searches As Search.Collection


        ''' <summary>
        ''' legacy complaint api (sql)
        ''' </summary>
        Public Property searchFields As SearchField.Collection
    End Class
End Namespace
