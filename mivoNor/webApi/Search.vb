' Describes a saved search as a data request: its text, key, descriptions, creator, creation date
' and visibility, with user and respone objects, plus a nested collection type for lists of
' searches.
Imports mivoNor.webApi
Namespace webApi
Public Class Search
    Inherits IQItem
    Implements IDataRequest
    Public Property searchShortName As String
    Public Property searchDescription As String
    Public Property searchKey As String
    Public Property search As String
    Public Property createdDate As DateTime
    Public Property createdByUserID As Integer
    Public Property isPublic As Boolean
    Public Property user As UserAuthentication = New UserAuthentication Implements IDataRequest.user
    Public Property respone As Response = New Response Implements IDataRequest.respone
    ''' <summary>
    ''' Unlike user and respone, this has no initializer, so it stays Nothing until assigned.
    ''' </summary>
    Public Property sites As Site.Collection
  
    Public Class Collection
        Inherits IQItem.Collection(Of Search)

    End Class
End Class
End Namespace
