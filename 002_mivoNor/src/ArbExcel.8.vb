Partial Public Class ArbExcel
    Partial Public Class ArbEvolveExcelOutput
        Partial Public Class wsColumns
#Region "Properties"

            Public Property TreeNo As OutputColumn
            Public Property TreeID As OutputColumn
            Public Property TreeGUID As OutputColumn
            Public Property TreePrefix As OutputColumn
            Public Property TagNo As OutputColumn
            Public Property TPONo As OutputColumn
            Public Property Species As OutputColumn
            Public Property Species_Botanical As OutputColumn
            Public Property Species_Common As OutputColumn
            Public Property Height As OutputColumn
            Public Property Height_xM As OutputColumn
            ''' <summary>
            ''' RCS_N to RCS_NW are the eight compass points, clockwise from north.
            ''' </summary>
            Public Property RCS As OutputColumn
            Public Property RCS_KS As OutputColumn
            Public Property RCS_WKT As OutputColumn
            Public Property RCS_N As OutputColumn
            Public Property RCS_NE As OutputColumn
            Public Property RCS_E As OutputColumn
            Public Property RCS_SE As OutputColumn
            Public Property RCS_S As OutputColumn
            Public Property RCS_SW As OutputColumn
            Public Property RCS_W As OutputColumn
            Public Property RCS_NW As OutputColumn
            Public Property CH As OutputColumn
            Public Property CH_KS As OutputColumn
            Public Property CB As OutputColumn
            Public Property CB_Height As OutputColumn
            Public Property CB_Height_KS As OutputColumn
            Public Property CB_Direction As OutputColumn
            Public Property CB_Direction_KS As OutputColumn
            Public Property Age As OutputColumn
            Public Property AgeCategory As OutputColumn
            Public Property Physiology As OutputColumn
            Public Property Comments As OutputColumn
            Public Property Category As OutputColumn
            Public Property CategoryList As OutputColumn
            Public Property RetainedList As OutputColumn
            Public Property TreeTypesList As OutputColumn
            Public Property RemovedList As OutputColumn
            Public Property CommentsList As OutputColumn
            Public Property WorksList As OutputColumn
            Public Property RPA As OutputColumn
            Public Property RPARadius As OutputColumn
            Public Property RootPlateRadius As OutputColumn
            Public Property RPAIncursionPct As OutputColumn
            Public Property RPAIncursions As OutputColumn
            Public Property GroupRPA As OutputColumn
            Public Property CanopyArea As OutputColumn
            Public Property CanopyRadius As OutputColumn
            Public Property TreeVolume As OutputColumn
            Public Property TreeSize As OutputColumn
            Public Property Location As OutputColumn
            Public Property LocationGPS As OutputColumn
            Public Property LocationGPS_E As OutputColumn
            Public Property LocationGPS_N As OutputColumn
            Public Property OSGridRef As OutputColumn
            Public Property GPSOffset As OutputColumn
            Public Property What3Words As OutputColumn
            Public Property IsOffsite As OutputColumn
            Public Property Stem As OutputColumn
            Public Property Stems As OutputColumn
            Public Property Stem1 As OutputColumn
            Public Property Stem2 As OutputColumn
            Public Property Stem3 As OutputColumn
            Public Property Stem4 As OutputColumn
            Public Property Stem5 As OutputColumn
            Public Property DBh As OutputColumn
            Public Property Structural As OutputColumn
            Public Property Potential As OutputColumn
            Public Property TreeCount As OutputColumn
            Public Property UltimateHeight As OutputColumn
            Public Property Cultural As OutputColumn
            Public Property SoilCondition As OutputColumn
            Public Property Quality As OutputColumn
            Public Property Value As OutputColumn
            Public Property BatRoost As OutputColumn
            Public Property WaterDemand As OutputColumn
            Public Property DistanceToBuilding As OutputColumn
            Public Property DistanceToTarget As OutputColumn
            Public Property Ownership As OutputColumn
            Public Property JustifiableRemoval As OutputColumn
            Public Property TreeStatus As OutputColumn
            Public Property TreePlanted As OutputColumn
            Public Property TreeRemoved As OutputColumn
            Public Property KeyArbFeature As OutputColumn
            Public Property ProbableAge As OutputColumn
            Public Property Road As OutputColumn
            Public Property HeightToLive As OutputColumn
            Public Property CrownMissing As OutputColumn
            Public Property CrownDieBack As OutputColumn
            Public Property CrownLightExposure As OutputColumn
            Public Property SafeRemainingLifeExpectancy As OutputColumn
            Public Property IsRestrictedRooting As OutputColumn
            Public Property GroundCover As OutputColumn
            Public Property CAVATValue As OutputColumn
            Public Property Target As OutputColumn
            Public Property HRFailure As OutputColumn
            Public Property HRSize As OutputColumn
            Public Property HRTarget As OutputColumn
            Public Property HazardRating As OutputColumn
            Public Property HazardRatingText As OutputColumn
#End Region

#Region "Template Fields Window"


            Public Property ExcelFields As OutputColumn.Collection

            Public Property SearchTemplateFields() As String
                Get
                    Return _SearchTemplateFields
                End Get
                Set(ByVal value As String)
                    _SearchTemplateFields = value
                    ' Filter only reruns on Refresh, so each change to the search text must come
                    ' through this setter. The setter reads FieldsView, so it can be the call that
                    ' builds the view.
                    FieldsView.Refresh()
                End Set
            End Property
            Public ReadOnly Property FieldsView() As System.ComponentModel.ICollectionView
                Get
                    If _view Is Nothing Then
                        ' The view is built once, on first read, over whatever ExcelFields holds
                        ' then. ExcelFields must be assigned before anything reads FieldsView or
                        ' sets SearchTemplateFields; replacing the collection later leaves the
                        ' view and its filter on the old one.
                        _view = System.Windows.Data.CollectionViewSource.GetDefaultView(ExcelFields)

                        _view.Filter = Function(item)
                                           ' Every item in ExcelFields must be an OutputColumn, or
                                           ' this cast throws while the view filters.
                                           Dim oColumn As OutputColumn = DirectCast(item, OutputColumn)
                                           ' Null or empty search shows every field.
                                           If String.IsNullOrEmpty(SearchTemplateFields) = True Then Return True '' if search is blank then return

                                           ' Both sides are lower-cased, so matching ignores case:
                                           ' "rpa" finds a field whose named range is "RPARadius".
                                           Dim strFilter As String = SearchTemplateFields.ToLower
                                           ' A field shows if the text is found anywhere in its
                                           ' Description or its NamedRange; a match on either is
                                           ' enough.
                                           If oColumn.Description.ToLower.Contains(strFilter) = True Then Return True
                                           If oColumn.NamedRange.ToLower.Contains(strFilter) = True Then Return True

                                           Return False
                                       End Function

                    End If
                    Return _view
                End Get
            End Property

#End Region '' Template Fields Window

        End Class

    End Class
End Class
