' Keeps a shared current user and reports design-time hosting when the executing assembly's path
' contains "ProjectAssemblies" or "\ShadowCache\".
Imports System.Reflection

Public Class DataManager
    Public Shared Property CurrentUser As User
    Public Shared ReadOnly Property InDesignMode() As Boolean
        Get
            Dim fullPath As String = IO.Path.GetFullPath([Assembly].GetExecutingAssembly().Location)
            Return fullPath.Contains("ProjectAssemblies") Or fullPath.Contains("\ShadowCache\")
        End Get
    End Property

    ''' <summary>
    ''' Every read returns a new DataManager, so instance state does not carry from one read to the
    ''' next.
    ''' </summary>
    Public Shared ReadOnly Property DB() As DataManager
        Get
            DB = New DataManager
        End Get
    End Property

    Private _Settings As Object
    Public ReadOnly Property Settings As Object
        Get
            Return _Settings
        End Get
    End Property


End Class
