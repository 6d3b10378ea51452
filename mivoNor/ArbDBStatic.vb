' Holds the application's static reference data as one bindable object: dozens of lookup
' collections, layout scale factors, and the location of the XML file the data belongs to.
' RegisterStaticChanges wires change tracking, so any item or collection edit sets IsDirty, and
' each item learns its own ReferenceCollection so that at most one item per collection stays
' IsDefault. Several collections and handlers are Shared and act through Ref, the instance held in
' aEStatic.ArbStaticData, so that instance is expected to be the loaded one. The risk-assessment
' checks compare FailurePotentials, RiskSizes, RiskTargets and THREAT survey questions against
' fixed templates. MarryUp first links templates to rows, then counts and values are compared. In
' fix mode, missing rows are created, surplus rows are flagged deleted and the data is saved after
' the user agrees. Initialise must supply the settings object before UseKeyboard is read or
' written.
Option Explicit On
Option Strict On

Imports System.ComponentModel
Imports System.Collections.Specialized

''' <summary>
''' Implements INotifyPropertyChanged so listeners can follow scale, survey-type, search-field and
''' surveyor changes.
''' </summary>
Public Class arbDBStatic
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Current layout scale; it starts at 1.0, and the setter keeps it within
    ''' LayoutTransformMinimum to LayoutTransformMaximum.
    ''' </summary>
    Private _layoutTransform As Double = 1.0
    Public Property LayoutTransform As Double
        Get
            Return _layoutTransform
        End Get
        Set(value As Double)
            ' Out-of-range values are clamped rather than rejected: 0.1 becomes 0.4 and 5.0
            ' becomes 3.0. The equality test comes after clamping, so setting 5.0 twice raises
            ' PropertyChanged only the first time.
            If value < LayoutTransformMinimum Then value = LayoutTransformMinimum
            If value > LayoutTransformMaximum Then value = LayoutTransformMaximum
            If _layoutTransform = value Then Exit Property
            _layoutTransform = value
            OnPropertyChanged("LayoutTransform")
        End Set
    End Property
    ''' <summary>
    ''' Keyboard scale defaults to 1.5, which gives a keyboard width of 750.
    ''' </summary>
    Private _layoutTransformKeyboard As Double = 1.5
    Public Property LayoutTransformKeyboard As Double
        Get
            Return _layoutTransformKeyboard
        End Get
        Set(value As Double)
            ' Same clamping as LayoutTransform, but the lower bound is the literal 0.4 rather than
            ' LayoutTransformMinimum, so the two lower bounds are kept separately.
            If value < 0.4 Then value = 0.4
            If value > LayoutTransformMaximum Then value = LayoutTransformMaximum
            If _layoutTransformKeyboard = value Then Exit Property
            _layoutTransformKeyboard = value
            OnPropertyChanged("LayoutTransformKeyboard")
            ' LayoutTransformKeyboardWidth has no setter and is derived from this value, so its
            ' change is announced here; without this, listeners would keep showing the old width.
            OnPropertyChanged("LayoutTransformKeyboardWidth")
        End Set
    End Property
    Public ReadOnly Property LayoutTransformMinimum As Double = 0.4
    Public ReadOnly Property LayoutTransformMaximum As Double = 3.0
    ''' <summary>
    ''' A base width of 500 scaled by the keyboard factor and rounded by CInt: 1.5 gives 750 and 3.0
    ''' gives 1500.
    ''' </summary>
    Public ReadOnly Property LayoutTransformKeyboardWidth As Integer
        Get
            Return CInt(500 * LayoutTransformKeyboard)
        End Get
    End Property
    Private _UseKeyboard As Boolean
    ''' <summary>
    ''' Reads and writes the Shared Settings object, so the value is common to every instance; while
    ''' Settings is Nothing, either accessor raises a NullReferenceException.
    ''' </summary>
    Public Property UseKeyboard As Boolean
        Get
            Return Settings.UseKeyboard
        End Get
        Set(value As Boolean)
            Settings.UseKeyboard = value
            OnPropertyChanged("UseKeyboard")
        End Set
    End Property
    ''' <summary>
    ''' Stores the settings object in the backing field of the Shared Settings property; call it at
    ''' start-up before any UseKeyboard access.
    ''' </summary>
    Public Shared Sub Initialise(settings As aESettings)
        _Settings = settings
    End Sub
    Public Shared Property Settings As aESettings

#Region " INotifyPropertyChanged "

    Public Event PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Public so the Shared handlers, which have no Me, can raise notifications on the instance
    ''' returned by Ref.
    ''' </summary>
    Public Sub OnPropertyChanged(propertyName As String)
        'Raise event
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

#End Region

    Private WithEvents _Sites As New Site.Collection
    Public ReadOnly Property Sites As Site.Collection
        Get
            Return _Sites
        End Get
    End Property
    Private _Areas As New Area.Collection
    Public ReadOnly Property Areas As Area.Collection
        Get
            Return _Areas
        End Get
    End Property

    Private _Species As New Species.Collection
    Public ReadOnly Property Species As Species.Collection
        Get
            Return _Species
        End Get
    End Property
    Private _Ages As New Age.Collection
    Public ReadOnly Property Ages As Age.Collection
        Get
            Return _Ages
        End Get
    End Property
    Private _AgeCategories As New AgeCategory.Collection
    Public ReadOnly Property AgeCategories As AgeCategory.Collection
        Get
            Return _AgeCategories
        End Get
    End Property
    Private _agingCodes As New AgingCode.Collection
    Public ReadOnly Property AgingCodes As AgingCode.Collection
        Get
            Return _agingCodes
        End Get
    End Property
    Private _ourSettings As New Dictionary(Of String, ArbEvolveSetting)
    Public ReadOnly Property OurSettings As Dictionary(Of String, ArbEvolveSetting)
        Get
            Return _ourSettings
        End Get
    End Property
    Private WithEvents _ArbEvolveSettings As New ArbEvolveSetting.Collection
    Public ReadOnly Property ArbEvolveSettings As ArbEvolveSetting.Collection
        Get
            Return _ArbEvolveSettings
        End Get
    End Property
    Private Sub _ArbEvolveSettings_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs) Handles _ArbEvolveSettings.CollectionChanged
    End Sub

    Private _Attributes As New Attribute.Collection
    Public ReadOnly Property Attributes As Attribute.Collection
        Get
            Return _Attributes
        End Get
    End Property
    Private _Ownerships As New Ownership.Collection
    Public ReadOnly Property Ownerships As Ownership.Collection
        Get
            Return _Ownerships
        End Get
    End Property
    Private _Categories As New Category.Collection
    Public ReadOnly Property Categories As Category.Collection
        Get
            Return _Categories
        End Get
    End Property
    Private _CommentSummaries As New CommentSummary.Collection
    Public ReadOnly Property CommentSummaries As CommentSummary.Collection
        Get
            Return _CommentSummaries
        End Get
    End Property
    Private _CommentTypes As New CommentType.Collection
    Public ReadOnly Property CommentTypes As CommentType.Collection
        Get
            Return _CommentTypes
        End Get
    End Property
    ''' <summary>
    ''' Count used together with the default property below, so callers can walk comment-type
    ''' descriptions by position.
    ''' </summary>
    Public ReadOnly Property CommentTypeCount As Integer
        Get
            Return CommentTypes.Count
        End Get
    End Property
    ''' <summary>
    ''' Default property, so an arbDBStatic value can be indexed directly: obj(2) gives the ToString
    ''' text of the third comment type.
    ''' </summary>
    Default Public ReadOnly Property CommentTypeDescription(index As Integer) As String
        Get
            Return CommentTypes.Item(index).ToString
        End Get
    End Property
    Private WithEvents _Comments As New Comment.Collection
    Public ReadOnly Property Comments As Comment.Collection
        Get
            Return _Comments
        End Get
    End Property
    ''' <summary>
    ''' Each comment added to the collection gets a handler for its property changes, so key clashes
    ''' are resolved in Ref_DBStaticKeyChanged as soon as a Key is edited.
    ''' </summary>
    Private Sub _Comments_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs) Handles _Comments.CollectionChanged
        If e.NewItems IsNot Nothing Then
            For Each cmt As Comment In e.NewItems
                AddHandler cmt.PropertyChanged, AddressOf Ref_DBStaticKeyChanged
            Next
        End If
    End Sub

    ''' <summary>
    ''' Shared, so every arbDBStatic instance exposes the same target-area list through this
    ''' instance property.
    ''' </summary>
    Private Shared WithEvents _TargetAreas As New TargetArea.Collection
    Public ReadOnly Property TargetAreas As TargetArea.Collection
        Get
            Return _TargetAreas
        End Get
    End Property
    Private _CulturalValues As New CulturalValue.Collection
    Public ReadOnly Property CulturalValues As CulturalValue.Collection
        Get
            Return _CulturalValues
        End Get
    End Property
    Private _SoilConditions As New SoilCondition.Collection
    Public ReadOnly Property SoilConditions As SoilCondition.Collection
        Get
            Return _SoilConditions
        End Get
    End Property
    Private _Qualities As New Quality.Collection
    Public ReadOnly Property Qualities As Quality.Collection
        Get
            Return _Qualities
        End Get
    End Property
    ''' <summary>
    ''' Shared like _TargetAreas; its handlers are Shared as well and therefore reach instance
    ''' members only through Ref.
    ''' </summary>
    Private Shared WithEvents _SurveyTypes As New SurveyType.Collection
    Public ReadOnly Property SurveyTypes As SurveyType.Collection
        Get
            Return _SurveyTypes
        End Get
    End Property
    ''' <summary>
    ''' Every survey type added to the full list triggers SurveyFieldsReLoad on Ref, which raises
    ''' the RequiredFields and RequiredFieldList notifications.
    ''' </summary>
    Private Shared Sub _SurveyTypes_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs) Handles _SurveyTypes.CollectionChanged
        If e.NewItems IsNot Nothing Then
            For Each sv In e.NewItems
                Ref.SurveyFieldsReLoad(CType(sv, SurveyType))
            Next
        End If
    End Sub
    Private Shared updatingSurveyTypes As Boolean
    ''' <summary>
    ''' Edits to the filtered list are pushed back to the full list. Added items are activated and
    ''' appended to _SurveyTypes, which in turn fires _SurveyTypes_CollectionChanged. Removed items
    ''' are only flagged IsDeleted and stay in _SurveyTypes. The change is then announced on Ref.
    ''' </summary>
    Private Shared Sub _SurveyTypesExclFull_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs) Handles _SurveyTypesExclFull.CollectionChanged
        updatingSurveyTypes = True
        If e.NewItems IsNot Nothing Then
            For Each s As SurveyType In e.NewItems
                s.IsActivated = True
                _SurveyTypes.Add(s)
            Next
        End If
        If e.OldItems IsNot Nothing Then
            For Each s As SurveyType In e.OldItems
                s.IsDeleted = True
            Next
        End If
        updatingSurveyTypes = False
        Ref.OnPropertyChanged("SurveyTypesExclFull")
    End Sub
    Private Shared WithEvents _SurveyTypesExclFull As SurveyType.Collection
    Public ReadOnly Property SurveyTypesExclFull As SurveyType.Collection
        Get
            ' Built on first read from the Shared _SurveyTypes and cached in a Shared field. From
            ' then on the cached list is returned as it stands, and items reach _SurveyTypes
            ' through the handler above.
            If _SurveyTypesExclFull Is Nothing Then
                Dim sc As New SurveyType.Collection
                For Each sv As SurveyType In SurveyTypes
                    ' A survey type is kept when it is activated and either has a positive ID or a
                    ' key other than Full. ID 0 with key Full is dropped, ID 0 with key Tree is
                    ' kept, and ID 5 with key Full is kept. Or and And do not short-circuit here,
                    ' but every operand is a plain read.
                    If ((sv.ID > 0) Or (sv.Key <> "Full")) And sv.IsActivated Then sc.Add(sv)
                Next
                _SurveyTypesExclFull = sc
            End If
            Return _SurveyTypesExclFull
        End Get
    End Property
    ''' <summary>
    ''' Count and index refer to the filtered list, so index 0 is the first activated type that
    ''' passes the filter, not SurveyTypes(0).
    ''' </summary>
    Public ReadOnly Property SurveyTypeCount As Integer
        Get
            Return SurveyTypesExclFull.Count
        End Get
    End Property
    Public ReadOnly Property SurveyDescription(index As Integer) As String
        Get
            Return SurveyTypesExclFull(index).ToString
        End Get
    End Property
    Private _SurveyTypeFields As New SurveyTypeField.Collection
    Public ReadOnly Property SurveyTypeFields As SurveyTypeField.Collection
        Get
            Return _SurveyTypeFields
        End Get
    End Property
    ''' <summary>
    ''' Raises the two required-field notifications so that listeners read those properties again.
    ''' </summary>
    Public Sub SurveyFieldsReLoad(surveyType As SurveyType)
        OnPropertyChanged("RequiredFields")
        OnPropertyChanged("RequiredFieldList")
    End Sub
    Private _Physiologies As New Physiology.Collection
    Public ReadOnly Property Physiologies As Physiology.Collection
        Get
            Return _Physiologies
        End Get
    End Property
    Private _QuestionTypes As New QuestionType.Collection
    Public ReadOnly Property QuestionTypes As QuestionType.Collection
        Get
            ' Seeded with five fixed question types whenever the collection is empty, including
            ' after a caller clears it. YN and TB are the types given to the THREAT questions
            ' further down.
            If _QuestionTypes.Count = 0 Then
                _QuestionTypes.Add(New QuestionType With {.ID = 1, .QuestionType = "H"})
                _QuestionTypes.Add(New QuestionType With {.ID = 2, .QuestionType = "NDD"})
                _QuestionTypes.Add(New QuestionType With {.ID = 3, .QuestionType = "YN"})
                _QuestionTypes.Add(New QuestionType With {.ID = 4, .QuestionType = "TB"})
                _QuestionTypes.Add(New QuestionType With {.ID = 5, .QuestionType = "HA"})
            End If
            Return _QuestionTypes
        End Get
    End Property
    Private _RequiredFields As New RequiredField.Collection
    Public ReadOnly Property RequiredFields As RequiredField.Collection
        Get
            ' Seeded when empty; IDs 0, 1 and 2 map to n/a, Optional and MANDATORY.
            If _RequiredFields.Count = 0 Then
                _RequiredFields.Add(New RequiredField With {.ID = 0, .RequiredFieldDescription = "n/a"})
                _RequiredFields.Add(New RequiredField With {.ID = 1, .RequiredFieldDescription = "Optional"})
                _RequiredFields.Add(New RequiredField With {.ID = 2, .RequiredFieldDescription = "MANDATORY"})
            End If
            Return _RequiredFields
        End Get
    End Property
    Private _RequiredFieldsRO As New RequiredField.Collection
    Public ReadOnly Property RequiredFieldsRO As RequiredField.Collection
        Get
            ' Two-level variant with no mandatory entry: 0 is n/a and 1 is Visible.
            If _RequiredFieldsRO.Count = 0 Then
                _RequiredFieldsRO.Add(New RequiredField With {.ID = 0, .RequiredFieldDescription = "n/a"})
                _RequiredFieldsRO.Add(New RequiredField With {.ID = 1, .RequiredFieldDescription = "Visible"})
            End If
            Return _RequiredFieldsRO
        End Get
    End Property
    Private WithEvents _Fields As New Field.Collection
    Private _FieldsExcSurvey_Survey As Field.Collection
    Private _FieldsExcSurvey_Tree As Field.Collection
    Public ReadOnly Property Fields As Field.Collection
        Get
            Return _Fields
        End Get
    End Property
    Private Sub _Fields_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs) Handles _Fields.CollectionChanged
        If e.OldItems IsNot Nothing AndAlso EH.IsAccordPC Then
            Stop
        End If
    End Sub
    Private Shared Sub FieldChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
        Required.RefreshDictionary()
    End Sub
    Private _Forms As New Form.Collection
    Public ReadOnly Property Forms As Form.Collection
        Get
            Return _Forms
        End Get
    End Property
    Private _subCategories As New SubCategory.Collection
    Public ReadOnly Property SubCategories As SubCategory.Collection
        Get
            Return _subCategories
        End Get
    End Property
    Private _BatRoostPotentials As New BatRoostPotential.Collection
    Public ReadOnly Property BatRoostPotentials As BatRoostPotential.Collection
        Get
            Return _BatRoostPotentials
        End Get
    End Property
    Private _IncursionPercentages As New IncursionPercentage.Collection
    Public ReadOnly Property IncursionPercentages As IncursionPercentage.Collection
        Get
            Return _IncursionPercentages
        End Get
    End Property
    ''' <summary>
    ''' Shared and filled once by the Shared constructor, so all instances share the same nine
    ''' directions.
    ''' </summary>
    Private Shared _CompassDirections As New CompassDirection.Collection
    Public ReadOnly Property CompassDirections As CompassDirection.Collection
        Get
            Return _CompassDirections
        End Get
    End Property
    Private _DbHHeights As New DbHHeight.Collection
    Public ReadOnly Property DbHHeights As DbHHeight.Collection
        Get
            Return _DbHHeights
        End Get
    End Property
    Private _EnquiryTypes As New EnquiryType.Collection
    Public ReadOnly Property EnquiryTypes As EnquiryType.Collection
        Get
            Return _EnquiryTypes
        End Get
    End Property
    Private _RiskAssessmentQuestions As New RiskAssessmentQuestion.Collection
    Public ReadOnly Property RiskAssessmentQuestions As RiskAssessmentQuestion.Collection
        Get
            Return _RiskAssessmentQuestions
        End Get
    End Property
    ''' <summary>
    ''' Shared entry point that checks the TRAQ categories on aEStatic.ArbStaticData. Only if that
    ''' check fails and the reset question returns MessageBoxResult.Yes are the rows rewritten to
    ''' the templates, marked dirty and handed with Ref to XmlDataFile.SaveStatic. A passing check
    ''' or any other answer makes no reset and no save.
    ''' </summary>
    Public Shared Sub ISATRAQCheck(surveyType As SurveyType)
        Dim ok As Boolean = aEStatic.ArbStaticData.ISATRAQCheck(False)
        If ok = False Then
            If EH.MsgBox("Do you want to reset the risk assessment reference data to ISA/TRAQ standards?", System.Windows.MessageBoxButton.YesNo, System.Windows.MessageBoxImage.Question) = System.Windows.MessageBoxResult.Yes Then
                aEStatic.ArbStaticData.ISATRAQCheck(True)
                aEStatic.ArbStaticData.IsDirty = True
                XmlDataFile.SaveStatic(Ref)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Checks the rows tagged TRAQ first. With five templates per category, a run has 18 checks:
    ''' one count check per category plus one per template.
    ''' </summary>
    Public Function ISATRAQCheck(fixData As Boolean) As Boolean
        Dim result As ISATraqCheckAll.Result = ISATRAQCheck(fixData, False)
        ' If not a single check passed in check mode, the rows may have been stored without a
        ' methodology key, so the check is repeated against blank-key rows.
        If result.Success = 0 And fixData = False Then
            Dim bvResult As ISATraqCheckAll.Result = ISATRAQCheck(fixData, True)
            If bvResult.Failures <= 3 Then
                'Ok its just Blank value differences
                XmlDataFile.StaticDataCleaned = True
                ' Up to three failures on the blank-key run is accepted. Every row in the three
                ' categories is then retagged, TRAQ for normal rows and empty for the '-' row, and
                ' the data is flagged as cleaned.
                For Each fp As FailurePotential In FailurePotentials
                    If fp.Key = "-" Then
                        fp.MethodologyKey = ""
                    Else
                        fp.MethodologyKey = "TRAQ"
                    End If
                Next
                For Each rs As RiskSize In RiskSizes
                    If rs.Key = "-" Then
                        rs.MethodologyKey = ""
                    Else
                        rs.MethodologyKey = "TRAQ"
                    End If
                Next
                For Each rt As RiskTarget In RiskTargets
                    If rt.Key = "-" Then
                        rt.MethodologyKey = ""
                    Else
                        rt.MethodologyKey = "TRAQ"
                    End If
                Next
                ' Still requires zero failures, so a blank-key run with two failures retags the
                ' rows and yet returns False.
                Return (bvResult.Failures = 0)
            Else
                Return False
            End If
        Else
            ' Reached when fixing, or when at least one TRAQ check passed; the result is True only
            ' with zero failures.
            Return (result.Failures = 0)
        End If
    End Function
    ''' <summary>
    ''' Builds a fresh checker on each call, so template-to-row links from an earlier run are never
    ''' reused. For the four ISA/TRAQ levels the score equals the index. The Unspecified template at
    ''' index 0 comes from the checker's constructor.
    ''' </summary>
    Private Function ISATRAQCheck(fixData As Boolean, checkBlank As Boolean) As ISATraqCheckAll.Result
        Dim check As New ISATraqCheckAll(FailurePotentials, RiskSizes, RiskTargets)
        With check
            .FailureTemplates.Add(1, 1, "Improbable")
            .FailureTemplates.Add(2, 2, "Possible")
            .FailureTemplates.Add(3, 3, "Probable")
            .FailureTemplates.Add(4, 4, "Imminent")

            .SizeTemplates.Add(1, 1, "Very Low")
            .SizeTemplates.Add(2, 2, "Low")
            .SizeTemplates.Add(3, 3, "Medium")
            .SizeTemplates.Add(4, 4, "High")

            .TargetTemplates.Add(1, 1, "Negligible")
            .TargetTemplates.Add(2, 2, "Minor")
            .TargetTemplates.Add(3, 3, "Significant")
            .TargetTemplates.Add(4, 4, "Severe")
        End With
        Dim methodologyKey As String = "TRAQ"
        ' With checkBlank, rows are matched on an empty methodology key instead of TRAQ.
        If checkBlank Then methodologyKey = ""
        Return check.CheckAll(fixData, methodologyKey)
    End Function

    ''' <summary>
    ''' Same flow as the ISA/TRAQ entry point, except that questions are checked only after the
    ''' THREAT categories pass. The question set is checked for every survey type whose
    ''' MethodologyKey is THREAT, or only for the given one when surveyType is not Nothing. The
    ''' check loop stops at the first failing survey type, while the fix pass repairs categories and
    ''' questions for all matching survey types.
    ''' </summary>
    Public Shared Sub THREATCheck(surveyType As SurveyType)
        Dim ok As Boolean = aEStatic.ArbStaticData.THREATCheck(False)
        If ok Then
            For Each sv As SurveyType In aEStatic.ArbStaticData.SurveyTypes
                ' Or and And do not short-circuit here, but every operand is a reference or string
                ' comparison with no side effects.
                If ((surveyType Is Nothing) Or (surveyType Is sv)) And sv.MethodologyKey = "THREAT" Then
                    ok = THREATCheckQuestions(False, sv)
                    If ok = False Then Exit For
                End If
            Next
        End If
        If ok = False Then
            If EH.MsgBox("Do you want to reset the risk assessment reference data to THREATS standards?", System.Windows.MessageBoxButton.YesNo, System.Windows.MessageBoxImage.Question) = System.Windows.MessageBoxResult.Yes Then
                aEStatic.ArbStaticData.THREATCheck(True)
                For Each sv As SurveyType In aEStatic.ArbStaticData.SurveyTypes
                    If ((surveyType Is Nothing) Or (surveyType Is sv)) And sv.MethodologyKey = "THREAT" Then
                        THREATCheckQuestions(True, sv)
                    End If
                Next
                aEStatic.ArbStaticData.IsDirty = True
                XmlDataFile.SaveStatic(Ref)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Unlike ISATRAQCheck, there is no blank-key fallback; only rows tagged THREAT are considered.
    ''' </summary>
    Public Function THREATCheck(fixData As Boolean) As Boolean
        Return THREATCheck(fixData, False)
    End Function
    ''' <summary>
    ''' With the Unspecified entries added, the checker holds 6 failure, 7 size and 5 target
    ''' templates. That makes 21 checks in all, and the result is True only when none of them fails.
    ''' </summary>
    Private Function THREATCheck(fixData As Boolean, checkBlank As Boolean) As Boolean
        Dim check As New ISATraqCheckAll(FailurePotentials, RiskSizes, RiskTargets)
        With check
            '            Tree inspected with no apparent defects                        0.0
            '   1. Incipient failure, not yet apparent                                            0.8
            '   2. Incipient failure, certain to occur, foreseeable timescales (up to ~ 3 years)  2.0
            '    3. Incipient failure, immediately apparent                                       8.0
            '   4. Tree or limb has recently fallen or failed                                     50.0
            .FailureTemplates.Add(1, 0, "None apparent")
            .FailureTemplates.Add(2, 0.8, "Potentially with time")
            .FailureTemplates.Add(3, 2, "Likely, foreseeable")
            .FailureTemplates.Add(4, 8, "Probable/Soon")
            .FailureTemplates.Add(5, 50, "Imminent/Immediate")

            .SizeTemplates.Add(1, 0, "None")
            .SizeTemplates.Add(2, 7, "Very Low")
            .SizeTemplates.Add(3, 15, "Low")
            .SizeTemplates.Add(4, 20, "Medium")
            .SizeTemplates.Add(5, 25, "High")
            .SizeTemplates.Add(6, 40, "Very High")

            .TargetTemplates.Add(1, 1, "Very minor")
            .TargetTemplates.Add(2, 4, "Minor")
            .TargetTemplates.Add(3, 6, "Moderate")
            .TargetTemplates.Add(4, 10, "Severe")
        End With
        Dim methodologyKey As String = "THREAT"
        If checkBlank Then methodologyKey = ""
        Dim result As ISATraqCheckAll.Result = check.CheckAll(fixData, methodologyKey)
        Return (result.Failures = 0)
    End Function
    ''' <summary>
    ''' Checks or fixes the 21 THREAT questions in order. In check mode it returns at the first
    ''' mismatch. In fix mode each call repairs what differs and returns True, so every question is
    ''' ensured. THREAT_Q0 has no link and every other question links to it. All are YN except Q20,
    ''' which is TB.
    ''' </summary>
    Public Shared Function THREATCheckQuestions(fixData As Boolean, surveyType As SurveyType) As Boolean
        If surveyType Is Nothing Then Throw New ArgumentNullException("surveyType")
        If THREATCheckQuestions(surveyType, fixData, "THREAT_Q0", "Complete Failure Indicators", "YN", "") = False Then Return False
        If THREATCheckQuestions(surveyType, fixData, "THREAT_Q1", "Altered Exposure", "YN", "THREAT_Q0") = False Then Return False
        If THREATCheckQuestions(surveyType, fixData, "THREAT_Q2", "Unstable Root Plate", "YN", "THREAT_Q0") = False Then Return False
        If THREATCheckQuestions(surveyType, fixData, "THREAT_Q3", "Root Damage", "YN", "THREAT_Q0") = False Then Return False
        If THREATCheckQuestions(surveyType, fixData, "THREAT_Q4", "Root Decay (fungi)", "YN", "THREAT_Q0") = False Then Return False
        If THREATCheckQuestions(surveyType, fixData, "THREAT_Q5", "Stem/limb decay (fungi)", "YN", "THREAT_Q0") = False Then Return False
        If THREATCheckQuestions(surveyType, fixData, "THREAT_Q6", "Inadequate stem taper", "YN", "THREAT_Q0") = False Then Return False
        If THREATCheckQuestions(surveyType, fixData, "THREAT_Q7", "Target cankers", "YN", "THREAT_Q0") = False Then Return False
        If THREATCheckQuestions(surveyType, fixData, "THREAT_Q8", "Exudates", "YN", "THREAT_Q0") = False Then Return False
        If THREATCheckQuestions(surveyType, fixData, "THREAT_Q9", "Stem hollow, decayed, cracked inc. shear cracks", "YN", "THREAT_Q0") = False Then Return False
        If THREATCheckQuestions(surveyType, fixData, "THREAT_Q10", "Lapsed pollard", "YN", "THREAT_Q0") = False Then Return False
        If THREATCheckQuestions(surveyType, fixData, "THREAT_Q11", "Overheight, subsiding, or lion-tailed limbs", "YN", "THREAT_Q0") = False Then Return False
        If THREATCheckQuestions(surveyType, fixData, "THREAT_Q12", "Bark congestion", "YN", "THREAT_Q0") = False Then Return False
        If THREATCheckQuestions(surveyType, fixData, "THREAT_Q13", "Reactive growth", "YN", "THREAT_Q0") = False Then Return False
        If THREATCheckQuestions(surveyType, fixData, "THREAT_Q14", "Inclusive bark", "YN", "THREAT_Q0") = False Then Return False
        If THREATCheckQuestions(surveyType, fixData, "THREAT_Q15", "Fractured limbs; storm damage", "YN", "THREAT_Q0") = False Then Return False
        If THREATCheckQuestions(surveyType, fixData, "THREAT_Q16", "Bark necrosis", "YN", "THREAT_Q0") = False Then Return False
        If THREATCheckQuestions(surveyType, fixData, "THREAT_Q17", "Dieback; poor foliage", "YN", "THREAT_Q0") = False Then Return False
        If THREATCheckQuestions(surveyType, fixData, "THREAT_Q18", "Dead wood", "YN", "THREAT_Q0") = False Then Return False
        If THREATCheckQuestions(surveyType, fixData, "THREAT_Q19", "Prolific ivy", "YN", "THREAT_Q0") = False Then Return False
        If THREATCheckQuestions(surveyType, fixData, "THREAT_Q20", "Other/None (specify)", "TB", "THREAT_Q0") = False Then Return False
        Return True
    End Function
    ''' <summary>
    ''' Looks the question up by key in the survey type's definition. A missing question fails the
    ''' check or, when fixing, is created with only its key and appended. Description, type and link
    ''' are compared with StrComp in text mode, so differences of case pass, and each mismatch is
    ''' either a failure or overwritten.
    ''' </summary>
    Public Shared Function THREATCheckQuestions(surveyType As SurveyType, fixData As Boolean, key As String, description As String, type As String, link As String) As Boolean
        If surveyType Is Nothing Then Throw New ArgumentNullException("surveyType")
        Dim surveyDef As RiskAssessmentQuestion.Collection = surveyType.SurveyDefinition
        Dim riskquestion As RiskAssessmentQuestion = surveyDef.ItemByKey(key)
        If riskquestion Is Nothing AndAlso fixData = False Then Return False
        If riskquestion Is Nothing Then
            riskquestion = New RiskAssessmentQuestion With {.Key = key}
            surveyDef.Add(riskquestion)
        End If
        If StrComp(riskquestion.Description, description, CompareMethod.Text) <> 0 Then
            If fixData = False Then Return False
            riskquestion.Description = description
        End If
        If StrComp(riskquestion.Type, type, CompareMethod.Text) <> 0 Then
            If fixData = False Then Return False
            riskquestion.Type = type
        End If
        ' StrComp treats Nothing as an empty string, so a question whose Link is Nothing matches
        ' the empty link expected for THREAT_Q0.
        If StrComp(riskquestion.Link, link, CompareMethod.Text) <> 0 Then
            If fixData = False Then Return False
            riskquestion.Link = link
        End If
        Return True
    End Function
    ''' <summary>
    ''' Description of the index-0 template every checker starts with; a row created for it gets an
    ''' empty methodology key rather than TRAQ or THREAT.
    ''' </summary>
    Private Const UNSPECIFIED As String = "Unspecified"

    ''' <summary>
    ''' Holds the three template lists and their reference collections for one check run, and
    ''' tallies the outcome of each individual check.
    ''' </summary>
    Private Class ISATraqCheckAll

        ''' <summary>
        ''' Failures plus Success equals three count checks plus the total number of templates; for
        ''' ISA/TRAQ that is 18.
        ''' </summary>
        Class Result
            Public Failures As Integer
            Public Success As Integer
        End Class

        Public Sub New(failures As IQStaticItem.Collection(Of FailurePotential), sizes As IQStaticItem.Collection(Of RiskSize), targets As IQStaticItem.Collection(Of RiskTarget))
            FailureTemplates = New ISATraqItem(Of FailurePotential).Collection(failures)
            SizeTemplates = New ISATraqItem(Of RiskSize).Collection(sizes)
            TargetTemplates = New ISATraqItem(Of RiskTarget).Collection(targets)
            FailureReferenceData = failures
            SizeReferenceData = sizes
            TargetReferenceData = targets
            ' Every template list starts with an Unspecified entry at index 0 with score 0, before
            ' the caller adds its own levels.
            FailureTemplates.Add(0, 0, UNSPECIFIED)
            SizeTemplates.Add(0, 0, UNSPECIFIED)
            TargetTemplates.Add(0, 0, UNSPECIFIED)
        End Sub
        Public FailureTemplates As ISATraqItem(Of FailurePotential).Collection
        Public SizeTemplates As ISATraqItem(Of RiskSize).Collection
        Public TargetTemplates As ISATraqItem(Of RiskTarget).Collection
        'Reference Data
        Public FailureReferenceData As IQStaticItem.Collection(Of FailurePotential)
        Public SizeReferenceData As IQStaticItem.Collection(Of RiskSize)
        Public TargetReferenceData As IQStaticItem.Collection(Of RiskTarget)
        'CheckAll
        Public Function CheckAll(fixData As Boolean, methodologyKey As String) As Result
            Dim result As New Result
            If fixData Then
                If EH.IsAccordPC Then Stop
            End If

            MarryUp(Of FailurePotential)(FailureTemplates, FailureReferenceData, methodologyKey)
            MarryUp(Of RiskSize)(SizeTemplates, SizeReferenceData, methodologyKey)
            MarryUp(Of RiskTarget)(TargetTemplates, TargetReferenceData, methodologyKey)

            ' The count checks run before any rows are created, so with too few rows a fix run
            ' still records failures here even though the later steps supply the missing rows.
            If FailureTemplates.ISATRAQCheckCollection(fixData, methodologyKey) Then result.Success += 1 Else result.Failures += 1
            If SizeTemplates.ISATRAQCheckCollection(fixData, methodologyKey) Then result.Success += 1 Else result.Failures += 1
            If TargetTemplates.ISATRAQCheckCollection(fixData, methodologyKey) Then result.Success += 1 Else result.Failures += 1
            For Each tm In FailureTemplates
                If ISATRAQCheck(Of FailurePotential)(tm, fixData, methodologyKey) Then result.Success += 1 Else result.Failures += 1
            Next
            For Each tm In SizeTemplates
                If ISATRAQCheck(Of RiskSize)(tm, fixData, methodologyKey) Then result.Success += 1 Else result.Failures += 1
            Next
            For Each tm In TargetTemplates
                If ISATRAQCheck(Of RiskTarget)(tm, fixData, methodologyKey) Then result.Success += 1 Else result.Failures += 1
            Next
            Return result
        End Function
    End Class
    ''' <summary>
    ''' One expected level: index, score and description, plus Reference, the row in ReferenceData
    ''' linked to it. Reference stays Nothing until MarryUp links a row or the per-template check
    ''' creates one.
    ''' </summary>
    Private Class ISATraqItem(Of T As {New, IQStaticItem, IQStatisRiskItem})

        Public Sub New(col As IQStaticItem.Collection(Of T), index As Integer, score As Double, description As String)
            ReferenceData = col
            Me.Index = index
            Me.Score = score
            Me.Description = description
        End Sub
        Public ReferenceData As IQStaticItem.Collection(Of T)

        Public Index As Integer
        Public Score As Double
        Public Description As String
        Public Reference As T
        ''' <summary>
        ''' A list of templates bound to one reference collection, so Add needs only index, score
        ''' and description.
        ''' </summary>
        Public Class Collection
            Inherits List(Of ISATraqItem(Of T))
            Private ReferenceData As IQStaticItem.Collection(Of T)
            Public Sub New(referenceData As IQStaticItem.Collection(Of T))
                Me.ReferenceData = referenceData
            End Sub
            Public Sub Add(index As Integer, score As Double, description As String)
                MyBase.Add(New ISATraqItem(Of T)(ReferenceData, index, score, description))
            End Sub
            ''' <summary>
            ''' Counts the live rows that belong to the methodology, plus the '-' row, and compares
            ''' that count with the number of templates. With fewer rows than templates it returns
            ''' False even when fixing.
            ''' </summary>
            Public Function ISATRAQCheckCollection(fixData As Boolean, methodologyKey As String) As Boolean
                Dim mCnt As Integer
                Dim mItems As New List(Of T)
                For Each r As T In ReferenceData
                    If (r.MethodologyKey = methodologyKey Or r.Key = "-") AndAlso r.IsDeleted = False Then
                        mCnt += 1
                        mItems.Add(r)
                    End If
                Next
                ' When checking, any difference in count fails. When fixing with too many rows,
                ' every counted row that no template claimed is flagged deleted.
                If mCnt <> Count And fixData = False Then Return False
                ' For example, five templates and seven counted rows: when fixing, the two rows
                ' not referenced by any template get IsDeleted and the method returns True.
                If mCnt > Count Then
                    If fixData Then
                        For Each r As T In mItems
                            Dim ok As Boolean = False
                            For Each tt As ISATraqItem(Of T) In Me
                                If tt.Reference Is r Then ok = True
                            Next
                            If ok = False Then r.IsDeleted = True
                        Next
                    Else
                        Return False
                    End If
                ElseIf mCnt < Count Then
                    Return False
                End If
                Return True
            End Function
        End Class
    End Class
    ''' <summary>
    ''' Links each template to at most one reference row. Candidates are rows keyed '-' or carrying
    ''' the requested methodology key. A matched row leaves the candidate list, so no two templates
    ''' share a row. For example, a TRAQ row described Moderate with score 2 matches no description
    ''' and is linked to the Possible template in the score pass.
    ''' </summary>
    Private Shared Sub MarryUp(Of T As {IQStaticItem, IQStatisRiskItem, New})(templates As ISATraqItem(Of T).Collection, referenceData As IQStaticItem.Collection(Of T), methodologyKey As String)
        Dim allItems As New List(Of T)
        For Each it As T In referenceData
            If it.Key = "-" Or it.MethodologyKey = methodologyKey Then allItems.Add(it)
            ' A '-' row is expected to carry no methodology key. Any key it has is cleared, even
            ' in check mode, and StaticDataCleaned is set.
            If it.Key = "-" And it.MethodologyKey <> "" Then
                it.MethodologyKey = ""
                XmlDataFile.StaticDataCleaned = True
            End If
        Next
        ' First pass: equal description among rows not flagged IsDeleted. Exit For follows Remove
        ' at once, so the modified list is not enumerated further.
        For Each tt As ISATraqItem(Of T) In templates
            If tt.Reference Is Nothing Then
                For Each it As T In allItems
                    If CType(it, IQStaticItem).Description = tt.Description And it.IsDeleted = False Then
                        tt.Reference = it
                        allItems.Remove(it)
                        Exit For
                    End If
                Next
            End If
        Next
        ' Second pass allows rows flagged IsDeleted, so a deleted row with the right description
        ' is taken before a live row that matches only by score.
        For Each tt As ISATraqItem(Of T) In templates
            If tt.Reference Is Nothing Then
                For Each it As T In allItems
                    If CType(it, IQStaticItem).Description = tt.Description Then
                        tt.Reference = it
                        allItems.Remove(it)
                        Exit For
                    End If
                Next
            End If
        Next
        ' Third and fourth passes fall back to equal scores, first among live rows and then among
        ' any remaining rows.
        For Each tt As ISATraqItem(Of T) In templates
            If tt.Reference Is Nothing Then
                For Each it As T In allItems
                    If it.Score = tt.Score And it.IsDeleted = False Then
                        tt.Reference = it
                        allItems.Remove(it)
                        Exit For
                    End If
                Next
            End If
        Next
        For Each tt As ISATraqItem(Of T) In templates
            If tt.Reference Is Nothing Then
                For Each it As T In allItems
                    If it.Score = tt.Score Then
                        tt.Reference = it
                        allItems.Remove(it)
                        Exit For
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Per-template check. An unlinked template fails in check mode. When fixing, a new row is
    ''' created, tagged with the methodology key (empty for Unspecified) and appended to the
    ''' reference collection. The score must match exactly.
    ''' </summary>
    Private Shared Function ISATRAQCheck(Of T As {IQStaticItem, IQStatisRiskItem, New})(template As ISATraqItem(Of T), fixData As Boolean, methodologyKey As String) As Boolean
        If template.Reference Is Nothing AndAlso fixData = False Then Return False
        If template.Reference Is Nothing Then
            template.Reference = New T
            If template.Description = UNSPECIFIED Then
                template.Reference.MethodologyKey = ""
            Else
                template.Reference.MethodologyKey = methodologyKey
            End If
            template.ReferenceData.Add(template.Reference)
        End If
        If template.Reference.Score <> template.Score Then
            If fixData = False Then Return False
            template.Reference.Score = template.Score
        End If
        ' The description is compared ignoring case, so a row reading low passes for the template
        ' Low and is left as it is.
        If String.Compare(CType(template.Reference, IQStaticItem).Description, template.Description, True) <> 0 Then
            If fixData = False Then Return False
            CType(template.Reference, IQStaticItem).Description = template.Description
        End If
        Return True
    End Function

    ''' <summary>
    ''' The Shared constructor runs once before the class is first used, so the compass list is
    ''' filled once for all instances. ID 1 has an empty short name, then the eight points follow
    ''' clockwise from N.
    ''' </summary>
    Shared Sub New()
        _CompassDirections.Add(New CompassDirection With {.ID = 1, .CompassDirectionShortName = ""})
        _CompassDirections.Add(New CompassDirection With {.ID = 2, .CompassDirectionShortName = "N"})
        _CompassDirections.Add(New CompassDirection With {.ID = 3, .CompassDirectionShortName = "NE"})
        _CompassDirections.Add(New CompassDirection With {.ID = 4, .CompassDirectionShortName = "E"})
        _CompassDirections.Add(New CompassDirection With {.ID = 5, .CompassDirectionShortName = "SE"})
        _CompassDirections.Add(New CompassDirection With {.ID = 6, .CompassDirectionShortName = "S"})
        _CompassDirections.Add(New CompassDirection With {.ID = 7, .CompassDirectionShortName = "SW"})
        _CompassDirections.Add(New CompassDirection With {.ID = 8, .CompassDirectionShortName = "W"})
        _CompassDirections.Add(New CompassDirection With {.ID = 9, .CompassDirectionShortName = "NW"})
    End Sub
    Public Sub New()
    End Sub
    ''' <summary>
    ''' An explicit file makes ArbStaticFile return that path and makes IsDirty read False.
    ''' </summary>
    Public Sub New(arbDBStaticFile As String)
        Me.arbDBStaticFile = arbDBStaticFile
    End Sub
    Private arbDBStaticFile As String
    ''' <summary>
    ''' Resolution order: the explicit file first. Next, when EH.IsAccordPC holds, the file supplied
    ''' by TestingClientFolders, if any. Next, when the application folder's name contains test or
    ''' beta, an ArbDBStatic.xml in a related folder named application. Otherwise, ArbDBStatic.xml
    ''' beside the application.
    ''' </summary>
    Public ReadOnly Property ArbStaticFile As String
        Get
            If String.IsNullOrEmpty(arbDBStaticFile) = False Then
                Return arbDBStaticFile
            Else
                If EH.IsAccordPC Then
                    Dim af As TestingClientFolders = TestingClientFolders.ClientFolders()
                    If af IsNot Nothing Then Return af.ArbStaticFile
                ElseIf IO.Path.GetFileName(EH.AppPath()).ToLower.Contains("test") Or IO.Path.GetFileName(EH.AppPath()).ToLower.Contains("beta") Then
                    'Its in a Testing folder
                    Dim testingFolder As String = EH.AppPath().Substring(0, EH.AppPath().TrimEnd("\"c).LastIndexOf("\"))
                    ' The parent of D:\Apps\Beta is D:\Apps. If that parent is itself named
                    ' application, the file goes there. Otherwise its subfolders are searched
                    ' case-insensitively, giving D:\Apps\Application\ArbDBStatic.xml when such a
                    ' folder exists. With no match, control falls to the default below.
                    If IO.Path.GetFileName(testingFolder).ToLower = "application" Then
                        Return testingFolder.TrimEnd("\"c) & "\" & "ArbDBStatic.xml"
                    End If
                    For Each d In IO.Directory.GetDirectories(testingFolder)
                        If IO.Path.GetFileName(d).ToLower = "application" Then
                            Return d.TrimEnd("\"c) & "\" & "ArbDBStatic.xml"
                        End If
                    Next
                End If
                Return EH.AppPath() & "\" & "ArbDBStatic.xml"
            End If
        End Get
    End Property
    Public ReadOnly Property ApplicationPath As String
        Get
            ' The directory of the resolved file with exactly one trailing backslash, for example
            ' D:\Apps\Application\.
            Return IO.Path.GetDirectoryName(ArbStaticFile).TrimEnd("\"c) & "\"
        End Get
    End Property
    ''' <summary>
    ''' Specifies that data has changed and will be updated
    ''' </summary>
    Private _IsDirty As Boolean = False
    Public Property IsDirty As Boolean
        Get
            ' An object created with an explicit file always reads as not dirty, although the
            ' setter still records the flag.
            If String.IsNullOrEmpty(arbDBStaticFile) = False Then
                Return False
            Else
                Return _IsDirty
            End If
        End Get
        Set(value As Boolean)
            _IsDirty = value
        End Set
    End Property
    ''' <summary>
    ''' Returns the instance held in aEStatic.ArbStaticData. Shared members, and the SearchFields
    ''' setter, act on this instance rather than on Me.
    ''' </summary>
    Public Shared ReadOnly Property Ref As arbDBStatic
        Get
            Return aEStatic.ArbStaticData
        End Get
    End Property

    ''' <summary>
    ''' Auto-implemented properties whose hidden backing fields, such as _LeafTypes and
    ''' _GroundCovers, are the ones RegisterStaticChanges hooks.
    ''' </summary>
    Public ReadOnly Property LeafTypes As New LeafType.Collection
    Public ReadOnly Property Locations As New Location.Collection
    Public ReadOnly Property Obstacles As New Obstacle.Collection
    Private _Organisations As New Organisation.Collection
    Public ReadOnly Property Organisations As Organisation.Collection
        Get
            Return _Organisations
        End Get
    End Property
    ''' <summary>
    ''' Returns the same collection as Organisations, so contractors and organisations are one list
    ''' under two names.
    ''' </summary>
    Public ReadOnly Property Contractors As Organisation.Collection
        Get
            Return _Organisations
        End Get
    End Property
    Public ReadOnly Property ResponsibleTeams As New ResponsibleTeam.Collection
    Public ReadOnly Property RiskRatings As New RiskRating.Collection
    Public ReadOnly Property SoilTypes As New SoilType.Collection
    Public ReadOnly Property TPOTypes As String() = {"Tree", "Group", "Woodland", "Area"}
    Public ReadOnly Property TreeTypes As New TreeType.Collection
    Public ReadOnly Property TreeRiskZones As New TreeRiskZone.Collection
    Public ReadOnly Property Works As New Work.Collection
    Private _PestAndDiseases As New PestAndDisease.Collection
    Public ReadOnly Property PestAndDiseases As PestAndDisease.Collection
        Get
            Return _PestAndDiseases
        End Get
    End Property
    Private _PestAndDiseaseTypes As New PestAndDiseaseType.Collection
    Public ReadOnly Property PestAndDiseaseTypes As PestAndDiseaseType.Collection
        Get
            Return _PestAndDiseaseTypes
        End Get
    End Property
    Private _Potentials As New Potential.Collection
    Public ReadOnly Property Potentials As Potential.Collection
        Get
            Return _Potentials
        End Get
    End Property
    Private _Structurals As New Structural.Collection
    Public ReadOnly Property Structurals As Structural.Collection
        Get
            Return _Structurals
        End Get
    End Property
    Private _users As New User.Collection
    Public ReadOnly Property Users As User.Collection
        Get
            Return _users
        End Get
    End Property
    Private Sub _users_Changed(sender As Object, e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)
        OnPropertyChanged("Surveyors")
    End Sub
    ''' <summary>
    ''' Each read removes and then re-adds the Users change handler, so exactly one stays attached
    ''' and Surveyors is announced whenever Users changes.
    ''' </summary>
    Public ReadOnly Property Surveyors As User.Collection
        Get
            RemoveHandler _users.CollectionChanged, AddressOf _users_Changed
            AddHandler _users.CollectionChanged, AddressOf _users_Changed
            ' A new collection is built on every read, leaving out the user with ID 1, so adding
            ' to the result does not change Users.
            Dim users As New User.Collection
            For i As Integer = 0 To Me.Users.Count - 1
                Dim u As User = Me.Users(i)
                If u.ID <> 1 Then users.Add(u)
            Next
            Return users
        End Get
    End Property
    Private _HR_FailurePotentials As New FailurePotential.Collection
    Public ReadOnly Property FailurePotentials As FailurePotential.Collection
        Get
            Return _HR_FailurePotentials
        End Get
    End Property
    Private _HR_SizeOfParts As New RiskSize.Collection
    Public ReadOnly Property RiskSizes As RiskSize.Collection
        Get
            Return _HR_SizeOfParts
        End Get
    End Property
    Private _RiskTargets As New RiskTarget.Collection
    Public ReadOnly Property RiskTargets As RiskTarget.Collection
        Get
            Return _RiskTargets
        End Get
    End Property
    Private _LocationReferencePoints As New LocationReferencePoint.Collection
    Public ReadOnly Property LocationReferencePoints As LocationReferencePoint.Collection
        Get
            Return _LocationReferencePoints
        End Get
    End Property
    Private _LandscapeValues As New LandscapeValue.Collection
    Public ReadOnly Property LandscapeValues As LandscapeValue.Collection
        Get
            Return _LandscapeValues
        End Get
    End Property
    Private _TreeStatuses As New TreeStatus.Collection
    Public ReadOnly Property TreeStatuses As TreeStatus.Collection
        Get
            Return _TreeStatuses
        End Get
    End Property
    Private _Visibilities As New Visibility.Collection
    Public ReadOnly Property Visibilities As Visibility.Collection
        Get
            Return _Visibilities
        End Get
    End Property
    Private _Weathers As New Weather.Collection
    Public ReadOnly Property Weathers As Weather.Collection
        Get
            Return _Weathers
        End Get
    End Property
    Private _WorkPriorities As New WorkPriority.Collection
    Public ReadOnly Property WorkPriorities As WorkPriority.Collection
        Get
            Return _WorkPriorities
        End Get
    End Property
    Private _WorkPurposes As New WorkPurpose.Collection
    Public ReadOnly Property WorkPurposes As WorkPurpose.Collection
        Get
            Return _WorkPurposes
        End Get
    End Property
    Private _WorkRecommendedStarts As New WorkRecommendedStart.Collection
    Public ReadOnly Property WorkRecommendedStarts As WorkRecommendedStart.Collection
        Get
            Return _WorkRecommendedStarts
        End Get
    End Property
    Private _WorkRepeatOptions As New WorkRepeatOption.Collection
    Public ReadOnly Property WorkRepeatOptions As WorkRepeatOption.Collection
        Get
            Return _WorkRepeatOptions
        End Get
    End Property
    Private _WorkStatuses As New WorkStatus.Collection
    Public ReadOnly Property WorkStatuses As WorkStatus.Collection
        Get
            Return _WorkStatuses
        End Get
    End Property
    Private _LayerTranslations As New LayerTranslation.Collection
    Public ReadOnly Property LayerTranslations As LayerTranslation.Collection
        Get
            Return _LayerTranslations
        End Get
    End Property
    Private _RPASteps As New RPAStep.Collection
    Public ReadOnly Property RPASteps As RPAStep.Collection
        Get
            Return _RPASteps
        End Get
    End Property
    Private _psvChecks As New PSVCheck.Collection
    Public ReadOnly Property PSVChecks As PSVCheck.Collection
        Get
            Return _psvChecks
        End Get
    End Property
    Private _QVCChecks As New QVCCheck.Collection
    Public ReadOnly Property QVCChecks As QVCCheck.Collection
        Get
            Return _QVCChecks
        End Get
    End Property
    Private _QVPChecks As New QVPCheck.Collection
    Public ReadOnly Property QVPChecks As QVPCheck.Collection
        Get
            Return _QVPChecks
        End Get
    End Property
    Public ReadOnly Property GroundCovers As New GroundCover.Collection
    Public ReadOnly Property CrownMissings As New CrownMissing.Collection
    Public ReadOnly Property CrownDiebacks As New CrownDieback.Collection
    Public ReadOnly Property CrownLightExposures As New CrownLightExposure.Collection
    Public ReadOnly Property SafeRemainingLifeExpectancies As New SafeRemainingLifeExpectancy.Collection
    Public ReadOnly Property PlantTypes As New PlantType.Collection
    Public ReadOnly Property TreeSubTypes As New TreeSubType.Collection
    Public ReadOnly Property WaterDemands As New WaterDemand.Collection
