' Gathers the per-row values an Excel export needs for one tree. Every accessor is a parameterless
' function returning Object, so callers can read any value the same way. TreeRowValues reaches the
' tree, its current survey, its works, its site and the owning output object through three public
' fields. The caller must set those fields before calling any accessor, because no accessor checks
' them for Nothing. The small holder classes below it each wrap one value or reference and copy it
' from another instance of the same class, or keep defaults when given Nothing.
Option Strict Off

Imports System.IO.Directory
Imports Microsoft.Office.Interop.Excel
Imports Microsoft.Office.Interop
Imports System.Data.OleDb
Imports Microsoft.VisualBasic.FileIO
Imports System.Windows

Partial Public Class ArbExcel

    Partial Public Class ArbEvolveExcelOutput


        ''' <summary>
        ''' Signature for a test that takes a tree and a string key and answers True or False.
        ''' </summary>
        Private Delegate Function MatchTree(t As Tree, key As String) As Boolean

        ''' <summary>
        ''' Signature for writing text into a named range of a document; with Option Strict Off the
        ''' document can be passed as a plain Object and its members resolved at run time.
        ''' </summary>
        Public Delegate Sub dsOutput(doc As Object, rangeName As String, output As String)

        ''' <summary>
        ''' Picks which form of a tree's GPS position Owner.LocationsGPS returns; the four accessors
        ''' below each pass one member, with XandY as 0 through Offset as 3.
        ''' </summary>
        Private Enum GPSOutputs As Integer
            XandY = 0
            X = 1
            Y = 2
            Offset = 3
        End Enum

        Partial Friend NotInheritable Class TreeRowValues

            ''' <summary>
            ''' Most accessors read through this tree, its CurrentTreeSurvey, its Survey or its
            ''' TreeWorks; if the field or any link in those chains is Nothing, the call throws
            ''' NullReferenceException.
            ''' </summary>
            Public OutputTree As Tree
            ''' <summary>
            ''' The Work accessors read this single work record, while the Total ones read
            ''' OutputTree.TreeWorks instead, so one row can show one work item beside values taken
            ''' from the tree's works collection.
            ''' </summary>
            Public OutputWork As TreeWork
            ''' <summary>
            ''' Location text and GPS values come from methods on this enclosing output object
            ''' rather than from the tree, so it must be set even when only tree fields are wanted.
            ''' </summary>
            Public Owner As ArbEvolveExcelOutput

            ''' <summary>
            ''' Returning Object boxes value types and lets Nothing pass straight through to the
            ''' cell writer, with no formatting applied here.
            ''' </summary>
            Friend Function ThreatsImpactScore() As Object
                Return OutputTree.CurrentTreeSurvey.THREATS_ImpactScore
            End Function

            Friend Function ThreatsTotalScore() As Object
                Return OutputTree.CurrentTreeSurvey.THREATS_TotalScore
            End Function

            Friend Function ThreatsCategory() As Object
                Return OutputTree.CurrentTreeSurvey.THREATSCategory
            End Function

            Friend Function ThreatsCode() As Object
                Return OutputTree.CurrentTreeSurvey.THREATSCode
            End Function

            ''' <summary>
            ''' This and the other Work accessors depend only on OutputWork, so they fail when no
            ''' work record has been assigned, even if OutputTree is set.
            ''' </summary>
            Friend Function WorkSummary() As Object
                Return OutputWork.Summary
            End Function

            Friend Function WorksOnly() As Object
                Return OutputWork.WorksOnly
            End Function

            Friend Function WorkDetails() As Object
                Return OutputWork.Details
            End Function

            Friend Function WorkPriority() As Object
                Return OutputWork.WorkPriority
            End Function

            ''' <summary>
            ''' Reads priority from the tree's TreeWorks, not from OutputWork, so it can differ from
            ''' WorkPriority on the same row.
            ''' </summary>
            Friend Function TotalPriority() As Object
                Return OutputTree.TreeWorks.Priority
            End Function

            Friend Function WorkEstimatedTimeHours() As Object
                Return OutputWork.EstimatedTimeHours
            End Function

            Friend Function WorksTotalEstimate() As Object
                Return OutputTree.WorksTotalEstimate
            End Function

            Friend Function WorkEstimatedCost() As Object
                Return OutputWork.EstimatedCost
            End Function

            Friend Function TotalCostEstimate() As Object
                Return OutputTree.TreeWorks.TotalCostEstimate
            End Function

            Friend Function WorkCompletedDate() As Object
                Return OutputWork.WorkCompletedDate
            End Function

            Friend Function TotalCompletedDate() As Object
                Return OutputTree.TreeWorks.TotalCompletedDate
            End Function

            Friend Function WorkPurpose() As Object
                Return OutputWork.WorkPurpose
            End Function

            Friend Function TotalPurpose() As Object
                Return OutputTree.TreeWorks.TotalPurpose
            End Function

            Friend Function WorkRepeatOption() As Object
                Return OutputWork.WorkRepeatOption
            End Function

            Friend Function TotalRepeatOptions() As Object
                Return OutputTree.TreeWorks.TotalRepeatOptions
            End Function

            Friend Function WorkRequiredByDate() As Object
                Return OutputWork.WorkRequiredByDate
            End Function

            Friend Function NetWorkRequiredByDate() As Object
                Return OutputTree.TreeWorks.NetWorkRequiredByDate
            End Function

            ''' <summary>
            ''' The inspection and works dates and status keys come straight from the tree object,
            ''' not from its current survey.
            ''' </summary>
            Friend Function InspectionDueDate() As Object
                Return OutputTree.InspectionDueDate
            End Function

            Friend Function WorksDueDate() As Object
                Return OutputTree.WorksDueDate
            End Function

            Friend Function InspectionStatusKey() As Object
                Return OutputTree.InspectionStatusKey
            End Function

            Friend Function WorksStatusKey() As Object
                Return OutputTree.WorksStatusKey
            End Function

            Friend Function WorksInspectionStatusKey() As Object
                Return OutputTree.WorksInspectionStatusKey
            End Function

            Friend Function WorksComments() As Object
                Return OutputWork.WorksComments
            End Function

            Friend Function TotalComments() As Object
                Return OutputTree.TreeWorks.TotalComments
            End Function

            ''' <summary>
            ''' Reads the default from the survey reached through CurrentTreeSurvey.Survey, whereas
            ''' ReInspectionDate below reads the value stored on the tree survey itself.
            ''' </summary>
            Friend Function DefaultReInspectionDate() As Object
                Return OutputTree.CurrentTreeSurvey.Survey.DefaultReInspectionDate
            End Function

            Friend Function ReInspectionDate() As Object
                Return OutputTree.CurrentTreeSurvey.ReInspectionDate
            End Function

            Friend Function InspectionComments() As Object
                Return OutputTree.CurrentTreeSurvey.InspectionComments
            End Function

            Friend Function RootPlateRadius() As Object
                Return OutputTree.CurrentTreeSurvey.RootPlateRadius
            End Function

            Friend Function RPAIncursionPercent() As Object
                Return OutputTree.CurrentTreeSurvey.RPAIncursionPercent
            End Function

            Friend Function RPAIncursions() As Object
                Return OutputTree.CurrentTreeSurvey.RPAIncursions
            End Function

            Friend Function GroupRPADistance() As Object
                Return OutputTree.GroupRPADistance
            End Function

            ''' <summary>
            ''' Both crown-spread values come from the RadialCrownSpread object of the current tree
            ''' survey.
            ''' </summary>
            Friend Function CrownSpreadArea() As Object
                Return OutputTree.CurrentTreeSurvey.RadialCrownSpread.Area
            End Function

            Friend Function CrownSpreadAverage() As Object
                Return OutputTree.CurrentTreeSurvey.RadialCrownSpread.Average
            End Function

            Friend Function TreeVolume() As Object
                Return OutputTree.TreeVolume
            End Function

            Friend Function TreeSize() As Object
                Return OutputTree.TreeSize
            End Function

            ''' <summary>
            ''' Passes the tree to the owner, which builds the location text; nothing is cached
            ''' here, so each call asks the owner again.
            ''' </summary>
            Friend Function LocationText() As Object
                Return Owner.Locations(OutputTree)
            End Function

            ''' <summary>
            ''' The enum member chooses the output form; GPSX, GPSY and GPSOffset follow the same
            ''' pattern with members 1, 2 and 3.
            ''' </summary>
            Friend Function GPSXandY() As Object
                Return Owner.LocationsGPS(OutputTree, GPSOutputs.XandY)
            End Function

            Friend Function GPSX() As Object
                Return Owner.LocationsGPS(OutputTree, GPSOutputs.X)
            End Function

            Friend Function GPSY() As Object
                Return Owner.LocationsGPS(OutputTree, GPSOutputs.Y)
            End Function

            ''' <summary>
            ''' The grid reference and the What3Words text are read from the tree, unlike the GPS
            ''' forms, which go through Owner.
            ''' </summary>
            Friend Function OSGridRef() As Object
                Return OutputTree.OSGridRef
            End Function

            Friend Function GPSOffset() As Object
                Return Owner.LocationsGPS(OutputTree, GPSOutputs.Offset)
            End Function

            Friend Function What3Words() As Object
                Return OutputTree.What3WordsOutput
            End Function

            Friend Function IsOffsite() As Object
                Return OutputTree.IsOffsite
            End Function

            Friend Function ProbableAge() As Object
                Return OutputTree.ProbableAge
            End Function

            ''' <summary>
            ''' Takes the first entry of Heights, so an empty Heights collection raises an error
            ''' instead of returning Nothing.
            ''' </summary>
            Friend Function HeightToLive() As Object
                Return OutputTree.CurrentTreeSurvey.Heights(0).HeightToLive
            End Function

            Friend Function SecondHeightToLive() As Object
                Return OutputTree.CurrentTreeSurvey.Heights(0).HeightToLive
            End Function

            Friend Function CrownMissing() As Object
                Return OutputTree.CurrentTreeSurvey.CrownMissing
            End Function

            Friend Function CrownDieback() As Object
                Return OutputTree.CurrentTreeSurvey.CrownDieback
            End Function

            Friend Function CrownLightExposure() As Object
                Return OutputTree.CurrentTreeSurvey.CrownLightExposure
            End Function

            Friend Function SafeRemainingLifeExpectancy() As Object
                Return OutputTree.CurrentTreeSurvey.SafeRemainingLifeExpectancy
            End Function

            Friend Function GroundCover() As Object
                Return OutputTree.CurrentTreeSurvey.GroundCover
            End Function

            ''' <summary>
            ''' Formats the value as a string with a literal pound sign and no decimals. For
            ''' example, 12345.6 becomes "£12,346": it is rounded to a whole number and digits are
            ''' grouped with the current culture's separator.
            ''' </summary>
            Friend Function CAVATValue() As Object
                Return OutputTree.CurrentTreeSurvey.CAVATValue.Value.ToString("£#,##0")
            End Function

            ''' <summary>
            ''' Reads the organisation from the survey's Site; the site-level fields below follow
            ''' the same path.
            ''' </summary>
            Friend Function Organisation() As Object
                Return OutputTree.Survey.Site.Organisation
            End Function

            Friend Function SiteOrganisation() As Object
                Return OutputTree.Survey.Site.Organisation
            End Function

            Friend Function JobNo() As Object
                Return OutputTree.Survey.JobNo
            End Function

            Friend Function Weather() As Object
                Return OutputTree.Survey.Weather
            End Function

            Friend Function LeafType() As Object
                Return OutputTree.Survey.LeafType
            End Function

            Friend Function SurveyDate() As Object
                Return OutputTree.Survey.SurveyDate
            End Function

            Friend Function SurveyType() As Object
                Return OutputTree.Survey.SurveyType
            End Function

            ''' <summary>
            ''' Returns the surveyor object itself, so how it appears in a cell depends on its own
            ''' conversion, while SurveyorInitials reads one field from it.
            ''' </summary>
            Friend Function Surveyor() As Object
                Return OutputTree.Survey.Surveyor
            End Function

            Friend Function SurveyorInitials() As Object
                Return OutputTree.Survey.Surveyor.UserInitials
            End Function

            Friend Function SiteName() As Object
                Return OutputTree.Survey.Site.SiteName
            End Function

            ''' <summary>
            ''' The address is read from the survey rather than from the site, unlike the name and
            ''' postcode.
            ''' </summary>
            Friend Function SiteAddress() As Object
                Return OutputTree.Survey.SiteAddress
            End Function

            Friend Function ResponsibleTeam() As Object
                Return OutputTree.Survey.Site.ResponsibleTeam
            End Function

            Friend Function PostCode() As Object
                Return OutputTree.Survey.Site.PostCode
            End Function

            Friend Function SoilType() As Object
                Return OutputTree.Survey.Site.SoilType
            End Function

            ''' <summary>
            ''' The three TPO accessors read from the site's TPOs object.
            ''' </summary>
            Friend Function TPOTitles() As Object
                Return OutputTree.Survey.Site.TPOs.Titles
            End Function

            Friend Function TPOReferences() As Object
                Return OutputTree.Survey.Site.TPOs.References
            End Function

            Friend Function TPOSummary() As Object
                Return OutputTree.Survey.Site.TPOs.Summary
            End Function

        End Class

            ''' <summary>
            ''' Holds one string; the constructor copies Value from another instance, or leaves it
            ''' Nothing when given Nothing.
            ''' </summary>
            Friend NotInheritable Class KeyValue

            Public Value As String

            Public Sub New(other As KeyValue)
                If other IsNot Nothing Then Value = other.Value
            End Sub

            Friend Function GetValue() As Object
                Return Value
            End Function

        End Class

        ''' <summary>
        ''' The constructor copies the StringBuilder reference, not its text, so both instances
        ''' share one builder and text appended through either shows in both.
        ''' </summary>
        Friend NotInheritable Class BuilderValue

            Public Builder As System.Text.StringBuilder

            Public Sub New(other As BuilderValue)
                If other IsNot Nothing Then Builder = other.Builder
            End Sub

            ''' <summary>
            ''' Converts the builder's current contents at call time; it throws when Builder was
            ''' never set.
            ''' </summary>
            Friend Function GetText() As Object
                Return Builder.ToString()
            End Function

        End Class

        ''' <summary>
        ''' Same copy rule as KeyValue: Value is copied from the other instance, or stays Nothing.
        ''' </summary>
        Friend NotInheritable Class TitleValue

            Public Value As String

            Public Sub New(other As TitleValue)
                If other IsNot Nothing Then Value = other.Value
            End Sub

            Friend Function GetValue() As Object
                Return Value
            End Function

        End Class

        ''' <summary>
        ''' Same copy rule as KeyValue for a single string.
        ''' </summary>
        Friend NotInheritable Class CodeValue

            Public Value As String

            Public Sub New(other As CodeValue)
                If other IsNot Nothing Then Value = other.Value
            End Sub

            Friend Function GetValue() As Object
                Return Value
            End Function

        End Class

        ''' <summary>
        ''' Same copy rule as KeyValue for a single string.
        ''' </summary>
        Friend NotInheritable Class LabelValue

            Public Value As String

            Public Sub New(other As LabelValue)
                If other IsNot Nothing Then Value = other.Value
            End Sub

            Friend Function GetValue() As Object
                Return Value
            End Function

        End Class

        ''' <summary>
        ''' Holds a row and column pair; when built from Nothing both stay 0.
        ''' </summary>
        Friend NotInheritable Class RangeValues

            Public Row As Integer

            Public Column As Integer

            Public Sub New(other As RangeValues)
                If other IsNot Nothing Then
                    Row = other.Row
                    Column = other.Column
                End If
            End Sub

            ''' <summary>
            ''' Returns the Integer boxed as Object, matching the other accessors' shape.
            ''' </summary>
            Friend Function GetRow() As Object
                Return Row
            End Function

            Friend Function GetColumn() As Object
                Return Column
            End Function

        End Class

        ''' <summary>
        ''' Both getters return the same stored string, so two accessors can yield one value.
        ''' </summary>
        Friend NotInheritable Class RepeatedValue

            Public Value As String

            Public Sub New(other As RepeatedValue)
                If other IsNot Nothing Then Value = other.Value
            End Sub

            Friend Function GetValue() As Object
                Return Value
            End Function

            Friend Function GetValueAgain() As Object
                Return Value
            End Function

        End Class

        ''' <summary>
        ''' Shares the other instance's TreeTrunk reference rather than copying the trunk.
        ''' </summary>
        Friend NotInheritable Class TrunkValues

            Public Trunk As TreeTrunk

            Public Sub New(other As TrunkValues)
                If other IsNot Nothing Then Trunk = other.Trunk
            End Sub

            ''' <summary>
            ''' Throws when Trunk was never set, for example when the constructor got Nothing.
            ''' </summary>
            Friend Function GetDiameter() As Object
                Return Trunk.Diameter
            End Function

        End Class

        ''' <summary>
        ''' Shares the other instance's tree reference; the getters read the first entry of its
        ''' Species list.
        ''' </summary>
        Friend NotInheritable Class SpeciesValues

            Public SpeciesTree As Tree

            Public Sub New(other As SpeciesValues)
                If other IsNot Nothing Then SpeciesTree = other.SpeciesTree
            End Sub

            ''' <summary>
            ''' Joins the height with "m" through string concatenation. For example, 25 gives "25m",
            ''' and a Nothing height gives just "m".
            ''' </summary>
            Friend Function GetUltimateHeight() As Object
                Return SpeciesTree.Species(0).Species.UltimateHeight & "m"
            End Function

            ''' <summary>
            ''' Looks up the water-demand entry in the static data by the species' ID, converts it
            ''' with ToString and appends "m".
            ''' </summary>
            Friend Function GetWaterDemand() As Object
                Return aEStatic.ArbStaticData.WaterDemands.ItemByID(SpeciesTree.Species(0).Species.WaterDemandID).ToString & "m"
            End Function

        End Class

    End Class

End Class
