' Lookup lists sent with the reference data.
Namespace webApi
''' <summary>
''' One age category row: a short name, a description and a string key, with isDefault and isDeleted
''' flags and the audit fields that most of the lookups below repeat. Its integer id comes from
''' IQItem. Every property is a plain auto-property, so the class only holds data and does no checks
''' or conversions of its own.
''' </summary>
Public Class AgeCategory : Inherits IQItem
    Public Property ageCategoryShortName As String
    Public Property ageCategoryDescription As String
    Public Property ageCategoryKey As String
    Public Property isDefault As Boolean
    Public Property isDeleted As Boolean
    ''' <summary>
    ''' A byte array is a reference type, so this is Nothing until it is set. Nothing in this class
    ''' reads or compares it.
    ''' </summary>
    Public Property tS As Byte()
    ''' <summary>
    ''' This is Date, not Date?, so an item whose created date was never set holds Date's default
    ''' (midnight, 1 January of year 1) rather than Nothing. Code that tests for "no date" has to
    ''' test for that value.
    ''' </summary>
    Public Property createdDate As Date
    Public Property createdByUserID As Integer
    Public Property modifiedDate As Date
    ''' <summary>
    ''' The audit user ids are plain Integer, so an unset one reads 0 and cannot be told apart from
    ''' a real id of 0.
    ''' </summary>
    Public Property modifiedByUserID As Integer
    ''' <summary>
    ''' A typed list of age categories. It adds nothing to IQItem.Collection(Of AgeCategory), which
    ''' is itself a List(Of T), so Add, Count, indexing and For Each all come from List. Naming it
    ''' lets callers write AgeCategory.Collection instead of the generic form, and most lookups
    ''' below declare their own Collection the same way.
    ''' </summary>
    Public Class Collection : Inherits IQItem.Collection(Of AgeCategory) : End Class
End Class
''' <summary>
''' An age row, laid out like AgeCategory with one extra trunk-size figure.
''' </summary>
Public Class Age : Inherits IQItem
    Public Property ageShortName As String
    Public Property ageDescription As String
    Public Property ageKey As String
    Public Property isDefault As Boolean
    Public Property isDeleted As Boolean
    ''' <summary>
    ''' An Integer with no unit declared here. An age sent without it holds 0, not Nothing.
    ''' </summary>
    Public Property defaultMaximumTrunkSize As Integer
    Public Property tS As Byte()
    Public Property createdDate As Date
    Public Property createdByUserID As Integer
    Public Property modifiedDate As Date
    Public Property modifiedByUserID As Integer
    Public Class Collection : Inherits IQItem.Collection(Of Age) : End Class
End Class
''' <summary>
''' Carries only the inherited id and one factor. It declares no nested Collection, so a list of
''' these must be typed as IQItem.Collection(Of AgingCode) or a plain List.
''' </summary>
Public Class AgingCode : Inherits IQItem
    ''' <summary>
    ''' A Double, so a missing factor reads 0.0, and any product taken with it comes out as zero
    ''' rather than raising an error.
    ''' </summary>
    Public Property agingFactor As Double
End Class
''' <summary>
''' Describes a setting by its text key, with a type number and a default. ArbEvolveSetting carries
''' the same settingKey string, so the two are matched by that text and not by their integer ids.
''' </summary>
Public Class ArbEvolveSettingKey : Inherits IQItem
    Public Property settingKey As String
    Public Property settingDescription As String
    ''' <summary>
    ''' An integer code for the kind of setting. This class gives the numbers no meaning and keeps
    ''' them in no range.
    ''' </summary>
    Public Property settingType As Integer
    ''' <summary>
    ''' This is held as text whatever the setting type, so the reader has to convert it when a
    ''' number or a Boolean is wanted.
    ''' </summary>
    Public Property defaultValue As String
End Class
''' <summary>
''' One stored setting value, tied to its key by the settingKey text and optionally to one user. It
''' has a Collection, unlike ArbEvolveSettingKey.
''' </summary>
Public Class ArbEvolveSetting : Inherits IQItem
    Public Property settingKey As String
    Public Property settingValue As String
    ''' <summary>
    ''' An Integer?, so a value stored for no user holds Nothing, which is distinct from a user id
    ''' of 0. Readers have to handle both the Nothing case and the real-id case.
    ''' </summary>
    Public Property userID As Integer?
    Public Class Collection : Inherits IQItem.Collection(Of ArbEvolveSetting) : End Class
End Class
''' <summary>
''' An attribute row with the shared short name, description, key, flags and audit fields.
''' </summary>
Public Class Attribute : Inherits IQItem
    Public Property attributeshortName As String
    Public Property attributeDescription As String
    Public Property attributeKey As String
    Public Property isDefault As Boolean
    Public Property isDeleted As Boolean
    Public Property tS As Byte()
    Public Property createdDate As Date
    Public Property createdByUserID As Integer
    Public Property modifiedDate As Date
    Public Property modifiedByUserID As Integer
    Public Class Collection : Inherits IQItem.Collection(Of Attribute) : End Class
