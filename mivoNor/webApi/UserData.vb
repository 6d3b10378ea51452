' Users, organisations, security and reports.
Namespace webApi
''' <summary>
''' createdDate and modifiedDate read Date.MinValue until set. tS is a Byte array passed by
''' reference with no copy.
''' </summary>
Public Class User : Inherits IQItem
    Public Property firstName As String
    Public Property lastName As String
    Public Property userInitials As String
    Public Property userLogin As String
    ''' <summary>
    ''' isDefault is a plain flag on each record, and nothing in the class stops several users from
    ''' carrying it.
    ''' </summary>
    Public Property isDefault As Boolean
    Public Property isDeleted As Boolean
    Public Property tS As Byte()
    Public Property createdDate As Date
    Public Property createdByUserID As Integer
    Public Property modifiedDate As Date
    Public Property modifiedByUserID As Integer
    Public Class Collection : Inherits IQItem.Collection(Of User) : End Class
End Class
Public Class UserProfile : Inherits IQItem
    Public Property userID As Integer
    ''' <summary>
    ''' userGUID is a non-nullable Guid, so unlike the Guid? identifiers on the survey records it
    ''' always holds some value.
    ''' </summary>
    Public Property userGUID As Guid
    Public Property isDeleted As Boolean
End Class
Public Class Organisation : Inherits IQItem
    Public Property organisationName As String
    ''' <summary>
    ''' This is an Integer. Nothing here ties it to an OrganisationTypeFlag record or checks its
    ''' range.
    ''' </summary>
    Public Property organisationTypeFlag As Integer
    Public Property isDefault As Boolean
    Public Property isDeleted As Boolean
    Public Property tS As Byte()
    Public Property createdDate As Date
    Public Property createdByUserID As Integer
    Public Property modifiedDate As Date
    Public Property modifiedByUserID As Integer
    Public Class Collection : Inherits IQItem.Collection(Of Organisation) : End Class
End Class
Public Class OrganisationTypeFlag : Inherits IQItem
    Public Property organisationTypeShortName As String
    Public Property organisationTypeDescription As String
    Public Property organisationTypeKey As String
    Public Property isDefault As Boolean
    Public Property isDeleted As Boolean
End Class
Public Class SecurityGroup : Inherits IQItem
    Public Property securityGroupKey As String
    Public Property securityGroupShortName As String
    Public Property securityGroupDescription As String
End Class
Public Class SecurityGroupUser : Inherits IQItem
    ''' <summary>
    ''' This pairs two IDs with no check on either. The class does not prevent the same pair from
    ''' being stored twice.
    ''' </summary>
    Public Property securityGroupID As Integer
    Public Property userID As Integer
End Class
Public Class SecurityGroupReport : Inherits IQItem
    Public Property securityGroupID As Integer
    Public Property reportID As Integer
    ''' <summary>
    ''' This is non-nullable, so a pairing created without setting it reads as False.
    ''' </summary>
    Public Property canEdit As Boolean
End Class
''' <summary>
''' Unlike User and Organisation, Report has no isDeleted or tS property.
''' </summary>
Public Class Report : Inherits IQItem
    Public Property reportTitle As String
    Public Property reportDescription As String
    Public Property reportKey As String
    ''' <summary>
    ''' This is held as plain text, and the class neither parses nor checks it. reportCriteria and
    ''' reportOptions are free strings in the same way.
    ''' </summary>
    Public Property reportSQL As String
    Public Property reportCriteria As String
    Public Property reportOptions As String
    Public Property templateFile As String
    Public Property publicUse As Boolean
    Public Property createdDate As Date
    Public Property createdByUserID As Integer
    Public Property modifiedDate As Date
    Public Property modifiedByUserID As Integer
    Public Class Collection : Inherits IQItem.Collection(Of Report) : End Class
End Class
Public Class SearchField : Inherits IQItem
    Public Property searchFieldShortName As String
    Public Property searchFieldDescription As String
    Public Property searchFieldType As String
    ''' <summary>
    ''' sqlFieldName and searchFieldType are free strings that the class does not check.
    ''' </summary>
    Public Property sqlFieldName As String
    Public Class Collection : Inherits IQItem.Collection(Of SearchField) : End Class
End Class
End Namespace
