' Base of the web API data classes, the request user and common files.
Namespace webApi
Public Class IQItem
    Public Property id As Integer
    Public Class Collection(Of T As IQItem) : Inherits List(Of T) : End Class
End Class
Public Class UserAuthentication
    Public Property organisationKey As String
    Public Property userName As String
    Public Property userSid As String
    Public Property userGuid As Guid?
End Class
Public Class CommonFile
    Public Property fileName As String
    Public Property fileDate As Date?
End Class
Public Enum eLoadSpecificationDataItem
    _basic
    _full
    _LicenseOnly
End Enum
End Namespace
