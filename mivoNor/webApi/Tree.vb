' Holds one tree record's scalar fields and five child collections, and the nested Collection type
' groups Tree instances through the generic IQItem collection base.
Option Strict Off
Option Explicit On
Option Infer On

Imports System.Collections.ObjectModel

Namespace webApi
    Public Class Tree : Inherits IQItem
        Public Property treeGUID As Guid
        Public Property treeNo As Double
        Public Property treeNo2 As Double
        ''' <summary>
        ''' Nullable, so unlike treeGUID this can be Nothing.
        ''' </summary>
        Public Property groupGUID As Guid?
        Public Property treeTypeID As Integer
        Public Property treeSubTypeID As Integer?
        Public Property tPO As String
        Public Property tPODate As Date?
        Public Property tagNo As String
        Public Property location As String
        Public Property treeReference As String
        Public Property siteID As Integer
        Public Property areaID As Integer
        Public Property isConservationArea As Boolean?
        Public Property riskRatingID As Integer?
        Public Property treeStatusID As Integer
        Public Property target As String
        Public Property treeRiskZoneID As Integer?
        Public Property groupRPADistance As Double?
        Public Property treeData As String
        Public Property treePlantedDate As Date?
        Public Property treeRemovedDate As Date?
        Public Property isDeleted As Boolean
        ''' <summary>
        ''' A byte array, so it stays Nothing until something assigns it.
        ''' </summary>
        Public Property tS As Byte()
        Public Property createdDate As Date
        Public Property createdByUserID As Integer
        Public Property modifiedDate As Date
        Public Property modifiedByUserID As Integer
        Public Property isSaved As Boolean

        ''' <summary>
        ''' Each auto-property initializer creates a new collection for every Tree, so these start
        ''' empty rather than Nothing and are never shared between trees.
        ''' </summary>
        Public Property treeSpecies As New TreeSpecies.Collection
        Public Property treeLocations As New TreeLocation.Collection
        Public Property treeAttributes As New TreeAttribute.Collection
        Public Property metaData As New TreeMetaData.Collection
        Public Property treeSurveys As New TreeSurvey.Collection

        ''' <summary>
        ''' Declares no members of its own and only closes the generic base over Tree.
        ''' </summary>
        Public Class Collection : Inherits IQItem.Collection(Of Tree)

        End Class

    End Class
End Namespace
