' Sets up the catalogue of spreadsheet export columns. A wsColumns instance holds one OutputColumn
' per exportable value, each built from a FieldKeys value, a name string, the instance's own
' ExcelFields collection and a description, with some also given a True flag. All of it is set up
' by instance field initialisers, which Visual Basic runs top to bottom before the constructor
' body, so ExcelFields exists before the first column is built and OutputWorksheets is assigned
' last. No member here is Shared, so each new wsColumns gets its own collections and its own
' column objects.
Imports System.Web.Services.Description
Imports mivoNor.MivoNor
Imports mivoNor.ArbXml
Imports mivoNor.ArbExcel.ArbEvolveExcelOutput

Partial Public Class ArbExcel

#Region "Export"
    Partial Public Class ArbEvolveExcelOutput
        Partial Public Class wsColumns
#Region "GroupSurveyColumns"
            ''' <summary>
            ''' The constructor body runs after every field initialiser below, so by the time
            ''' OutputWorksheets is assigned all column objects and both collections already exist;
            ''' only the worksheet list is created here.
            ''' </summary>
            Public Sub New()
                ' Each instance gets a fresh empty list, so worksheets added for one export never
                ' appear in another wsColumns instance.
                Me.OutputWorksheets = New List(Of OutputWorksheet)
            End Sub

            ''' <summary>
            ''' Starts empty and is not filled anywhere in this class; it is a separate instance
            ''' list like the rest.
            ''' </summary>
            Public AllNamedRanges As New List(Of NamedRange)
            ''' <summary>
            ''' Must stay declared above every OutputColumn field: initialisers run in declaration
            ''' order, so a column declared before this line would be handed Nothing instead of the
            ''' collection.
            ''' </summary>
            Public ExcelFields As New OutputColumn.Collection

            ''' <summary>
            ''' From here on every column passes Me.ExcelFields as its third argument, and columns
            ''' are created in the order they are listed, so moving a declaration changes the order
            ''' in which they are built against the collection.
            ''' </summary>
            Public TreeNo As New OutputColumn(FieldKeys.TreeNo, "TreeNo", Me.ExcelFields, "Tree number")
            Public TreeID As New OutputColumn(FieldKeys.TreeReference, "TreeID", Me.ExcelFields, "Tree central ID")
            ''' <summary>
            ''' The last argument is free-text description only; the second argument is the name
            ''' string each column is constructed with.
            ''' </summary>
            Public TreeGUID As New OutputColumn(FieldKeys.TreeGUID, "TreeGUID", Me.ExcelFields, "Tree database globally unique identifier")

            ''' <summary>
            ''' Shares FieldKeys.TreeNo with TreeNo; several columns reuse one field key and differ
            ''' only by name string and description, so the key alone does not identify a column.
            ''' </summary>
            Public TreePrefix As New OutputColumn(FieldKeys.TreeNo, "TreePrefix", Me.ExcelFields, "Tree type; group, tree, etc...")
            ''' <summary>
            ''' Tree Tag No
            ''' </summary>
            Public TagNo As New OutputColumn(FieldKeys.TagNo, "TagNo", Me.ExcelFields, "Tag number")
            ''' <summary>
            ''' Name strings usually match the field identifier, but not always (JustifiableRemoval
            ''' is built as "JR", SafeRemainingLifeExpectancy as "SRLE"); edit the string argument,
            ''' not the field name, to change what a column is built with.
            ''' </summary>
            Public TPONo As New OutputColumn(FieldKeys.TPO, "TPONo", Me.ExcelFields, "TPO number")
            ''' <summary>
            ''' Species, Species_Botanical and Species_Common all use FieldKeys.Species; per their
            ''' descriptions they differ only in which name form is output, the first one depending
            ''' on the common/botanical display setting.
            ''' </summary>
            Public Species As New OutputColumn(FieldKeys.Species, "Species", Me.ExcelFields, "Species using 'Show species common/botanical names' setting")
            Public Species_Botanical As New OutputColumn(FieldKeys.Species, "Species_Botanical", Me.ExcelFields, "Species botanical name")
            Public Species_Common As New OutputColumn(FieldKeys.Species, "Species_Common", Me.ExcelFields, "Species common name")
            ''' <summary>
            ''' Height and Height_xM both use FieldKeys.Heights; per the description Height_xM is
            ''' the same height without the metres suffix.
            ''' </summary>
            Public Height As New OutputColumn(FieldKeys.Heights, "Height", Me.ExcelFields, "Height of tree")
            Public Height_xM As New OutputColumn(FieldKeys.Heights, "Height_xM", Me.ExcelFields, "Height of tree without metres (m)")
            ''' <summary>
            ''' RCS through RCS_NW, together with CanopyArea and CanopyRadius further down, all use
            ''' FieldKeys.RadialCrownSpread: one combined column, two KeySoft variants and eight
            ''' compass-point columns, N through NW.
            ''' </summary>
            Public RCS As New OutputColumn(FieldKeys.RadialCrownSpread, "RCS", Me.ExcelFields, "Radial crown spread - all cardinal points")
            Public RCS_KS As New OutputColumn(FieldKeys.RadialCrownSpread, "RCS_KS", Me.ExcelFields, "Radial crown spread for output to KeySoft")
            ''' <summary>
            ''' Described as well-known-text output, the standard text geometry format, meant for
            ''' KeySoft.
            ''' </summary>
            Public RCS_WKT As New OutputColumn(FieldKeys.RadialCrownSpread, "RCS_WKT", Me.ExcelFields, "Radial crown spread well-known-text output to KeySoft")
            Public RCS_N As New OutputColumn(FieldKeys.RadialCrownSpread, "RCS_N", Me.ExcelFields, "Radial crown spread to north")
            Public RCS_NE As New OutputColumn(FieldKeys.RadialCrownSpread, "RCS_NE", Me.ExcelFields, "Radial crown spread to north east")
            Public RCS_E As New OutputColumn(FieldKeys.RadialCrownSpread, "RCS_E", Me.ExcelFields, "Radial crown spread to east")
            Public RCS_SE As New OutputColumn(FieldKeys.RadialCrownSpread, "RCS_SE", Me.ExcelFields, "Radial crown spread to south east")
            Public RCS_S As New OutputColumn(FieldKeys.RadialCrownSpread, "RCS_S", Me.ExcelFields, "Radial crown spread to south")
            Public RCS_SW As New OutputColumn(FieldKeys.RadialCrownSpread, "RCS_SW", Me.ExcelFields, "Radial crown spread to south west")
            Public RCS_W As New OutputColumn(FieldKeys.RadialCrownSpread, "RCS_W", Me.ExcelFields, "Radial crown spread to west")
            Public RCS_NW As New OutputColumn(FieldKeys.RadialCrownSpread, "RCS_NW", Me.ExcelFields, "Radial crown spread to north west")
            ''' <summary>
            ''' CH and CH_KS share FieldKeys.CrownClearance; the _KS suffix marks the KeySoft-format
            ''' variant, a pattern repeated for RCS and CB.
            ''' </summary>
            Public CH As New OutputColumn(FieldKeys.CrownClearance, "CH", Me.ExcelFields, "Crown height")
            Public CH_KS As New OutputColumn(FieldKeys.CrownClearance, "CH_KS", Me.ExcelFields, "Crown height in KeySoft format")
            ''' <summary>
            ''' CB combines height and direction, with CB_Height and CB_Direction holding each part
            ''' separately; the three columns do not all use the same field key.
            ''' </summary>
            Public CB As New OutputColumn(FieldKeys.CrownBreakHeight, "CB", Me.ExcelFields, "Crown break height and direction")
            Public CB_Height As New OutputColumn(FieldKeys.CrownBreakHeight, "CB_Height", Me.ExcelFields, "Crown break height")
            Public CB_Height_KS As New OutputColumn(FieldKeys.CrownBreakHeight, "CB_Height_KS", Me.ExcelFields, "Crown break height suitable for output to KeySoft")
            Public CB_Direction As New OutputColumn(FieldKeys.CrownBreakDirection, "CB_Direction", Me.ExcelFields, "Crown break direction")
            Public CB_Direction_KS As New OutputColumn(FieldKeys.CrownBreakHeight, "CB_Direction_KS", Me.ExcelFields, "Crown break direction suitable for output to KeySoft")
            Public Age As New OutputColumn(FieldKeys.Age, "Age", Me.ExcelFields, "Age of tree")
            Public AgeCategory As New OutputColumn(FieldKeys.AgeCategory, "AgeCategory", Me.ExcelFields, "Age category of tree")
            Public Physiology As New OutputColumn(FieldKeys.Physiology, "Physiology", Me.ExcelFields, "Physiology of tree")
            ''' <summary>
            ''' Comments is the free-text column; CommentsList further down uses FieldKeys.Work
            ''' instead and is a wildcard list column, so the two are configured independently.
            ''' </summary>
            Public Comments As New OutputColumn(FieldKeys.Comment, "Comments", Me.ExcelFields, "Comments on tree")
            Public Category As New OutputColumn(FieldKeys.Category, "Category", Me.ExcelFields, "BS5837 category/sub-category of tree")
            ''' <summary>
            ''' The first of six wildcard list columns: the name string ends in "*" and the Boolean
            ''' overload is used with True. The descriptions give the expected named range forms,
            ''' e.g. Category_List_A for category A trees or Works_List_Prune for pruning.
            ''' </summary>
            Public CategoryList As New OutputColumn(FieldKeys.Category, "Category_*", Me.ExcelFields, True, "List of trees for a specific category. Named range should be in the form Category_List_A to list all cat A trees")
            ''' <summary>
            ''' Retained, TreeType, Removed, Comments and Works lists all use FieldKeys.Work even
            ''' though some are described per category, so the key does not tell these list columns
            ''' apart.
            ''' </summary>
            Public RetainedList As New OutputColumn(FieldKeys.Work, "Retained_*", Me.ExcelFields, True, "List of trees to be retained for a specific category. Named range should be in the form Retained_List_A to list all cat A trees")
            Public TreeTypesList As New OutputColumn(FieldKeys.Work, "TreeType_*", Me.ExcelFields, True, "Number of trees of each type. Named range should be in the form TreeType_List_A to list all cat A trees")
            Public RemovedList As New OutputColumn(FieldKeys.Work, "Removed_*", Me.ExcelFields, True, "List of trees to be removed for a specific category. Named range should be in the form Removed_List_A to list all cat A trees")
            Public CommentsList As New OutputColumn(FieldKeys.Work, "Comments_*", Me.ExcelFields, True, "List of trees with specific comments. Named range should be in the form Comments_List_Incursion to list all trees where incursion has been mentioned in the comments")
            Public WorksList As New OutputColumn(FieldKeys.Work, "Works_*", Me.ExcelFields, True, "List of trees with specific works. Named range should be in the form Works_List_Prune to list all trees where pruning has been specified")
            ''' <summary>
            ''' RPA, RPARadius and RootPlateRadius share FieldKeys.RPA; RootPlateRadius is described
            ''' as diameter times 4, so a 0.5 m diameter would give 2 m.
            ''' </summary>
            Public RPA As New OutputColumn(FieldKeys.RPA, "RPA", Me.ExcelFields, "Root protection area")
            Public RPARadius As New OutputColumn(FieldKeys.RPA, "RPARadius", Me.ExcelFields, "Root protection radius")
            Public RootPlateRadius As New OutputColumn(FieldKeys.RPA, "RootPlateRadius", Me.ExcelFields, "Root plate radius (dia. x 4)")
            ''' <summary>
            ''' The incursion percentage and incursion details each use their own key, separate from
            ''' FieldKeys.RPA.
            ''' </summary>
            Public RPAIncursionPct As New OutputColumn(FieldKeys.RPAIncursionPercentage, "RPAIncursionPct", Me.ExcelFields, "RPA incursion percent")
            Public RPAIncursions As New OutputColumn(FieldKeys.RPAIncursions, "RPAIncursions", Me.ExcelFields, "RPA incursion details")
            ''' <summary>
            ''' The field is named GroupRPA but the name string is "GroupRPADistance", matching its
            ''' key FieldKeys.GroupRPADistance.
            ''' </summary>
            Public GroupRPA As New OutputColumn(FieldKeys.GroupRPADistance, "GroupRPADistance", Me.ExcelFields, "The RPA distance specified for the group")
            ''' <summary>
            ''' Canopy columns reuse FieldKeys.RadialCrownSpread, per their descriptions an area in
            ''' square metres and an average radius built from the spread.
            ''' </summary>
            Public CanopyArea As New OutputColumn(FieldKeys.RadialCrownSpread, "CanopyArea", Me.ExcelFields, "Canopy area (sqm)")
            Public CanopyRadius As New OutputColumn(FieldKeys.RadialCrownSpread, "CanopyRadius", Me.ExcelFields, "Average canopy radius")
            Public TreeVolume As New OutputColumn(FieldKeys.TreeVolume, "TreeVolume", Me.ExcelFields, "Volume of tree")
            Public TreeSize As New OutputColumn(FieldKeys.TreeSize, "TreeSize", Me.ExcelFields, "Size of tree roughly based on crown spread and height")
            ''' <summary>
            ''' Location, the GPS columns, OSGridRef and What3Words all use FieldKeys.Locations,
            ''' while Road further down uses the singular FieldKeys.Location, a different key.
            ''' </summary>
            Public Location As New OutputColumn(FieldKeys.Locations, "Location", Me.ExcelFields, "Location(s) of tree")
            Public LocationGPS As New OutputColumn(FieldKeys.Locations, "LocationGPS", Me.ExcelFields, "Location lat and lon")
            ''' <summary>
            ''' Easting and northing are split into two columns, with LocationGPS giving latitude
            ''' and longitude together.
            ''' </summary>
            Public LocationGPS_E As New OutputColumn(FieldKeys.Locations, "LocationGPS_E", Me.ExcelFields, "Location easting")
            Public LocationGPS_N As New OutputColumn(FieldKeys.Locations, "LocationGPS_N", Me.ExcelFields, "Location northing")
            Public OSGridRef As New OutputColumn(FieldKeys.Locations, "OSGridRef", Me.ExcelFields, "OS Grid Reference")
            ''' <summary>
            ''' GPSOffset has its own key and is described as the tree's distance from the recorded
            ''' GPS coordinates, not a position.
            ''' </summary>
            Public GPSOffset As New OutputColumn(FieldKeys.GPSOffset, "GPSOffset", Me.ExcelFields, "Distance of tree from GPS coordinates")
            Public What3Words As New OutputColumn(FieldKeys.Locations, "What3Words", Me.ExcelFields, "What3Words location identifier")
            ''' <summary>
            ''' The field is IsOffsite but the name string is "Offsite".
            ''' </summary>
            Public IsOffsite As New OutputColumn(FieldKeys.Offsite, "Offsite", Me.ExcelFields, "Is off site")
            ''' <summary>
            ''' Stem, Stems, Stem1 to Stem5 and DBh all use FieldKeys.Trunks; Stem is the text
            ''' summary and Stems the count.
            ''' </summary>
            Public Stem As New OutputColumn(FieldKeys.Trunks, "Stem", Me.ExcelFields, "Text definition of the trunks on this tree including size, over ivy, etc...")
            Public Stems As New OutputColumn(FieldKeys.Trunks, "Stems", Me.ExcelFields, "Number of stems on this tree")
            ''' <summary>
            ''' Exactly five individual stem size columns are declared, Stem1 to Stem5.
            ''' </summary>
            Public Stem1 As New OutputColumn(FieldKeys.Trunks, "Stem1", Me.ExcelFields, "Size of stem 1")
            Public Stem2 As New OutputColumn(FieldKeys.Trunks, "Stem2", Me.ExcelFields, "Size of stem 2")
            Public Stem3 As New OutputColumn(FieldKeys.Trunks, "Stem3", Me.ExcelFields, "Size of stem 3")
            Public Stem4 As New OutputColumn(FieldKeys.Trunks, "Stem4", Me.ExcelFields, "Size of stem 4")
            Public Stem5 As New OutputColumn(FieldKeys.Trunks, "Stem5", Me.ExcelFields, "Size of stem 5")
            Public DBh As New OutputColumn(FieldKeys.Trunks, "DBh", Me.ExcelFields, "DBh of trunk measurement")
            ''' <summary>
            ''' The field is Structural but the name string is "Structure".
            ''' </summary>
            Public Structural As New OutputColumn(FieldKeys.Structural, "Structure", Me.ExcelFields, "Structure of tree")
            Public Potential As New OutputColumn(FieldKeys.Potential, "Potential", Me.ExcelFields, "Potential of tree")
            ''' <summary>
            ''' Described as the number of trees in the row or record, which applies to rows that
            ''' stand for more than one tree.
            ''' </summary>
            Public TreeCount As New OutputColumn(FieldKeys.TreeCount, "TreeCount", Me.ExcelFields, "Number of trees in this row/record")
            Public UltimateHeight As New OutputColumn(FieldKeys.UltimateHeight, "UltimateHeight", Me.ExcelFields, "Ultimate height of tree")
            Public Cultural As New OutputColumn(FieldKeys.CulturalValue, "Cultural", Me.ExcelFields, "Cultural impact of tree")
            ''' <summary>
            ''' This name string contains a space, unlike the other column names.
            ''' </summary>
            Public SoilCondition As New OutputColumn(FieldKeys.SoilCondition, "Soil Condition", Me.ExcelFields, "Soil condition by tree")
            Public Quality As New OutputColumn(FieldKeys.Quality, "Quality", Me.ExcelFields, "Quality of tree")
            ''' <summary>
            ''' The field is Value but is built with FieldKeys.LandscapeValue, per its description
            ''' the landscape value.
            ''' </summary>
            Public Value As New OutputColumn(FieldKeys.LandscapeValue, "Value", Me.ExcelFields, "Landscape value of tree")
            Public BatRoost As New OutputColumn(FieldKeys.BatRoostPotential, "BatRoost", Me.ExcelFields, "Bat roost potential")
            Public WaterDemand As New OutputColumn(FieldKeys.WaterDemand, "WaterDemand", Me.ExcelFields, "Water Demand")
            Public DistanceToBuilding As New OutputColumn(FieldKeys.DistanceToBuilding, "DistanceToBuilding", Me.ExcelFields, "Distance to building")
            ''' <summary>
            ''' Uses its own key, FieldKeys.DistanceToTarget, separate from DistanceToBuilding
            ''' above.
            ''' </summary>
            Public DistanceToTarget As New OutputColumn(FieldKeys.DistanceToTarget, "DistanceToTarget", Me.ExcelFields, "Distance to building - target building")
            Public Ownership As New OutputColumn(FieldKeys.Ownership, "Ownership", Me.ExcelFields, "Ownership")
            ''' <summary>
            ''' The name string is the abbreviation "JR".
            ''' </summary>
            Public JustifiableRemoval As New OutputColumn(FieldKeys.JustifiableRemoval, "JR", Me.ExcelFields, "Justified removal")
            ''' <summary>
            ''' TreeStatus and TreeRemoved both use FieldKeys.TreeStatus; the description gives
            ''' TreeRemoved as the removed date.
            ''' </summary>
            Public TreeStatus As New OutputColumn(FieldKeys.TreeStatus, "Status", Me.ExcelFields, "Tree status")
            Public TreePlanted As New OutputColumn(FieldKeys.TreePlanted, "Planted", Me.ExcelFields, "Tree planted date")
            Public TreeRemoved As New OutputColumn(FieldKeys.TreeStatus, "Removed", Me.ExcelFields, "Tree removed date")
            ''' <summary>
            ''' The name string is "KAF".
            ''' </summary>
            Public KeyArbFeature As New OutputColumn(FieldKeys.KeyArboriculturalFeatures, "KAF", Me.ExcelFields, "Is key arboricultural feature")
            Public ProbableAge As New OutputColumn(FieldKeys.ProbableAge, "ProbableAge", Me.ExcelFields, "Probable age of tree")
            Public Road As New OutputColumn(FieldKeys.Location, "Road", Me.ExcelFields, "Road location of tree")
            Public HeightToLive As New OutputColumn(FieldKeys.HeightsToLive, "HeightToLive", Me.ExcelFields, "Height to live")
            Public CrownMissing As New OutputColumn(FieldKeys.CrownMissing, "CrownMissing", Me.ExcelFields, "Crown missing")
            Public CrownDieBack As New OutputColumn(FieldKeys.CrownDieback, "CrownDieBack", Me.ExcelFields, "Crown die back")
            Public CrownLightExposure As New OutputColumn(FieldKeys.CrownLightExposure, "CrownLightExposure", Me.ExcelFields, "Crown light exposure")
            ''' <summary>
            ''' The name string is "SRLE".
            ''' </summary>
            Public SafeRemainingLifeExpectancy As New OutputColumn(FieldKeys.SafeRemainingLifeExpectancy, "SRLE", Me.ExcelFields, "Safe remaining life expectancy")
            Public IsRestrictedRooting As New OutputColumn(FieldKeys.IsRestrictedRooting, "RestrictedRooting", Me.ExcelFields, "Is restricted rooting (y/n)")
            Public GroundCover As New OutputColumn(FieldKeys.GroundCover, "GroundCover", Me.ExcelFields, "Ground cover")
            Public CAVATValue As New OutputColumn(FieldKeys.CAVATValue, "CAVATValue", Me.ExcelFields, "CAVAT value of tree")
            Public Target As New OutputColumn(FieldKeys.Target, "Target", Me.ExcelFields, "Target (area)")
            ''' <summary>
            ''' HRFailure, HRSize and HRTarget take their descriptions from TreeSurvey label
            ''' defaults instead of literal text, so changing those defaults changes these column
            ''' descriptions too.
            ''' </summary>
            Public HRFailure As New OutputColumn(FieldKeys.FailurePotential, "HRFailure", Me.ExcelFields, TreeSurvey.RiskFailureLabelDefault)
            Public HRSize As New OutputColumn(FieldKeys.RiskSize, "HRSize", Me.ExcelFields, TreeSurvey.RiskSizeLabelDefault)
            Public HRTarget As New OutputColumn(FieldKeys.RiskTarget, "HRTarget", Me.ExcelFields, TreeSurvey.RiskTargetLabelDefault)
            ''' <summary>
            ''' HazardRating, HazardRatingText, TreeRiskRating, ISARisk, ISAConsequence and
            ''' ISACategory all share FieldKeys.RiskTarget and differ only by name string and
            ''' description.
            ''' </summary>
            Public HazardRating As New OutputColumn(FieldKeys.RiskTarget, "HazardRating", Me.ExcelFields, "Risk rating")
            Public HazardRatingText As New OutputColumn(FieldKeys.RiskTarget, "HazardRatingText", Me.ExcelFields, "Risk rating with description")
            ''' <summary>
            ''' TreeRiskZone and RiskComments each have their own key, outside the shared RiskTarget
            ''' group.
            ''' </summary>
            Public TreeRiskZone As New OutputColumn(FieldKeys.TreeRiskZone, "TreeRiskZone", Me.ExcelFields, "Tree risk rating/zone")
            Public RiskComments As New OutputColumn(FieldKeys.RiskComments, "RiskComments", Me.ExcelFields, "Risk comments")

            Public TreeRiskRating As New OutputColumn(FieldKeys.RiskTarget, "TreeRiskRating", Me.ExcelFields, "Tree Risk Rating")

            ''' <summary>
            ''' ISA columns spread over three keys: failure on FailurePotential, impact on RiskSize
            ''' and the rest on RiskTarget, matching the HR column keys above.
            ''' </summary>
            Public ISARisk As New OutputColumn(FieldKeys.RiskTarget, "ISARisk", Me.ExcelFields, "ISA risk")
            Public ISAFailure As New OutputColumn(FieldKeys.FailurePotential, "ISAFailure", Me.ExcelFields, "ISA failure")
            Public ISAImpact As New OutputColumn(FieldKeys.RiskSize, "ISAImpact", Me.ExcelFields, "ISA impact")
            Public ISAConsequence As New OutputColumn(FieldKeys.RiskTarget, "ISAConsequence", Me.ExcelFields, "ISA consequency")
            Public ISACategory As New OutputColumn(FieldKeys.RiskTarget, "ISACategory", Me.ExcelFields, "ISA category")

            ''' <summary>
            ''' All six THREATS columns use FieldKeys.RiskSize. The identifiers start with an
            ''' underscore but the name strings do not, e.g. _THREATSTotalScore is built as
            ''' "THREATSTotalScore".
            ''' </summary>
            Public _THREATSFailureScore As New OutputColumn(FieldKeys.RiskSize, "THREATSFailureScore", Me.ExcelFields, "THREATS failure score")
            Public _THREATSTargetScore As New OutputColumn(FieldKeys.RiskSize, "THREATSTargetScore", Me.ExcelFields, "THREATS target score")
            Public _THREATSImpactScore As New OutputColumn(FieldKeys.RiskSize, "THREATSImpactScore", Me.ExcelFields, "THREATS impact score")
            Public _THREATSTotalScore As New OutputColumn(FieldKeys.RiskSize, "THREATSTotalScore", Me.ExcelFields, "THREATS total score")
            Public _THREATSCategory As New OutputColumn(FieldKeys.RiskSize, "THREATSCategory", Me.ExcelFields, "THREATS score category")
            Public _THREATSCode As New OutputColumn(FieldKeys.RiskSize, "THREATSCode", Me.ExcelFields, "THREATS score code")

            ''' <summary>
            ''' WorksReqd, Works, WorksOnly and WorksDetails share FieldKeys.Work; per the
            ''' descriptions WorksReqd is a Y/N value and WorksOnly leaves out dates and priority.
            ''' </summary>
            Public WorksReqd As New OutputColumn(FieldKeys.Work, "WorksReqd", Me.ExcelFields, "Work required Y/N output")
            Public Works As New OutputColumn(FieldKeys.Work, "Works", Me.ExcelFields, "Works")
            Public WorksOnly As New OutputColumn(FieldKeys.Work, "WorksOnly", Me.ExcelFields, "Works only, excludes dates and priority")
            Public WorksDetails As New OutputColumn(FieldKeys.Work, "WorksDetails", Me.ExcelFields, "Work details")
            ''' <summary>
            ''' The remaining works columns each use their own key, e.g. cost on EstimatedCosts and
            ''' time on EstimatedTimeHours.
            ''' </summary>
            Public WorksPriority As New OutputColumn(FieldKeys.WorkPriority, "WorksPriority", Me.ExcelFields, "Priority of work")
            Public WorksCompleted As New OutputColumn(FieldKeys.WorkCompletedDate, "WorksCompleted", Me.ExcelFields, "Work completed date")
            Public WorksPurpose As New OutputColumn(FieldKeys.WorkPurpose, "WorksPurpose", Me.ExcelFields, "Work purpose")
            Public WorksRepeatOptions As New OutputColumn(FieldKeys.WorkRepeatOption, "WorksRepeatOptions", Me.ExcelFields, "Work repeat options")
            Public WorksRequiredByDate As New OutputColumn(FieldKeys.WorkRequiredByDate, "WorksRequiredByDate", Me.ExcelFields, "Work required by date")
            Public WorksComments As New OutputColumn(FieldKeys.WorksComments, "WorksComments", Me.ExcelFields, "Work comments")
            Public WorksCost As New OutputColumn(FieldKeys.EstimatedCosts, "WorksCost", Me.ExcelFields, "Work cost")
            Public WorksTime As New OutputColumn(FieldKeys.EstimatedTimeHours, "WorksTime", Me.ExcelFields, "Work time")

            ''' <summary>
            ''' Re-inspection date and comments have their own keys, separate from the due-date
            ''' columns below.
            ''' </summary>
            Public ReInspectionDate As New OutputColumn(FieldKeys.ReInspectionDate, "ReInspectionDate", Me.ExcelFields, "Date of re-inspection")
            Public ReInspectionComments As New OutputColumn(FieldKeys.ReInspectionComments, "ReInspectionComments", Me.ExcelFields, "Re-inspection comments")

            ''' <summary>
            ''' All five due-date and status columns use FieldKeys.WorkPriority; the status ones are
            ''' described as RAG, a red/amber/green rating.
            ''' </summary>
            Public _InspectionDueDate As New OutputColumn(FieldKeys.WorkPriority, "InspectionDueDate", Me.ExcelFields, "Next inspection due date for tree/site")
            Public _WorksDueDate As New OutputColumn(FieldKeys.WorkPriority, "WorksDueDate", Me.ExcelFields, "Work required by date")
            Public _InspectionStatus As New OutputColumn(FieldKeys.WorkPriority, "InspectionStatus", Me.ExcelFields, "Inspection status (RAG)")
            Public _WorksStatus As New OutputColumn(FieldKeys.WorkPriority, "WorksStatus", Me.ExcelFields, "Work status (RAG)")
            Public _WorksInspectionStatus As New OutputColumn(FieldKeys.WorkPriority, "WorksInspectionStatus", Me.ExcelFields, "Inspection status (RAG)")

            ''' <summary>
            ''' Site-level counts with their own keys; the name strings are "NumBroadleaves" and
            ''' "NumConifers", not the field names.
            ''' </summary>
            Public CountBroadleaves As New OutputColumn(FieldKeys.NumberOfBroadleaves, "NumBroadleaves", Me.ExcelFields, "Number of broadleaf trees on the site")
            Public CountConifers As New OutputColumn(FieldKeys.NumberOfConifers, "NumConifers", Me.ExcelFields, "Number of conifers on the site")

            ''' <summary>
            ''' From here to the end every column uses the Boolean overload with True, like the
            ''' wildcard list columns. These cover survey, client and site details, not individual
            ''' tree values.
            ''' </summary>
            Public Surveyor As New OutputColumn(FieldKeys.SurveyedByUser, "Surveyor", Me.ExcelFields, True, "Name of surveyor")
            ''' <summary>
            ''' Surveyor and SurveyorInitials both use FieldKeys.SurveyedByUser, one giving the full
            ''' name and the other the initials.
            ''' </summary>
            Public SurveyorInitials As New OutputColumn(FieldKeys.SurveyedByUser, "SurveyorInitials", Me.ExcelFields, True, "Initials of surveyor")
            Public SurveyDate As New OutputColumn(FieldKeys.SurveyDate, "SurveyDate", Me.ExcelFields, True, "Date of survey")
            Public SurveyType As New OutputColumn(FieldKeys.SurveyType, "SurveyType", Me.ExcelFields, True, "Type of survey carried out")
            Public Weather As New OutputColumn(FieldKeys.Weather, "Weather", Me.ExcelFields, True, "Weather during the survey")
            Public Leaf As New OutputColumn(FieldKeys.LeafType, "Leaf", Me.ExcelFields, True, "Condition of leaf during the survey")
            Public SoilType As New OutputColumn(FieldKeys.SoilType, "SoilType", Me.ExcelFields, True, "Soil type")
            ''' <summary>
            ''' The field is SiteRiskRating but the name string is "AreaRisk".
            ''' </summary>
            Public SiteRiskRating As New OutputColumn(FieldKeys.SiteRiskRating, "AreaRisk", Me.ExcelFields, True, "Area Risk")

            ''' <summary>
            ''' Both this column and the next use FieldKeys.Organisation with the name string
            ''' "Client" and the same description.
            ''' </summary>
            Public Organisation As New OutputColumn(FieldKeys.Organisation, "Client", Me.ExcelFields, True, "Client for the survey")
            Public Client As New OutputColumn(FieldKeys.Organisation, "Client", Me.ExcelFields, True, "Client for the survey")
            ''' <summary>
            ''' JobNo and SiteName have their own keys; SiteName is built with the name string
            ''' "Site".
            ''' </summary>
            Public JobNo As New OutputColumn(FieldKeys.JobNo, "JobNo", Me.ExcelFields, True, "Job number")
            Public SiteName As New OutputColumn(FieldKeys.SiteName, "Site", Me.ExcelFields, True, "Site name")
            ''' <summary>
            ''' Address shares FieldKeys.Address1 with Address1 but is described as the full site
            ''' address, while Address1 to Address4 are the single lines.
            ''' </summary>
            Public Address As New OutputColumn(FieldKeys.Address1, "Address", Me.ExcelFields, True, "Full site address")
            Public Address1 As New OutputColumn(FieldKeys.Address1, "Address1", Me.ExcelFields, True, "Site address line 1")
            Public Address2 As New OutputColumn(FieldKeys.Address2, "Address2", Me.ExcelFields, True, "Site address line 2")
            Public Address3 As New OutputColumn(FieldKeys.Address3, "Address3", Me.ExcelFields, True, "Site address line 3")
            Public Address4 As New OutputColumn(FieldKeys.Address4, "Address4", Me.ExcelFields, True, "Site address line 4")
            ''' <summary>
            ''' PostCode has its own key, separate from the four address lines.
            ''' </summary>
            Public PostCode As New OutputColumn(FieldKeys.PostCode, "PostCode", Me.ExcelFields, True, "Site address post code")
            ''' <summary>
            ''' Responsible is built with FieldKeys.ResponsibleTeam, described as the responsible
            ''' team or organisation.
            ''' </summary>
            Public Responsible As New OutputColumn(FieldKeys.ResponsibleTeam, "Responsible", Me.ExcelFields, True, "Responsible team/organisation")
            ''' <summary>
            ''' SiteLocation and SiteLocationNotes have site-level keys, separate from the per-tree
            ''' FieldKeys.Locations columns above.
            ''' </summary>
            Public SiteLocation As New OutputColumn(FieldKeys.SiteLocation, "SiteLocation", Me.ExcelFields, True, "Site location")
            Public SiteLocationNotes As New OutputColumn(FieldKeys.SiteLocationNotes, "SiteLocationNotes", Me.ExcelFields, True, "Site location notes")
            ''' <summary>
            ''' TPOReferences, TPOTitles and TPOs all use FieldKeys.TPOs and are site-level. The
            ''' per-tree TPONo column above uses FieldKeys.TPO instead.
            ''' </summary>
            Public TPOReferences As New OutputColumn(FieldKeys.TPOs, "TPOReferences", Me.ExcelFields, True, "Site TPO references")
            Public TPOTitles As New OutputColumn(FieldKeys.TPOs, "TPOTitles", Me.ExcelFields, True, "Site TPO titles")
            Public TPOs As New OutputColumn(FieldKeys.TPOs, "TPOs", Me.ExcelFields, True, "Site TPOs")
#End Region
        End Class
    End Class
#End Region

End Class