End Class
''' <summary>
''' A bat roost potential row, shaped like the other keyed lookups, with text, key, two flags and
''' audit data.
''' </summary>
Public Class BatRoostPotential : Inherits IQItem
    Public Property batRoostPotentialShortName As String
    Public Property batRoostPotentialDescription As String
    Public Property batRoostPotentialKey As String
    Public Property isDefault As Boolean
    Public Property isDeleted As Boolean
    Public Property tS As Byte()
    Public Property createdDate As Date
    Public Property createdByUserID As Integer
    Public Property modifiedDate As Date
    Public Property modifiedByUserID As Integer
    Public Class Collection : Inherits IQItem.Collection(Of BatRoostPotential) : End Class
End Class
''' <summary>
''' A category row with only names, a key and the two flags. It has no tS and no audit fields,
''' unlike most lookups here.
''' </summary>
Public Class Category : Inherits IQItem
    Public Property categoryShortName As String
    Public Property categoryDescription As String
    Public Property categoryKey As String
    Public Property isDefault As Boolean
    Public Property isDeleted As Boolean
    Public Class Collection : Inherits IQItem.Collection(Of Category) : End Class
End Class
''' <summary>
''' A sub-category row shaped like Category. It has no category id, so nothing in this class ties it
''' to a parent Category.
''' </summary>
Public Class SubCategory : Inherits IQItem
    Public Property subCategoryShortName As String
    Public Property subCategoryDescription As String
    Public Property subCategoryKey As String
    Public Property isDefault As Boolean
    Public Property isDeleted As Boolean
    Public Class Collection : Inherits IQItem.Collection(Of SubCategory) : End Class
End Class
''' <summary>
''' A comment row that adds a type flag and two free-text fields to the usual keyed lookup layout.
''' </summary>
Public Class Comment : Inherits IQItem
    Public Property commentShortName As String
    Public Property commentDescription As String
    Public Property commentKey As String
    ''' <summary>
    ''' An integer kept next to the commentTypes text. The class keeps no rule that the two agree.
    ''' </summary>
    Public Property commentTypeFlag As Integer
    Public Property commentTypes As String
    ''' <summary>
    ''' A plain String. Any list held inside it is split up by whichever code reads it, not by this
    ''' class.
    ''' </summary>
    Public Property surveyTypes As String
    Public Property isDefault As Boolean
    Public Property isDeleted As Boolean
    Public Property tS As Byte()
    Public Property createdDate As Date
    Public Property createdByUserID As Integer
    Public Property modifiedDate As Date
    Public Property modifiedByUserID As Integer
    Public Class Collection : Inherits IQItem.Collection(Of Comment) : End Class
End Class
''' <summary>
''' A summary text keyed by four integer ids instead of a short name or key. Since every id is a
''' non-nullable Integer, an unset one reads 0.
''' </summary>
Public Class CommentSummary : Inherits IQItem
    Public Property qualityID As Integer
    Public Property potentialID As Integer
    Public Property landscapeValueID As Integer
    Public Property culturalValueID As Integer
    Public Property commentSummary As String
    Public Property isDeleted As Boolean
    Public Property tS As Byte()
    Public Property createdDate As Date
    Public Property createdByUserID As Integer
    Public Property modifiedDate As Date
    Public Property modifiedByUserID As Integer
    Public Class Collection : Inherits IQItem.Collection(Of CommentSummary) : End Class
End Class
''' <summary>
''' A comment type row with a commentArea text. It has no isDefault flag, unlike most lookups.
''' </summary>
Public Class CommentType : Inherits IQItem
    Public Property commentTypeShortName As String
    Public Property commentTypeDescription As String
    Public Property commentTypeKey As String
    Public Property commentArea As String
    Public Property isDeleted As Boolean
    Public Property tS As Byte()
    Public Property createdDate As Date
    Public Property createdByUserID As Integer
    Public Property modifiedDate As Date
    Public Property modifiedByUserID As Integer
    Public Class Collection : Inherits IQItem.Collection(Of CommentType) : End Class
End Class
''' <summary>
''' A compass direction holds only the inherited id and two texts. It has no key, no flags, no audit
''' fields and no nested Collection.
''' </summary>
Public Class CompassDirection : Inherits IQItem
    Public Property compassDirectionShortName As String
    Public Property compassDirectionDescription As String
End Class
''' <summary>
''' A crown dieback row, with the usual layout plus a Double value.
''' </summary>
Public Class CrownDieback : Inherits IQItem
    Public Property crownDiebackShortName As String
    Public Property crownDiebackDescription As String
    Public Property crownDiebackKey As String
    Public Property isDefault As Boolean
    Public Property isDeleted As Boolean
    ''' <summary>
    ''' A Double that defaults to 0.0 when absent. CrownMissing and SafeRemainingLifeExpectancy
    ''' carry a property of the same name and type.
    ''' </summary>
    Public Property cAVATValue As Double
    Public Property tS As Byte()
    Public Property createdDate As Date
    Public Property createdByUserID As Integer
    Public Property modifiedDate As Date
    Public Property modifiedByUserID As Integer
    Public Class Collection : Inherits IQItem.Collection(Of CrownDieback) : End Class
