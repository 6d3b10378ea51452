''' <summary>
''' Describes one report choice built on DBC_Report: type flags, template-derived properties, two
''' commands and export hooks. Running and editing are left to whoever handles the Run and Edit
''' events raised by the commands. Excel export calls a dsExport delegate with this report and a
''' status callback, either directly or on an InstantBackgroundWorker after storing both in fields.
''' Description and Key read and write the base class's ReportDescription and ReportKey, so the XML
''' engine reads and writes the same values.
''' </summary>
Public Class Report
    Inherits DBClasses.DBC_Report


    Public Class Collection
        Inherits DBClasses.DBC_Report.Collection

    End Class

#Region "Buttons"
    ''' <summary>
    ''' The command does no work itself; it only raises Run with this report as sender.
    ''' </summary>
    Public Property RunReportCommand As RelayCommand = New RelayCommand(
        Sub()
            RaiseEvent Run(Me, New EventArgs)
        End Sub)
    Public Event Run(sender As Object, e As EventArgs)

#End Region

#Region "Selected Report Type"

#Region "CAD Drawings"
    ''' <summary>
    ''' These type flags are plain stored values with no change notification, and nothing here keeps
    ''' them mutually exclusive.
    ''' </summary>
    Private _IsCAD As Boolean
    Public Property IsCAD As Boolean
        Get
            Return _IsCAD
        End Get
        Set(value As Boolean)
            _IsCAD = value
        End Set
    End Property
#End Region

#Region "Key Tree"

    Private _IsKeyTree As Boolean
    Public Property IsKeyTree As Boolean
        Get
            Return _IsKeyTree
        End Get
        Set(value As Boolean)
            _IsKeyTree = value
        End Set
    End Property
#End Region

#Region "Excel Report"

    Private _IsExcel As Boolean
    Public Property IsExcel As Boolean
        Get
            Return _IsExcel
        End Get
        Set(value As Boolean)
            _IsExcel = value
        End Set
    End Property


#End Region

#Region "Excel Sync"
    Private _IsSynch As Boolean

    Public Property IsSynch As Boolean
        Get
            Return _IsSynch
        End Get
        Set(value As Boolean)
            _IsSynch = value
        End Set
    End Property

#End Region

#Region "Excel Merge"
    Private _IsMerge As Boolean

    Public Property IsMerge As Boolean
        Get
            Return _IsMerge
        End Get
        Set(value As Boolean)
            _IsMerge = value
        End Set
    End Property

#End Region

#Region "Excel Ergo Import"
    Private _IsImport As Boolean

    Public Property IsImport As Boolean
        Get
            Return _IsImport
        End Get
        Set(value As Boolean)
            _IsImport = value
        End Set
    End Property

#End Region

#Region "Charts/Graphs"
#End Region

#Region "Risk Assessment"
    Private _IsRiskAssessment As Boolean

    Public Property IsRiskAssessment As Boolean
        Get
            Return _IsRiskAssessment
        End Get
        Set(value As Boolean)
            _IsRiskAssessment = value
        End Set
    End Property

#End Region
#Region "Word"


    Private _IsWord As Boolean
    ''' <summary>
    ''' true for any word document report
    ''' </summary>
    Public Property IsWord As Boolean
        Get
            Return _IsWord
        End Get
        Set(value As Boolean)
            _IsWord = value
        End Set
    End Property


#End Region

#End Region

    ''' <summary>
    ''' Defaults to True and, unlike the type flags, notifies bindings when set.
    ''' </summary>
    Private _ShowReport As Boolean = True
    Public Property ShowReport As Boolean
        Get
            Return _ShowReport
        End Get
        Set(value As Boolean)
            _ShowReport = value
            OnPropertyChanged("ShowReport")
        End Set
    End Property


    ''' <summary>
    ''' Like RunReportCommand, this only raises Edit with this report as sender.
    ''' </summary>
    Public ReadOnly Property EditTemplateCommand As RelayCommand = New RelayCommand(
    Sub()
        RaiseEvent Edit(Me, New EventArgs)
    End Sub)

    Public Event Edit(sender As Object, e As EventArgs)

    ''' <summary>
    ''' An empty TemplateFile gives False. Otherwise the template's folder must end in "\works",
    ''' ignoring case: "C:\T\Works\a.dotx" has folder "C:\T\Works" and gives True.
    ''' </summary>
    Public ReadOnly Property IsWorksOnly As Boolean
        Get
            If TemplateFile = "" Then Return False
            Return IO.Path.GetDirectoryName(TemplateFile).ToLower.EndsWith("\Works".ToLower)
        End Get
    End Property
    ''' <summary>
    ''' A report with no template file counts as estate-wide, so it is never works-only.
    ''' </summary>
    Public ReadOnly Property IsEstateWide As Boolean
        Get
            Return TemplateFile = ""
        End Get
    End Property


    ''' <summary>
    ''' For "C:\T\Works\a.dotx" this gives "a".
    ''' </summary>
    Public ReadOnly Property TemplateName As String
        Get
            Return IO.Path.GetFileNameWithoutExtension(TemplateFile)
        End Get

    End Property

    ''' <summary>
    ''' These fields carry the delegate and status from ExportToExcelAsync to the worker. A second
    ''' async call made before the first runs replaces them.
    ''' </summary>
    Private _export As dsExport
    Private _status As ArbExcel.dsUpdateStatus
    Public Sub ExportToExcelAsync(export As dsExport, status As ArbExcel.dsUpdateStatus)
        _export = export
        _status = status
        ' Both AddressOf ExportToExcel arguments bind by delegate signature: one to the
        ' parameterless overload as the work, one to the Exception overload, which logs a non-null
        ' error.
        Dim worker As New InstantBackgroundWorker("ExportToExcelAsync", AddressOf ExportToExcel, AddressOf ExportToExcel)
        worker.Start()

    End Sub
    Public Sub ExportToExcel()
        _export(Me, _status)
    End Sub
    Private Sub ExportToExcel(ex As Exception)
        If ex IsNot Nothing Then EH.Log(ex)
    End Sub

    ''' <summary>
    ''' Synchronous form: it uses the arguments directly and leaves the stored fields alone.
    ''' </summary>
    Public Sub ExportToExcel(export As dsExport, status As ArbExcel.dsUpdateStatus)
        export(Me, status)
    End Sub

    Public Delegate Sub dsExport(rpt As Report, status As ArbExcel.dsUpdateStatus)

    ''' <summary>
    ''' Background work of a Word report: the program's view model merges the current survey into
    ''' this template.
    ''' </summary>
    Public Sub RunAsyncReport()
        MainArbEvolve.ViewModel.RunWordReport(Me)
    End Sub


#Region "XMLEngine Realization"
    ''' <summary>
    ''' Description notifies bindings when set, but Key does not.
    ''' </summary>
    Public Overrides ReadOnly Property XMLGroupName As String = "Report"
    Public Overrides Property Description As String
        Get
            Return ReportDescription
        End Get
        Set(value As String)
            ReportDescription = value
            OnPropertyChanged("Description")
        End Set
    End Property
    Public Overrides ReadOnly Property Prefix As String = "Rpt"
    Public Overrides Property Key As String
        Get
            Return ReportKey

        End Get
        Set(value As String)
            ReportKey = value
        End Set
    End Property

#End Region
End Class
