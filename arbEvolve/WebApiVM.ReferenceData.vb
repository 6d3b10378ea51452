Imports mivoNor

Partial Public Class WebApiVM
    Inherits BaseVM

#Region "remote calls that support the web front end"

#Region "Running report"

    Public Async Function RunReport(report As Report) As Task(Of DataSet)
        Return Await ApiRunReport(report)
    End Function

#End Region

    ''' <summary>
    ''' loads the sql reference data onto the page
    ''' </summary>
    Public Async Function GetSqlReferenceData() As Task(Of SqlReferenceData)
        Dim tmp As webApi.SqlReferenceData = Await ApiGetBasicReferenceData()

        ' Each collection is filled in the order the service returns items. An empty list from the
        ' service leaves the matching collection empty.
        Dim ans = New SqlReferenceData

        ' cast webapi classes to local class structures
        For Each r In tmp.reports
            ans.Reports.Add(mivoNor.DBClasses.DBC_Report.SetAPIModel(r))
        Next

        For Each r In tmp.searches
            ans.Searches.Add(mivoNor.DBClasses.DBC_Search.SetAPIModel(r))
        Next

        For Each r In tmp.sites
            ans.Sites.Add(mivoNor.DBClasses.DBC_Site.SetAPIModel(r))
        Next

        For Each r In tmp.searchFields
            ans.SearchFields.Add(mivoNor.DBClasses.DBC_SearchField.SetAPIModel(r))
        Next

        Return ans
    End Function
#End Region

#Region "apiget functions"

    ''' <summary>
    ''' gets common files from the db
    ''' </summary>
    Public Async Function GetCommonFiles(licenseKey As String) As Task(Of List(Of webApi.CommonFile))
        Return Await ApiGetBasicReferenceData(licenseKey)
    End Function

    ''' <summary>
    ''' load the most recent reference data from server and load up singleton references
    ''' </summary>
    Public Async Function GetReferenceData() As Task(Of arbDBStatic)
        ' Same fetch as RefreshReferenceData. The two differ only in the flag passed to
        ' MergeReferenceData.
        Dim newRef = Await ApiGetReferenceData()
        MergeReferenceData(newRef, True)
        ' Returns the shared ref cache after the merge, not the fetched newRef, so callers get the
        ' combined data.
        Return ref
    End Function

    ''' <summary>
    ''' gets most recent changes to the database
    ''' </summary>
    Public Async Function RefreshReferenceData() As Task(Of arbDBStatic)
        Dim newRef = Await ApiGetReferenceData()
        MergeReferenceData(newRef, False)
        Return ref
    End Function
#End Region

End Class
