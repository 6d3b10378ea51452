Imports mivoNor
Imports devDept.Eyeshot.Entities
Imports devDept.Geometry
Imports mivoNor.DBClasses

Partial Public Class WebApiVM
    Inherits BaseVM

#Region "Synchronise"

    ''' <summary>
    ''' Fetches the site from the web service and rebuilds it with all its surveys, areas and trees. Use
    ''' the returned site, because the parameter is reassigned.
    ''' </summary>
    Public Async Function GetSite(site As Site) As Task(Of Site)
        Dim apiSite As webApi.Site = Await ApiGetSite(site)
        site = DBC_Site.SetAPIModel(apiSite)
        'surveys
        For Each iSurvey As webApi.Survey In apiSite.surveys
            Dim survey As Survey = DBC_Survey.SetAPIModel(iSurvey)
            survey.SetSite(site) ' links site.surveys and survey.site
            survey.IsSynchronised = True
        Next
        'areas
        For Each iArea As webApi.Area In apiSite.areas
            site.Areas.Add(DBC_Area.SetAPIModel(iArea))
        Next
        'trees
        For Each iTree As webApi.Tree In apiSite.trees
            Dim tree As Tree = DBC_Tree.SetAPIModel(iTree)
            tree.Initialise() ' this function initialisez the trees.GUID so that the losal model won't have all of the trees to GUID of 00000000-0000-0000-0000-000000000000
            tree.IsLoading = True 'this is to supress paramters changed and 3d movement when setting X,Y,Z && Height
            site.Trees.Add(tree) ' add the tree to the site

            'trees.species
            For Each iSpecies As webApi.TreeSpecies In iTree.treeSpecies
                tree.Species.Add(DBC_TreeSpecies.SetAPIModel(iSpecies, tree))
            Next
            'trees.locations
            For Each iLocation As webApi.TreeLocation In iTree.treeLocations
                tree.Locations.Add(DBC_TreeLocation.SetAPIModel(iLocation, tree))
            Next
            'trees.attributes
            For Each iAttribute As webApi.TreeAttribute In iTree.treeAttributes
                tree.TreeAttributes.Add(DBC_TreeAttribute.SetAPIModel(iAttribute, tree))
            Next
            'trees.treeSurveys
            For Each iTreeSurvey As webApi.TreeSurvey In iTree.treeSurveys
                Dim treeSurvey As TreeSurvey = DBC_TreeSurvey.SetAPIModel(iTreeSurvey, tree)
                ' If the survey ID is not in site.Surveys, this uses whatever ItemByID returns for
                ' a missing ID.
                treeSurvey.Survey = site.Surveys.ItemByID(treeSurvey.SurveyID) 'this has to be done before A???? CODE BECAUSE THE TREE fUNCTION ON THE SURVEY USES ARGUMENTS NOT VARIABLS
                tree.TreeSurveys.Add(treeSurvey) ' add the treesurvey to the tree
                'trees.treeSurveys.heights
                For Each iHeight As webApi.TreeHeight In iTreeSurvey.heights
                    treeSurvey.Heights.Add(DBC_TreeHeight.SetAPIModel(iHeight, treeSurvey))
                Next
                'trees.treeSurveys.trunks
                For Each iTrunk As webApi.TreeTrunk In iTreeSurvey.trunks
                    treeSurvey.Trunks.Add(DBC_TreeTrunk.SetAPIModel(iTrunk, treeSurvey))
                Next
                'trees.treeSurveys.comments
                For Each iComment As webApi.TreeComment In iTreeSurvey.comments
                    treeSurvey.Comments.Add(DBC_TreeComment.SetAPIModel(iComment, treeSurvey))
                Next
                'trees.treeSurveys.inspectionComments 
                For Each iInspectionComment As webApi.TreeSurveyInspectionComment In iTreeSurvey.inspectionComments
                    ' Inspection and risk comments come as their own API types and are converted
                    ' into the common comment type.
                    treeSurvey.InspectionComments.Add(ConvertToComment(iInspectionComment, treeSurvey))
                Next
                'trees.treeSurveys.riskComments 
                For Each iRiskComment As webApi.TreeSurveyRiskComment In iTreeSurvey.riskComments
                    treeSurvey.RiskComments.Add(ConvertToComment(iRiskComment, treeSurvey))
                Next
                'trees.treeSurveys.treePestAndDiseases
                For Each itreePestAndDisease As webApi.TreePestAndDisease In iTreeSurvey.pestAndDiseases
                    treeSurvey.PestAndDiseases.Add(DBC_TreePestAndDisease.SetAPIModel(itreePestAndDisease, treeSurvey))
                Next
                'trees.treeSurveys.treeWorks
                For Each iTreeWork As webApi.TreeWork In iTreeSurvey.works
                    Dim treeWork As TreeWork = DBC_TreeWork.SetAPIModel(iTreeWork, treeSurvey)
                    'trees.treeSurveys.treeWorks.comments
                    For Each iComment As webApi.TreeWorkComment In iTreeWork.comments
                        treeWork.Comments.Add(ConvertToComment(iComment, treeWork))
                    Next
                    ' Works are added to the tree, not to the tree survey, even though each is
                    ' built from its tree survey.
                    tree.TreeWorks.Add(treeWork)
                    treeWork.IsSynchronised = True
                Next
                'trees.treeSurveys.treePhotos
                For Each itreePhoto As webApi.TreePhoto In iTreeSurvey.photos
                    treeSurvey.Photos.Add(DBC_TreePhoto.SetAPIModel(itreePhoto, treeSurvey))
                Next
                treeSurvey.IsSynchronised = True
            Next
            ' Cleared only after every child collection is filled, so they load without the
            ' parameter and 3D updates.
            tree.IsLoading = False
            ' The tree is marked synchronised last, after all its children are marked.
            tree.IsSynchronised = True
        Next
        Return site
    End Function


#End Region

End Class
