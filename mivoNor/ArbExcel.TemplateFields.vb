' Setting the search text refreshes a filtered view over ExcelFields, which keeps columns whose
' Description or NamedRange contains that text, ignoring case.
Partial Public Class ArbExcel
    Partial Public Class ArbEvolveExcelOutput
        Partial Public Class wsColumns
#Region "Template Fields Window"


            Public Property SearchTemplateFields() As String
                Get
                    Return _SearchTemplateFields
                End Get
                Set(ByVal value As String)
                    _SearchTemplateFields = value
                    ' Refresh re-runs the filter at once; on the first set, reading FieldsView
                    ' also builds the view.
                    FieldsView.Refresh()
                End Set
            End Property
            Public ReadOnly Property FieldsView() As System.ComponentModel.ICollectionView
                Get
                    ' The view is built and given its filter only once. GetDefaultView returns the
                    ' collection's shared default view, so the filter affects every binding using
                    ' it.
                    If _view Is Nothing Then
                        _view = System.Windows.Data.CollectionViewSource.GetDefaultView(ExcelFields)

                        _view.Filter = Function(item)
                                           Dim oColumn As OutputColumn = DirectCast(item, OutputColumn)
                                           If String.IsNullOrEmpty(SearchTemplateFields) = True Then Return True '' if search is blank then return

                                           ' Both sides are lowercased, so "name" matches a
                                           ' NamedRange of "ClientName".
                                           Dim strFilter As String = SearchTemplateFields.ToLower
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
