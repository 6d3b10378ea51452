' Holds the fields of one tree survey as an abstract object that is tied to a Tree and reports its
' own changes, and converts it to and from the webApi.TreeSurvey transfer model. Every property
' setter follows one pattern: it compares the incoming value with the stored one and returns early
' when they match; otherwise it stores the value and raises OnPropertyChanged with the property's
' own name. GetAPIModel copies the current properties into a new transfer object. The SetAPIModel
' overloads write a transfer object back through the same setters, so loading data raises
' notifications only for values that actually change. A nested abstract Collection gives a typed
' container for the survey items of one tree.
Imports mivoNor.Administration
Imports mivoNor.Tables


Namespace DBClasses


    ''' <summary>
    ''' This class cannot be instantiated directly, which is why SetAPIModel constructs a TreeSurvey
    ''' instead. The mapping functions and the nested Collection are all typed on TreeSurvey rather
    ''' than on this class.
    ''' </summary>
    Public MustInherit Class DBC_TreeSurvey
        Inherits TreeItem

        ''' <summary>
        ''' The owning tree goes straight to TreeItem and no field here is set from it. Every survey
        ''' value therefore starts at its field initializer: GUIDs empty, integers zero, nullables
        ''' Nothing, most doubles -1, and dates at construction time.
        ''' </summary>
        Public Sub New(tree As Tree)
            MyBase.New(tree)
        End Sub

        ''' <summary>
        ''' Starts as Guid.Empty until assigned; nothing in this class generates a new GUID.
        ''' </summary>
        Private _TreeSurveyGUID As Guid
        Public Property TreeSurveyGUID As Guid
            Get
                Return _TreeSurveyGUID
            End Get
            Set
                ' The early exit keeps a repeated assignment of the same value from raising
                ' PropertyChanged, so listeners see only real edits. Every other setter in the
                ' class repeats this guard before storing.
                If _TreeSurveyGUID = Value Then Exit Property
                _TreeSurveyGUID = Value
                ' Each string passed to OnPropertyChanged matches its property name exactly. If a
                ' property is renamed without updating its string, listeners bound to the new name
                ' will never hear about changes.
                OnPropertyChanged("TreeSurveyGUID")
            End Set
        End Property

        ''' <summary>
        ''' TreeID and SurveyID are plain Integers that default to 0, unlike SurveyGUID and
        ''' LocationID, which can hold Nothing.
        ''' </summary>
        Private _TreeID As Integer
        Public Property TreeID As Integer
            Get
                Return _TreeID
            End Get
            Set
                If _TreeID = Value Then Exit Property
                _TreeID = Value
                OnPropertyChanged("TreeID")
            End Set
        End Property

        Private _SurveyID As Integer
        Public Property SurveyID As Integer
            Get
                Return _SurveyID
            End Get
            Set
                If _SurveyID = Value Then Exit Property
                _SurveyID = Value
                OnPropertyChanged("SurveyID")
            End Set
        End Property

        Private _SurveyGUID As System.Guid?
        Public Property SurveyGUID As System.Guid?
            Get
                Return _SurveyGUID
            End Get
            Set
                ' Nullable.Equals is used instead of =. In Visual Basic, comparing two nullables
                ' with = yields Nothing when either side has no value, and If treats that as
                ' False. With Equals, Nothing over Nothing counts as unchanged and exits, while
                ' Nothing to 5 or 5 to Nothing still counts as a change and notifies.
                If _SurveyGUID.Equals(Value) Then Exit Property
                _SurveyGUID = Value
                OnPropertyChanged("SurveyGUID")
            End Set
        End Property

        Private _LocationID As System.Int32?
        Public Property LocationID As System.Int32?
            Get
                Return _LocationID
            End Get
            Set
                If _LocationID.Equals(Value) Then Exit Property
                _LocationID = Value
                OnPropertyChanged("LocationID")
            End Set
        End Property

        ''' <summary>
        ''' Starts at -1 rather than 0, as do every radial spread, crown clearance and the crown
        ''' break height below. A new item therefore hands -1 for each of these to GetAPIModel until
        ''' a caller sets a value.
        ''' </summary>
        Private _RadialCrownSpreadO As Double = -1
        Public Property RadialCrownSpreadO As Double
            Get
                Return _RadialCrownSpreadO
            End Get
            Set
                ' Plain = on Double, so -1 over -1 exits. NaN never equals itself, however, so
                ' assigning NaN raises a notification every time, even when the field already
                ' holds NaN.
                If _RadialCrownSpreadO = Value Then Exit Property
                _RadialCrownSpreadO = Value
                OnPropertyChanged("RadialCrownSpreadO")
            End Set
        End Property

        ''' <summary>
        ''' The eight compass-direction spreads from N round to NW copy the O property's pattern
        ''' exactly. Each has its own -1 default and notifies under its own name, and nothing here
        ''' links one direction to another.
        ''' </summary>
        Private _RadialCrownSpreadN As Double = -1
        Public Property RadialCrownSpreadN As Double
            Get
                Return _RadialCrownSpreadN
            End Get
            Set
                If _RadialCrownSpreadN = Value Then Exit Property
                _RadialCrownSpreadN = Value
                OnPropertyChanged("RadialCrownSpreadN")
            End Set
        End Property

        Private _RadialCrownSpreadNE As Double = -1
        Public Property RadialCrownSpreadNE As Double
            Get
                Return _RadialCrownSpreadNE
            End Get
            Set
                If _RadialCrownSpreadNE = Value Then Exit Property
                _RadialCrownSpreadNE = Value
                OnPropertyChanged("RadialCrownSpreadNE")
            End Set
        End Property

        Private _RadialCrownSpreadE As Double = -1
        Public Property RadialCrownSpreadE As Double
            Get
                Return _RadialCrownSpreadE
            End Get
            Set
                If _RadialCrownSpreadE = Value Then Exit Property
                _RadialCrownSpreadE = Value
                OnPropertyChanged("RadialCrownSpreadE")
            End Set
        End Property

        Private _RadialCrownSpreadSE As Double = -1
        Public Property RadialCrownSpreadSE As Double
            Get
                Return _RadialCrownSpreadSE
            End Get
            Set
                If _RadialCrownSpreadSE = Value Then Exit Property
                _RadialCrownSpreadSE = Value
                OnPropertyChanged("RadialCrownSpreadSE")
            End Set
        End Property

        Private _RadialCrownSpreadS As Double = -1
        Public Property RadialCrownSpreadS As Double
            Get
                Return _RadialCrownSpreadS
            End Get
            Set
                If _RadialCrownSpreadS = Value Then Exit Property
                _RadialCrownSpreadS = Value
                OnPropertyChanged("RadialCrownSpreadS")
            End Set
        End Property

        Private _RadialCrownSpreadSW As Double = -1
        Public Property RadialCrownSpreadSW As Double
            Get
                Return _RadialCrownSpreadSW
            End Get
            Set
                If _RadialCrownSpreadSW = Value Then Exit Property
                _RadialCrownSpreadSW = Value
                OnPropertyChanged("RadialCrownSpreadSW")
            End Set
        End Property

        Private _RadialCrownSpreadW As Double = -1
        Public Property RadialCrownSpreadW As Double
            Get
                Return _RadialCrownSpreadW
            End Get
            Set
                If _RadialCrownSpreadW = Value Then Exit Property
                _RadialCrownSpreadW = Value
                OnPropertyChanged("RadialCrownSpreadW")
            End Set
        End Property

        Private _RadialCrownSpreadNW As Double = -1
        Public Property RadialCrownSpreadNW As Double
            Get
                Return _RadialCrownSpreadNW
            End Get
            Set
                If _RadialCrownSpreadNW = Value Then Exit Property
                _RadialCrownSpreadNW = Value
                OnPropertyChanged("RadialCrownSpreadNW")
            End Set
        End Property

        ''' <summary>
        ''' The height starts at -1 while the related CrownBreakDirectionID starts as Nothing. A
        ''' check for an untouched crown break has to test each of the two fields in its own way.
        ''' </summary>
        Private _CrownBreakHeight As Double = -1
        Public Property CrownBreakHeight As Double
            Get
                Return _CrownBreakHeight
            End Get
            Set
                If _CrownBreakHeight = Value Then Exit Property
                _CrownBreakHeight = Value
                OnPropertyChanged("CrownBreakHeight")
            End Set
        End Property

        ''' <summary>
        ''' Nullable like the other ...ID lookups that follow. Each of those setters repeats the
        ''' Equals guard used by SurveyGUID, so none of them notifies when Nothing is assigned over
        ''' Nothing.
        ''' </summary>
        Private _CrownBreakDirectionID As System.Int32?
        Public Property CrownBreakDirectionID As System.Int32?
            Get
                Return _CrownBreakDirectionID
            End Get
            Set
                If _CrownBreakDirectionID.Equals(Value) Then Exit Property
                _CrownBreakDirectionID = Value
                OnPropertyChanged("CrownBreakDirectionID")
            End Set
        End Property

        ''' <summary>
        ''' The nine clearance values mirror the nine radial spread values: the same O plus eight
        ''' compass directions, each defaulting to -1. GetAPIModel and SetAPIModel list them in the
        ''' same order.
        ''' </summary>
        Private _CrownClearanceO As Double = -1
        Public Property CrownClearanceO As Double
            Get
                Return _CrownClearanceO
            End Get
            Set
                If _CrownClearanceO = Value Then Exit Property
                _CrownClearanceO = Value
                OnPropertyChanged("CrownClearanceO")
            End Set
        End Property

        Private _CrownClearanceN As Double = -1
        Public Property CrownClearanceN As Double
            Get
                Return _CrownClearanceN
            End Get
            Set
                If _CrownClearanceN = Value Then Exit Property
                _CrownClearanceN = Value
                OnPropertyChanged("CrownClearanceN")
            End Set
        End Property

        Private _CrownClearanceNE As Double = -1
        Public Property CrownClearanceNE As Double
            Get
                Return _CrownClearanceNE
            End Get
            Set
                If _CrownClearanceNE = Value Then Exit Property
                _CrownClearanceNE = Value
                OnPropertyChanged("CrownClearanceNE")
            End Set
        End Property

        Private _CrownClearanceE As Double = -1
        Public Property CrownClearanceE As Double
            Get
                Return _CrownClearanceE
            End Get
            Set
                If _CrownClearanceE = Value Then Exit Property
                _CrownClearanceE = Value
                OnPropertyChanged("CrownClearanceE")
            End Set
        End Property

        Private _CrownClearanceSE As Double = -1
        Public Property CrownClearanceSE As Double
            Get
                Return _CrownClearanceSE
            End Get
            Set
                If _CrownClearanceSE = Value Then Exit Property
                _CrownClearanceSE = Value
                OnPropertyChanged("CrownClearanceSE")
            End Set
        End Property

        Private _CrownClearanceS As Double = -1
        Public Property CrownClearanceS As Double
            Get
                Return _CrownClearanceS
            End Get
            Set
                If _CrownClearanceS = Value Then Exit Property
                _CrownClearanceS = Value
                OnPropertyChanged("CrownClearanceS")
            End Set
        End Property

        Private _CrownClearanceSW As Double = -1
        Public Property CrownClearanceSW As Double
            Get
                Return _CrownClearanceSW
            End Get
            Set
                If _CrownClearanceSW = Value Then Exit Property
                _CrownClearanceSW = Value
                OnPropertyChanged("CrownClearanceSW")
            End Set
        End Property

        Private _CrownClearanceW As Double = -1
        Public Property CrownClearanceW As Double
            Get
                Return _CrownClearanceW
            End Get
            Set
                If _CrownClearanceW = Value Then Exit Property
                _CrownClearanceW = Value
                OnPropertyChanged("CrownClearanceW")
            End Set
        End Property

        Private _CrownClearanceNW As Double = -1
        Public Property CrownClearanceNW As Double
            Get
                Return _CrownClearanceNW
            End Get
            Set
                If _CrownClearanceNW = Value Then Exit Property
                _CrownClearanceNW = Value
                OnPropertyChanged("CrownClearanceNW")
            End Set
        End Property

        ''' <summary>
        ''' AgeID and AgeCategoryID are separate nullable values. Neither setter looks at the other,
        ''' so nothing in this class keeps them consistent.
        ''' </summary>
        Private _AgeID As System.Int32?
        Public Property AgeID As System.Int32?
            Get
                Return _AgeID
            End Get
            Set
                If _AgeID.Equals(Value) Then Exit Property
                _AgeID = Value
                OnPropertyChanged("AgeID")
            End Set
        End Property

        Private _AgeCategoryID As System.Int32?
        Public Property AgeCategoryID As System.Int32?
            Get
                Return _AgeCategoryID
            End Get
            Set
                If _AgeCategoryID.Equals(Value) Then Exit Property
                _AgeCategoryID = Value
                OnPropertyChanged("AgeCategoryID")
            End Set
        End Property

        Private _OwnershipID As System.Int32?
        Public Property OwnershipID As System.Int32?
            Get
                Return _OwnershipID
            End Get
            Set
                If _OwnershipID.Equals(Value) Then Exit Property
                _OwnershipID = Value
                OnPropertyChanged("OwnershipID")
            End Set
        End Property

        ''' <summary>
        ''' Unlike the spread and clearance values, LiveCrownRatio and DistanceToBuilding have no
        ''' initializer and start at 0. Assigning 0 to a new item therefore raises nothing.
        ''' </summary>
        Private _LiveCrownRatio As Double
        Public Property LiveCrownRatio As Double
            Get
                Return _LiveCrownRatio
            End Get
            Set
                If _LiveCrownRatio = Value Then Exit Property
                _LiveCrownRatio = Value
                OnPropertyChanged("LiveCrownRatio")
            End Set
        End Property

        Private _DistanceToBuilding As Double
        Public Property DistanceToBuilding As Double
            Get
                Return _DistanceToBuilding
            End Get
            Set
                If _DistanceToBuilding = Value Then Exit Property
                _DistanceToBuilding = Value
                OnPropertyChanged("DistanceToBuilding")
            End Set
        End Property

        ''' <summary>
        ''' Initialized to an empty string, so the getter of a new item returns "" rather than
        ''' Nothing.
        ''' </summary>
        Private _DistanceToTarget As String = ""
        Public Property DistanceToTarget As String
            Get
                Return _DistanceToTarget
            End Get
            Set
                ' Visual Basic string = treats Nothing and an empty string as equal. Assigning
                ' Nothing while the value is "" exits here and the field stays "". The same holds
                ' for RPAIncursions, CanopyIncursions and SurveyData.
                If _DistanceToTarget = Value Then Exit Property
                ' Runs only for a value that differs, and before the field is stored: if
                ' ValidateText throws, the old text stays and no notification fires. It receives a
                ' display label and the bounds 0 and 100. This is the only setter in the class
                ' that calls ValidateText.
                Validation.ValidateText(Value, "Distance To Target", 0, 100)
                _DistanceToTarget = Value
                OnPropertyChanged("DistanceToTarget")
            End Set
        End Property

        Private _PhysiologyID As System.Int32?
        Public Property PhysiologyID As System.Int32?
            Get
                Return _PhysiologyID
            End Get
            Set
                If _PhysiologyID.Equals(Value) Then Exit Property
                _PhysiologyID = Value
                OnPropertyChanged("PhysiologyID")
            End Set
        End Property

        Private _PhysiologyStemID As System.Int32?
        Public Property PhysiologyStemID As System.Int32?
            Get
                Return _PhysiologyStemID
            End Get
            Set
                If _PhysiologyStemID.Equals(Value) Then Exit Property
                _PhysiologyStemID = Value
                OnPropertyChanged("PhysiologyStemID")
            End Set
        End Property

        Private _PhysiologyBasalID As System.Int32?
        Public Property PhysiologyBasalID As System.Int32?
            Get
                Return _PhysiologyBasalID
            End Get
            Set
                If _PhysiologyBasalID.Equals(Value) Then Exit Property
                _PhysiologyBasalID = Value
                OnPropertyChanged("PhysiologyBasalID")
            End Set
        End Property

        Private _CategoryID As System.Int32?
        Public Property CategoryID As System.Int32?
            Get
                Return _CategoryID
            End Get
            Set
                If _CategoryID.Equals(Value) Then Exit Property
                _CategoryID = Value
                OnPropertyChanged("CategoryID")
            End Set
        End Property

        Private _SubCategoryID As System.Int32?
        Public Property SubCategoryID As System.Int32?
            Get
                Return _SubCategoryID
            End Get
            Set
                If _SubCategoryID.Equals(Value) Then Exit Property
                _SubCategoryID = Value
                OnPropertyChanged("SubCategoryID")
            End Set
        End Property

        ''' <summary>
        ''' The Boolean flags default to False, and their guard is plain =. Assigning False to a new
        ''' item raises no notification; True does.
        ''' </summary>
        Private _JustifiableRemoval As Boolean
        Public Property JustifiableRemoval As Boolean
            Get
                Return _JustifiableRemoval
            End Get
            Set
                If _JustifiableRemoval = Value Then Exit Property
                _JustifiableRemoval = Value
                OnPropertyChanged("JustifiableRemoval")
            End Set
        End Property

        Private _Monolith As Boolean
        Public Property Monolith As Boolean
            Get
                Return _Monolith
            End Get
            Set
                If _Monolith = Value Then Exit Property
                _Monolith = Value
                OnPropertyChanged("Monolith")
            End Set
        End Property

        ''' <summary>
        ''' NoCrown is stored on its own. Setting it True does not reset the crown spread, clearance
        ''' or break fields, which keep whatever values they had.
        ''' </summary>
        Private _NoCrown As Boolean
        Public Property NoCrown As Boolean
            Get
                Return _NoCrown
            End Get
            Set
                If _NoCrown = Value Then Exit Property
                _NoCrown = Value
                OnPropertyChanged("NoCrown")
            End Set
        End Property

        Private _StructuralID As System.Int32?
        Public Property StructuralID As System.Int32?
            Get
                Return _StructuralID
            End Get
            Set
                If _StructuralID.Equals(Value) Then Exit Property
                _StructuralID = Value
                OnPropertyChanged("StructuralID")
            End Set
        End Property

        Private _FormID As System.Int32?
        Public Property FormID As System.Int32?
            Get
                Return _FormID
            End Get
            Set
                If _FormID.Equals(Value) Then Exit Property
                _FormID = Value
                OnPropertyChanged("FormID")
            End Set
        End Property

        Private _PotentialID As System.Int32?
        Public Property PotentialID As System.Int32?
            Get
                Return _PotentialID
            End Get
            Set
                If _PotentialID.Equals(Value) Then Exit Property
                _PotentialID = Value
                OnPropertyChanged("PotentialID")
            End Set
        End Property

        Private _VisibilityID As System.Int32?
        Public Property VisibilityID As System.Int32?
            Get
                Return _VisibilityID
            End Get
            Set
                If _VisibilityID.Equals(Value) Then Exit Property
                _VisibilityID = Value
                OnPropertyChanged("VisibilityID")
            End Set
        End Property

        Private _ConservationID As System.Int32?
        Public Property ConservationID As System.Int32?
            Get
                Return _ConservationID
            End Get
            Set
                If _ConservationID.Equals(Value) Then Exit Property
                _ConservationID = Value
                OnPropertyChanged("ConservationID")
            End Set
        End Property

        Private _HistoricalID As System.Int32?
        Public Property HistoricalID As System.Int32?
            Get
                Return _HistoricalID
            End Get
            Set
                If _HistoricalID.Equals(Value) Then Exit Property
                _HistoricalID = Value
                OnPropertyChanged("HistoricalID")
            End Set
        End Property

        Private _CommemorativeID As System.Int32?
        Public Property CommemorativeID As System.Int32?
            Get
                Return _CommemorativeID
            End Get
            Set
                If _CommemorativeID.Equals(Value) Then Exit Property
                _CommemorativeID = Value
                OnPropertyChanged("CommemorativeID")
            End Set
        End Property

        Private _Offsite As Boolean
        Public Property Offsite As Boolean
            Get
                Return _Offsite
            End Get
            Set
                If _Offsite = Value Then Exit Property
                _Offsite = Value
                OnPropertyChanged("Offsite")
            End Set
        End Property

        Private _KeyArboriculturalFeatures As Boolean
        Public Property KeyArboriculturalFeatures As Boolean
            Get
                Return _KeyArboriculturalFeatures
            End Get
            Set
                If _KeyArboriculturalFeatures = Value Then Exit Property
                _KeyArboriculturalFeatures = Value
                OnPropertyChanged("KeyArboriculturalFeatures")
            End Set
        End Property

        Private _IsRestrictedRooting As Boolean
        Public Property IsRestrictedRooting As Boolean
            Get
                Return _IsRestrictedRooting
            End Get
            Set
                If _IsRestrictedRooting = Value Then Exit Property
                _IsRestrictedRooting = Value
                OnPropertyChanged("IsRestrictedRooting")
            End Set
        End Property

        Private _BatRoostPotentialID As System.Int32?
        Public Property BatRoostPotentialID As System.Int32?
            Get
                Return _BatRoostPotentialID
            End Get
            Set
                If _BatRoostPotentialID.Equals(Value) Then Exit Property
                _BatRoostPotentialID = Value
                OnPropertyChanged("BatRoostPotentialID")
            End Set
        End Property

        Private _QualityID As System.Int32?
        Public Property QualityID As System.Int32?
            Get
                Return _QualityID
            End Get
            Set
                If _QualityID.Equals(Value) Then Exit Property
                _QualityID = Value
                OnPropertyChanged("QualityID")
            End Set
        End Property

        Private _LandscapeValueID As System.Int32?
        Public Property LandscapeValueID As System.Int32?
            Get
                Return _LandscapeValueID
            End Get
            Set
                If _LandscapeValueID.Equals(Value) Then Exit Property
                _LandscapeValueID = Value
                OnPropertyChanged("LandscapeValueID")
            End Set
        End Property

        Private _FailurePotentialID As System.Int32?
        Public Property FailurePotentialID As System.Int32?
            Get
                Return _FailurePotentialID
            End Get
            Set
                If _FailurePotentialID.Equals(Value) Then Exit Property
                _FailurePotentialID = Value
                OnPropertyChanged("FailurePotentialID")
            End Set
        End Property

        Private _RiskSizeID As System.Int32?
        Public Property RiskSizeID As System.Int32?
            Get
                Return _RiskSizeID
            End Get
            Set
                If _RiskSizeID.Equals(Value) Then Exit Property
                _RiskSizeID = Value
                OnPropertyChanged("RiskSizeID")
            End Set
        End Property

        Private _RiskTargetID As System.Int32?
        Public Property RiskTargetID As System.Int32?
            Get
                Return _RiskTargetID
            End Get
            Set
                If _RiskTargetID.Equals(Value) Then Exit Property
                _RiskTargetID = Value
                OnPropertyChanged("RiskTargetID")
            End Set
        End Property

        ''' <summary>
        ''' The explicit Nothing matches the default for a nullable. The Equals guard below treats
        ''' Nothing over Nothing as no change.
        ''' </summary>
        Private _ReInspectionDate As System.DateTime? = Nothing
        Public Property ReInspectionDate As System.DateTime?
            Get
                Return _ReInspectionDate
            End Get
            Set
                If _ReInspectionDate.Equals(Value) Then Exit Property
                _ReInspectionDate = Value
                OnPropertyChanged("ReInspectionDate")
            End Set
        End Property

        Private _GroundCoverID As System.Int32?
        Public Property GroundCoverID As System.Int32?
            Get
                Return _GroundCoverID
            End Get
            Set
                If _GroundCoverID.Equals(Value) Then Exit Property
                _GroundCoverID = Value
                OnPropertyChanged("GroundCoverID")
            End Set
        End Property

        Private _CrownMissingID As System.Int32?
        Public Property CrownMissingID As System.Int32?
            Get
                Return _CrownMissingID
            End Get
            Set
                If _CrownMissingID.Equals(Value) Then Exit Property
                _CrownMissingID = Value
                OnPropertyChanged("CrownMissingID")
            End Set
        End Property

        Private _CrownDiebackID As System.Int32?
        Public Property CrownDiebackID As System.Int32?
            Get
                Return _CrownDiebackID
            End Get
            Set
                If _CrownDiebackID.Equals(Value) Then Exit Property
                _CrownDiebackID = Value
                OnPropertyChanged("CrownDiebackID")
            End Set
        End Property

        Private _CrownLightExposureID As System.Int32?
        Public Property CrownLightExposureID As System.Int32?
            Get
                Return _CrownLightExposureID
            End Get
            Set
                If _CrownLightExposureID.Equals(Value) Then Exit Property
                _CrownLightExposureID = Value
                OnPropertyChanged("CrownLightExposureID")
            End Set
        End Property

        Private _SafeRemainingLifeExpectancyID As System.Int32?
        Public Property SafeRemainingLifeExpectancyID As System.Int32?
            Get
                Return _SafeRemainingLifeExpectancyID
            End Get
            Set
                If _SafeRemainingLifeExpectancyID.Equals(Value) Then Exit Property
                _SafeRemainingLifeExpectancyID = Value
                OnPropertyChanged("SafeRemainingLifeExpectancyID")
            End Set
        End Property

        ''' <summary>
        ''' This and CanopyIncursionPercentageID are nullable integers, not values worked out from
        ''' the RPAIncursions and CanopyIncursions text below. Nothing in this class derives one
        ''' from the other.
        ''' </summary>
        Private _RPAIncursionPercentageID As System.Int32?
        Public Property RPAIncursionPercentageID As System.Int32?
            Get
                Return _RPAIncursionPercentageID
            End Get
            Set
                If _RPAIncursionPercentageID.Equals(Value) Then Exit Property
                _RPAIncursionPercentageID = Value
                OnPropertyChanged("RPAIncursionPercentageID")
            End Set
        End Property

        Private _CanopyIncursionPercentageID As System.Int32?
        Public Property CanopyIncursionPercentageID As System.Int32?
            Get
                Return _CanopyIncursionPercentageID
            End Get
            Set
                If _CanopyIncursionPercentageID.Equals(Value) Then Exit Property
                _CanopyIncursionPercentageID = Value
                OnPropertyChanged("CanopyIncursionPercentageID")
            End Set
        End Property

        ''' <summary>
        ''' This free-text setter only compares and stores. It applies no length check, unlike
        ''' DistanceToTarget.
        ''' </summary>
        Private _RPAIncursions As String = ""
        Public Property RPAIncursions As String
            Get
                Return _RPAIncursions
            End Get
            Set
                If _RPAIncursions = Value Then Exit Property
                _RPAIncursions = Value
                OnPropertyChanged("RPAIncursions")
            End Set
        End Property

        Private _CanopyIncursions As String = ""
        Public Property CanopyIncursions As String
            Get
                Return _CanopyIncursions
            End Get
            Set
                If _CanopyIncursions = Value Then Exit Property
                _CanopyIncursions = Value
                OnPropertyChanged("CanopyIncursions")
            End Set
        End Property

        Private _SoilConditionID As System.Int32?
        Public Property SoilConditionID As System.Int32?
            Get
                Return _SoilConditionID
            End Get
            Set
                If _SoilConditionID.Equals(Value) Then Exit Property
                _SoilConditionID = Value
                OnPropertyChanged("SoilConditionID")
            End Set
        End Property

        ''' <summary>
        ''' Stored as given, with no validation or parsing in this class; an empty string is the
        ''' starting value.
        ''' </summary>
        Private _SurveyData As String = ""
        Public Property SurveyData As String
            Get
                Return _SurveyData
            End Get
            Set
                If _SurveyData = Value Then Exit Property
                _SurveyData = Value
                OnPropertyChanged("SurveyData")
            End Set
        End Property

        ''' <summary>
        ''' The setter only stores the flag and notifies. GetAPIModel and SetAPIModel carry it like
        ''' any other field.
        ''' </summary>
        Private _IsDeleted As Boolean
        Public Property IsDeleted As Boolean
            Get
                Return _IsDeleted
            End Get
            Set
                If _IsDeleted = Value Then Exit Property
                _IsDeleted = Value
                OnPropertyChanged("IsDeleted")
            End Set
        End Property

        ''' <summary>
        ''' The field holds the array reference the caller passed, not a copy. Later edits to that
        ''' array's contents bypass the setter and raise no notification.
        ''' </summary>
        Private _TS As Byte()
        Public Property TS As Byte()
            Get
                Return _TS
            End Get
            Set
                ' = on arrays would not compare their contents, so the arrays are passed to
                ' Validation.CompareByteArray. The setter treats a result of 0 as unchanged and
                ' exits without storing the new reference.
                If Validation.CompareByteArray(_TS, Value) = 0 Then Exit Property
                _TS = Value
                OnPropertyChanged("TS")
            End Set
        End Property

        ''' <summary>
        ''' Now is read when the object is built and gives local time. CreatedDate, ModifiedDate and
        ''' SurveyedDateTime each read it in their own initializer, so on a new item they can differ
        ''' by a few ticks.
        ''' </summary>
        Private _CreatedDate As DateTime = Now
        Public Property CreatedDate As DateTime
            Get
                Return _CreatedDate
            End Get
            Set
                If _CreatedDate = Value Then Exit Property
                _CreatedDate = Value
                OnPropertyChanged("CreatedDate")
            End Set
        End Property

        ''' <summary>
        ''' CreatedByUserID and ModifiedByUserID start at 0. No code in this class fills them from a
        ''' current user.
        ''' </summary>
        Private _CreatedByUserID As Integer
        Public Property CreatedByUserID As Integer
            Get
                Return _CreatedByUserID
            End Get
            Set
                If _CreatedByUserID = Value Then Exit Property
                _CreatedByUserID = Value
                OnPropertyChanged("CreatedByUserID")
            End Set
        End Property

        ''' <summary>
        ''' No other setter touches ModifiedDate. Editing a field does not update it or
        ''' ModifiedByUserID within this class.
        ''' </summary>
        Private _ModifiedDate As DateTime = Now
        Public Property ModifiedDate As DateTime
            Get
                Return _ModifiedDate
            End Get
            Set
                If _ModifiedDate = Value Then Exit Property
                _ModifiedDate = Value
                OnPropertyChanged("ModifiedDate")
            End Set
        End Property

        Private _ModifiedByUserID As Integer
        Public Property ModifiedByUserID As Integer
            Get
                Return _ModifiedByUserID
            End Get
            Set
                If _ModifiedByUserID = Value Then Exit Property
                _ModifiedByUserID = Value
                OnPropertyChanged("ModifiedByUserID")
            End Set
        End Property

        ''' <summary>
        ''' Defaults to construction time, like the other two dates. SetAPIModel replaces it with
        ''' the transfer object's value.
        ''' </summary>
        Private _SurveyedDateTime As DateTime = Now
        Public Property SurveyedDateTime As DateTime
            Get
                Return _SurveyedDateTime
            End Get
            Set
                If _SurveyedDateTime = Value Then Exit Property
                _SurveyedDateTime = Value
                OnPropertyChanged("SurveyedDateTime")
            End Set
        End Property

        ''' <summary>
        ''' Builds a new transfer object on every call by reading each property's current value,
        ''' with id taken from the inherited TreeItem.ID. Nothing is validated or converted on the
        ''' way, so -1 defaults, Nothing values and empty strings pass through as they are.
        ''' </summary>
        Public Function GetAPIModel() As webApi.TreeSurvey

            ' The initializer lists the same properties in the same order as SetAPIModel. A field
            ' added to this class needs an entry in both places, or it will not survive a round
            ' trip.
            Return New webApi.TreeSurvey With {
                .id = Me.ID,
                .treeSurveyGUID = Me.TreeSurveyGUID,
                .treeID = Me.TreeID,
                .surveyID = Me.SurveyID,
                .surveyGUID = Me.SurveyGUID,
                .locationID = Me.LocationID,
                .radialCrownSpreadO = Me.RadialCrownSpreadO,
                .radialCrownSpreadN = Me.RadialCrownSpreadN,
                .radialCrownSpreadNE = Me.RadialCrownSpreadNE,
                .radialCrownSpreadE = Me.RadialCrownSpreadE,
                .radialCrownSpreadSE = Me.RadialCrownSpreadSE,
                .radialCrownSpreadS = Me.RadialCrownSpreadS,
                .radialCrownSpreadSW = Me.RadialCrownSpreadSW,
                .radialCrownSpreadW = Me.RadialCrownSpreadW,
                .radialCrownSpreadNW = Me.RadialCrownSpreadNW,
                .crownBreakHeight = Me.CrownBreakHeight,
                .crownBreakDirectionID = Me.CrownBreakDirectionID,
                .crownClearanceO = Me.CrownClearanceO,
                .crownClearanceN = Me.CrownClearanceN,
                .crownClearanceNE = Me.CrownClearanceNE,
                .crownClearanceE = Me.CrownClearanceE,
                .crownClearanceSE = Me.CrownClearanceSE,
                .crownClearanceS = Me.CrownClearanceS,
                .crownClearanceSW = Me.CrownClearanceSW,
                .crownClearanceW = Me.CrownClearanceW,
                .crownClearanceNW = Me.CrownClearanceNW,
                .ageID = Me.AgeID,
                .ageCategoryID = Me.AgeCategoryID,
                .ownershipID = Me.OwnershipID,
                .liveCrownRatio = Me.LiveCrownRatio,
                .distanceToBuilding = Me.DistanceToBuilding,
                .distanceToTarget = Me.DistanceToTarget,
                .physiologyID = Me.PhysiologyID,
                .physiologyStemID = Me.PhysiologyStemID,
                .physiologyBasalID = Me.PhysiologyBasalID,
                .categoryID = Me.CategoryID,
                .subCategoryID = Me.SubCategoryID,
                .justifiableRemoval = Me.JustifiableRemoval,
                .monolith = Me.Monolith,
                .noCrown = Me.NoCrown,
                .structuralID = Me.StructuralID,
                .formID = Me.FormID,
                .potentialID = Me.PotentialID,
                .visibilityID = Me.VisibilityID,
                .conservationID = Me.ConservationID,
                .historicalID = Me.HistoricalID,
                .commemorativeID = Me.CommemorativeID,
                .offsite = Me.Offsite,
                .keyArboriculturalFeatures = Me.KeyArboriculturalFeatures,
                .isRestrictedRooting = Me.IsRestrictedRooting,
                .batRoostPotentialID = Me.BatRoostPotentialID,
                .qualityID = Me.QualityID,
                .landscapeValueID = Me.LandscapeValueID,
                .failurePotentialID = Me.FailurePotentialID,
                .riskSizeID = Me.RiskSizeID,
                .riskTargetID = Me.RiskTargetID,
                .reInspectionDate = Me.ReInspectionDate,
                .groundCoverID = Me.GroundCoverID,
                .crownMissingID = Me.CrownMissingID,
                .crownDiebackID = Me.CrownDiebackID,
                .crownLightExposureID = Me.CrownLightExposureID,
                .safeRemainingLifeExpectancyID = Me.SafeRemainingLifeExpectancyID,
                .rPAIncursionPercentageID = Me.RPAIncursionPercentageID,
                .canopyIncursionPercentageID = Me.CanopyIncursionPercentageID,
                .rPAIncursions = Me.RPAIncursions,
                .canopyIncursions = Me.CanopyIncursions,
                .soilConditionID = Me.SoilConditionID,
                .surveyData = Me.SurveyData,
                .isDeleted = Me.IsDeleted,
                .tS = Me.TS,
                .createdDate = Me.CreatedDate,
                .createdByUserID = Me.CreatedByUserID,
                .modifiedDate = Me.ModifiedDate,
                .modifiedByUserID = Me.ModifiedByUserID,
                .surveyedDateTime = Me.SurveyedDateTime
            }

        End Function

        ''' <summary>
        ''' Convenience overload that creates a TreeSurvey attached to the given tree and fills it
        ''' from api. The new item starts at its defaults, so only incoming values that differ from
        ''' them notify: a radial spread of 2.5 raises a change, while -1 does not.
        ''' </summary>
        Public Shared Function SetAPIModel(api As webApi.TreeSurvey, tree As Tree) As TreeSurvey
            ' New is allowed here because TreeSurvey is concrete, whereas this abstract class
            ' cannot be constructed.
            Dim survey As New TreeSurvey(tree)
            Return SetAPIModel(api, survey)
        End Function

        ''' <summary>
        ''' Copies every field of api onto the existing item through its public setters and returns
        ''' that same item, so an item can be updated in place. Neither argument is checked: a null
        ''' api or itm fails at the first assignment.
        ''' </summary>
        Public Shared Function SetAPIModel(api As webApi.TreeSurvey, itm As TreeSurvey) As TreeSurvey


            ' ID, inherited from TreeItem, is assigned first. The remaining assignments follow the
            ' order in which the properties are declared.
            itm.ID = api.id
            itm.TreeSurveyGUID = api.treeSurveyGUID
            itm.TreeID = api.treeID
            itm.SurveyID = api.surveyID
            itm.SurveyGUID = api.surveyGUID
            itm.LocationID = api.locationID
            itm.RadialCrownSpreadO = api.radialCrownSpreadO
            itm.RadialCrownSpreadN = api.radialCrownSpreadN
            itm.RadialCrownSpreadNE = api.radialCrownSpreadNE
            itm.RadialCrownSpreadE = api.radialCrownSpreadE
            itm.RadialCrownSpreadSE = api.radialCrownSpreadSE
            itm.RadialCrownSpreadS = api.radialCrownSpreadS
            itm.RadialCrownSpreadSW = api.radialCrownSpreadSW
            itm.RadialCrownSpreadW = api.radialCrownSpreadW
            itm.RadialCrownSpreadNW = api.radialCrownSpreadNW
            itm.CrownBreakHeight = api.crownBreakHeight
            itm.CrownBreakDirectionID = api.crownBreakDirectionID
            itm.CrownClearanceO = api.crownClearanceO
            itm.CrownClearanceN = api.crownClearanceN
            itm.CrownClearanceNE = api.crownClearanceNE
            itm.CrownClearanceE = api.crownClearanceE
            itm.CrownClearanceSE = api.crownClearanceSE
            itm.CrownClearanceS = api.crownClearanceS
            itm.CrownClearanceSW = api.crownClearanceSW
            itm.CrownClearanceW = api.crownClearanceW
            itm.CrownClearanceNW = api.crownClearanceNW
            itm.AgeID = api.ageID
            itm.AgeCategoryID = api.ageCategoryID
            itm.OwnershipID = api.ownershipID
            itm.LiveCrownRatio = api.liveCrownRatio
            itm.DistanceToBuilding = api.distanceToBuilding
            ' This assignment passes through DistanceToTarget's validation. If it throws, every
            ' assignment above has already been written to itm and every one below keeps its
            ' previous value, leaving the item partly updated.
            itm.DistanceToTarget = api.distanceToTarget
            itm.PhysiologyID = api.physiologyID
            itm.PhysiologyStemID = api.physiologyStemID
            itm.PhysiologyBasalID = api.physiologyBasalID
            itm.CategoryID = api.categoryID
            itm.SubCategoryID = api.subCategoryID
            itm.JustifiableRemoval = api.justifiableRemoval
            itm.Monolith = api.monolith
            itm.NoCrown = api.noCrown
            itm.StructuralID = api.structuralID
            itm.FormID = api.formID
            itm.PotentialID = api.potentialID
            itm.VisibilityID = api.visibilityID
            itm.ConservationID = api.conservationID
            itm.HistoricalID = api.historicalID
            itm.CommemorativeID = api.commemorativeID
            itm.Offsite = api.offsite
            itm.KeyArboriculturalFeatures = api.keyArboriculturalFeatures
            itm.IsRestrictedRooting = api.isRestrictedRooting
            itm.BatRoostPotentialID = api.batRoostPotentialID
            itm.QualityID = api.qualityID
            itm.LandscapeValueID = api.landscapeValueID
            itm.FailurePotentialID = api.failurePotentialID
            itm.RiskSizeID = api.riskSizeID
            itm.RiskTargetID = api.riskTargetID
            itm.ReInspectionDate = api.reInspectionDate
            itm.GroundCoverID = api.groundCoverID
            itm.CrownMissingID = api.crownMissingID
            itm.CrownDiebackID = api.crownDiebackID
            itm.CrownLightExposureID = api.crownLightExposureID
            itm.SafeRemainingLifeExpectancyID = api.safeRemainingLifeExpectancyID
            itm.RPAIncursionPercentageID = api.rPAIncursionPercentageID
            itm.CanopyIncursionPercentageID = api.canopyIncursionPercentageID
            ' If api supplies Nothing here while the item holds "", the string guard exits and the
            ' item keeps "". If the item holds text, Nothing replaces it and a notification fires.
            itm.RPAIncursions = api.rPAIncursions
            itm.CanopyIncursions = api.canopyIncursions
            itm.SoilConditionID = api.soilConditionID
            itm.SurveyData = api.surveyData
            itm.IsDeleted = api.isDeleted
            ' The item takes api's array reference. Because the setter compares contents, an
            ' identical byte array raises no notification even when it is a different object.
            itm.TS = api.tS
            ' The dates from api overwrite the Now values set at construction. A loaded item
            ' therefore reports the transfer object's timestamps, not the moment it was created.
            itm.CreatedDate = api.createdDate
            itm.CreatedByUserID = api.createdByUserID
            itm.ModifiedDate = api.modifiedDate
            itm.ModifiedByUserID = api.modifiedByUserID
            itm.SurveyedDateTime = api.surveyedDateTime

            ' Returns the same instance it received. The Tree-based overload relies on this to
            ' hand back the item it just created.
            Return itm

        End Function

        ''' <summary>
        ''' Abstract typed container for survey items, parameterized on TreeSurvey so that items
        ''' read from it already have the concrete type that SetAPIModel returns. It adds only a
        ''' constructor to TreeItemCollection.
        ''' </summary>
        Public MustInherit Class Collection
            Inherits TreeItemCollection(Of TreeSurvey)

            ''' <summary>
            ''' Hands the owning tree to TreeItemCollection, in the same way the item constructor
            ''' hands it to TreeItem.
            ''' </summary>
            Public Sub New(tree As Tree)
                MyBase.New(tree)
            End Sub

        End Class

    End Class

End Namespace
