' Holds one area's data (identity, owning site, optional ratings and flags, file names, audit
' fields and the byte array tS) along with its authentication, response and trees, and nests a
' collection type for lists of areas.
Option Explicit On
Option Infer Off
Imports Newtonsoft.Json.Linq
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Serialization

Namespace webApi
Public Class Area
    Inherits IQItem


    Public Sub New()
        MyBase.New
    End Sub

    Public Property areaGUID As Guid?
    Public Property areaName As String
    Public Property siteID As Integer
    ''' <summary>
    ''' The Integer? and Boolean? properties can hold Nothing, so these values may be left unset.
    ''' </summary>
    Public Property riskRatingID As Integer?
    Public Property soilTypeID As Integer?
    Public Property isConservationArea As Boolean?
    Public Property mapFileName As String
    Public Property imageFileName As String
    Public Property isDeleted As Boolean
    Public Property tS As Byte()
    Public Property createdDate As Date
    Public Property createdByUserID As Integer
    Public Property modifiedDate As Date
    Public Property modifiedByUserID As Integer

    ''' <summary>
    ''' userAuthentication and trees are created with each new Area, but response starts as Nothing
    ''' until assigned.
    ''' </summary>
    Public Property userAuthentication As New UserAuthentication
    Public Property response As Response
    Public Property trees As New Tree.Collection

    ''' <summary>
    ''' Typed as IQItem.Collection(Of Area), so its items are Area objects.
    ''' </summary>
    Public Class Collection
        Inherits IQItem.Collection(Of Area)

        Public Sub New
            MyBase.New
        End Sub


    End Class


End Class


End Namespace
