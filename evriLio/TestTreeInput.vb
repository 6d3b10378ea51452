' Builds the full list of tree field inputs, one object per field, each pairing a data path on the
' tree with a FieldKeys value and a control kind: text box, combo box, check box or a bespoke
' editor. Every call creates fresh input objects, appends one comment input per general-area
' comment type from static data, then passes the finished list to ArbStaticData.Fields.Initialise
' before returning it. The owner window passed in is kept in a shared property, so the
' instance-level TreeInputs property can rebuild the list later without a window argument.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports mivoNor
''' <summary>
''' Exposes the input list both as a shared factory and as an instance property, next to a settable
''' Tree; instances hold no list of their own.
''' </summary>
Public Class TestTreeInput
    ''' <summary>
    ''' Rebuilds every input on each call, so callers get independent objects; the count is the
    ''' fixed entries plus one per general-area comment type.
    ''' </summary>
    Public Shared Function GetTreeInputs(owner As Window) As List(Of TreeInput)
        ' Stored before any input is built, so the shared OwnerWindow always reflects the latest
        ' caller and TreeInputs can read it back.
        OwnerWindow = owner
        Dim inputs As List(Of TreeInput) = New List(Of TreeInput)()
        inputs.Add(New TreeBespokeInput("TreeNoSummary", FieldKeys.TreeNo) With {
            .Input = TreeBespokeInput.Inputs.TreeNumber,
            .LabelProperty = "TreeNoLabel",
            .ShowTreesOnly = False,
            .IsFullWidth = True
        })
        ' Modify runs after the Text binding is set in TreeTextBoxInput.UserControlFactory, so the
        ' 150 minimum width applies to the finished box; the two-argument constructor binds Text
        ' straight to TreeReference in the alphanumeric style.
        inputs.Add(New TreeTextBoxInput("TreeReference", FieldKeys.TreeReference) With {
            .Modify = Sub(ctl As Controls.TextBox)
                          ctl.MinWidth = 150
                      End Sub
        })
        inputs.Add(New TreeBespokeInput("TreeGUIDDisplay", FieldKeys.TreeGUID) With {
            .Input = TreeBespokeInput.Inputs.ReadOnlyString,
            .IsFullWidth = True
        })
        ' Passes an array instead of a single key, so this one input carries both the TPOs and TPO
        ' field keys.
        inputs.Add(New TreeBespokeInput("TPOSummary", New FieldKeys() {FieldKeys.TPOs, FieldKeys.TPO}) With {
            .Input = TreeBespokeInput.Inputs.TPO,
            .LabelProperty = "TPOTagLabel"
        })
        inputs.Add(New TreeBespokeInput("TPOApplications.Summary", FieldKeys.TPOApplications) With {
            .Input = TreeBespokeInput.Inputs.TPOApplications,
            .IsFullWidth = True
        })
        ' The third argument is the list path: the box's items come from the tree's RiskRatings,
        ' and the chosen item is written back to RiskRating.
        inputs.Add(New TreeComboBoxInput("RiskRating", FieldKeys.TreeRiskRating, "RiskRatings"))
        ' Modify runs before the SelectedItem and ItemsSource bindings, so Target is an editable
        ' combo whose typed Text and whose selection both bind to Target; the named style replaces
        ' ComboBoxFieldStyle in SetStyle.
        inputs.Add(New TreeComboBoxInput("Target", FieldKeys.Target, "TargetInputs") With {
            .Modify = Sub(ctl As Controls.ComboBox)
                          ctl.IsEditable = True
                          ctl.SetBinding(ComboBox.TextProperty, New Binding("Target"))
                      End Sub,
            .StyleName = "AlphaNumericComboBoxStyle"
        })
        inputs.Add(New TreeComboBoxInput("TreeRiskZone", FieldKeys.TreeRiskZone, "TreeRiskZones"))
        inputs.Add(New TreeBespokeInput("Species.Summary", FieldKeys.Species) With {
            .Input = TreeBespokeInput.Inputs.Species,
            .IsFullWidth = True
        })
        inputs.Add(New TreeBespokeInput("TreeDataInput.Summary", FieldKeys.TreeData) With {
            .Input = TreeBespokeInput.Inputs.DataInput,
            .IsFullWidth = True
        })