End Class
''' <summary>
''' A crown light exposure row, with the common keyed layout and no numeric value.
''' </summary>
Public Class CrownLightExposure : Inherits IQItem
    Public Property crownLightExposureShortName As String
    Public Property crownLightExposureDescription As String
    Public Property crownLightExposureKey As String
    Public Property isDefault As Boolean
    Public Property isDeleted As Boolean
    Public Property tS As Byte()
    Public Property createdDate As Date
    Public Property createdByUserID As Integer
    Public Property modifiedDate As Date
    Public Property modifiedByUserID As Integer
    Public Class Collection : Inherits IQItem.Collection(Of CrownLightExposure) : End Class
End Class
''' <summary>
''' A crown missing row, shaped like CrownDieback, including the cAVATValue Double.
''' </summary>
Public Class CrownMissing : Inherits IQItem
    Public Property crownMissingShortName As String
    Public Property crownMissingDescription As String
    Public Property crownMissingKey As String
    Public Property isDefault As Boolean
    Public Property isDeleted As Boolean
    Public Property cAVATValue As Double
    Public Property tS As Byte()
    Public Property createdDate As Date
    Public Property createdByUserID As Integer
    Public Property modifiedDate As Date
    Public Property modifiedByUserID As Integer
    Public Class Collection : Inherits IQItem.Collection(Of CrownMissing) : End Class
End Class
''' <summary>
''' A cultural value row. CommentSummary and QVCCheck hold a culturalValueID Integer, but nothing in
''' those classes or this one enforces that the values match.
''' </summary>
Public Class CulturalValue : Inherits IQItem
    Public Property culturalValueShortName As String
    Public Property culturalValueDescription As String
    Public Property culturalValueKey As String
    Public Property isDefault As Boolean
    Public Property isDeleted As Boolean
    Public Property tS As Byte()
    Public Property createdDate As Date
    Public Property createdByUserID As Integer
    Public Property modifiedDate As Date
    Public Property modifiedByUserID As Integer
    Public Class Collection : Inherits IQItem.Collection(Of CulturalValue) : End Class
End Class
''' <summary>
''' A dbHHeight row, with the standard keyed lookup layout.
''' </summary>
Public Class DbHHeight : Inherits IQItem
    Public Property dbHHeightShortName As String
    Public Property dbHHeightDescription As String
    Public Property dbHHeightKey As String
    Public Property isDefault As Boolean
    Public Property isDeleted As Boolean
    Public Property tS As Byte()
    Public Property createdDate As Date
    Public Property createdByUserID As Integer
    Public Property modifiedDate As Date
    Public Property modifiedByUserID As Integer
    Public Class Collection : Inherits IQItem.Collection(Of DbHHeight) : End Class
End Class
''' <summary>
''' An enquiry type row. Its audit user ids are nullable, unlike most classes in this file.
''' </summary>
Public Class EnquiryType : Inherits IQItem
    Public Property enquiryTypeShortName As String
    Public Property enquiryTypeDescription As String
    Public Property enquiryTypeKey As String
    Public Property isDefault As Boolean
    Public Property isDeleted As Boolean
    Public Property tS As Byte()
    Public Property createdDate As Date
    ''' <summary>
    ''' An Integer?, so an enquiry type with no recorded creator holds Nothing rather than 0. Code
    ''' shared with other lookups must allow for that difference.
    ''' </summary>
    Public Property createdByUserID As Integer?
    Public Property modifiedDate As Date
    Public Property modifiedByUserID As Integer?
    Public Class Collection : Inherits IQItem.Collection(Of EnquiryType) : End Class
End Class
''' <summary>
''' A failure potential with a Double score and an optional methodology, given both as a nullable id
''' and as a text key. RiskSize and RiskTarget carry the same three properties.
''' </summary>
Public Class FailurePotential : Inherits IQItem
    Public Property failurePotentialShortName As String
    Public Property failurePotentialDescription As String
    Public Property failurePotentialKey As String
    Public Property isDefault As Boolean
    Public Property isDeleted As Boolean
    Public Property score As Double
    ''' <summary>
    ''' Nullable, so an item may have no methodology. methodologyKey is a separate string, and
    ''' nothing here keeps the two in step.
    ''' </summary>
    Public Property riskMethodologyID As Integer?
    Public Property methodologyKey As String
    Public Property tS As Byte()
    Public Property createdDate As Date
    Public Property createdByUserID As Integer
    Public Property modifiedDate As Date
    Public Property modifiedByUserID As Integer
    Public Class Collection : Inherits IQItem.Collection(Of FailurePotential) : End Class
End Class
''' <summary>
''' A field definition with names, a key and a sort number. It has no flags and no audit data.
''' </summary>
Public Class Field : Inherits IQItem
    Public Property fieldShortName As String
    Public Property fieldDescription As String
    Public Property fieldKey As String
    ''' <summary>
    ''' A non-nullable Integer, so an unsorted field reads 0. SurveyTypeField.sortOrder, by
    ''' contrast, is Integer? and can be Nothing.
    ''' </summary>
    Public Property fieldSort As Integer
    Public Class Collection : Inherits IQItem.Collection(Of Field) : End Class
End Class
''' <summary>
''' A form row, with the usual keyed lookup layout and audit fields.
''' </summary>
Public Class Form : Inherits IQItem
    Public Property formShortName As String
    Public Property formDescription As String
    Public Property formKey As String
    Public Property isDefault As Boolean
    Public Property isDeleted As Boolean
    Public Property tS As Byte()
    Public Property createdDate As Date
    Public Property createdByUserID As Integer
    Public Property modifiedDate As Date
    Public Property modifiedByUserID As Integer
    Public Class Collection : Inherits IQItem.Collection(Of Form) : End Class
