' Holds one survey's data as an IQItem subclass: identifiers, nullable dates, definition strings,
' audit fields and linked site, response and authentication objects. The nested Collection gives a
' typed collection of these records.
Namespace webApi
Public Class Survey
    Inherits IQItem

    Public Sub New()
        MyBase.New()
        ' Each new Survey starts with its own UserAuthentication instance, while response and site
        ' stay Nothing until assigned.
        userAuthentication = New UserAuthentication
    End Sub

    Public Property surveyGUID As Guid

    ''' <summary>
    ''' Nullable, so an unset date is Nothing; createdDate and modifiedDate instead default to
    ''' Date.MinValue.
    ''' </summary>
    Public Property surveyDate As Date?

    Public Property surveyDateTo As Date?

    Public Property siteID As Integer

    Public Property surveyedByUserID As Integer

    ''' <summary>
    ''' Nullable lookup IDs may be Nothing, whereas siteID and surveyTypeID default to zero.
    ''' </summary>
    Public Property weatherID As Integer?

    Public Property leafTypeID As Integer?

    Public Property surveyTypeID As Integer

    Public Property jobNo As String

    Public Property instructionDate As Date?

    Public Property dataDefinition As String

    Public Property riskAssessmentDefinition As String

    Public Property descriptionDefinition As String

    Public Property surveyDefinition As String

    Public Property isDeleted As Boolean

    Public Property tS As Byte()

    Public Property createdDate As Date

    Public Property createdByUserID As Integer

    Public Property modifiedDate As Date

    Public Property modifiedByUserID As Integer

    Public Property isSaved As Boolean

    Public Property userAuthentication As UserAuthentication

    Public Property response As Response

    Public Property site As Site

    Public Class Collection
        Inherits IQItem.Collection(Of Survey)

        ''' <summary>
        ''' Only calls the base constructor.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub
    End Class
End Class
End Namespace
