' Holds one site's descriptive, location, classification and audit fields, together with the
' request user and response required by IDataRequest and empty collections of its areas, surveys
' and trees.
Namespace webApi
    Public Class Site
        Inherits IQItem
        Implements IDataRequest


        Public Property siteGUID As Guid?
        Public Property siteName As String
        Public Property location As String
        Public Property address1 As String
        Public Property address2 As String
        Public Property address3 As String
        Public Property address4 As String
        Public Property postCode As String
        Public Property locationNotes As String
        ''' <summary>
        ''' These four IDs are nullable, so each can be Nothing when unset, whereas
        ''' isConservationArea and cTIRating default to False and 0.
        ''' </summary>
        Public Property riskRatingID As Integer?
        Public Property responsibleTeamID As Integer?
        Public Property organisationID As Integer?
        Public Property soilTypeID As Integer?
        Public Property isConservationArea As Boolean
        Public Property cTIRating As Double
        Public Property mapFileName As String
        Public Property imageFileName As String
        Public Property siteMapLocation As String
        Public Property gridReference As String
        Public Property isDeleted As Boolean
        Public Property tS() As Byte()
        ''' <summary>
        ''' Unset audit fields keep their defaults of DateTime.MinValue and 0.
        ''' </summary>
        Public Property createdDate As DateTime
        Public Property createdByUserID As Integer
        Public Property modifiedDate As DateTime
        Public Property modifiedByUserID As Integer

        ''' <summary>
        ''' user starts as a new instance, but respone starts as Nothing until assigned.
        ''' </summary>
        Public Property user As UserAuthentication = New UserAuthentication() Implements IDataRequest.user
        Public Property respone As Response Implements IDataRequest.respone
        ''' <summary>
        ''' Child collections start empty, so items can be added without a Nothing check.
        ''' </summary>
        Public Property areas As Area.Collection = New Area.Collection
        Public Property surveys As Survey.Collection = New Survey.Collection
        Public Property trees As Tree.Collection = New Tree.Collection

        ''' <summary>
        ''' Typed collection of Site items built on the generic IQItem collection.
        ''' </summary>
        Public Class Collection
            Inherits IQItem.Collection(Of Site)
        End Class
    End Class
End Namespace