End Class
''' <summary>
''' A ground cover row, with the usual keyed lookup layout and audit fields.
''' </summary>
Public Class GroundCover : Inherits IQItem
    Public Property groundCoverShortName As String
    Public Property groundCoverDescription As String
    Public Property groundCoverKey As String
    Public Property isDefault As Boolean
    Public Property isDeleted As Boolean
    Public Property tS As Byte()
    Public Property createdDate As Date
    Public Property createdByUserID As Integer
    Public Property modifiedDate As Date
    Public Property modifiedByUserID As Integer
    Public Class Collection : Inherits IQItem.Collection(Of GroundCover) : End Class
End Class
''' <summary>
''' An incursion percentage row. The percentage appears only in its texts and key; there is no
''' numeric property to compute with.
''' </summary>
Public Class IncursionPercentage : Inherits IQItem
    Public Property incursionPercentageShortName As String
    Public Property incursionPercentageDescription As String
    Public Property incursionPercentageKey As String
    Public Property isDefault As Boolean
    Public Property isDeleted As Boolean
    Public Property tS As Byte()
    Public Property createdDate As Date
    Public Property createdByUserID As Integer
    Public Property modifiedDate As Date
    Public Property modifiedByUserID As Integer
    Public Class Collection : Inherits IQItem.Collection(Of IncursionPercentage) : End Class
End Class
''' <summary>
''' A landscape value row. Several check classes below refer to landscape values by an integer
''' landscapeValueID.
''' </summary>
Public Class LandscapeValue : Inherits IQItem
    Public Property landscapeValueShortName As String
    Public Property landscapeValueDescription As String
    Public Property landscapeValueKey As String
    Public Property isDefault As Boolean
    Public Property isDeleted As Boolean
    Public Property tS As Byte()
    Public Property createdDate As Date
    Public Property createdByUserID As Integer
    Public Property modifiedDate As Date
    Public Property modifiedByUserID As Integer
    Public Class Collection : Inherits IQItem.Collection(Of LandscapeValue) : End Class
End Class
''' <summary>
''' A leaf type row with a description and a key but no short name.
''' </summary>
Public Class LeafType : Inherits IQItem
    Public Property leafTypeDescription As String
    Public Property leafTypeKey As String
    Public Property isDefault As Boolean
    Public Property isDeleted As Boolean
    Public Property tS As Byte()
    Public Property createdDate As Date
    Public Property createdByUserID As Integer
    Public Property modifiedDate As Date
    Public Property modifiedByUserID As Integer
    Public Class Collection : Inherits IQItem.Collection(Of LeafType) : End Class
End Class
''' <summary>
''' A location row with a description and a key but no short name.
''' </summary>
Public Class Location : Inherits IQItem
    Public Property locationDescription As String
    Public Property locationKey As String
    Public Property isDefault As Boolean
    Public Property isDeleted As Boolean
    Public Property tS As Byte()
    Public Property createdDate As Date
    Public Property createdByUserID As Integer
    Public Property modifiedDate As Date
    Public Property modifiedByUserID As Integer
    Public Class Collection : Inherits IQItem.Collection(Of Location) : End Class
End Class
''' <summary>
''' A location reference point, laid out like Location.
''' </summary>
Public Class LocationReferencePoint : Inherits IQItem
    Public Property locationReferencePointDescription As String
    Public Property locationReferencePointKey As String
    Public Property isDefault As Boolean
    Public Property isDeleted As Boolean
    Public Property tS As Byte()
    Public Property createdDate As Date
    Public Property createdByUserID As Integer
    Public Property modifiedDate As Date
    Public Property modifiedByUserID As Integer
    Public Class Collection : Inherits IQItem.Collection(Of LocationReferencePoint) : End Class
End Class
''' <summary>
''' An obstacle row, laid out like Location with its own description and key.
''' </summary>
Public Class Obstacle : Inherits IQItem
    Public Property obstacleDescription As String
    Public Property obstacleKey As String
    Public Property isDefault As Boolean
    Public Property isDeleted As Boolean
    Public Property tS As Byte()
    Public Property createdDate As Date
    Public Property createdByUserID As Integer
    Public Property modifiedDate As Date
    Public Property modifiedByUserID As Integer
    Public Class Collection : Inherits IQItem.Collection(Of Obstacle) : End Class
End Class
''' <summary>
''' An ownership row, with the full keyed lookup layout.
''' </summary>
Public Class Ownership : Inherits IQItem
    Public Property ownershipShortName As String
    Public Property ownershipDescription As String
    Public Property ownershipKey As String
    Public Property isDefault As Boolean
    Public Property isDeleted As Boolean
    Public Property tS As Byte()
    Public Property createdDate As Date
    Public Property createdByUserID As Integer
    Public Property modifiedDate As Date
    Public Property modifiedByUserID As Integer
    Public Class Collection : Inherits IQItem.Collection(Of Ownership) : End Class
