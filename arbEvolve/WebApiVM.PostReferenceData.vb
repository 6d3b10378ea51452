' Collects the in-memory reference lists held in ArbStaticData into one AllReferenceData payload,
' posts it through ApiPostReferenceData, and hands the server's returned set to
' MergeReferenceData. Most lists pass through a shared filter that drops only items that are both
' flagged deleted and have an ID of zero. Comment types and works are copied unfiltered, and
' survey types are chosen by activation instead. A few loops also change the static objects
' themselves before conversion, giving sites a GUID and work priorities a default time unit, so
' these edits stay whether or not the post succeeds. The merge runs only after a non-null reply
' whose success value is zero or less.
Imports mivoNor
Imports mivoNor.DBClasses
Imports mivoNor.webApi.WebApiEndpoints
Imports mivoNor.webApi

Partial Public Class WebApiVM
    Inherits BaseVM

#Region "Get"


#End Region

#Region "Post"

    ''' <summary>
    ''' Builds the whole payload in a fixed order, one loop per list, then awaits a single post and
    ''' either throws or merges. Nothing is sent list by list, so an exception from any GetAPIModel
    ''' call ends the sync before anything is posted.
    ''' </summary>
    Public Async Function PostReferenceData() As Task(Of arbDBStatic)

        ' The loops call Add straight on this object's list properties, and only surveyTypeFields
        ' is created in this method, so every other list must exist once the object is
        ' constructed.
        Dim loadData As New mivoNor.webApi.AllReferenceData

        Dim dbStatic As New arbDBStatic()

        'populate lists
        For Each obj In ArbStaticData.Ages
            ' Because Or keeps any item with a nonzero ID, only an item that is deleted and also
            ' has ID 0 is left out. For example, deleted with ID 5 is sent, not deleted with ID 0
            ' is sent, and deleted with ID 0 is skipped. VB Or evaluates both sides, so IsDeleted
            ' and ID are both read for every item. The same test guards most loops below.
            If Not obj.IsDeleted Or obj.ID <> 0 Then
                loadData.ages.Add(obj.GetAPIModel)
            End If
        Next
        For Each obj In ArbStaticData.AgeCategories
            If Not obj.IsDeleted Or obj.ID <> 0 Then
                loadData.ageCategories.Add(obj.GetAPIModel)
            End If
        Next
        For Each obj In ArbStaticData.ArbEvolveSettings
            If Not obj.IsDeleted Or obj.ID <> 0 Then
                loadData.arbEvolveSettings.Add(obj.GetAPIModel)
            End If
        Next
        For Each obj In ArbStaticData.Areas
            If Not obj.IsDeleted Or obj.ID <> 0 Then
                loadData.areas.Add(obj.GetAPIModel)
            End If
        Next
        For Each obj In ArbStaticData.Attributes
            If Not obj.IsDeleted Or obj.ID <> 0 Then
                loadData.attributes.Add(obj.GetAPIModel)
            End If
        Next
        For Each obj In ArbStaticData.BatRoostPotentials
            If Not obj.IsDeleted Or obj.ID <> 0 Then
                loadData.batRoostPotentials.Add(obj.GetAPIModel)
            End If
        Next
        For Each obj In ArbStaticData.Categories
            If Not obj.IsDeleted Or obj.ID <> 0 Then
                loadData.categories.Add(obj.GetAPIModel)
            End If
        Next
        For Each obj In ArbStaticData.Comments
            If Not obj.IsDeleted Or obj.ID <> 0 Then
                loadData.comments.Add(obj.GetAPIModel)
            End If
        Next
        For Each obj In ArbStaticData.CommentSummaries
            If Not obj.IsDeleted Or obj.ID <> 0 Then
                loadData.commentSummaries.Add(obj.GetAPIModel)
            End If
        Next
        For Each obj In ArbStaticData.CommentTypes
            ' Comment types have no deleted test, so every item in the list is sent.
            loadData.commentTypes.Add(obj.GetAPIModel)
        Next
        For Each obj In ArbStaticData.CrownDiebacks
            If Not obj.IsDeleted Or obj.ID <> 0 Then
                loadData.crownDieBacks.Add(obj.GetAPIModel)
            End If
        Next
        For Each obj In ArbStaticData.CrownLightExposures
            If Not obj.IsDeleted Or obj.ID <> 0 Then
                loadData.crownLightExposures.Add(obj.GetAPIModel)
            End If
        Next
        For Each obj In ArbStaticData.CrownMissings
            If Not obj.IsDeleted Or obj.ID <> 0 Then
                loadData.crownMissings.Add(obj.GetAPIModel)
            End If
        Next
        For Each obj In ArbStaticData.CulturalValues
            If Not obj.IsDeleted Or obj.ID <> 0 Then
                loadData.culturalValues.Add(obj.GetAPIModel)
            End If
        Next
        For Each obj In ArbStaticData.DbHHeights
            If Not obj.IsDeleted Or obj.ID <> 0 Then
                loadData.dbhHeights.Add(obj.GetAPIModel)
            End If
        Next
        For Each obj In ArbStaticData.FailurePotentials
            If Not obj.IsDeleted Or obj.ID <> 0 Then
                loadData.failurePotentials.Add(obj.GetAPIModel)
            End If
        Next
        For Each obj In ArbStaticData.Fields
            If Not obj.IsDeleted Or obj.ID <> 0 Then
                loadData.fields.Add(obj.GetAPIModel)
            End If
        Next
        For Each obj In ArbStaticData.Forms
            If Not obj.IsDeleted Or obj.ID <> 0 Then
                loadData.forms.Add(obj.GetAPIModel)
            End If
        Next
        For Each obj In ArbStaticData.GroundCovers
            If Not obj.IsDeleted Or obj.ID <> 0 Then
                loadData.groundCovers.Add(obj.GetAPIModel)
            End If
        Next
        For Each obj In ArbStaticData.IncursionPercentages
            If Not obj.IsDeleted Or obj.ID <> 0 Then
                loadData.incursionPercentages.Add(obj.GetAPIModel)
            End If
        Next
        For Each obj In ArbStaticData.LandscapeValues
            If Not obj.IsDeleted Or obj.ID <> 0 Then
                loadData.landscapeValues.Add(obj.GetAPIModel)
            End If
        Next
        For Each obj In ArbStaticData.LeafTypes
            If Not obj.IsDeleted Or obj.ID <> 0 Then
                loadData.leafTypes.Add(obj.GetAPIModel)
            End If
        Next
        For Each obj In ArbStaticData.Locations
            If Not obj.IsDeleted Or obj.ID <> 0 Then
                loadData.locations.Add(obj.GetAPIModel)
            End If
        Next
        For Each obj In ArbStaticData.LocationReferencePoints
            If Not obj.IsDeleted Or obj.ID <> 0 Then
                loadData.locationReferencePoints.Add(obj.GetAPIModel)
            End If
        Next
        For Each obj In ArbStaticData.Obstacles
            If Not obj.IsDeleted Or obj.ID <> 0 Then
                loadData.obstacles.Add(obj.GetAPIModel)
            End If
        Next
        For Each obj In ArbStaticData.Organisations
            If Not obj.IsDeleted Or obj.ID <> 0 Then
                loadData.organisations.Add(obj.GetAPIModel)
            End If
        Next
        For Each obj In ArbStaticData.Ownerships
            If Not obj.IsDeleted Or obj.ID <> 0 Then
                loadData.ownerships.Add(obj.GetAPIModel)
            End If
        Next
        For Each obj In ArbStaticData.PestAndDiseases
            If Not obj.IsDeleted Or obj.ID <> 0 Then
                loadData.pestAndDiseases.Add(obj.GetAPIModel)
            End If
        Next
        For Each obj In ArbStaticData.Physiologies
            If Not obj.IsDeleted Or obj.ID <> 0 Then
                loadData.physiologies.Add(obj.GetAPIModel)
            End If
        Next
        For Each obj In ArbStaticData.PlantTypes
            If Not obj.IsDeleted Or obj.ID <> 0 Then
                loadData.plantTypes.Add(obj.GetAPIModel)
            End If
        Next
        For Each obj In ArbStaticData.Potentials
            If Not obj.IsDeleted Or obj.ID <> 0 Then
                loadData.potentials.Add(obj.GetAPIModel)
            End If
        Next
        For Each obj In ArbStaticData.PSVChecks
            If Not obj.IsDeleted Or obj.ID <> 0 Then
                loadData.psvChecks.Add(obj.GetAPIModel)
            End If
        Next
        For Each obj In ArbStaticData.Qualities
            If Not obj.IsDeleted Or obj.ID <> 0 Then
                loadData.qualities.Add(obj.GetAPIModel)
            End If
        Next
        For Each obj In ArbStaticData.QVCChecks
            If Not obj.IsDeleted Or obj.ID <> 0 Then
                loadData.qvcChecks.Add(obj.GetAPIModel)
            End If
        Next
        For Each obj In ArbStaticData.QVPChecks
            If Not obj.IsDeleted Or obj.ID <> 0 Then
                loadData.qvpChecks.Add(obj.GetAPIModel)
            End If
        Next
        For Each obj In ArbStaticData.ResponsibleTeams
            If Not obj.IsDeleted Or obj.ID <> 0 Then
                loadData.responsibleTeams.Add(obj.GetAPIModel)
            End If
        Next
        For Each obj In ArbStaticData.Sites
            If Not obj.IsDeleted Or obj.ID <> 0 Then
                ' Any included site that still has Guid.Empty gets a fresh GUID before conversion.
                ' The GUID is written onto the static object, so the value sent is the one kept
                ' locally too. A site left out by the filter keeps its empty GUID.
                If obj.SiteGUID = Guid.Empty Then obj.SiteGUID = Guid.NewGuid()
                loadData.sites.Add(obj.GetAPIModel)
            End If
        Next
        For Each obj In ArbStaticData.SoilConditions
            If Not obj.IsDeleted Or obj.ID <> 0 Then
                loadData.soilConditions.Add(obj.GetAPIModel)
            End If
        Next
        For Each obj In ArbStaticData.SoilTypes
            If Not obj.IsDeleted Or obj.ID <> 0 Then
                loadData.soilTypes.Add(obj.GetAPIModel)
            End If
        Next
        For Each obj In ArbStaticData.SafeRemainingLifeExpectancies
            If Not obj.IsDeleted Or obj.ID <> 0 Then
                loadData.safeRemainingLifeExpectancies.Add(obj.GetAPIModel)
            End If
        Next
        For Each obj In ArbStaticData.SurveyTypes
            ' Survey types are chosen by IsActivated alone; IsDeleted and ID are not checked here.
            If obj.IsActivated Then
                Dim apiSurveyType = obj.GetAPIModel
                loadData.surveyTypes.Add(apiSurveyType)
                ' Each activated survey type gets a new, empty field collection, replacing
                ' whatever GetAPIModel put there. It is filled by scanning the whole
                ' SurveyTypeFields list once for each survey type.
                apiSurveyType.surveyTypeFields = New mivoNor.webApi.SurveyTypeField.Collection
                For Each stf In ArbStaticData.SurveyTypeFields
                    ' Fields keyed SurveyType and LastSurveyDate are never sent as survey type
                    ' fields, whichever survey type they belong to.
                    If stf.Field.Key = "SurveyType" Then Continue For
                    If stf.Field.Key = "LastSurveyDate" Then Continue For
                    ' A field belongs to this survey type when it points to the same object, or
                    ' else to one with an equal Key. OrElse skips the Key comparison when the
                    ' references already match.
                    If stf.SurveyType Is obj OrElse stf.SurveyType.Key = obj.Key Then
                        Dim apiField = stf.GetAPIModel
                        ' The model's fieldKey is taken from the linked Field's FieldKey after
                        ' conversion, overriding any value GetAPIModel set.
                        apiField.fieldKey = stf.Field.FieldKey
                        apiSurveyType.surveyTypeFields.Add(apiField)
                    End If
                Next
            End If
        Next
        For Each obj In ArbStaticData.RiskAssessmentQuestions
            If Not obj.IsDeleted Or obj.ID <> 0 Then
                loadData.riskAssessmentQuestions.Add(obj.GetAPIModel)
            End If
        Next
        For Each obj In ArbStaticData.RiskSizes
            If Not obj.IsDeleted Or obj.ID <> 0 Then
                loadData.riskSizes.Add(obj.GetAPIModel)
            End If
        Next
        For Each obj In ArbStaticData.RiskTargets
            If Not obj.IsDeleted Or obj.ID <> 0 Then
                loadData.riskTargets.Add(obj.GetAPIModel)
            End If
        Next
        For Each obj In ArbStaticData.Species
            ' The model is built, and agingCode set, for every species, even when the filter below
            ' then leaves it out of the payload.
            Dim s = obj.GetAPIModel()
            If obj.AgingCode IsNot Nothing Then
                ' Only the aging code's ID is sent. When AgingCode is Nothing, agingCode keeps
                ' whatever GetAPIModel gave it.
                s.agingCode = obj.AgingCode.ID
            End If

            If Not obj.IsDeleted Or obj.ID <> 0 Then
                loadData.species.Add(s)
            End If
        Next
        For Each obj In ArbStaticData.Structurals
            If Not obj.IsDeleted Or obj.ID <> 0 Then
                loadData.structurals.Add(obj.GetAPIModel)
            End If
        Next
        For Each obj In ArbStaticData.SubCategories
            If Not obj.IsDeleted Or obj.ID <> 0 Then
                loadData.subCategories.Add(obj.GetAPIModel)
            End If
        Next
        For Each obj In ArbStaticData.RiskRatings
            If Not obj.IsDeleted Or obj.ID <> 0 Then
                loadData.riskRatings.Add(obj.GetAPIModel)
            End If
        Next
        For Each obj In ArbStaticData.TreeRiskZones
            If Not obj.IsDeleted Or obj.ID <> 0 Then
                loadData.treeRiskZones.Add(obj.GetAPIModel)
            End If
        Next
        For Each obj In ArbStaticData.TreeTypes
            If Not obj.IsDeleted Or obj.ID <> 0 Then
                loadData.treeTypes.Add(obj.GetAPIModel)
            End If
        Next
        For Each obj In ArbStaticData.TreeStatuses
            If Not obj.IsDeleted Or obj.ID <> 0 Then
                loadData.treeStatuses.Add(obj.GetAPIModel)
            End If
        Next
        For Each obj In ArbStaticData.Users
            If Not obj.IsDeleted Or obj.ID <> 0 Then
                loadData.users.Add(obj.GetAPIModel)
            End If
        Next
        For Each obj In ArbStaticData.Visibilities
            If Not obj.IsDeleted Or obj.ID <> 0 Then
                loadData.visibilities.Add(obj.GetAPIModel)
            End If
        Next
        For Each obj In ArbStaticData.Weathers
            If Not obj.IsDeleted Or obj.ID <> 0 Then
                ' Weathers go to loadData.weather, the one singular-named list, which matters when
                ' matching source and payload lists by name.
                loadData.weather.Add(obj.GetAPIModel)
            End If
        Next
        For Each obj In ArbStaticData.Works
            ' Works have no deleted test, so each work is sent with all of its options and
            ' sub-options.
            Dim w = obj.GetAPIModel
            loadData.works.Add(w)
            For Each o In obj.Options
                Dim apiOption = o.GetAPIModel
                w.options.Add(apiOption)
                ' SubOptions1 and SubOptions2 are merged into the option's single subOptions list,
                ' SubOptions1 items first. For example, two items in the first and one in the
                ' second give three entries in that order.
                For Each so In o.SubOptions1
                    apiOption.subOptions.Add(so.GetAPIModel)
                Next
                For Each so In o.SubOptions2
                    apiOption.subOptions.Add(so.GetAPIModel)
                Next
            Next

        Next
        For Each obj In ArbStaticData.WorkPriorities
            ' A blank time unit is set to "D" on the static object itself, before the filter, so
            ' work priorities that are not sent also get the default. In VB a Nothing string also
            ' equals "", so unset units become "D" too.
            If obj.WorkPriorityTimeUnit = "" Then obj.WorkPriorityTimeUnit = "D"
            If Not obj.IsDeleted Or obj.ID <> 0 Then
                loadData.workPriorities.Add(obj.GetAPIModel)
            End If
        Next
        For Each obj In ArbStaticData.WorkPurposes
            If Not obj.IsDeleted Or obj.ID <> 0 Then
                loadData.workPurposes.Add(obj.GetAPIModel)
            End If
        Next
        For Each obj In ArbStaticData.WorkRecommendedStarts
            If Not obj.IsDeleted Or obj.ID <> 0 Then
                loadData.workRecommendedStarts.Add(obj.GetAPIModel)
            End If
        Next
        For Each obj In ArbStaticData.WorkRepeatOptions
            If Not obj.IsDeleted Or obj.ID <> 0 Then
                loadData.workRepeatOptions.Add(obj.GetAPIModel)
            End If
        Next
        For Each obj In ArbStaticData.WorkStatuses
            If Not obj.IsDeleted Or obj.ID <> 0 Then
                loadData.workStatuses.Add(obj.GetAPIModel)
            End If
        Next

        'post
        Dim reply = Await ApiPostReferenceData(loadData)

        ' A Nothing reply is reported with a generic message and nothing is merged. The site GUIDs
        ' and time units set above stay changed.
        If reply Is Nothing Then Throw New ApplicationException("Failed to synchronise reference data. Try again. If the error continues please contact support.")

        ' A success value above zero is handled as a rejection: the server's errorMessage is
        ' carried in ReferenceDataSynchronisationException and the returned data is not merged.
        ' Only a value of zero or below reaches the merge.
        If reply.respone.success > 0 Then
            Throw New ReferenceDataSynchronisationException(reply.respone.errorMessage)
        Else
            ' Only this branch merges: reply.full is passed to MergeReferenceData together with
            ' True, after which the method returns dbStatic.
            MergeReferenceData(reply.full, True)
            Return dbStatic
        End If


    End Function

#End Region


End Class
