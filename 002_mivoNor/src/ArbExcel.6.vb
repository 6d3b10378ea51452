Imports System.ComponentModel
Imports System.Data.OleDb
Imports System.Collections.ObjectModel
Imports mivoNor.ArbExcel

Partial Public Class ArbExcel


    Partial Public Class ArbEvolveExcelOutput


        Partial Public Class wsColumns

            ''' <summary>
            ''' An auto-implemented property of the nested collection type. Like the single
            ''' columns below, it starts as Nothing unless a collection is assigned.
            ''' </summary>
            Public Property ExcelFields As OutputColumn.Collection
            Private _SearchTemplateFields As String
            Private _view As System.ComponentModel.ICollectionView

            ''' <summary>
            ''' These properties have no access modifier, so in VB they are Public by default.
            ''' Each one starts as Nothing until an OutputColumn is assigned, so code reading a
            ''' column it did not set must handle Nothing.
            ''' </summary>
            Property TreeNo As OutputColumn
            Property TreeID As OutputColumn
            Property TreeGUID As OutputColumn
            Property TreePrefix As OutputColumn
            Property TagNo As OutputColumn
            Property TPONo As OutputColumn
            Property Species As OutputColumn
            Property Species_Botanical As OutputColumn
            Property Species_Common As OutputColumn
            Property Height As OutputColumn
            Property Height_xM As OutputColumn
            Property RCS As OutputColumn
            Property RCS_KS As OutputColumn
            Property RCS_WKT As OutputColumn
            ''' <summary>
            ''' There are eight direction columns, one per compass point from N clockwise round
            ''' to NW. A direction outside these eight has no column here.
            ''' </summary>
            Property RCS_N As OutputColumn
            Property RCS_NE As OutputColumn
            Property RCS_E As OutputColumn
            Property RCS_SE As OutputColumn
            Property RCS_S As OutputColumn
            Property RCS_SW As OutputColumn
            Property RCS_W As OutputColumn
            Property RCS_NW As OutputColumn
            Property CH As OutputColumn
            Property CH_KS As OutputColumn
            Property CB As OutputColumn
            Property CB_Height As OutputColumn
            Property CB_Height_KS As OutputColumn
            Property CB_Direction As OutputColumn
            Property CB_Direction_KS As OutputColumn
            Property Age As OutputColumn
            Property AgeCategory As OutputColumn
            Property Physiology As OutputColumn
            Property Comments As OutputColumn
            Property Category As OutputColumn
            Property CategoryList As OutputColumn
            Property RetainedList As OutputColumn
            Property TreeTypesList As OutputColumn
            Property RemovedList As OutputColumn
            Property CommentsList As OutputColumn
            Property WorksList As OutputColumn
            Property RPA As OutputColumn
            Property RPARadius As OutputColumn
            Property RootPlateRadius As OutputColumn
            Property RPAIncursionPct As OutputColumn
            Property RPAIncursions As OutputColumn
            Property GroupRPA As OutputColumn
            Property CanopyArea As OutputColumn
            Property CanopyRadius As OutputColumn
            Property TreeVolume As OutputColumn
            Property TreeSize As OutputColumn
            Property Location As OutputColumn
            Property LocationGPS As OutputColumn
            Property LocationGPS_E As OutputColumn
            Property LocationGPS_N As OutputColumn
            Property OSGridRef As OutputColumn
            Property GPSOffset As OutputColumn
            Property What3Words As OutputColumn
            Property IsOffsite As OutputColumn
            Property Stem As OutputColumn
            Property Stems As OutputColumn
            ''' <summary>
            ''' Numbered stem columns stop at five. A tree with a sixth or later stem has no
            ''' numbered column of its own.
            ''' </summary>
            Property Stem1 As OutputColumn
            Property Stem2 As OutputColumn
            Property Stem3 As OutputColumn
            Property Stem4 As OutputColumn
            Property Stem5 As OutputColumn
            Property DBh As OutputColumn
            Property Structural As OutputColumn
            Property Potential As OutputColumn
            Property TreeCount As OutputColumn
            Property UltimateHeight As OutputColumn
            Property Cultural As OutputColumn
            Property SoilCondition As OutputColumn
            Property Quality As OutputColumn
            Property Value As OutputColumn
            Property BatRoost As OutputColumn
            Property WaterDemand As OutputColumn
            Property DistanceToBuilding As OutputColumn
            Property DistanceToTarget As OutputColumn
            Property Ownership As OutputColumn
            Property JustifiableRemoval As OutputColumn
            Property TreeStatus As OutputColumn
            Property TreePlanted As OutputColumn
            Property TreeRemoved As OutputColumn
            Property KeyArbFeature As OutputColumn
            Property ProbableAge As OutputColumn
            Property Road As OutputColumn
            Property HeightToLive As OutputColumn
            Property CrownMissing As OutputColumn
            Property CrownDieBack As OutputColumn
            Property CrownLightExposure As OutputColumn
            Property SafeRemainingLifeExpectancy As OutputColumn
            Property IsRestrictedRooting As OutputColumn
            Property GroundCover As OutputColumn
            Property CAVATValue As OutputColumn
            Property Target As OutputColumn
            Property HRFailure As OutputColumn
            Property HRSize As OutputColumn
            Property HRTarget As OutputColumn
            Property HazardRating As OutputColumn
            Property HazardRatingText As OutputColumn
            Property TreeRiskZone As OutputColumn
            Property RiskComments As OutputColumn
            Property TreeRiskRating As OutputColumn
            Property ISARisk As OutputColumn
            Property ISAFailure As OutputColumn
            Property ISAImpact As OutputColumn
            Property ISAConsequence As OutputColumn
            Property ISACategory As OutputColumn
            Property THREATSFailureScore As OutputColumn
            Property THREATSTargetScore As OutputColumn
            Property THREATSImpactScore As OutputColumn
            Property THREATSTotalScore As OutputColumn
            Property THREATSCategory As OutputColumn
            Property THREATSCode As OutputColumn
            Property WorksReqd As OutputColumn
            Property Works As OutputColumn
            Property WorksOnly As OutputColumn
            Property WorksDetails As OutputColumn
            Property WorksPriority As OutputColumn
            Property WorksCompleted As OutputColumn
            Property WorksPurpose As OutputColumn
            Property WorksRepeatOptions As OutputColumn
            Property WorksRequiredByDate As OutputColumn
            Property WorksComments As OutputColumn
            Property WorksCost As OutputColumn
            Property WorksTime As OutputColumn
            Property ReInspectionDate As OutputColumn
            Property ReInspectionComments As OutputColumn
            Property InspectionDueDate As OutputColumn
            Property WorksDueDate As OutputColumn
            Property InspectionStatus As OutputColumn
            Property WorksStatus As OutputColumn
            Property WorksInspectionStatus As OutputColumn
            Property CountBroadleaves As OutputColumn
            Property CountConifers As OutputColumn
            Property Surveyor As OutputColumn
            Property SurveyorInitials As OutputColumn
            Property SurveyDate As OutputColumn
            Property SurveyType As OutputColumn
            Property Weather As OutputColumn
            Property Leaf As OutputColumn
            Property SoilType As OutputColumn
            Property SiteRiskRating As OutputColumn
            Property Organisation As OutputColumn
            Property Client As OutputColumn
            Property JobNo As OutputColumn
            Property SiteName As OutputColumn
            Property Address As OutputColumn
            Property Address1 As OutputColumn
            Property Address2 As OutputColumn
            Property Address3 As OutputColumn
            Property Address4 As OutputColumn
            Property PostCode As OutputColumn
            Property Responsible As OutputColumn
            Property SiteLocation As OutputColumn
            Property SiteLocationNotes As OutputColumn
            Property TPOReferences As OutputColumn
            Property TPOTitles As OutputColumn
            Property TPOs As OutputColumn

            ''' <summary>
            ''' This is a single String, not a collection, so any set of missing column names
            ''' has to be held within one text value. As an uninitialised field it starts as
            ''' Nothing, not an empty string.
            ''' </summary>
            Public MissingColumns As String
            ''' <summary>
            ''' Like AllNamedRanges, this is a public field that stays Nothing until a list is
            ''' assigned. Being a field rather than a property, it cannot be a WPF binding
            ''' source.
            ''' </summary>
            Public OutputWorksheets As List(Of OutputWorksheet)
        End Class

    End Class

End Class
