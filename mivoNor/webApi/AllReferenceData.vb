' Gathers a caller's authentication, a response object and one typed collection for each kind of
' reference data into a single object that fulfils the IDataRequest contract. The constructor
' creates every one of these members up front. A fresh instance therefore holds an empty
' collection of each kind, plus new authentication and response objects, instead of Nothing. Code
' that builds or reads a request can fill or read whichever collections it needs without first
' checking for Nothing. Only user and respone are bound to IDataRequest, so code that works
' through that interface alone reaches just those two and none of the collections.
Imports mivoNor.arbEvolveBusiness

Namespace webApi
    Public Class AllReferenceData
        Implements IDataRequest

        ''' <summary>
        ''' Nested inside the class, so callers write AllReferenceData.RequestTypes. The values
        ''' count up from zero: UpdateData is 0, BasicReferenceData is 1 and FullReferenceData is 2.
        ''' Inserting or reordering names would change the numbers of the later ones.
        ''' </summary>
        Public Enum RequestTypes
            UpdateData
            BasicReferenceData
            FullReferenceData
        End Enum

        ''' <summary>
        ''' Backing store for user. The constructor sets it through the property, so the property
        ''' setter is the only shown way it gets written.
        ''' </summary>
        Private _userAuthentication As UserAuthentication
        ''' <summary>
        ''' Backing store for respone. Like _userAuthentication, it is set only through its property
        ''' in the shown code.
        ''' </summary>
        Private _response As Response

        ''' <summary>
        ''' Both accessors pass straight through to _userAuthentication without checks. Assigning
        ''' Nothing here leaves the request with no authentication object, even though the
        ''' constructor gave it one.
        ''' </summary>
        Public Property user As UserAuthentication Implements IDataRequest.user
            Get
                Return _userAuthentication
            End Get
            Set(value As UserAuthentication)
                _userAuthentication = value
            End Set
        End Property

        ''' <summary>
        ''' Passes straight through to _response without checks. Replacing or clearing it from
        ''' outside discards the Response that New created.
        ''' </summary>
        Public Property respone As Response Implements IDataRequest.respone
            Get
                Return _response
            End Get
            Set(value As Response)
                _response = value
            End Set
        End Property

        ''' <summary>
        ''' Each collection below is a plain auto-property typed as the nested Collection class of
        ''' one business type. The setters accept any instance, including Nothing, so a collection
        ''' stays non-Nothing only until a caller assigns over it.
        ''' </summary>
        Public Property ageCategories As AgeCategory.Collection
        Public Property ages As Age.Collection
        Public Property areas As Area.Collection
        Public Property arbEvolveSettings As ArbEvolveSetting.Collection
        Public Property attributes As Attribute.Collection
        Public Property batRoostPotentials As BatRoostPotential.Collection
        Public Property categories As Category.Collection
        Public Property subCategories As SubCategory.Collection
        Public Property comments As Comment.Collection
        Public Property commentSummaries As CommentSummary.Collection
        Public Property commentTypes As CommentType.Collection
        Public Property crownDieBacks As CrownDieback.Collection
        Public Property crownLightExposures As CrownLightExposure.Collection
        Public Property crownMissings As CrownMissing.Collection
        Public Property culturalValues As CulturalValue.Collection
        Public Property dbhHeights As DbHHeight.Collection
        Public Property enquiryTypes As EnquiryType.Collection
        Public Property failurePotentials As FailurePotential.Collection
        Public Property forms As Form.Collection
        Public Property groundCovers As GroundCover.Collection
        Public Property incursionPercentages As IncursionPercentage.Collection
        Public Property landscapeValues As LandscapeValue.Collection
        Public Property leafTypes As LeafType.Collection
        Public Property locations As Location.Collection
        Public Property locationReferencePoints As LocationReferencePoint.Collection
        Public Property obstacles As Obstacle.Collection
        Public Property organisations As Organisation.Collection
        Public Property ownerships As Ownership.Collection
        Public Property physiologies As Physiology.Collection
        Public Property plantTypes As PlantType.Collection
        Public Property pestAndDiseases As PestAndDisease.Collection
        Public Property pestAndDiseaseTypes As PestAndDiseaseType.Collection
        Public Property potentials As Potential.Collection
        Public Property psvChecks As PSVCheck.Collection
        Public Property qualities As Quality.Collection
        Public Property qvcChecks As QVCCheck.Collection
        Public Property qvpChecks As QVPCheck.Collection
        Public Property responsibleTeams As ResponsibleTeam.Collection
        Public Property riskAssessmentQuestions As RiskAssessmentQuestion.Collection
        Public Property riskRatings As RiskRating.Collection
        Public Property riskSizes As RiskSize.Collection
        Public Property riskTargets As RiskTarget.Collection
        Public Property safeRemainingLifeExpectancies As SafeRemainingLifeExpectancy.Collection
        Public Property sites As Site.Collection
        Public Property soilConditions As SoilCondition.Collection
        Public Property soilTypes As SoilType.Collection
        Public Property species As Species.Collection
        Public Property structurals As Structural.Collection
        Public Property surveyTypes As SurveyType.Collection
        Public Property fields As Field.Collection
        Public Property surveyTypeFields As SurveyTypeField.Collection
        Public Property targetAreas As TargetArea.Collection
        Public Property treeRiskZones As TreeRiskZone.Collection
        Public Property treeStatuses As TreeStatus.Collection
        Public Property treeTypes As TreeType.Collection
        Public Property treeSubTypes As TreeSubType.Collection
        ''' <summary>
        ''' Holds a collection of User records and is separate from user, which carries the
        ''' authentication for this request. The two differ only by the trailing s.
        ''' </summary>
        Public Property users As User.Collection
        Public Property visibilities As Visibility.Collection
        Public Property waterDemands As WaterDemand.Collection
        Public Property weather As Weather.Collection
        Public Property works As Work.Collection
        Public Property workPriorities As WorkPriority.Collection
        Public Property workPurposes As WorkPurpose.Collection
        Public Property workRepeatOptions As WorkRepeatOption.Collection
        Public Property workRecommendedStarts As WorkRecommendedStart.Collection
        ''' <summary>
        ''' Last of the 66 collection properties. Each one listed from ageCategories to here has a
        ''' matching New line in the constructor.
        ''' </summary>
        Public Property workStatuses As WorkStatus.Collection

        ''' <summary>
        ''' Builds every member in place: new UserAuthentication and Response objects, then one
        ''' empty collection for each property. If a line is left out, that property starts as
        ''' Nothing, and code that adds to it would throw a NullReferenceException.
        ''' </summary>
        Public Sub New()
            ' Assigned through the properties, so these two values land in _userAuthentication and
            ' _response.
            user = New UserAuthentication()
            respone = New Response()
            ' To add another kind of reference data, declare its property above and create its
            ' collection in this list. Otherwise the new property starts as Nothing while every
            ' other one is ready to use.
            ageCategories = New AgeCategory.Collection()
            ages = New Age.Collection()
            areas = New Area.Collection()
            arbEvolveSettings = New ArbEvolveSetting.Collection()
            attributes = New Attribute.Collection()
            batRoostPotentials = New BatRoostPotential.Collection()
            categories = New Category.Collection()
            subCategories = New SubCategory.Collection()
            comments = New Comment.Collection()
            commentSummaries = New CommentSummary.Collection()
            commentTypes = New CommentType.Collection()
            crownDieBacks = New CrownDieback.Collection()
            crownLightExposures = New CrownLightExposure.Collection()
            crownMissings = New CrownMissing.Collection()
            culturalValues = New CulturalValue.Collection()
            dbhHeights = New DbHHeight.Collection()
            enquiryTypes = New EnquiryType.Collection()
            failurePotentials = New FailurePotential.Collection()
            forms = New Form.Collection()
            groundCovers = New GroundCover.Collection()
            incursionPercentages = New IncursionPercentage.Collection()
            landscapeValues = New LandscapeValue.Collection()
            leafTypes = New LeafType.Collection()
            locations = New Location.Collection()
            locationReferencePoints = New LocationReferencePoint.Collection()
            obstacles = New Obstacle.Collection()
            organisations = New Organisation.Collection()
            ownerships = New Ownership.Collection()
            physiologies = New Physiology.Collection()
            plantTypes = New PlantType.Collection()
            pestAndDiseases = New PestAndDisease.Collection()
            pestAndDiseaseTypes = New PestAndDiseaseType.Collection()
            potentials = New Potential.Collection()
            psvChecks = New PSVCheck.Collection()
            qualities = New Quality.Collection()
            qvcChecks = New QVCCheck.Collection()
            qvpChecks = New QVPCheck.Collection()
            responsibleTeams = New ResponsibleTeam.Collection()
            riskAssessmentQuestions = New RiskAssessmentQuestion.Collection()
            riskRatings = New RiskRating.Collection()
            riskSizes = New RiskSize.Collection()
            riskTargets = New RiskTarget.Collection()
            safeRemainingLifeExpectancies = New SafeRemainingLifeExpectancy.Collection()
            sites = New Site.Collection()
            soilConditions = New SoilCondition.Collection()
            soilTypes = New SoilType.Collection()
            species = New Species.Collection()
            structurals = New Structural.Collection()
            surveyTypes = New SurveyType.Collection()
            fields = New Field.Collection()
            surveyTypeFields = New SurveyTypeField.Collection()
            targetAreas = New TargetArea.Collection()
            treeRiskZones = New TreeRiskZone.Collection()
            treeStatuses = New TreeStatus.Collection()
            treeTypes = New TreeType.Collection()
            treeSubTypes = New TreeSubType.Collection()
            users = New User.Collection()
            visibilities = New Visibility.Collection()
            waterDemands = New WaterDemand.Collection()
            weather = New Weather.Collection()
            works = New Work.Collection()
            workPriorities = New WorkPriority.Collection()
            workPurposes = New WorkPurpose.Collection()
            workRepeatOptions = New WorkRepeatOption.Collection()
            workRecommendedStarts = New WorkRecommendedStart.Collection()
            ' After this line returns, no property of a freshly built instance is Nothing. That
            ' holds until a caller assigns over one.
            workStatuses = New WorkStatus.Collection()
        End Sub

    End Class
End Namespace
