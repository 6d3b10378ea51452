' Wraps a late-bound Excel Name object so its address, column, row, scope and sheet can be shown
' and bound, and offers a command that moves the name between workbook and worksheet scope. Each
' instance is built from a Name and adds itself to a list it shares with its siblings. Initialise
' copies the Name's values into properties, so they stay the same until Initialise runs again. The
' swap command uses the shared list to delete every matching name, then recreates each one at the
' other scope and reads it again through Initialise.
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.Interaction
Imports System.Net.WebRequestMethods
Imports System.ComponentModel
Imports System.Linq.Expressions

Partial Public Class ArbExcel
    Partial Public Class ArbEvolveExcelOutput

        Partial Public Class NamedRange
            Inherits BaseItem

            ''' <summary>
            ''' The constructor replaces this with the caller's list, so every range built with that
            ''' list can see the others. The swap command searches it for entries with the same
            ''' name.
            ''' </summary>
            Private Col As New List(Of NamedRange)

            Public Sub New(excelName As Object, rangeList As List(Of NamedRange))
                Initialise(excelName)
                rangeList.Add(Me)
                Me.Col = rangeList
            End Sub

            Private Sub Initialise(excelName As Object)
                Me.ob = excelName
                Me.NamedRangeName = excelName.Name
                Me.RefersToName = excelName.RefersTo
                ' Reading RefersToRange fails for names that do not point at cells. The empty
                ' Catch then leaves the address, row, sheet and scope at their earlier values, and
                ' construction carries on.
                Try
                    Me.Range = excelName.RefersToRange
                    Me.wkst = Me.Range.Worksheet
                    Me.ExcelAddress = excelName.RefersToRange.Address
                    ' An absolute address such as $B$7 splits on $ into an empty piece, B and 7,
                    ' so index 1 is the column letter and index 2 the row. For $B$7:$C$9, index 2
                    ' is "7:", which is not numeric, so Row is not set.
                    Me.ColumnLetter = Me.ExcelAddress.Split("$")(1)
                    If IsNumeric(Me.ExcelAddress.Split("$")(2)) Then Me.Row = Me.ExcelAddress.Split("$")(2)
                    Me.ParentName = excelName.Parent.Name
                    ' A sheet-level name's Parent is that sheet, so the two names match. Example:
                    ' a workbook-level name Rate that refers to Sheet1!$B$7 has a Parent name that
                    ' differs from Sheet1, giving True and WorksheetName Sheet1.
                    _IsWorkbookScope = Me.ParentName <> Me.wkst.Name
                    If _IsWorkbookScope Then Me.WorksheetName = Me.wkst.Name
                Catch
                End Try
                OnPropertyChanged("")
            End Sub
            Public Overrides ReadOnly Property Summary As String
                Get
                    ' Empty when the name did not resolve to a range during Initialise.
                    Return Me.ExcelAddress
                End Get
            End Property

            Public Property wkst As Object
            Public Property Range As Object
            Public OriginalColour As Nullable(Of Double)
            Private Property NamedRangeName As String
            Private Property RefersToName As String
            Public Property ColumnLetter As String
            Public Property Row As Integer
            Public Property ExcelAddress As String
            Public Property ParentName As String
            Public Property WorksheetName As String

            Public ob As Object

            Private _IsWorkbookScope As Boolean
            Public ReadOnly Property IsWorkbookScope As Boolean
                Get
                    Return _IsWorkbookScope
                End Get
            End Property

            Private _SwapScopeCommand As RelayCommand = New RelayCommand(Sub()

                                                                             Dim _NamedRangeName As String = Me.ob.Name
                                                                             Dim _RefersToName As String = Me.ob.RefersTo
                                                                             Dim _Parent As Object = Me.ob.Parent
                                                                             If Me.ob.Name.Contains("!") Then _Parent = _Parent.Parent

                                                                             ' Deleting and re-adding happen in separate passes.
                                                                             ' That way every matching name, at either scope, is
                                                                             ' gone before any is added again, so a new name
                                                                             ' never clashes with one that still exists.
                                                                             Dim DeletedRanges As New List(Of NamedRange)
                                                                             For Each xxx In Me.Col
                                                                                 ' Matches the exact name or a sheet-qualified form
                                                                                 ' of it, e.g. Sheet1!Rate when the name is Rate.
                                                                                 If xxx.NamedRangeName = _NamedRangeName OrElse
                                                                                 xxx.NamedRangeName.EndsWith("!" & _NamedRangeName) Then
                                                                                     xxx.ob.Delete
                                                                                     DeletedRanges.Add(xxx)
                                                                                 End If
                                                                             Next

                                                                             For Each xxx In DeletedRanges
                                                                                 If xxx.NamedRangeName = _NamedRangeName OrElse
                                                                                 xxx.NamedRangeName.EndsWith("!" & _NamedRangeName) Then
                                                                                     ' Removes any sheet prefix: Sheet1!Rate gives Rate.
                                                                                     Dim baseName As String = xxx.NamedRangeName.Substring(xxx.NamedRangeName.LastIndexOf("!") + 1)
                                                                                     If xxx.IsWorkbookScope Then
                                                                                         ' A workbook-scoped entry is added to its sheet's
                                                                                         ' Names with its stored RefersTo, so it becomes
                                                                                         ' sheet-scoped but points at the same cells.
                                                                                         ' Initialise on the new Name then sets
                                                                                         ' IsWorkbookScope to False.
                                                                                         xxx.wkst.Names.Add(baseName, xxx.RefersToName)
                                                                                         xxx.Initialise(xxx.wkst.Names(baseName))
                                                                                     Else
                                                                                         ' A sheet-scoped entry is added to wkst.Parent, the
                                                                                         ' workbook, so Initialise then finds it
                                                                                         ' workbook-scoped.
                                                                                         xxx.wkst.Parent.Names.Add(baseName, xxx.RefersToName)
                                                                                         xxx.Initialise(xxx.wkst.Parent.Names(baseName))
                                                                                     End If
                                                                                 End If
                                                                             Next

                                                                         End Sub)

            Public ReadOnly Property SwapScopeCommand As RelayCommand
                Get
                    Return _SwapScopeCommand
                End Get
            End Property

        End Class

        ''' <summary>
        ''' Holds only a pair of integer bounds, and nothing in this code reads or sets them.
        ''' </summary>
        Public Class XlItalics
            Public FromPoint As Integer
            Public ToPoint As Integer
        End Class

    End Class

End Class
