' Declares the state fields of the nested wsColumns partial class: search template text, a
' collection view, missing column text and a list of output worksheets.
Imports System.ComponentModel
Imports System.Data.OleDb
Imports System.Collections.ObjectModel
Imports mivoNor.ArbExcel

Partial Public Class ArbExcel


    Partial Public Class ArbEvolveExcelOutput


        Partial Public Class wsColumns

            Private _SearchTemplateFields As String
            Private _view As System.ComponentModel.ICollectionView
            Public MissingColumns As String
            ''' <summary>
            ''' This field has no initializer, so it is Nothing until something assigns a list.
            ''' </summary>
            Public OutputWorksheets As List(Of OutputWorksheet)
        End Class

    End Class

End Class