#Region "survey"
        ' Paths beginning with CurrentTreeSurvey resolve through the tree's current survey object,
        ' so these inputs read and write that survey rather than the tree itself.
        inputs.Add(New TreeComboBoxInput("CurrentTreeSurvey.GroundCover", FieldKeys.GroundCover, "CurrentTreeSurvey.GroundCovers"))
        inputs.Add(New TreeBespokeInput("CurrentTreeSurvey.HeightSummary", FieldKeys.Heights) With {
            .Input = TreeBespokeInput.Inputs.Heights,
            .IsFullWidth = True
        })
        ' Check box inputs need no list path; IsChecked binds to IsOffsite with validation.
        inputs.Add(New TreeCheckBoxInput("IsOffsite", FieldKeys.Offsite))
        inputs.Add(New TreeBespokeInput("CurrentTreeSurvey.RadialCrownSpread.Summary", FieldKeys.RadialCrownSpread) With {
            .Input = TreeBespokeInput.Inputs.Compass
        })
        inputs.Add(New TreeBespokeInput("CurrentTreeSurvey.CrownClearance.Summary", FieldKeys.CrownClearance) With {
            .Input = TreeBespokeInput.Inputs.Compass
        })
        inputs.Add(New TreeBespokeInput("CurrentTreeSurvey.CrownBreakSummary", FieldKeys.CrownBreakHeight) With {
            .Input = TreeBespokeInput.Inputs.CrownBreak
        })
        inputs.Add(New TreeBespokeInput("CurrentTreeSurvey.Trunks.TrunkSummary", FieldKeys.Trunks) With {
            .Input = TreeBespokeInput.Inputs.Trunks,
            .IsFullWidth = True
        })
        inputs.Add(New TreeBespokeInput("CurrentTreeSurvey.RPAIncursionPercent", FieldKeys.RPAIncursionPercentage) With {
            .Input = TreeBespokeInput.Inputs.Incursion
        })
        ' TargetNullValue stays False, so the binding gets no empty-string substitution for null;
        ' only the 80 minimum width changes the box.
        inputs.Add(New TreeTextBoxInput("GroupRPADistance", FieldKeys.GroupRPADistance) With {
            .MinWidth = 80,
            .TargetNullValue = False
        })
        inputs.Add(New TreeCheckBoxInput("IsRestrictedRooting", FieldKeys.IsRestrictedRooting))
        inputs.Add(New TreeBespokeInput("CurrentTreeSurvey.DistanceToBuildingSummary", FieldKeys.DistanceToBuilding) With {
            .Input = TreeBespokeInput.Inputs.Distance
        })
        ' Four-argument constructor: DataProperty is the summary path, but the text box edits
        ' CurrentTreeSurvey.LiveCrownRatio and takes NumericTextBoxStyle instead of the
        ' alphanumeric default.
        inputs.Add(New TreeTextBoxInput("CurrentTreeSurvey.LiveCrownRatioSummary", FieldKeys.LiveCrownRatio, "CurrentTreeSurvey.LiveCrownRatio", "NumericTextBoxStyle"))
        inputs.Add(New TreeComboBoxInput("CurrentTreeSurvey.AgeCategory", FieldKeys.AgeCategory, "CurrentTreeSurvey.AgeCategories"))
        inputs.Add(New TreeComboBoxInput("Ownership", FieldKeys.Ownership, "Ownerships"))
        inputs.Add(New TreeComboBoxInput("CurrentTreeSurvey.Age", FieldKeys.Age, "CurrentTreeSurvey.Ages"))
        inputs.Add(New TreeComboBoxInput("CurrentTreeSurvey.Physiology", FieldKeys.Physiology, "CurrentTreeSurvey.Physiologies"))
        inputs.Add(New TreeComboBoxInput("CurrentTreeSurvey.PhysiologyStem", FieldKeys.PhysiologyStem, "CurrentTreeSurvey.PhysiologiesStem"))
        inputs.Add(New TreeComboBoxInput("CurrentTreeSurvey.PhysiologyBasal", FieldKeys.PhysiologyBasal, "CurrentTreeSurvey.PhysiologiesBasal"))
        inputs.Add(New TreeBespokeInput("CurrentTreeSurvey.Structural", FieldKeys.Structural) With {
            .Input = TreeBespokeInput.Inputs.Structures
        })
        inputs.Add(New TreeComboBoxInput("CurrentTreeSurvey.CrownMissing", FieldKeys.CrownMissing, "CurrentTreeSurvey.CrownMissings"))
        inputs.Add(New TreeComboBoxInput("CurrentTreeSurvey.CrownDieback", FieldKeys.CrownDieback, "CurrentTreeSurvey.CrownDiebacks"))
        inputs.Add(New TreeComboBoxInput("CurrentTreeSurvey.CrownLightExposure", FieldKeys.CrownLightExposure, "CurrentTreeSurvey.CrownLightExposures"))
        inputs.Add(New TreeComboBoxInput("CurrentTreeSurvey.SafeRemainingLifeExpectancy", FieldKeys.SafeRemainingLifeExpectancy, "CurrentTreeSurvey.SafeRemainingLifeExpectancies"))
        inputs.Add(New TreeComboBoxInput("CurrentTreeSurvey.SoilCondition", FieldKeys.SoilCondition, "CurrentTreeSurvey.SoilConditions"))
        inputs.Add(New TreeComboBoxInput("CurrentTreeSurvey.Quality", FieldKeys.Quality, "CurrentTreeSurvey.Qualities"))
        inputs.Add(New TreeComboBoxInput("CurrentTreeSurvey.LandscapeValue", FieldKeys.LandscapeValue, "CurrentTreeSurvey.LandscapeValues"))
        inputs.Add(New TreeComboBoxInput("CurrentTreeSurvey.Potential", FieldKeys.Potential, "CurrentTreeSurvey.Potentials"))
        inputs.Add(New TreeComboBoxInput("CurrentTreeSurvey.BatRoost", FieldKeys.BatRoostPotential, "CurrentTreeSurvey.BatRoostPotentials"))
        inputs.Add(New TreeComboBoxInput("CurrentTreeSurvey.Conservation", FieldKeys.Conservation, "CurrentTreeSurvey.Conservations"))
        inputs.Add(New TreeComboBoxInput("CurrentTreeSurvey.Historical", FieldKeys.Historical, "CurrentTreeSurvey.Historicals"))
        inputs.Add(New TreeComboBoxInput("CurrentTreeSurvey.Commemorative", FieldKeys.Commemorative, "CurrentTreeSurvey.Commemoratives"))
        ' A fixed Label is given here and on the risk score input, while the comment inputs below
        ' take theirs from each comment type's description.
        inputs.Add(New TreeBespokeInput("CurrentTreeSurvey.CulturalValue", FieldKeys.CulturalValue) With {
            .Label = "Cultural Value",
            .Input = TreeBespokeInput.Inputs.ReadOnlyString
        })
        inputs.Add(New TreeBespokeInput("CurrentTreeSurvey.CategorySummary", FieldKeys.Category) With {
            .Input = TreeBespokeInput.Inputs.Category,
            .IsFullWidth = True
        })
        ' Adds one comment input per tree-area comment type, so the count follows static data. No
        ' types means no inputs. All of them share FieldKeys.RiskComments and differ only by
        ' type: a type with key K shows and adds the tree's CurrentTreeSurvey.RiskCommentsByType(K).
        For Each ct In ArbStaticData.CommentTypes.ByArea(Comment.CommentAreas.General)
            ' With a type key of 3 the path becomes
            ' CurrentTreeSurvey.RiskCommentsByType[3].Summary; the same key goes into
            ' CommentTypeKey, which separates these inputs since they share one FieldKeys value.
            inputs.Add(New TreeBespokeInput($"CurrentTreeSurvey.RiskCommentsByType[{ct.Key}].Summary", FieldKeys.RiskComments) With {
                .Input = TreeBespokeInput.Inputs.Comments,
                .CommentTypeKey = ct.Key,
                .ShowTreesOnly = True,
                .Label = ct.Description,
                .IsFullWidth = True
            })
        Next
        inputs.Add(New TreeBespokeInput("CurrentTreeSurvey.SurveyDataInput.Summary", FieldKeys.SurveyData) With {
            .Input = TreeBespokeInput.Inputs.DataInput,
            .IsFullWidth = True
        })
        ' Risk failure, size and target each name a label path and a notes path on the survey
        ' alongside their selected value and item list.
        inputs.Add(New TreeComboBoxInput("CurrentTreeSurvey.RiskFailure", FieldKeys.FailurePotential, "CurrentTreeSurvey.FailurePotentials") With {
            .LabelProperty = "CurrentTreeSurvey.RiskFailureLabel",
            .NotesProperty = "CurrentTreeSurvey.RiskFailureNotes"
        })
        inputs.Add(New TreeComboBoxInput("CurrentTreeSurvey.RiskSize", FieldKeys.RiskSize, "CurrentTreeSurvey.RiskSizes") With {
            .LabelProperty = "CurrentTreeSurvey.RiskSizeLabel",
            .NotesProperty = "CurrentTreeSurvey.RiskSizeNotes"
        })
        inputs.Add(New TreeComboBoxInput("CurrentTreeSurvey.RiskTarget", FieldKeys.RiskTarget, "CurrentTreeSurvey.RiskTargets") With {
            .LabelProperty = "CurrentTreeSurvey.RiskTargetLabel",
            .NotesProperty = "CurrentTreeSurvey.RiskTargetNotes"
        })
        inputs.Add(New TreeBespokeInput("CurrentTreeSurvey.RiskTotalScoreDescription", FieldKeys.ISARiskScore) With {
            .Label = "Risk Score",
            .Input = TreeBespokeInput.Inputs.RiskScore
        })
        inputs.Add(New TreeBespokeInput("CurrentTreeSurvey.Comments.Summary", FieldKeys.Comment) With {
            .Input = TreeBespokeInput.Inputs.Comments,
            .ShowTreesOnly = False,
            .IsFullWidth = True
        })
        inputs.Add(New TreeBespokeInput("CurrentTreeSurvey.PestAndDiseases.Summary", FieldKeys.PestAndDisease) With {
            .Input = TreeBespokeInput.Inputs.PestAndDisease
        })