#Region " SearchFields "
    Private _SearchFields As New SearchField.Collection
    Public Property SearchFields As SearchField.Collection
        Get
            Return _SearchFields
        End Get
        Set(value As SearchField.Collection)
            ' Raises the change on Ref, the shared instance, and not on Me.
            _SearchFields = value
            Ref.OnPropertyChanged("SearchFields")
        End Set
    End Property
    ''' <summary>
    ''' Rebuilt on each read. A search field is kept when some field whose RequiredFor(Nothing).ID
    ''' is above 0 has a FieldKey or ShortName equal to its SqlFieldName. Exit For ends the inner
    ''' scan at the first match, so each search field appears at most once.
    ''' </summary>
    Public ReadOnly Property SearchFieldsRelevant As SearchField.Collection
        Get
            Dim fieldsRelevant As New SearchField.Collection
            For Each f As SearchField In SearchFields
                For Each fld As Field In Fields
                    If fld.RequiredFor(Nothing).ID > 0 Then
                        If fld.FieldKey = f.SqlFieldName Then
                            fieldsRelevant.Add(f) : Exit For
                        ElseIf fld.ShortName = f.SqlFieldName Then
                            fieldsRelevant.Add(f) : Exit For
                        End If
                    End If
                Next
            Next
            Return fieldsRelevant
        End Get
    End Property
#End Region

    Private hasRegistered As Boolean
    ''' <summary>
    ''' Wires change tracking once per instance. The guard keeps a second call from attaching every
    ''' handler twice. Items present at the time of the call are hooked directly, and later
    ''' additions are hooked through the collection handler, so call it after the collections are
    ''' loaded.
    ''' </summary>
    Public Sub RegisterStaticChanges()
        If hasRegistered Then Exit Sub
        hasRegistered = True
        RegisterStaticChanges(Of AgeCategory)(_AgeCategories)
        RegisterStaticChanges(Of Age)(_Ages)
        RegisterStaticChanges(Of BatRoostPotential)(_BatRoostPotentials)
        RegisterStaticChanges(Of Comment)(_Comments)
        RegisterStaticChanges(Of CulturalValue)(_CulturalValues)
        RegisterStaticChanges(Of DbHHeight)(_DbHHeights)
        RegisterStaticChanges(Of EnquiryType)(_EnquiryTypes)
        RegisterStaticChanges(Of Field)(_Fields)
        RegisterStaticChanges(Of Form)(_Forms)
        RegisterStaticChanges(Of GroundCover)(_GroundCovers)
        RegisterStaticChanges(Of CrownMissing)(_CrownMissings)
        RegisterStaticChanges(Of CrownDieback)(_CrownDiebacks)
        RegisterStaticChanges(Of CrownLightExposure)(_CrownLightExposures)
        RegisterStaticChanges(Of SafeRemainingLifeExpectancy)(_SafeRemainingLifeExpectancies)
        RegisterStaticChanges(Of FailurePotential)(_HR_FailurePotentials)
        RegisterStaticChanges(Of RiskSize)(_HR_SizeOfParts)
        RegisterStaticChanges(Of LandscapeValue)(_LandscapeValues)
        RegisterStaticChanges(Of LeafType)(_LeafTypes)
        RegisterStaticChanges(Of Location)(_Locations)
        RegisterStaticChanges(Of Obstacle)(_Obstacles)
        RegisterStaticChanges(Of Organisation)(_Organisations)
        RegisterStaticChanges(Of Ownership)(_Ownerships)
        RegisterStaticChanges(Of PestAndDiseaseType)(_PestAndDiseaseTypes)
        RegisterStaticChanges(Of PestAndDisease)(_PestAndDiseases)
        RegisterStaticChanges(Of Physiology)(_Physiologies)
        RegisterStaticChanges(Of Potential)(_Potentials)
        RegisterStaticChanges(Of PSVCheck)(_psvChecks)
        RegisterStaticChanges(Of Quality)(_Qualities)
        RegisterStaticChanges(Of QVCCheck)(_QVCChecks)
        RegisterStaticChanges(Of QVPCheck)(_QVPChecks)
        RegisterStaticChanges(Of ResponsibleTeam)(_ResponsibleTeams)
        RegisterStaticChanges(Of RiskAssessmentQuestion)(_RiskAssessmentQuestions)
        RegisterStaticChanges(Of RiskRating)(_RiskRatings)
        RegisterStaticChanges(Of RiskTarget)(_RiskTargets)
        RegisterStaticChanges(Of SoilType)(_SoilTypes)
        RegisterStaticChanges(Of Species)(_Species)
        RegisterStaticChanges(Of Structural)(_Structurals)
        RegisterStaticChanges(Of SurveyTypeField)(_SurveyTypeFields)
        RegisterStaticChanges(Of SurveyType)(_SurveyTypes)
        RegisterStaticChanges(Of TreeStatus)(_TreeStatuses)
        RegisterStaticChanges(Of TreeType)(_TreeTypes)
        RegisterStaticChanges(Of User)(_users)
        RegisterStaticChanges(Of Visibility)(_Visibilities)
        RegisterStaticChanges(Of Weather)(_Weathers)
        RegisterStaticChanges(Of WorkPriority)(_WorkPriorities)
        RegisterStaticChanges(Of WorkPurpose)(_WorkPurposes)
        RegisterStaticChanges(Of WorkRecommendedStart)(_WorkRecommendedStarts)
        RegisterStaticChanges(Of WorkRepeatOption)(_WorkRepeatOptions)
        RegisterStaticChanges(Of Work)(_Works)
        RegisterStaticChanges(Of LayerTranslation)(_LayerTranslations)
        RegisterStaticChanges(Of WorkStatus)(_WorkStatuses)
        ' Changes to sites, and to the Sites collection, only mark the data dirty; site items are
        ' given no ReferenceCollection.
        For Each s As Site In _Sites
            AddHandler s.PropertyChanged, AddressOf RegisterStaticChanges
        Next
        AddHandler _Sites.CollectionChanged, AddressOf RegisterStaticChanges

    End Sub
    ''' <summary>
    ''' Hooks each item's PropertyChanged and records the collection as the item's
    ''' ReferenceCollection, which the IsDefault rule depends on. It recurses into each Work's
    ''' options and each option's two sub-option lists, then hooks the collection itself.
    ''' </summary>
    Private Sub RegisterStaticChanges(Of T As {New, IQStaticItem})(col As IQStaticItem.Collection(Of T))
        For Each it As T In col
            AddHandler CType(it, IQitem).PropertyChanged, AddressOf RegisterStaticChanges
            it.ReferenceCollection = col
            If TypeOf it Is Work Then
                Dim wrk As Work = CType(CObj(it), Work)
                RegisterStaticChanges(Of WorkOption)(wrk.Options)
            ElseIf TypeOf it Is WorkOption Then
                Dim wro As WorkOption = CType(CObj(it), WorkOption)
                RegisterStaticChanges(Of WorkSubOption)(wro.SubOptions1)
                RegisterStaticChanges(Of WorkSubOption)(wro.SubOptions2)
            End If
        Next
        AddHandler col.CollectionChanged, AddressOf RegisterStaticChanges
    End Sub
    ''' <summary>
    ''' Any collection change marks the data dirty. New items get the property handler, with
    ''' ReferenceCollection set to the sender cast to IEnumerable(Of IQStaticItem). A batch whose
    ''' first item is a Site is left unhooked.
    ''' </summary>
    Private Sub RegisterStaticChanges(sender As Object, e As NotifyCollectionChangedEventArgs)
        IsDirty = True
        If e.NewItems IsNot Nothing Then
            If e.NewItems.Count > 0 AndAlso TypeOf e.NewItems(0) Is Site Then
                'All sites are added once at opening
            Else
                For Each it As IQStaticItem In e.NewItems
                    AddHandler it.PropertyChanged, AddressOf RegisterStaticChanges
                    it.ReferenceCollection = TryCast(sender, IEnumerable(Of IQStaticItem))
                Next
            End If
        End If
    End Sub
    ''' <summary>
    ''' Any property change marks the data dirty. When an item becomes IsDefault, every other
    ''' default item in its ReferenceCollection is set to False, so each collection keeps at most
    ''' one default. Setting an item to False does not enter this loop again. An item whose
    ''' ReferenceCollection was never set makes the For Each throw.
    ''' </summary>
    Private Sub RegisterStaticChanges(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
        IsDirty = True
        If e.PropertyName = "IsDefault" Then
            Dim myChanged As IQStaticItem = TryCast(sender, IQStaticItem)
            If myChanged IsNot Nothing Then
                If myChanged.IsDefault Then
                    For Each it As IQStaticItem In myChanged.ReferenceCollection
                        If it IsNot myChanged Then
                            If it.IsDefault Then
                                it.IsDefault = False
                            End If
                        End If
                    Next
                End If

            End If
        End If
    End Sub
    ''' <summary>
    ''' True as soon as any of the 27 listed collections reports IsUnSynchronised; the collections
    ''' after it are not checked.
    ''' </summary>
    Public ReadOnly Property IsUnSynchronised As Boolean
        Get
            If Ages.IsUnSynchronised Then Return True
            If AgeCategories.IsUnSynchronised Then Return True
            If Attributes.IsUnSynchronised Then Return True
            If Categories.IsUnSynchronised Then Return True
            If CulturalValues.IsUnSynchronised Then Return True
            If SubCategories.IsUnSynchronised Then Return True
            If DbHHeights.IsUnSynchronised Then Return True
            If EnquiryTypes.IsUnSynchronised Then Return True
            If Ownerships.IsUnSynchronised Then Return True
            If Physiologies.IsUnSynchronised Then Return True
            If RiskAssessmentQuestions.IsUnSynchronised Then Return True
            If Weathers.IsUnSynchronised Then Return True
            If Users.IsUnSynchronised Then Return True
            If Structurals.IsUnSynchronised Then Return True
            If Forms.IsUnSynchronised Then Return True
            If GroundCovers.IsUnSynchronised Then Return True
            If PlantTypes.IsUnSynchronised Then Return True
            If WaterDemands.IsUnSynchronised Then Return True
            If CrownMissings.IsUnSynchronised Then Return True
            If CrownDiebacks.IsUnSynchronised Then Return True
            If CrownLightExposures.IsUnSynchronised Then Return True
            If SafeRemainingLifeExpectancies.IsUnSynchronised Then Return True
            If LeafTypes.IsUnSynchronised Then Return True
            If PestAndDiseases.IsUnSynchronised Then Return True
            If Potentials.IsUnSynchronised Then Return True
            If Qualities.IsUnSynchronised Then Return True
            If Species.IsUnSynchronised Then Return True

            Return False
        End Get
    End Property
    ''' <summary>
    ''' Resolves key clashes among comments. When a comment's Key becomes non-empty and equals
    ''' another comment's key, the changed comment is renamed to C followed by the other comment's
    ''' ID padded to four digits, so a clash with ID 7 gives C0007. The &gt; comparison is False for
    ''' an empty key and for Nothing, which VB compares as an empty string.
    ''' </summary>
    Private Sub Ref_DBStaticKeyChanged(sender1 As Object, e1 As ComponentModel.PropertyChangedEventArgs)
        If e1.PropertyName = "Key" AndAlso CType(sender1, Comment).Key > "" Then
            Dim changed As Comment = CType(sender1, Comment)
            For Each cmt As Comment In Comments
                If cmt IsNot changed AndAlso cmt.Key = changed.Key Then changed.Key = "C" & cmt.ID.ToString("0000")
            Next
        End If
    End Sub
End Class
