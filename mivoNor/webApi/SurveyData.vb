' Records of a tree and its tree surveys.
Namespace webApi
''' <summary>
''' Like each record type in this file, it nests a Collection class that adds no members, so all
''' list behaviour comes from IQItem.Collection(Of T).
''' </summary>
Public Class TreeAttribute : Inherits IQItem
    Public Property treeID As Integer
    Public Property attributeID As Integer
    ''' <summary>
    ''' The GUID is Guid?, so a newly built record has none until one is assigned.
    ''' </summary>
    Public Property treeAttributeGUID As Guid?
    Public Class Collection : Inherits IQItem.Collection(Of TreeAttribute) : End Class
End Class
Public Class TreeSpecies : Inherits IQItem
    Public Property treeID As Integer
    Public Property speciesID As Integer
    Public Property treeNo As Double?
    Public Property quantity As Integer
    Public Property treeSpeciesGUID As Guid?
    Public Class Collection : Inherits IQItem.Collection(Of TreeSpecies) : End Class
End Class
Public Class TreeLocation : Inherits IQItem
    Public Property treeID As Integer
    Public Property treeNo As Double?
    ''' <summary>
    ''' locationX and locationY are stored separately from the WGS84 latitude, longitude and
    ''' altitude below. No setter keeps the two sets of coordinates in step.
    ''' </summary>
    Public Property locationX As Double?
    Public Property locationY As Double?
    Public Property distance As Double?
    Public Property direction As String
    Public Property directionFrom As String
    Public Property isEstimated As Boolean
    Public Property locationReferences As String
    ''' <summary>
    ''' The offset and its direction are independent, so an offset can be stored with no direction
    ''' and a direction with no offset.
    ''' </summary>
    Public Property gPSOffset As Double?
    Public Property gPSOffsetDirection As String
    Public Property treeLocationGUID As Guid?
    Public Property latitudeWGS84 As Double?
    Public Property longitudeWGS84 As Double?
    Public Property altitudeWGS84 As Double?
    Public Class Collection : Inherits IQItem.Collection(Of TreeLocation) : End Class
End Class
Public Class TreeMetaData : Inherits IQItem
    Public Property treeID As Integer
    Public Property metaDataID As Integer
    Public Property treeNo As Double?
    Public Property metaData As String
    Public Property treeMetaDataGUID As Guid?
    Public Class Collection : Inherits IQItem.Collection(Of TreeMetaData) : End Class
End Class
''' <summary>
''' TreeComment, TreeSurveyInspectionComment and TreeSurveyRiskComment have the same six properties
''' apart from the GUID name. Each of them is nullable or a String, so a new instance holds Nothing
''' in all of them.
''' </summary>
Public Class TreeComment : Inherits IQItem
    Public Property treeSurveyID As Integer?
    Public Property treeNo As Double?
    ''' <summary>
    ''' commentID and the free-text comment can both be set. The class does not require one or the
    ''' other.
    ''' </summary>
    Public Property commentID As Integer?
    Public Property comment As String
    Public Property commentTypeID As Integer?
    Public Property treeCommentGUID As Guid?
    Public Class Collection : Inherits IQItem.Collection(Of TreeComment) : End Class
End Class
Public Class TreeSurveyInspectionComment : Inherits IQItem
    Public Property treeSurveyID As Integer?
    Public Property treeNo As Double?
    Public Property commentID As Integer?
    Public Property comment As String
    Public Property commentTypeID As Integer?
    Public Property treeSurveyInspectionCommentGUID As Guid?
    Public Class Collection : Inherits IQItem.Collection(Of TreeSurveyInspectionComment) : End Class
End Class
Public Class TreeSurveyRiskComment : Inherits IQItem
    Public Property treeSurveyID As Integer?
    Public Property treeNo As Double?
    Public Property commentID As Integer?
    Public Property comment As String
    Public Property commentTypeID As Integer?
    Public Property treeSurveyRiskCommentGUID As Guid?
    Public Class Collection : Inherits IQItem.Collection(Of TreeSurveyRiskComment) : End Class
