' Merges reference data downloaded from the web API into the local static store held in
' aEStatic.ArbStaticData, then writes that store back to disk. Each lookup collection's Merge gets
' the API list, a SetAPIModel mapping delegate and the delete flag, and a True result sets the
' class field staticDeleted. Fields are then merged, with local fields that have no ID first given
' the server's id by key. Survey-type field requirements, settings, sites, areas, comments and the
' three-level works tree follow, so they run after the survey types and fields they use. If
' staticDeleted was set, a dated copy of the static file is taken before XmlDataFile.SaveStatic
' overwrites it.
Imports System.IO
Imports System.Net.Http
Imports mivoNor
Imports mivoNor.DBClasses
Imports evriLio
Imports evriLio.DataGridTextColumn
Partial Public Class WebApiVM : Inherits BaseVM

#Region "Update Methods"

    ''' <summary>
    ''' deleteMissingLocalRecords is passed to every list-based Merge and gates each MergeDelete
    ''' call in the works tree. The single-item site and area merges never receive it.
    ''' </summary>
    Private Sub MergeReferenceData(apiRef As mivoNor.webApi.AllReferenceData, deleteMissingLocalRecords As Boolean)
        ' Members written with a leading dot, .ArbEvolveSettings and .OurSettings, resolve against
        ' this Ref object. The same object is what SaveStatic writes at the end.
        With mivoNor.arbDBStatic.Ref
            ' Every lookup line follows this pattern. staticDeleted is only ever set to True here
            ' and only cleared in the backup step below, so one True result from any collection is
            ' enough to trigger the backup.
            If aEStatic.ArbStaticData.AgeCategories.Merge(apiRef.ageCategories, AddressOf DBC_AgeCategory.SetAPIModel, deleteMissingLocalRecords) Then staticDeleted = True
            If aEStatic.ArbStaticData.Ages.Merge(apiRef.ages, AddressOf DBC_Age.SetAPIModel, deleteMissingLocalRecords) Then staticDeleted = True
            ' ArbEvolveSettings and Species are the only lookup merges given a fourth, key-name
            ' argument; the rest use the three-argument form.
            If aEStatic.ArbStaticData.ArbEvolveSettings.Merge(apiRef.arbEvolveSettings, AddressOf DBC_ArbEvolveSetting.SetAPIModel, deleteMissingLocalRecords, "settingKey") Then staticDeleted = True
            If aEStatic.ArbStaticData.Attributes.Merge(apiRef.attributes, AddressOf DBC_Attribute.SetAPIModel, deleteMissingLocalRecords) Then staticDeleted = True
            If aEStatic.ArbStaticData.BatRoostPotentials.Merge(apiRef.batRoostPotentials, AddressOf DBC_BatRoostPotential.SetAPIModel, deleteMissingLocalRecords) Then staticDeleted = True
            If aEStatic.ArbStaticData.Categories.Merge(apiRef.categories, AddressOf DBC_Category.SetAPIModel, deleteMissingLocalRecords) Then staticDeleted = True
            If aEStatic.ArbStaticData.CommentSummaries.Merge(apiRef.commentSummaries, AddressOf DBC_CommentSummary.SetAPIModel, deleteMissingLocalRecords) Then staticDeleted = True
            If aEStatic.ArbStaticData.CommentTypes.Merge(apiRef.commentTypes, AddressOf DBC_CommentType.SetAPIModel, deleteMissingLocalRecords) Then staticDeleted = True
            If aEStatic.ArbStaticData.CrownDiebacks.Merge(apiRef.crownDieBacks, AddressOf DBC_CrownDieback.SetAPIModel, deleteMissingLocalRecords) Then staticDeleted = True
            If aEStatic.ArbStaticData.CrownLightExposures.Merge(apiRef.crownLightExposures, AddressOf DBC_CrownLightExposure.SetAPIModel, deleteMissingLocalRecords) Then staticDeleted = True
            If aEStatic.ArbStaticData.CrownMissings.Merge(apiRef.crownMissings, AddressOf DBC_CrownMissing.SetAPIModel, deleteMissingLocalRecords) Then staticDeleted = True
            If aEStatic.ArbStaticData.CulturalValues.Merge(apiRef.culturalValues, AddressOf DBC_CulturalValue.SetAPIModel, deleteMissingLocalRecords) Then staticDeleted = True
            If aEStatic.ArbStaticData.DbHHeights.Merge(apiRef.dbhHeights, AddressOf DBC_DbHHeight.SetAPIModel, deleteMissingLocalRecords) Then staticDeleted = True
            If aEStatic.ArbStaticData.EnquiryTypes.Merge(apiRef.enquiryTypes, AddressOf DBC_EnquiryType.SetAPIModel, deleteMissingLocalRecords) Then staticDeleted = True
            If aEStatic.ArbStaticData.FailurePotentials.Merge(apiRef.failurePotentials, AddressOf DBC_FailurePotential.SetAPIModel, deleteMissingLocalRecords) Then staticDeleted = True
            If aEStatic.ArbStaticData.Forms.Merge(apiRef.forms, AddressOf DBC_Form.SetAPIModel, deleteMissingLocalRecords) Then staticDeleted = True
            If aEStatic.ArbStaticData.GroundCovers.Merge(apiRef.groundCovers, AddressOf DBC_GroundCover.SetAPIModel, deleteMissingLocalRecords) Then staticDeleted = True
            If aEStatic.ArbStaticData.IncursionPercentages.Merge(apiRef.incursionPercentages, AddressOf DBC_IncursionPercentage.SetAPIModel, deleteMissingLocalRecords) Then staticDeleted = True
            If aEStatic.ArbStaticData.LandscapeValues.Merge(apiRef.landscapeValues, AddressOf DBC_LandscapeValue.SetAPIModel, deleteMissingLocalRecords) Then staticDeleted = True
            If aEStatic.ArbStaticData.LeafTypes.Merge(apiRef.leafTypes, AddressOf DBC_LeafType.SetAPIModel, deleteMissingLocalRecords) Then staticDeleted = True
            If aEStatic.ArbStaticData.LocationReferencePoints.Merge(apiRef.locationReferencePoints, AddressOf DBC_LocationReferencePoint.SetAPIModel, deleteMissingLocalRecords) Then staticDeleted = True
            If aEStatic.ArbStaticData.Locations.Merge(apiRef.locations, AddressOf DBC_Location.SetAPIModel, deleteMissingLocalRecords) Then staticDeleted = True
            If aEStatic.ArbStaticData.Obstacles.Merge(apiRef.obstacles, AddressOf DBC_Obstacle.SetAPIModel, deleteMissingLocalRecords) Then staticDeleted = True
            If aEStatic.ArbStaticData.Organisations.Merge(apiRef.organisations, AddressOf DBC_Organisation.SetAPIModel, deleteMissingLocalRecords) Then staticDeleted = True
            If aEStatic.ArbStaticData.Ownerships.Merge(apiRef.ownerships, AddressOf DBC_Ownership.SetAPIModel, deleteMissingLocalRecords) Then staticDeleted = True
            If aEStatic.ArbStaticData.PestAndDiseases.Merge(apiRef.pestAndDiseases, AddressOf DBC_PestAndDisease.SetAPIModel, deleteMissingLocalRecords) Then staticDeleted = True
            If aEStatic.ArbStaticData.PestAndDiseaseTypes.Merge(apiRef.pestAndDiseaseTypes, AddressOf DBC_PestAndDiseaseType.SetAPIModel, deleteMissingLocalRecords) Then staticDeleted = True
            If aEStatic.ArbStaticData.Physiologies.Merge(apiRef.physiologies, AddressOf DBC_Physiology.SetAPIModel, deleteMissingLocalRecords) Then staticDeleted = True
            If aEStatic.ArbStaticData.PlantTypes.Merge(apiRef.plantTypes, AddressOf DBC_PlantType.SetAPIModel, deleteMissingLocalRecords) Then staticDeleted = True
            If aEStatic.ArbStaticData.Potentials.Merge(apiRef.potentials, AddressOf DBC_Potential.SetAPIModel, deleteMissingLocalRecords) Then staticDeleted = True
            If aEStatic.ArbStaticData.PSVChecks.Merge(apiRef.psvChecks, AddressOf DBC_PSVCheck.SetAPIModel, deleteMissingLocalRecords) Then staticDeleted = True
            If aEStatic.ArbStaticData.Qualities.Merge(apiRef.qualities, AddressOf DBC_Quality.SetAPIModel, deleteMissingLocalRecords) Then staticDeleted = True
            If aEStatic.ArbStaticData.QVCChecks.Merge(apiRef.qvcChecks, AddressOf DBC_QVCCheck.SetAPIModel, deleteMissingLocalRecords) Then staticDeleted = True
            If aEStatic.ArbStaticData.QVPChecks.Merge(apiRef.qvpChecks, AddressOf DBC_QVPCheck.SetAPIModel, deleteMissingLocalRecords) Then staticDeleted = True
            If aEStatic.ArbStaticData.ResponsibleTeams.Merge(apiRef.responsibleTeams, AddressOf DBC_ResponsibleTeam.SetAPIModel, deleteMissingLocalRecords) Then staticDeleted = True
            If aEStatic.ArbStaticData.RiskAssessmentQuestions.Merge(apiRef.riskAssessmentQuestions, AddressOf DBC_RiskAssessmentQuestion.SetAPIModel, deleteMissingLocalRecords) Then staticDeleted = True
            If aEStatic.ArbStaticData.RiskRatings.Merge(apiRef.riskRatings, AddressOf DBC_RiskRating.SetAPIModel, deleteMissingLocalRecords) Then staticDeleted = True
            If aEStatic.ArbStaticData.RiskSizes.Merge(apiRef.riskSizes, AddressOf DBC_RiskSize.SetAPIModel, deleteMissingLocalRecords) Then staticDeleted = True
            If aEStatic.ArbStaticData.RiskTargets.Merge(apiRef.riskTargets, AddressOf DBC_RiskTarget.SetAPIModel, deleteMissingLocalRecords) Then staticDeleted = True
            If aEStatic.ArbStaticData.SafeRemainingLifeExpectancies.Merge(apiRef.safeRemainingLifeExpectancies, AddressOf DBC_SafeRemainingLifeExpectancy.SetAPIModel, deleteMissingLocalRecords) Then staticDeleted = True
            If aEStatic.ArbStaticData.SoilConditions.Merge(apiRef.soilConditions, AddressOf DBC_SoilCondition.SetAPIModel, deleteMissingLocalRecords) Then staticDeleted = True
            If aEStatic.ArbStaticData.SoilTypes.Merge(apiRef.soilTypes, AddressOf DBC_SoilType.SetAPIModel, deleteMissingLocalRecords) Then staticDeleted = True
            If aEStatic.ArbStaticData.Species.Merge(apiRef.species, AddressOf DBC_Species.SetAPIModel, deleteMissingLocalRecords, "speciesKey") Then staticDeleted = True
            If aEStatic.ArbStaticData.Structurals.Merge(apiRef.structurals, AddressOf DBC_Structural.SetAPIModel, deleteMissingLocalRecords) Then staticDeleted = True
            If aEStatic.ArbStaticData.SubCategories.Merge(apiRef.subCategories, AddressOf DBC_SubCategory.SetAPIModel, deleteMissingLocalRecords) Then staticDeleted = True
            If aEStatic.ArbStaticData.SurveyTypes.Merge(apiRef.surveyTypes, AddressOf DBC_SurveyType.SetAPIModel, deleteMissingLocalRecords) Then staticDeleted = True
            If aEStatic.ArbStaticData.TreeRiskZones.Merge(apiRef.treeRiskZones, AddressOf DBC_TreeRiskZone.SetAPIModel, deleteMissingLocalRecords) Then staticDeleted = True
            If aEStatic.ArbStaticData.TreeStatuses.Merge(apiRef.treeStatuses, AddressOf DBC_TreeStatus.SetAPIModel, deleteMissingLocalRecords) Then staticDeleted = True
            If aEStatic.ArbStaticData.TreeTypes.Merge(apiRef.treeTypes, AddressOf DBC_TreeType.SetAPIModel, deleteMissingLocalRecords) Then staticDeleted = True
            If aEStatic.ArbStaticData.Users.Merge(apiRef.users, AddressOf DBC_User.SetAPIModel, deleteMissingLocalRecords) Then staticDeleted = True
            If aEStatic.ArbStaticData.Visibilities.Merge(apiRef.visibilities, AddressOf DBC_Visibility.SetAPIModel, deleteMissingLocalRecords) Then staticDeleted = True
            If aEStatic.ArbStaticData.WaterDemands.Merge(apiRef.waterDemands, AddressOf DBC_WaterDemand.SetAPIModel, deleteMissingLocalRecords) Then staticDeleted = True
            If aEStatic.ArbStaticData.Weathers.Merge(apiRef.weather, AddressOf DBC_Weather.SetAPIModel, deleteMissingLocalRecords) Then staticDeleted = True
            If aEStatic.ArbStaticData.WorkPriorities.Merge(apiRef.workPriorities, AddressOf DBC_WorkPriority.SetAPIModel, deleteMissingLocalRecords) Then staticDeleted = True
            If aEStatic.ArbStaticData.WorkPurposes.Merge(apiRef.workPurposes, AddressOf DBC_WorkPurpose.SetAPIModel, deleteMissingLocalRecords) Then staticDeleted = True
            If aEStatic.ArbStaticData.WorkRecommendedStarts.Merge(apiRef.workRecommendedStarts, AddressOf DBC_WorkRecommendedStart.SetAPIModel, deleteMissingLocalRecords) Then staticDeleted = True
            If aEStatic.ArbStaticData.WorkRepeatOptions.Merge(apiRef.workRepeatOptions, AddressOf DBC_WorkRepeatOption.SetAPIModel, deleteMissingLocalRecords) Then staticDeleted = True
            If aEStatic.ArbStaticData.WorkStatuses.Merge(apiRef.workStatuses, AddressOf DBC_WorkStatus.SetAPIModel, deleteMissingLocalRecords) Then staticDeleted = True

            'Just so we can get the fields into the database then resync
            For Each af In aEStatic.ArbStaticData.Fields
                ' A local field with ID 0 takes the id of the first API field whose fieldKey
                ' matches its FieldKey, ignoring case. For example, local "dbh" with ID 0 and API
                ' "DBH" with id 17 gives af.ID = 17. With no match the ID stays 0. Later API
                ' fields with the same key are ignored because of Exit For.
                If af.ID = 0 Then
                    For Each rf In apiRef.fields
                        If rf.fieldKey.ToUpper = af.FieldKey.ToUpper Then
                            af.ID = rf.id
                            Exit For
                        End If
                    Next
                End If
            Next
            ' The result of this Merge is discarded, so changes to fields never set staticDeleted.
            aEStatic.ArbStaticData.Fields.Merge(apiRef.fields, AddressOf DBC_Field.SetAPIModel, deleteMissingLocalRecords)

            ' Sets RequiredFieldID on each field's entry for a survey type. This relies on Fields
            ' and SurveyTypes having been merged above.
            For Each axApi In apiRef.surveyTypeFields
                Dim fieldByID As Field = aEStatic.ArbStaticData.Fields.ItemByID(axApi.fieldID)
                If fieldByID Is Nothing Then
                    ' Stop breaks into an attached debugger only when EH.IsAccordPC is true.
                    ' Otherwise an entry whose field ID is unknown locally is skipped.
                    If EH.IsAccordPC Then Stop
                Else
                    ' The field found by ID is looked up again by its Key. A Nothing result is
                    ' tolerated by the check below, and the entry is then skipped.
                    Dim field = aEStatic.ArbStaticData.Fields.ItemByKey(aEStatic.ArbStaticData.Fields.ItemByID(axApi.fieldID).Key)
                    If EH.IsAccordPC AndAlso field Is Nothing Then Stop
                    If field IsNot Nothing Then field.SurveyTypeField(aEStatic.ArbStaticData.SurveyTypes.ItemByID(axApi.surveyTypeID)).RequiredFieldID = axApi.requiredFieldID
                End If
            Next

            ' Copies each setting into the OurSettings dictionary under its Key. An existing key
            ' is left as is, so an entry already present keeps its earlier object and is not
            ' replaced by the merged one.
            For Each ase In .ArbEvolveSettings
                If Not .OurSettings.ContainsKey(ase.Key) Then .OurSettings.Add(ase.Key, ase)
            Next

            ' Sites and areas use a single-item Merge with no delete flag, so local sites and
            ' areas missing from the API are not removed by this method.
            For Each axApi In apiRef.sites
                aEStatic.ArbStaticData.Sites.Merge(axApi)
            Next

            For Each axApi In apiRef.areas
                aEStatic.ArbStaticData.Areas.Merge(axApi)
            Next

            ' Comments are merged only after the lookup tables above are up to date. Like the
            ' lookups, a True result sets staticDeleted.
            If aEStatic.ArbStaticData.Comments.Merge(apiRef.comments, AddressOf DBC_Comment.SetAPIModel, deleteMissingLocalRecords) Then staticDeleted = True

            ' The works tree uses the same sequence at each level: MergeReset, then Merge for each
            ' API item, then MergeDelete only when deleteMissingLocalRecords is set. The levels
            ' are works, each work's options, and each option's two sub-option lists. Removals
            ' from this tree never set staticDeleted.
            aEStatic.ArbStaticData.Works.MergeReset()
            For Each awsApi In apiRef.works
                Dim aws = aEStatic.ArbStaticData.Works.Merge(awsApi, AddressOf DBC_Work.SetAPIModel)
                ' When Merge returns Nothing for a work, its options from the API are not
                ' processed.
                If aws IsNot Nothing Then
                    aws.Options.MergeReset()
                    For Each awsOpt In awsApi.options
                        Dim awsOpta = aws.Options.Merge(awsOpt, AddressOf DBC_WorkOption.SetAPIModel)
                        ' Both sub-option lists are reset before any sub-options are sorted into
                        ' them, because one API list feeds both.
                        awsOpta.SubOptions1.MergeReset()
                        awsOpta.SubOptions2.MergeReset()
                        For Each awsOpta_SO In awsOpt.subOptions
                            ' Only subOptionIndex 1 goes to SubOptions1. Any other value,
                            ' including 0 or 3, goes to SubOptions2.
                            If awsOpta_SO.subOptionIndex = 1 Then
                                awsOpta.SubOptions1.Merge(awsOpta_SO, AddressOf DBC_WorkSubOption.SetAPIModel)
                            Else
                                awsOpta.SubOptions2.Merge(awsOpta_SO, AddressOf DBC_WorkSubOption.SetAPIModel)
                            End If
                        Next
                        ' The delete step for each sub-option list runs after all of that option's
                        ' sub-options have been merged. Running it inside the loop would drop
                        ' items that have not yet been reached.
                        If deleteMissingLocalRecords Then awsOpta.SubOptions1.MergeDelete()
                        If deleteMissingLocalRecords Then awsOpta.SubOptions2.MergeDelete()
                    Next
                    ' Options are tidied per work, after every option and its sub-options have
                    ' been handled.
                    If deleteMissingLocalRecords Then aws.Options.MergeDelete()
                End If
            Next
            ' The top-level works delete comes last, after every API work has been merged.
            If deleteMissingLocalRecords Then aEStatic.ArbStaticData.Works.MergeDelete()

            If staticDeleted Then
                ' The backup name is the static file path followed by "." and today's date as
                ' eight digits, year then month then day.
                Dim backupFile As String = aEStatic.ArbStaticData.ArbStaticFile & "." & Today.ToString("yyyyMMdd")
                ' Because an existing backup is not overwritten, only the first flagged sync of a
                ' day is backed up. The copy is taken from the file on disk before SaveStatic
                ' rewrites it, so it holds the contents saved before this merge.
                If Not IO.File.Exists(backupFile) Then IO.File.Copy(aEStatic.ArbStaticData.ArbStaticFile, backupFile)
                ' The flag is cleared so that a later call on the same instance does not act on
                ' this merge's result.
                staticDeleted = False
            End If
            ' The store is saved whether or not any merge set staticDeleted.
            XmlDataFile.SaveStatic(mivoNor.arbDBStatic.Ref)
        End With
    End Sub

#End Region

End Class