#End Region
        ' Like TPOSummary, this input carries two field keys, Locations and History.
        inputs.Add(New TreeBespokeInput("LocationsSummary", New FieldKeys() {FieldKeys.Locations, FieldKeys.History}) With {
            .Input = TreeBespokeInput.Inputs.Locations,
            .ShowTreesOnly = False,
            .IsFullWidth = True
        })
        ' IsWorks and IsRAG are set on only some inputs: both here, IsRAG alone on re-inspection
        ' and photos, and IsWorks alone on tree status.
        inputs.Add(New TreeBespokeInput("TreeWorks", FieldKeys.Work) With {
            .Input = TreeBespokeInput.Inputs.Works,
            .IsFullWidth = True,
            .IsWorks = True,
            .IsRAG = True
        })
        inputs.Add(New TreeBespokeInput("ReInspectionData", FieldKeys.ReInspectionDate) With {
            .Input = TreeBespokeInput.Inputs.ReInspection,
            .IsRAG = True
        })
        inputs.Add(New TreeBespokeInput("CurrentTreeSurvey.InspectionComments.Summary", FieldKeys.ReInspectionComments) With {
            .Input = TreeBespokeInput.Inputs.Comments,
            .ShowTreesOnly = True,
            .IsFullWidth = True
        })
        inputs.Add(New TreeBespokeInput("CurrentTreeSurvey.CAVATValue", FieldKeys.CAVATValue) With {
            .Input = TreeBespokeInput.Inputs.ReadOnlyCurrency
        })
        inputs.Add(New TreeBespokeInput("TreeVolumeText", FieldKeys.TreeVolume) With {
            .Input = TreeBespokeInput.Inputs.ReadOnlyInteger
        })
        inputs.Add(New TreeBespokeInput("TreeAttributes.Summary", FieldKeys.Attribute) With {
            .Input = TreeBespokeInput.Inputs.Attributes,
            .ShowTreesOnly = False
        })
        inputs.Add(New TreeBespokeInput("CurrentTreeSurvey.Photos", FieldKeys.Photos) With {
            .Input = TreeBespokeInput.Inputs.Photos,
            .ShowTreesOnly = False,
            .IsRAG = True,
            .WrapDisplay = True
        })
        inputs.Add(New TreeBespokeInput("TreeStatusSummary", FieldKeys.TreeStatus) With {
            .Input = TreeBespokeInput.Inputs.TreePlanted,
            .ShowTreesOnly = True,
            .IsWorks = True
        })
        ' Runs once on the complete list, after the comment-type loop, so field setup sees every
        ' input including the per-type comment ones.
        ArbStaticData.Fields.Initialise(inputs)
        Return inputs
    End Function
    ''' <summary>
    ''' Shared across all instances and overwritten by every GetTreeInputs call; it stays Nothing
    ''' until the first call, and TreeInputs then passes Nothing on as the owner.
    ''' </summary>
    Friend Shared Property OwnerWindow As Window
    ''' <summary>
    ''' Not cached: each read calls GetTreeInputs again, building new input objects and rerunning
    ''' Initialise, so two reads return different lists.
    ''' </summary>
    Public ReadOnly Property TreeInputs As List(Of TreeInput)
        Get
            Return GetTreeInputs(OwnerWindow)
        End Get
    End Property

    Public Property Tree As Tree


End Class
