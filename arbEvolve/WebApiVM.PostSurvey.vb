' Uploads a survey, with its site, first area, the site's other surveys, and its trees and their
' child records, to the web API, then writes the server's reply back into the same local objects.
' PostSurvey validates the survey and gives a new GUID to any record that has none. It then builds
' one nested webApi site model and posts it, or posts it in batches of 100 trees when there are
' more than 200. Returned trees are matched to local trees by GUID. Ids and saved flags are copied
' back through the DBC_ SetAPIModel methods and PostPostSurvey, photo files are moved to the
' shared folder, and the survey is saved to file.
Imports System.IO
Imports System.Net.Http
Imports System.Net.Http.Formatting
Imports System.Net.Http.Headers
Imports mivoNor
Imports mivoNor.DBClasses

Partial Public Class WebApiVM
  Inherits BaseVM


  ''' <summary>
  ''' Throws ValidationException before anything is sent if a required value is missing. When
  ''' bulkUpload is True, the survey is not saved to file beforehand and reference data is not
  ''' posted first.
  ''' </summary>
  Public Async Function PostSurvey(survey As Survey, bulkUpload As Boolean) As Task(Of Survey)
    With survey
      If survey.SurveyDate Is Nothing Then
        Throw New ValidationException("You must enter the date of the survey")
      End If
      If survey.Surveyor Is Nothing Then
        Throw New ValidationException("You must enter the name of the surveyor")
      End If
      ' Weather is required only when its field key is marked mandatory.
      If Field.AllKeys.Item(FieldKeys.Weather).IsMandatory AndAlso survey.Weather Is Nothing Then
        Throw New ValidationException("You must enter the weather for the survey")
      End If

      ' The site name check runs after InitialiseForUpload, so it sees the site as that call
      ' leaves it.
      survey.InitialiseForUpload()

      ' A site with ID 0 does not yet have a server id and must have a name. A site with a
      ' non-zero ID may have an empty name.
      If survey.Site.ID = 0 AndAlso String.IsNullOrEmpty(survey.Site.SiteName) Then
        Throw New ValidationException("You must enter the name of the site")
      End If
      If Not bulkUpload Then XmlDataFile.SaveSurveyToFile(survey, False)
      If Not bulkUpload Then Await PostReferenceData()
      ' GUIDs are made locally so that records in the server's reply can be matched back to these
      ' objects by GUID.
      If survey.SurveyGUID = Guid.Empty Then survey.SurveyGUID = Guid.NewGuid

      Dim bvm As New BaseVM
      If survey.Surveyor Is Nothing Then survey.Surveyor = bvm.CurrentUser
      ' Only Areas(0) is uploaded, so a site with no areas gets one named after the site.
      If survey.Site.Areas.Count = 0 Then
        survey.Site.Areas.Add(New Area With {.AreaName = survey.Site.SiteName})
      End If

      Dim siteModel = survey.Site.GetAPIModel
      Dim surveyModel = survey.GetAPIModel
      ' The survey being posted goes first in the site model, marked unsaved. Each other survey of
      ' the site is re-initialised and sent with it.
      surveyModel.isSaved = False
      siteModel.surveys.Add(surveyModel)
      For Each siteSurvey In survey.Site.Surveys
        ' This is a reference comparison, so the survey already added above is not added a second
        ' time.
        If siteSurvey IsNot survey Then
          siteSurvey.InitialiseForUpload()
          siteModel.surveys.Add(siteSurvey.GetAPIModel)
        End If
      Next
      Dim area = survey.Site.Areas(0)
      If area.AreaGUID.GetValueOrDefault = Guid.Empty Then area.AreaGUID = Guid.NewGuid
      Dim areaModel = area.GetAPIModel
      siteModel.areas.Add(areaModel)

      For Each tree In survey.Trees
        ' A tree type of 0 is sent as type 1.
        If tree.TreeTypeID = 0 Then tree.TreeTypeID = 1
        If tree.TreeGUID = Guid.Empty Then tree.TreeGUID = Guid.NewGuid
        Dim treeModel = tree.GetAPIModel
        treeModel.isSaved = False
        ' Only the outgoing model's id is zeroed. The local tree keeps its ID.
        treeModel.id = 0
        siteModel.trees.Add(treeModel)

        For Each treeSpecies In tree.Species
          If treeSpecies.TreeSpeciesGUID.GetValueOrDefault = Guid.Empty Then treeSpecies.TreeSpeciesGUID = Guid.NewGuid()
          ' The species id is refreshed from the linked Species. A species whose id is still 0 is
          ' left out of the upload.
          treeSpecies.SpeciesID = treeSpecies.Species.ID
          If EH.IsAccordPC Then
            If treeSpecies.SpeciesID = 0 Then Stop
          End If
          If treeSpecies.SpeciesID <> 0 Then _
          treeModel.treeSpecies.Add(treeSpecies.GetAPIModel)
        Next
        For Each treeLocation In tree.Locations
          If treeLocation.TreeLocationGUID.GetValueOrDefault = Guid.Empty Then treeLocation.TreeLocationGUID = Guid.NewGuid()
          treeModel.treeLocations.Add(treeLocation.GetAPIModel)
        Next
        For Each treeAttribute In tree.TreeAttributes
          If treeAttribute.TreeAttributeGUID.GetValueOrDefault = Guid.Empty Then treeAttribute.TreeAttributeGUID = Guid.NewGuid()
          treeModel.treeAttributes.Add(treeAttribute.GetAPIModel)
        Next
        For Each treeSurvey In tree.TreeSurveys
          If treeSurvey.TreeSurveyGUID = Guid.Empty Then treeSurvey.TreeSurveyGUID = Guid.NewGuid()
          ' Each tree survey is tied to its tree's GUID. If it has no survey GUID, it takes the
          ' GUID of its own Survey.
          treeSurvey.TreeGUID = tree.TreeGUID
          If treeSurvey.SurveyGUID.GetValueOrDefault = Guid.Empty Then treeSurvey.SurveyGUID = treeSurvey.Survey.SurveyGUID
          Dim treeSurveyModel = treeSurvey.GetAPIModel
          treeSurveyModel.isSaved = False
          If treeSurveyModel.treeSurveyGUID = Guid.Empty Then treeSurveyModel.treeSurveyGUID = Guid.NewGuid
          treeModel.treeSurveys.Add(treeSurveyModel)
          For Each trunk In treeSurvey.Trunks
            ' Trunks with diameter 0 and heights of 0 are not sent and are given no GUID.
            If trunk.Diameter = 0 Then Continue For
            If trunk.TreeTrunkGUID.GetValueOrDefault = Guid.Empty Then trunk.TreeTrunkGUID = Guid.NewGuid
            treeSurveyModel.trunks.Add(trunk.GetAPIModel)
          Next
          For Each height In treeSurvey.Heights
            If height.Height = 0 Then Continue For
            If height.TreeHeightGUID.GetValueOrDefault = Guid.Empty Then height.TreeHeightGUID = Guid.NewGuid
            treeSurveyModel.heights.Add(height.GetAPIModel)
          Next
          For Each comment In treeSurvey.Comments
            If comment.TreeCommentGUID.GetValueOrDefault = Guid.Empty Then comment.TreeCommentGUID = Guid.NewGuid
            treeSurveyModel.comments.Add(comment.GetAPIModel)
          Next
          For Each rComment In treeSurvey.RiskComments
            If rComment.TreeCommentGUID.GetValueOrDefault = Guid.Empty Then rComment.TreeCommentGUID = Guid.NewGuid
            ' Risk, inspection and work comments are built by the ConvertTo functions rather than
            ' by GetAPIModel.
            Dim riskComment = ConvertToRiskComment(rComment)
            treeSurveyModel.riskComments.Add(riskComment)
          Next
          For Each ipComment In treeSurvey.InspectionComments
            If ipComment.TreeCommentGUID.GetValueOrDefault = Guid.Empty Then ipComment.TreeCommentGUID = Guid.NewGuid
            Dim inspectionComment = ConvertToInspectionComment(ipComment)
            treeSurveyModel.inspectionComments.Add(inspectionComment)
          Next
          For Each photo In treeSurvey.Photos
            If photo.TreePhotoGUID.GetValueOrDefault = Guid.Empty Then photo.TreePhotoGUID = Guid.NewGuid
            treeSurveyModel.photos.Add(photo.GetAPIModel)
          Next
          For Each pestAndDisease In treeSurvey.PestAndDiseases
            If pestAndDisease.TreePestAndDiseaseGUID = Guid.Empty Then pestAndDisease.TreePestAndDiseaseGUID = Guid.NewGuid
            treeSurveyModel.pestAndDiseases.Add(pestAndDisease.GetAPIModel)
          Next
        Next
        ' Works are handled after all tree surveys of the tree are in treeModel, so they can be
        ' attached to those models. For example, a work with SurveyGUID S and no tree survey, on a
        ' tree with tree surveys A (survey S1) and B (survey S), takes B's TreeSurveyGUID.
        ' Otherwise it falls back to the tree's current tree survey.
        For Each treeWork In tree.TreeWorks
          If treeWork.TreeWorkGUID.GetValueOrDefault = Guid.Empty Then treeWork.TreeWorkGUID = Guid.NewGuid
          If treeWork.SurveyGUID <> Guid.Empty AndAlso treeWork.TreeSurveyGUID.GetValueOrDefault = Guid.Empty Then
            For Each ts In tree.TreeSurveys
              If ts.SurveyGUID = treeWork.SurveyGUID Then
                treeWork.TreeSurveyGUID = ts.TreeSurveyGUID
                Exit For
              End If
            Next
          End If
          If treeWork.TreeSurveyGUID.GetValueOrDefault = Guid.Empty Then treeWork.TreeSurveyGUID = tree.CurrentTreeSurvey.TreeSurveyGUID
          Dim workModel = treeWork.GetAPIModel
          For Each workComment In treeWork.Comments
            If workComment.TreeCommentGUID.GetValueOrDefault = Guid.Empty Then workComment.TreeCommentGUID = Guid.NewGuid
            Dim wkCommentModel = ConvertToWorkComment(workComment)
            workModel.comments.Add(wkCommentModel)
          Next
          workModel.isSaved = False
          ' bBreak records whether the work model found a tree survey model by tree survey GUID.
          ' If not, the work is matched by survey GUID. A work matching neither is not sent.
          Dim bBreak = False
          For Each workSurveyModel In treeModel.treeSurveys
            If workSurveyModel.treeSurveyGUID = workModel.treeSurveyGUID Then
              workSurveyModel.works.Add(workModel)
              bBreak = True
              Exit For
            End If
          Next
          If Not bBreak Then
            For Each workSurveyModel In treeModel.treeSurveys
              If workSurveyModel.surveyGUID = treeWork.SurveyGUID Then
                workSurveyModel.works.Add(workModel)
                bBreak = True
                Exit For
              End If
            Next
          End If
        Next
      Next
      Dim largeTreeTransfer As New List(Of webApi.Tree)
      Dim result As webApi.Site
      Dim bError As Boolean
      Dim bBatchFailed As Boolean
      Dim msg As String
      ' Above 200 trees, the trees are re-added one at a time and posted each time the list
      ' reaches 100, with the full site, surveys and area in every post. The list is then cleared.
      ' With 450 trees there are four posts of 100 here and a final post of 50 below. With exactly
      ' 300, the final post carries no trees.
      If siteModel.trees.Count > 200 Then
        Dim t As New List(Of webApi.Tree)
        For Each tree In siteModel.trees
          t.Add(tree)
        Next
        siteModel.trees.Clear()
        For Each tree In t
          siteModel.trees.Add(tree)
          If siteModel.trees.Count Mod 100 = 0 Then
            ' The progress text shows the index of the last tree in the batch, such as 99, 199 and
            ' so on.
            SetSynchStatus("Uploading survey ... " & t.IndexOf(tree).ToString)
            Await Task.Delay(250)
            result = Await ApiPostSurvey(siteModel)
            ' From each batch reply, only trees whose GUID is in the batch just sent are kept for
            ' the write-back.
            If result IsNot Nothing Then
              For Each sitetree In result.trees
                For Each batchTree In siteModel.trees
                  If sitetree.treeGUID = batchTree.treeGUID Then
                    largeTreeTransfer.Add(sitetree)
                    Exit For
                  End If
                Next
              Next
              If result.respone IsNot Nothing Then
                ' A positive success value is treated as an error. Messages from every batch are
                ' joined with new lines.
                If result.respone.success > 0 Then
                  bError = True
                  If msg > "" Then msg &= vbNewLine
                  msg &= result.respone.errorMessage
                End If
              End If
            Else
              ' Exit For leaves the failed batch in siteModel.trees, so the final post sends that
              ' batch again. Trees after it are not sent, and bBatchFailed keeps the survey
              ' unsynchronised.
              bBatchFailed = True
              Exit For
            End If
            siteModel.trees.Clear()
          End If
        Next
        result = Await ApiPostSurvey(siteModel)
      Else
        result = Await ApiPostSurvey(siteModel)
      End If
      ' The final reply is handled like a batch reply. A null final reply throws, so nothing is
      ' written back.
      If result IsNot Nothing Then
        For Each sitetree In result.trees
          For Each batchTree In siteModel.trees
            If sitetree.treeGUID = batchTree.treeGUID Then
              largeTreeTransfer.Add(sitetree)
              Exit For
            End If
          Next
        Next
        If result.respone IsNot Nothing Then
          If result.respone.success > 0 Then
            bError = True
            If msg > "" Then msg += vbNewLine
            msg &= result.respone.errorMessage
          End If
        End If
      Else
        Throw New ApplicationException("Failed to synchronise survey. Try again. If the error continues please contact support.")
      End If
      If bError Then
        .SynchronisationErrors = msg
      End If
      ' The site is updated from the last reply only.
      DBC_Site.SetAPIModel(result, .Site)
      ' The area takes its id from the reply, so the next upload updates the same area.
      If result.areas.Count > 0 Then DBC_Area.SetAPIModel(result.areas(0), area)

      ' A site not yet in ref.Sites is added, and the static reference data is saved at once.
      If .Site IsNot Nothing AndAlso ref.Sites.ItemByID(.Site.ID) Is Nothing Then
        ref.Sites.Add(.Site)
        ref.IsDirty = True
        XmlDataFile.SaveStatic(ref)
      End If
      .SiteID = .Site.ID

      ' Returned surveys are matched to local ones by survey date, surveyor user id and site id,
      ' not by GUID. Every local survey that matches is updated.
      For Each ssurvey In result.surveys
        With ssurvey
          For Each iSurvey In survey.Site.Surveys
            If .surveyDate = iSurvey.SurveyDate AndAlso
             .surveyedByUserID = iSurvey.SurveyedByUserID AndAlso
             .siteID = iSurvey.SiteID Then
              DBC_Survey.SetAPIModel(ssurvey, iSurvey)
              iSurvey.Refreshed()
            End If
          Next
        End With
      Next
      .Site.Refreshed()

      .Site.ID = result.id
      .SiteID = result.id

      If EH.IsAccordPC AndAlso .Trees Is Nothing Then Stop

      Dim bOK As Boolean = Not bBatchFailed
      ' IsLoading is held True while the reply is copied into the tree, then set back to its
      ' earlier value.
      For Each tree In .Trees
        Dim wasLoading = tree.IsLoading
        tree.IsLoading = True
        For Each treeModel In largeTreeTransfer
          If treeModel.treeGUID = tree.TreeGUID Then
            ' A saved tree takes all the server's values. An unsaved tree keeps its local values,
            ' takes the server id only if it has none, and makes the survey unsynchronised.
            If treeModel.isSaved Then
              DBC_Tree.SetAPIModel(treeModel, tree)
              tree.IsSynchronised = True
            Else
              If tree.ID = 0 Then tree.ID = treeModel.id
              bOK = False
              tree.IsSynchronised = False
            End If
            ' PostPostSurvey receives the local list, the returned list, a GUID match, a setter
            ' for matched items, and the list's AddNew cast to dfSetApiModel.
            PostPostSurvey(tree.Locations, treeModel.treeLocations,
                           Function(treeItem, apiItem) IQItem.CompareGUID(treeItem.TreeLocationGUID, apiItem.treeLocationGUID) = 0,
                           Sub(apiLocation, location)
                             DBC_TreeLocation.SetAPIModel(apiLocation, location)
                           End Sub,
                            DirectCast(AddressOf tree.Locations.AddNew, dfSetApiModel(Of TreeLocation, webApi.TreeLocation)))
            PostPostSurvey(tree.TreeAttributes, treeModel.treeAttributes,
                           Function(treeItem, apiItem) IQItem.CompareGUID(treeItem.TreeAttributeGUID, apiItem.treeAttributeGUID) = 0,
                           Sub(apiAttribute, attribute)
                             DBC_TreeAttribute.SetAPIModel(apiAttribute, attribute)
                           End Sub,
                           DirectCast(AddressOf tree.TreeAttributes.AddNew, dfSetApiModel(Of TreeAttribute, webApi.TreeAttribute)))
            For Each treeSurvey In tree.TreeSurveys
              For Each treeSurveyModel In treeModel.treeSurveys
                ' Tree surveys are matched by GUID and follow the same saved or unsaved rules as
                ' trees.
                If treeSurveyModel.treeSurveyGUID = treeSurvey.TreeSurveyGUID Then
                  If treeSurveyModel.isSaved Then
                    DBC_TreeSurvey.SetAPIModel(treeSurveyModel, treeSurvey)
                    treeSurvey.IsSynchronised = True
                  Else
                    If treeSurvey.ID = 0 Then treeSurvey.ID = treeSurveyModel.id
                    If EH.IsAccordPC AndAlso treeSurvey.ID <> treeSurveyModel.id Then Stop
                    bOK = False
                    treeSurvey.IsSynchronised = False
                  End If
                  ' Inspection comments, risk comments and pest and disease records only take the
                  ' server id, matched by GUID.
                  For Each comment In treeSurveyModel.inspectionComments
                    For Each _comment In treeSurvey.InspectionComments
                      If comment.treeSurveyInspectionCommentGUID = _comment.TreeCommentGUID Then
                        _comment.ID = comment.id
                      End If
                    Next
                  Next
                  For Each riskComment In treeSurveyModel.riskComments
                    For Each comment In treeSurvey.RiskComments
                      If riskComment.treeSurveyRiskCommentGUID = comment.TreeCommentGUID Then
                        comment.ID = riskComment.id
                      End If
                    Next
                  Next

                  ' Each returned work is found in the tree's TreeWorks by GUID, so a work listed
                  ' under any tree survey updates the same local work.
                  For Each work In treeSurveyModel.works
                    For Each _work In tree.TreeWorks
                      If work.treeWorkGUID = _work.TreeWorkGUID Then
                        If work.isSaved Then
                          DBC_TreeWork.SetAPIModel(work, _work)
                          _work.IsSynchronised = True
                        Else
                          If _work.ID = 0 Then _work.ID = work.id
                          bOK = False
                          _work.IsSynchronised = False
                        End If
                        For Each _comment In work.comments
                          For Each comment In _work.Comments
                            If _comment.treeWorkCommentGUID = comment.TreeCommentGUID Then
                              comment.ID = _comment.id
                            End If
                          Next
                        Next
                      End If
                    Next
                  Next
                  For Each photoModel In treeSurveyModel.photos
                    For Each photo In treeSurvey.Photos
                      If photo.TreePhotoGUID = photoModel.treePhotoGUID Then
                        DBC_TreePhoto.SetAPIModel(photoModel, photo)
                        ' After the photo record is updated, its local file is moved to the shared
                        ' file name. This happens only when the file exists, a shared folder is
                        ' set, and the two paths differ ignoring case. File.Move throws if the
                        ' target file already exists.
                        If IO.File.Exists(photo.LocalPhotoFileName) AndAlso
                            Not String.IsNullOrEmpty(aESettings.Settings.SharedPhotoFolder) Then
                          Dim oldPath = photo.LocalPhotoFileName
                          Dim newPath = photo.SharedPhotoFileName
                          If StrComp(oldPath, newPath, CompareMethod.Text) <> 0 Then System.IO.File.Move(oldPath, newPath)
                        End If
                      End If
                    Next
                  Next
                  For Each pestAndDiseaseModel In treeSurveyModel.pestAndDiseases
                    For Each pestAndDisease In treeSurvey.PestAndDiseases
                      If pestAndDiseaseModel.treePestAndDiseaseGUID = pestAndDisease.TreePestAndDiseaseGUID Then
                        pestAndDisease.ID = pestAndDiseaseModel.id
                      End If
                    Next
                  Next
                End If
              Next
            Next
            ' Only the first returned tree with this GUID is used.
            Exit For
          End If
        Next
        tree.IsLoading = wasLoading
      Next
      ' True only if every batch was posted and every returned tree, tree survey and work was saved.
      .IsSynchronised = bOK
      ' The condition is always True, so the survey is saved to file after every upload, bulk or
      ' not, with True as the second argument.
      If Not bulkUpload Or True Then XmlDataFile.SaveSurveyToFile(survey, True)
      Return survey
    End With
  End Function

End Class
