' Holds the organisation key and the client folder paths as shared properties of XmlDataFile. When
' EH.IsAccordPC is true and TestingClientFolders.ClientFolders returns an instance, each folder
' property takes its path from that instance. Otherwise each property uses its own fallback: the
' stored survey folder, an empty templates path, or Logo.png under EH.AppPath.
Imports arbEvolveShared.FileUtils
Imports arbEvolveShared.DiskUtils
Imports mivoNor.aeStatic
Imports arbEvolveDraft.Base
Imports arbEvolveShared

Partial Public Class XmlDataFile

#Region "Organisation Key"
    Public Shared Property OrganisationKey As String
#End Region

#Region "Client Survey Folders"

    ''' <summary>
    ''' Backing value for SurveyFolder. It is returned only when the TestingClientFolders override
    ''' does not apply.
    ''' </summary>
    Private Shared _SurveyFolder As String
    Public Shared Property SurveyFolder() As String
        Get
            If EH.IsAccordPC Then
                Dim cf As TestingClientFolders = TestingClientFolders.ClientFolders
                If cf IsNot Nothing Then
                    Return cf.SurveyFolder
                End If
            End If
            ' Reached when EH.IsAccordPC is false or no TestingClientFolders instance exists.
            ' Whatever was last assigned is returned, or Nothing if it was never set.
            Return _SurveyFolder
        End Get
        Set(ByVal value As String)
            _SurveyFolder = value
        End Set
    End Property
    Public Shared ReadOnly Property TemplatesFolder As String
        Get
            If EH.IsAccordPC Then
                Dim cf As TestingClientFolders = TestingClientFolders.ClientFolders
                If cf IsNot Nothing Then
                    Return cf.TemplatesFolder
                End If
            End If
            ' No fallback templates folder exists, so callers get an empty string outside the
            ' override case.
            Return ""
        End Get
    End Property

    Public Shared ReadOnly Property LogoFolder As String
        Get
            ' Unlike the other folders, this override also needs arbDBStatic.Settings to be
            ' loaded. The value returned is a logo file path, not a folder.
            If EH.IsAccordPC AndAlso arbDBStatic.Settings IsNot Nothing Then
                Dim cf As TestingClientFolders = TestingClientFolders.ClientFolders
                If cf IsNot Nothing Then
                    Return cf.LogoFile
                End If
            End If

            ' The default logo path, for example "<AppPath>\Logo.png".
            Return EH.AppPath & "\Logo.png"

        End Get
    End Property
    ''' <summary>
    ''' A delegate that other code can assign. Nothing here invokes it.
    ''' </summary>
    Public Shared Property InitialiseSettings As Action

#End Region

End Class
