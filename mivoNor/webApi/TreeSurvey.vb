' Holds one tree survey record as a property bag of measurements, lookup IDs, flags, audit fields
' and lists of related child items. It has no methods of its own; any behaviour comes from IQItem.
' The nested Collection gives a list typed to TreeSurvey. Optional lookups and dates are Nullable,
' so a missing value stays Nothing rather than becoming zero.
Namespace webApi
Public Class TreeSurvey
    Inherits IQItem
    ''' <summary>
    ''' Shadows hides the base class's nested Collection, so TreeSurvey.Collection resolves to this
    ''' subclass of IQItem.Collection(Of TreeSurvey).
    ''' </summary>
    Public Shadows Class Collection
        Inherits IQItem.Collection(Of TreeSurvey)
    End Class
    Public Property treeSurveyGUID As Guid
    Public Property treeID As Integer
    ''' <summary>
    ''' surveyID is a plain Integer and defaults to 0 when unset, unlike the Nullable surveyGUID
    ''' below.
    ''' </summary>
    Public Property surveyID As Integer
    Public Property surveyGUID As Nullable(Of Guid)
    Public Property locationID As Nullable(Of Integer)
    ''' <summary>
    ''' Crown spread is stored as an O value plus eight compass directions, N through NW. Each is a
    ''' non-nullable Double defaulting to 0, so an unmeasured direction reads the same as a measured
    ''' zero.
    ''' </summary>
    Public Property radialCrownSpreadO As Double
    Public Property radialCrownSpreadN As Double
    Public Property radialCrownSpreadNE As Double
    Public Property radialCrownSpreadE As Double
    Public Property radialCrownSpreadSE As Double
    Public Property radialCrownSpreadS As Double
    Public Property radialCrownSpreadSW As Double
    Public Property radialCrownSpreadW As Double
    Public Property radialCrownSpreadNW As Double
    Public Property crownBreakHeight As Double
    Public Property crownBreakDirectionID As Nullable(Of Integer)
    ''' <summary>
    ''' Clearance follows the same O-plus-eight-directions layout and has the same zero default as
    ''' the spread values above.
    ''' </summary>
    Public Property crownClearanceO As Double
    Public Property crownClearanceN As Double
    Public Property crownClearanceNE As Double
    Public Property crownClearanceE As Double
    Public Property crownClearanceSE As Double
    Public Property crownClearanceS As Double
    Public Property crownClearanceSW As Double
    Public Property crownClearanceW As Double
    Public Property crownClearanceNW As Double
    Public Property ageID As Nullable(Of Integer)
    Public Property ageCategoryID As Nullable(Of Integer)
    Public Property ownershipID As Nullable(Of Integer)
    Public Property liveCrownRatio As Double
    Public Property distanceToBuilding As Double
    ''' <summary>
    ''' This is held as text, unlike the numeric distanceToBuilding, so no numeric range applies to
    ''' it here.
    ''' </summary>
    Public Property distanceToTarget As String
    Public Property physiologyID As Nullable(Of Integer)
    Public Property physiologyStemID As Nullable(Of Integer)
    Public Property physiologyBasalID As Nullable(Of Integer)
    Public Property categoryID As Nullable(Of Integer)
    Public Property subCategoryID As Nullable(Of Integer)
    ''' <summary>
    ''' Boolean flags default to False, so an unset flag reads the same as an explicit No.
    ''' </summary>
    Public Property justifiableRemoval As Boolean
    Public Property monolith As Boolean
    Public Property noCrown As Boolean
    Public Property structuralID As Nullable(Of Integer)
    Public Property formID As Nullable(Of Integer)
    Public Property potentialID As Nullable(Of Integer)
    Public Property visibilityID As Nullable(Of Integer)
    Public Property conservationID As Nullable(Of Integer)
    Public Property historicalID As Nullable(Of Integer)
    Public Property commemorativeID As Nullable(Of Integer)
    Public Property offsite As Boolean
    Public Property keyArboriculturalFeatures As Boolean
    Public Property isRestrictedRooting As Boolean
    Public Property batRoostPotentialID As Nullable(Of Integer)
    Public Property qualityID As Nullable(Of Integer)
    Public Property landscapeValueID As Nullable(Of Integer)
    Public Property failurePotentialID As Nullable(Of Integer)
    Public Property riskSizeID As Nullable(Of Integer)
    Public Property riskTargetID As Nullable(Of Integer)
    ''' <summary>
    ''' Being Nullable, "no re-inspection date" stays Nothing instead of Date.MinValue.
    ''' </summary>
    Public Property reInspectionDate As Nullable(Of Date)
    Public Property groundCoverID As Nullable(Of Integer)
    Public Property crownMissingID As Nullable(Of Integer)
    Public Property crownDiebackID As Nullable(Of Integer)
    Public Property crownLightExposureID As Nullable(Of Integer)
    Public Property safeRemainingLifeExpectancyID As Nullable(Of Integer)
    Public Property rPAIncursionPercentageID As Nullable(Of Integer)
    Public Property canopyIncursionPercentageID As Nullable(Of Integer)
    ''' <summary>
    ''' These free-text fields sit alongside the percentage lookup IDs above and are not tied to
    ''' them by any code here.
    ''' </summary>
    Public Property rPAIncursions As String
    Public Property canopyIncursions As String
    Public Property soilConditionID As Nullable(Of Integer)
    Public Property surveyData As String
    Public Property isDeleted As Boolean
    Public Property tS As Byte()
    ''' <summary>
    ''' The audit dates are non-nullable, so they hold Date.MinValue until assigned.
    ''' </summary>
    Public Property createdDate As Date
    Public Property createdByUserID As Integer
    Public Property modifiedDate As Date
    Public Property modifiedByUserID As Integer
    Public Property surveyedDateTime As Date
    Public Property isSaved As Boolean
    ''' <summary>
    ''' Each child collection is created when a TreeSurvey is constructed, so it starts empty rather
    ''' than Nothing. A setter can still replace it, including with Nothing.
    ''' </summary>
    Public Property heights As TreeHeight.Collection = New TreeHeight.Collection
    Public Property trunks As TreeTrunk.Collection = New TreeTrunk.Collection
    Public Property comments As TreeComment.Collection = New TreeComment.Collection
    Public Property riskComments As TreeSurveyRiskComment.Collection = New TreeSurveyRiskComment.Collection
    Public Property inspectionComments As TreeSurveyInspectionComment.Collection = New TreeSurveyInspectionComment.Collection
    Public Property metaData As TreeSurveyMetaData.Collection = New TreeSurveyMetaData.Collection
    Public Property photos As TreePhoto.Collection = New TreePhoto.Collection
    Public Property pestAndDiseases As TreePestAndDisease.Collection = New TreePestAndDisease.Collection

    ''' <summary>
    ''' works gets the same start-empty initialiser as the collections above.
    ''' </summary>
    Public Property works As TreeWork.Collection = New TreeWork.Collection
End Class
End Namespace