End Class
''' <summary>
''' A pest or disease with botanical and common names, an optional type and nullable dates.
''' </summary>
Public Class PestAndDisease : Inherits IQItem
    Public Property pestAndDiseaseShortName As String
    Public Property pestAndDiseaseBotanicalName As String
    Public Property pestAndDiseaseCommonName As String
    Public Property pestAndDiseaseKey As String
    ''' <summary>
    ''' An Integer?, so a pest or disease with no type holds Nothing. When a type is set, nothing
    ''' here checks it against PestAndDiseaseType ids.
    ''' </summary>
    Public Property pestAndDiseaseTypeID As Integer?
    Public Property isDefault As Boolean
    Public Property isDeleted As Boolean
    Public Property tS As Byte()
    ''' <summary>
    ''' A Date? here and in PestAndDiseaseType, unlike most lookups, so a missing date is Nothing
    ''' rather than Date's default value.
    ''' </summary>
    Public Property createdDate As Date?
    Public Property createdByUserID As Integer
    Public Property modifiedDate As Date?
    Public Property modifiedByUserID As Integer
    Public Class Collection : Inherits IQItem.Collection(Of PestAndDisease) : End Class
End Class
''' <summary>
''' A pest and disease type row, with keyed texts, flags and nullable audit dates.
''' </summary>
Public Class PestAndDiseaseType : Inherits IQItem
    Public Property pestAndDiseaseTypeShortName As String
    Public Property pestAndDiseaseTypeDescription As String
    Public Property pestAndDiseaseTypeKey As String
    Public Property isDefault As Boolean
    Public Property isDeleted As Boolean
    Public Property tS As Byte()
    Public Property createdDate As Date?
    Public Property createdByUserID As Integer
    Public Property modifiedDate As Date?
    Public Property modifiedByUserID As Integer
    Public Class Collection : Inherits IQItem.Collection(Of PestAndDiseaseType) : End Class
End Class
''' <summary>
''' A physiology row. PSVCheck refers to these through its physiologyID Integer.
''' </summary>
Public Class Physiology : Inherits IQItem
    Public Property physiologyShortName As String
    Public Property physiologyDescription As String
    Public Property physiologyKey As String
    Public Property isDefault As Boolean
    Public Property isDeleted As Boolean
    Public Property tS As Byte()
    Public Property createdDate As Date
    Public Property createdByUserID As Integer
    Public Property modifiedDate As Date
    Public Property modifiedByUserID As Integer
    Public Class Collection : Inherits IQItem.Collection(Of Physiology) : End Class
End Class
''' <summary>
''' A plant type row. Species holds an optional plantTypeID.
''' </summary>
Public Class PlantType : Inherits IQItem
    Public Property plantTypeShortName As String
    Public Property plantTypeDescription As String
    Public Property plantTypeKey As String
    Public Property isDefault As Boolean
    Public Property isDeleted As Boolean
    Public Property tS As Byte()
    Public Property createdDate As Date
    Public Property createdByUserID As Integer
    Public Property modifiedDate As Date
    Public Property modifiedByUserID As Integer
    Public Class Collection : Inherits IQItem.Collection(Of PlantType) : End Class
End Class
''' <summary>
''' A potential row, with the usual layout. QVPCheck and CommentSummary hold a potentialID.
''' </summary>
Public Class Potential : Inherits IQItem
    Public Property potentialShortName As String
    Public Property potentialDescription As String
    Public Property potentialKey As String
    Public Property isDefault As Boolean
    Public Property isDeleted As Boolean
    Public Property tS As Byte()
    Public Property createdDate As Date
    Public Property createdByUserID As Integer
    Public Property modifiedDate As Date
    Public Property modifiedByUserID As Integer
    Public Class Collection : Inherits IQItem.Collection(Of Potential) : End Class
End Class
''' <summary>
''' One allowed or listed combination of four integer ids. All four are non-nullable, so a missing
''' part reads 0, and the class itself checks no combination.
''' </summary>
Public Class PSVCheck : Inherits IQItem
    Public Property physiologyID As Integer
    Public Property structuralID As Integer
    Public Property landscapeValueID As Integer
    Public Property qualityID As Integer
    Public Class Collection : Inherits IQItem.Collection(Of PSVCheck) : End Class
End Class
''' <summary>
''' A quality row. Quality ids appear in CommentSummary and in all three check classes.
''' </summary>
Public Class Quality : Inherits IQItem
    Public Property qualityShortName As String
    Public Property qualityDescription As String
    Public Property qualityKey As String
    Public Property isDefault As Boolean
    Public Property isDeleted As Boolean
    Public Property tS As Byte()
    Public Property createdDate As Date
    Public Property createdByUserID As Integer
    Public Property modifiedDate As Date
    Public Property modifiedByUserID As Integer
    Public Class Collection : Inherits IQItem.Collection(Of Quality) : End Class
End Class
''' <summary>
''' A combination of quality, landscape value, cultural value and sub-category ids. Every one of
''' them is a plain Integer that defaults to 0.
''' </summary>
Public Class QVCCheck : Inherits IQItem
    Public Property qualityID As Integer
    Public Property landscapeValueID As Integer
    Public Property culturalValueID As Integer
    Public Property subCategoryID As Integer
    Public Class Collection : Inherits IQItem.Collection(Of QVCCheck) : End Class
End Class
''' <summary>
''' A six-part combination in which size is a plain Integer alongside the five ids. As with the
''' other check rows, nothing here validates the values.
''' </summary>
Public Class QVPCheck : Inherits IQItem
    Public Property qualityID As Integer
    Public Property landscapeValueID As Integer
    Public Property size As Integer
    Public Property potentialID As Integer
    Public Property ageID As Integer
    Public Property categoryID As Integer
    Public Class Collection : Inherits IQItem.Collection(Of QVPCheck) : End Class
