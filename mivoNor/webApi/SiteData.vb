' Site records: conservation areas, enquiries, documents, files and TPOs.
Namespace webApi
''' <summary>
''' The audit fields here are non-nullable, so an unset createdDate or modifiedDate reads as
''' Date.MinValue and an unset user ID reads as 0. tS is a Byte array handed over by reference with
''' no copy.
''' </summary>
Public Class ConservationArea : Inherits IQItem
    Public Property siteID As Integer
    Public Property conservationArea As String
    Public Property conservationNotes As String
    Public Property tS As Byte()
    Public Property createdDate As Date
    Public Property createdByUserID As Integer
    Public Property modifiedDate As Date
    Public Property modifiedByUserID As Integer
End Class
Public Class Enquiry : Inherits IQItem
    Public Property enquiryDate As Date
    Public Property treeID As Integer
    Public Property areaID As Integer
    Public Property enquirerName As String
    Public Property address1 As String
    Public Property address2 As String
    Public Property address3 As String
    Public Property address4 As String
    Public Property postCode As String
    Public Property telephoneNumber As String
    Public Property mobileNumber As String
    Public Property emailAddress As String
    Public Property enquirySubject As String
    Public Property enquiryDetails As String
    Public Property enquiryTypeID As Integer
    Public Property isDeleted As Boolean
    Public Property tS As Byte()
    Public Property createdDate As Date
    ''' <summary>
    ''' Unlike ConservationArea, the user IDs on this class are Integer?, so they read Nothing until
    ''' assigned. createdDate and modifiedDate still fall back to Date.MinValue.
    ''' </summary>
    Public Property createdByUserID As Integer?
    Public Property modifiedDate As Date
    Public Property modifiedByUserID As Integer?
End Class
Public Class EnquiryResponse : Inherits IQItem
    Public Property enquiryID As Integer
    Public Property responseDate As Date
    Public Property responseSenderUserID As Integer
    Public Property responseSubject As String
    Public Property responseDetails As String
End Class
Public Class SiteVisitDocument : Inherits IQItem
    Public Property siteVisitID As Integer
    Public Property fileName As String
    ''' <summary>
    ''' The two file names are set independently. Nothing derives one from the other or checks that
    ''' either is present.
    ''' </summary>
    Public Property originalFileName As String
End Class
Public Class File : Inherits IQItem
    Public Property originalFileName As String
    Public Property storedFileName As String
End Class
Public Class TPO : Inherits IQItem
    Public Property siteID As Integer
    Public Property tPOReference As String
    Public Property tPOTitle As String
    Public Property tPOType As String
    ''' <summary>
    ''' This is nullable, so a TPO record can exist with no file ID set.
    ''' </summary>
    Public Property tPOFileID As Integer?
End Class
Public Class TPOApplication : Inherits IQItem
    Public Property treeID As Integer
    ''' <summary>
    ''' Unlike the survey records, treeNo here is a non-nullable Double, so an unset value reads as
    ''' 0.
    ''' </summary>
    Public Property treeNo As Double
    ''' <summary>
    ''' tPOID and conservationAreaID are both optional and set independently. The class allows both,
    ''' either or neither.
    ''' </summary>
    Public Property tPOID As Integer?
    Public Property conservationAreaID As Integer?
    Public Property submissionDate As Date?
    Public Property validatedDate As Date?
    Public Property lPAFileID As Integer?
    Public Property decisionNoticeFileID As Integer?
End Class
Public Class TPOApplicationOutcome : Inherits IQItem
    Public Property tPOApplicationID As Integer
    Public Property outcomeDate As Date
    Public Property treeWorkID As Integer?
    Public Property outcomeConsent As Boolean
    Public Property outcomeNotes As String
End Class
End Namespace
