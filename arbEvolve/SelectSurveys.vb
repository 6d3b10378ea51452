' Concrete list dialogs: a checked list of surveys other than the current one, a single-choice
' list of sheet names and a single-choice list of attributes. Each returns an empty SummaryText.
Imports evriLio
Imports mivoNor

''' <summary>
''' Select survey/surveys to display
''' </summary>
Public Class SelectSurveysVM
    Inherits BaseCheckedListMDIVM(Of Survey)

    Public Sub New(title As String)
        MyBase.New(title, 500, 350)
        Me.ShowChecked = True
        LoadData()
    End Sub

    Public Overrides ReadOnly Property SummaryText As String
        Get
            Return ""
        End Get
    End Property

    Private Sub LoadData()

        Dim c As SelectableObject(Of Survey).Collection = New SelectableObject(Of Survey).Collection

        ' Each survey is wrapped in a SelectableObject, and the current survey is skipped by
        ' reference comparison.
        For Each o As Survey In MainControllerVM.ViewModel.Surveys
            ' We don't include the current survey in the list
            If o IsNot MainControllerVM.ViewModel.CurrentSurvey Then
                c.Add(New SelectableObject(Of Survey) With {.Item = o})
            End If
        Next

        Me.Items = c

    End Sub

End Class

Public Class SelectSheetVM
    Inherits BaseListMDIVM(Of String)

    Public Sub New(title As String, sheets As List(Of String))
        MyBase.New(title, 500, 350)
        Me.ShowChecked = False
        LoadData(sheets)
    End Sub

    Public Overrides ReadOnly Property SummaryText As String
        Get
            Return ""
        End Get
    End Property

    Private Sub LoadData(sheets As List(Of String))

        ' The caller's list is assigned as it is, not copied, so later changes to it show in
        ' Items.
        Me.Items = sheets

    End Sub

End Class

Public Class SelectAttribute
    Inherits BaseListMDIVM(Of mivoNor.Attribute)

    Public Sub New()
        ' The one-argument base constructor sizes this dialog 250 wide by 350 high.
        MyBase.New("Select Attribute to Export")
        Me.ShowChecked = False
    End Sub

    Public Overrides ReadOnly Property SummaryText As String
        Get
            Return ""
        End Get
    End Property

End Class