End Class
''' <summary>
''' Question type text plus a deleted flag. It has no key and no nested Collection.
''' </summary>
Public Class QuestionType : Inherits IQItem
    Public Property questionType As String
    Public Property isDeleted As Boolean
End Class
''' <summary>
''' A required field with a description and a key only. SurveyTypeField holds a requiredFieldID
''' Integer.
''' </summary>
Public Class RequiredField : Inherits IQItem
    Public Property requiredFieldDescription As String
    Public Property requiredFieldKey As String
End Class
''' <summary>
''' A responsible team row, with the full keyed lookup layout.
''' </summary>
Public Class ResponsibleTeam : Inherits IQItem
    Public Property responsibleTeamShortName As String
    Public Property responsibleTeamDescription As String
    Public Property responsibleTeamKey As String
    Public Property isDefault As Boolean
    Public Property isDeleted As Boolean
    Public Property tS As Byte()
    Public Property createdDate As Date
    Public Property createdByUserID As Integer
    Public Property modifiedDate As Date
    Public Property modifiedByUserID As Integer
    Public Class Collection : Inherits IQItem.Collection(Of ResponsibleTeam) : End Class
End Class
''' <summary>
''' A risk assessment question with its text, help text, key, type, survey flag, position and an
''' optional link to another question.
''' </summary>
Public Class RiskAssessmentQuestion : Inherits IQItem
    Public Property riskAssessmentQuestion As String
    Public Property riskAssessmentInformation As String
    Public Property riskAssessmentQuestionKey As String
    Public Property questionTypeID As Integer
    Public Property surveyTypeFlag As Integer
    Public Property isDeleted As Boolean
    ''' <summary>
    ''' An integer position. Nothing here keeps the values unique, so any sort on it has to choose
    ''' its own tie-break.
    ''' </summary>
    Public Property questionSequence As Integer
    ''' <summary>
    ''' Refers to another question by text key rather than by integer id. Nothing in this class
    ''' requires it to name an existing question.
    ''' </summary>
    Public Property linkQuestionKey As String
    Public Property tS As Byte()
    Public Property createdDate As Date
    Public Property createdByUserID As Integer
    Public Property modifiedDate As Date
    Public Property modifiedByUserID As Integer
    Public Class Collection : Inherits IQItem.Collection(Of RiskAssessmentQuestion) : End Class
End Class
''' <summary>
''' A risk rating with an inspection interval and two day thresholds. It has no isDefault flag.
''' </summary>
Public Class RiskRating : Inherits IQItem
    Public Property riskRatingShortName As String
    Public Property riskRatingDescription As String
    Public Property riskRatingKey As String
    ''' <summary>
    ''' The interval is split into unit text and an Integer quantity, so a reader has to combine the
    ''' two. A quantity left unset reads 0.
    ''' </summary>
    Public Property inspectionFrequencyTimeUnit As String
    Public Property inspectionFrequencyTimeQuantity As Integer
    ''' <summary>
    ''' Both day counts are plain Integers. This class does not order them against each other or
    ''' against the interval.
    ''' </summary>
    Public Property redStatusDays As Integer
    Public Property amberStatusDays As Integer
    Public Property isDeleted As Boolean
    Public Property tS As Byte()
    Public Property createdDate As Date
    Public Property createdByUserID As Integer
    Public Property modifiedDate As Date
    Public Property modifiedByUserID As Integer
    Public Class Collection : Inherits IQItem.Collection(Of RiskRating) : End Class
End Class
''' <summary>
''' A risk size row with score and methodology fields, laid out like FailurePotential.
''' </summary>
Public Class RiskSize : Inherits IQItem
    Public Property riskSizeShortName As String
    Public Property riskSizeDescription As String
    Public Property riskSizeKey As String
    Public Property isDefault As Boolean
    Public Property isDeleted As Boolean
    Public Property score As Double
    Public Property riskMethodologyID As Integer?
    Public Property methodologyKey As String
    Public Property tS As Byte()
    Public Property createdDate As Date
    Public Property createdByUserID As Integer
    Public Property modifiedDate As Date
    Public Property modifiedByUserID As Integer
    Public Class Collection : Inherits IQItem.Collection(Of RiskSize) : End Class
End Class
''' <summary>
''' A risk target row, the third lookup with the score, methodology id and methodology key trio.
''' </summary>
Public Class RiskTarget : Inherits IQItem
    Public Property riskTargetShortName As String
    Public Property riskTargetDescription As String
    Public Property riskTargetKey As String
    Public Property isDefault As Boolean
    Public Property isDeleted As Boolean
    Public Property score As Double
    Public Property riskMethodologyID As Integer?
    Public Property methodologyKey As String
    Public Property tS As Byte()
    Public Property createdDate As Date
    Public Property createdByUserID As Integer
    Public Property modifiedDate As Date
    Public Property modifiedByUserID As Integer
    Public Class Collection : Inherits IQItem.Collection(Of RiskTarget) : End Class
End Class
''' <summary>
''' A safe remaining life expectancy row, which carries a cAVATValue Double like the crown lookups.
''' </summary>
Public Class SafeRemainingLifeExpectancy : Inherits IQItem
    Public Property safeRemainingLifeExpectancyShortName As String
    Public Property safeRemainingLifeExpectancyDescription As String
    Public Property safeRemainingLifeExpectancyKey As String
    Public Property isDefault As Boolean
    Public Property isDeleted As Boolean
    Public Property cAVATValue As Double
    Public Property tS As Byte()
    Public Property createdDate As Date
    Public Property createdByUserID As Integer
    Public Property modifiedDate As Date
    Public Property modifiedByUserID As Integer
    Public Class Collection : Inherits IQItem.Collection(Of SafeRemainingLifeExpectancy) : End Class