End Class
Public Class TreeSurveyMetaData : Inherits IQItem
    Public Property treeSurveyID As Integer
    Public Property metaDataID As Integer
    Public Property treeNo As Double?
    Public Property metaData As String
    Public Property treeSurveyMetaDataGUID As Guid?
    Public Class Collection : Inherits IQItem.Collection(Of TreeSurveyMetaData) : End Class
End Class
Public Class TreeHeight : Inherits IQItem
    Public Property treeSurveyID As Integer
    Public Property treeNo As Double?
    ''' <summary>
    ''' height is a non-nullable Double that reads 0 until assigned, while heightToLive is optional.
    ''' Nothing checks that heightToLive stays at or below height.
    ''' </summary>
    Public Property height As Double
    Public Property heightToLive As Double?
    Public Property treeHeightGUID As Guid?
    Public Class Collection : Inherits IQItem.Collection(Of TreeHeight) : End Class
End Class
Public Class TreeTrunk : Inherits IQItem
    Public Property treeSurveyID As Integer
    Public Property treeNo As Double?
    ''' <summary>
    ''' diameter and noOfStems are Integers, so they hold whole numbers only and read 0 when unset.
    ''' </summary>
    Public Property diameter As Integer
    Public Property isOverIvy As Boolean
    Public Property isEstimated As Boolean
    Public Property noOfStems As Integer
    Public Property dbHHeightID As Integer?
    Public Property compassID As Integer?
    Public Property treeTrunkGUID As Guid?
    Public Class Collection : Inherits IQItem.Collection(Of TreeTrunk) : End Class
End Class
Public Class TreePhoto : Inherits IQItem
    Public Property treeSurveyID As Integer
    Public Property treeNo As Double?
    ''' <summary>
    ''' photoDate is non-nullable and reads Date.MinValue until assigned.
    ''' </summary>
    Public Property photoDate As Date
    Public Property geoTag As String
    Public Property photoFileName As String
    Public Property treePhotoGUID As Guid?
    Public Class Collection : Inherits IQItem.Collection(Of TreePhoto) : End Class
End Class
Public Class TreePestAndDisease : Inherits IQItem
    Public Property treeSurveyID As Integer
    ''' <summary>
    ''' Unlike the sibling survey records, treeNo here is Integer? rather than Double?, so it holds
    ''' whole numbers only.
    ''' </summary>
    Public Property treeNo As Integer?
    Public Property pestAndDiseaseID As Integer
    ''' <summary>
    ''' This GUID is non-nullable, unlike the Guid? identifiers on the other records, so it cannot
    ''' be left as Nothing.
    ''' </summary>
    Public Property treePestAndDiseaseGUID As Guid
    Public Property comments As String
    Public Property tS As Byte()
    ''' <summary>
    ''' The dates are Date? but the user IDs are plain Integers, so an unset date reads Nothing
    ''' while an unset user ID reads 0.
    ''' </summary>
    Public Property createdDate As Date?
    Public Property createdByUserID As Integer
    Public Property modifiedDate As Date?
    Public Property modifiedByUserID As Integer
    Public Class Collection : Inherits IQItem.Collection(Of TreePestAndDisease) : End Class
End Class
Public Class RiskAssessment : Inherits IQItem
    ''' <summary>
    ''' The answer is held as a String whatever the question. This class does not check it against
    ''' riskAssessmentQuestionID.
    ''' </summary>
    Public Property surveyID As Integer
    Public Property riskAssessmentQuestionID As Integer
    Public Property riskAssessmentAnswer As String
    Public Property createdDate As Date
    Public Property createdByUserID As Integer
    Public Property modifiedDate As Date
    Public Property modifiedByUserID As Integer
End Class
End Namespace