End Class
''' <summary>
''' A soil condition row, with the standard keyed layout.
''' </summary>
Public Class SoilCondition : Inherits IQItem
    Public Property soilConditionShortName As String
    Public Property soilConditionDescription As String
    Public Property soilConditionKey As String
    Public Property isDefault As Boolean
    Public Property isDeleted As Boolean
    Public Property tS As Byte()
    Public Property createdDate As Date
    Public Property createdByUserID As Integer
    Public Property modifiedDate As Date
    Public Property modifiedByUserID As Integer
    Public Class Collection : Inherits IQItem.Collection(Of SoilCondition) : End Class
End Class
''' <summary>
''' A soil type row, with the standard keyed layout.
''' </summary>
Public Class SoilType : Inherits IQItem
    Public Property soilTypeShortName As String
    Public Property soilTypeDescription As String
    Public Property soilTypeKey As String
    Public Property isDefault As Boolean
    Public Property isDeleted As Boolean
    Public Property tS As Byte()
    Public Property createdDate As Date
    Public Property createdByUserID As Integer
    Public Property modifiedDate As Date
    Public Property modifiedByUserID As Integer
    Public Class Collection : Inherits IQItem.Collection(Of SoilType) : End Class
End Class
''' <summary>
''' A tree species with English and Latin names and a mix of nullable and plain links to other
''' lookups.
''' </summary>
Public Class Species : Inherits IQItem
    Public Property speciesEnglish As String
    Public Property speciesLatin As String
    Public Property speciesKey As String
    Public Property plantTypeID As Integer?
    Public Property isBroadleaf As Boolean
    ''' <summary>
    ''' A Double with no unit declared here. An absent height reads 0.0.
    ''' </summary>
    Public Property ultimateHeight As Double
    ''' <summary>
    ''' Nullable, unlike agingCode further down, which is a plain Integer. The two are separate
    ''' properties, and nothing here links them.
    ''' </summary>
    Public Property agingCodeID As Integer?
    Public Property waterDemandID As Integer?
    ''' <summary>
    ''' Non-nullable, unlike the other link ids in this class, so a species with no attribute reads
    ''' 0.
    ''' </summary>
    Public Property speciesAttributeID As Integer
    Public Property sortOrder As Integer?
    Public Property isDeleted As Boolean
    Public Property tS As Byte()
    Public Property createdDate As Date
    Public Property createdByUserID As Integer
    Public Property modifiedDate As Date
    Public Property modifiedByUserID As Integer
    Public Property agingCode As Integer
    Public Class Collection : Inherits IQItem.Collection(Of Species) : End Class
End Class
''' <summary>
''' One attribute text over the inherited id. It has no key and no Collection.
''' </summary>
Public Class SpeciesAttribute : Inherits IQItem
    Public Property speciesAttribute As String
End Class
''' <summary>
''' A structural row. PSVCheck holds a structuralID.
''' </summary>
Public Class Structural : Inherits IQItem
    Public Property structuralShortName As String
    Public Property structuralDescription As String
    Public Property structuralKey As String
    Public Property isDefault As Boolean
    Public Property isDeleted As Boolean
    Public Property tS As Byte()
    Public Property createdDate As Date
    Public Property createdByUserID As Integer
    Public Property modifiedDate As Date
    Public Property modifiedByUserID As Integer
    Public Class Collection : Inherits IQItem.Collection(Of Structural) : End Class
End Class
''' <summary>
''' A survey type with an activation flag, a methodology key and its own list of field entries.
''' </summary>
Public Class SurveyType : Inherits IQItem
    Public Property surveyTypeShortName As String
    Public Property surveyTypeDescription As String
    Public Property surveyTypeKey As String
    ''' <summary>
    ''' A flag separate from isDefault and isDeleted. This class sets no rule between the three.
    ''' </summary>
    Public Property isActivated As Boolean
    Public Property isDefault As Boolean
    Public Property isDeleted As Boolean
    Public Property methodologyKey As String
    Public Property tS As Byte()
    Public Property createdDate As Date
    Public Property createdByUserID As Integer
    Public Property modifiedDate As Date
    Public Property modifiedByUserID As Integer
    ''' <summary>
    ''' This starts as Nothing until assigned, so code that loops over it must handle a survey type
    ''' that arrives without fields.
    ''' </summary>
    Public Property surveyTypeFields As SurveyTypeField.Collection
    Public Class Collection : Inherits IQItem.Collection(Of SurveyType) : End Class
End Class
''' <summary>
''' Places one field on one survey type, with a label and an optional order.
''' </summary>
Public Class SurveyTypeField : Inherits IQItem
    Public Property surveyTypeID As Integer
    Public Property fieldID As Integer
    Public Property requiredFieldID As Integer
    Public Property label As String
    ''' <summary>
    ''' An Integer?, so an entry with no order holds Nothing. Code sorting these has to decide where
    ''' Nothing goes.
    ''' </summary>
    Public Property sortOrder As Integer?
    ''' <summary>
    ''' The field is given both by fieldID and by this text key. Nothing here keeps them in
    ''' agreement.
    ''' </summary>
    Public Property fieldKey As String
    Public Class Collection : Inherits IQItem.Collection(Of SurveyTypeField) : End Class
End Class
''' <summary>
''' A target area text with its categories held as one string, plus audit fields. It has no key or
''' flags.
''' </summary>
Public Class TargetArea : Inherits IQItem
    Public Property targetArea As String
    ''' <summary>
    ''' A single String. Any separation into categories happens in the code that reads it.
    ''' </summary>
    Public Property targetAreaCategories As String
    Public Property tS As Byte()
    Public Property createdDate As Date
    Public Property createdByUserID As Integer
    Public Property modifiedDate As Date
    Public Property modifiedByUserID As Integer
    Public Class Collection : Inherits IQItem.Collection(Of TargetArea) : End Class
End Class
''' <summary>
''' A tree risk zone that may belong to one organisation and may carry a re-inspection interval in
''' months.
''' </summary>
Public Class TreeRiskZone : Inherits IQItem
    Public Property treeRiskZoneShortName As String
    Public Property treeRiskZoneVisibility As String
    Public Property treeRiskZoneKey As String
    ''' <summary>
    ''' An Integer?, so a zone with no organisation holds Nothing rather than 0.
    ''' </summary>
    Public Property organisationID As Integer?
    ''' <summary>
    ''' Nullable, so "no interval" (Nothing) differs from an interval of 0 months.
    ''' </summary>
    Public Property reInspectionFrequencyMonths As Integer?
    Public Property isDefault As Boolean
    Public Property isDeleted As Boolean
    Public Class Collection : Inherits IQItem.Collection(Of TreeRiskZone) : End Class
End Class
''' <summary>
''' A tree status with names and a showByDefault flag. It has no key.
''' </summary>
Public Class TreeStatus : Inherits IQItem
    Public Property treeStatusShortName As String
    Public Property treeStatusDescription As String
    Public Property showByDefault As Boolean
    Public Class Collection : Inherits IQItem.Collection(Of TreeStatus) : End Class
End Class
''' <summary>
''' A tree sub-type with a rooting flag and a CAD metadata text alongside the usual names and key.
''' </summary>
Public Class TreeSubType : Inherits IQItem
    Public Property treeSubTypeShortName As String
    Public Property treeSubTypeDescription As String
    Public Property treeSubTypeKey As String
    Public Property canRestrictRooting As Boolean
    Public Property cADMetaData As String
    Public Property isDefault As Boolean
    Public Property isDeleted As Boolean
    Public Class Collection : Inherits IQItem.Collection(Of TreeSubType) : End Class
End Class
''' <summary>
''' A tree type row with names, a key and two flags, and no audit data.
''' </summary>
Public Class TreeType : Inherits IQItem
    Public Property treeTypeShortName As String
    Public Property treeTypeDescription As String
    Public Property treeTypeKey As String
    Public Property isDefault As Boolean
    Public Property isDeleted As Boolean
    Public Class Collection : Inherits IQItem.Collection(Of TreeType) : End Class
End Class
''' <summary>
''' A visibility row with a description and key, plus the audit fields.
''' </summary>
Public Class Visibility : Inherits IQItem
    Public Property visibilityDescription As String
    Public Property visibilityKey As String
    Public Property isDefault As Boolean
    Public Property isDeleted As Boolean
    Public Property tS As Byte()
    Public Property createdDate As Date
    Public Property createdByUserID As Integer
    Public Property modifiedDate As Date
    Public Property modifiedByUserID As Integer
    Public Class Collection : Inherits IQItem.Collection(Of Visibility) : End Class
End Class
''' <summary>
''' A water demand row. Species holds an optional waterDemandID.
''' </summary>
Public Class WaterDemand : Inherits IQItem
    Public Property waterDemandDescription As String
    Public Property waterDemandKey As String
    Public Property isDefault As Boolean
    Public Property isDeleted As Boolean
    Public Property tS As Byte()
    Public Property createdDate As Date
    Public Property createdByUserID As Integer
    Public Property modifiedDate As Date
    Public Property modifiedByUserID As Integer
    Public Class Collection : Inherits IQItem.Collection(Of WaterDemand) : End Class
End Class
''' <summary>
''' A weather row, with the full keyed lookup layout and audit fields.
''' </summary>
Public Class Weather : Inherits IQItem
    Public Property weatherShortName As String
    Public Property weatherDescription As String
    Public Property weatherKey As String
    Public Property isDefault As Boolean
    Public Property isDeleted As Boolean
    Public Property tS As Byte()
    Public Property createdDate As Date
    Public Property createdByUserID As Integer
    Public Property modifiedDate As Date
    Public Property modifiedByUserID As Integer
    Public Class Collection : Inherits IQItem.Collection(Of Weather) : End Class
End Class
End Namespace
