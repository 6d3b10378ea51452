' Sets up the main window: it reads command-line switches, backs up or recovers the per-user
' settings file, restores the window placement, and hands itself to the main controller view
' model. Raw WM_TOUCH messages reach a window hook and are turned into WPF touch input through one
' emulated touch device per contact ID. On close it pushes any pending text box edit, saves the
' current survey, the window placement and the settings. It also keeps the title in step with the
' current survey. TreeInputList links a list of tree inputs to a Tree and tells bound views when
' it was reset.
Imports devDept.Eyeshot
Imports mivoNor
Imports mivoNor.ArbExcel
Imports System
Imports System.IO
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.ComponentModel
Imports System.Threading.Thread
Imports System.Runtime.InteropServices
Imports evriLio


Partial Public Class MainControllerVM
    Inherits BaseVM
    Implements IViewModel
    Private Enum Views
        SurveyList
        RiskAssessment
        TreeList
        SurveyReports
        SetUp
        IssueLogs
        TemplateEdit
    End Enum

End Class

''' <summary>
''' A plain List raises no events when items are added or removed, so code that changes its contents
''' must call Refilled for bound views to update.
''' </summary>
Public Class TreeInputList
    Inherits List(Of TreeInput)
    Implements INotifyPropertyChanged, Specialized.INotifyCollectionChanged

    Private _tree As Tree
    ''' <summary>
    ''' Every item gets the new tree before any item's TreeUpdated runs, so each item already sees
    ''' its siblings on the same tree. The tree is then pointed back at this list. Assigning Nothing
    ''' still clears and notifies each item but sets no back-link.
    ''' </summary>
    Public Property Tree As Tree
        Get
            Return _tree
        End Get
        Set(value As Tree)
            _tree = value
            For Each item As TreeInput In Me
                item._tree = value
            Next
            For Each item As TreeInput In Me
                item.TreeUpdated()
            Next
            If value IsNot Nothing Then
                value.TreeInputs = Me
            End If
        End Set
    End Property

    Public Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged
    Public Event CollectionChanged As Specialized.NotifyCollectionChangedEventHandler Implements Specialized.INotifyCollectionChanged.CollectionChanged

    ''' <summary>
    ''' The list is refilled in place, so the views bound to it are told it was reset.
    ''' </summary>
    Public Sub Refilled()
        ' A Reset carries no item lists, so one event covers any amount of refilling.
        RaiseEvent CollectionChanged(Me, New Specialized.NotifyCollectionChangedEventArgs(Specialized.NotifyCollectionChangedAction.Reset))
    End Sub

End Class

Public Class MainWindow

    ''' <summary>
    ''' Set by the "/updated" switch during construction.
    ''' </summary>
    Public Shared InitialiseDisplayMessage As String

    ' Value Information
    Public Const WM_TOUCH As Integer = &H240

    ''' <summary>
    ''' Maps each touch contact ID to its emulator. An entry is added the first time an ID is seen
    ''' and removed when that contact reports up.
    ''' </summary>
    Private _devices As New Dictionary(Of Integer, TouchDeviceEmulator)

    ''' <summary>
    ''' Bit flags of a TOUCHINPUT's dwFlags, tested with And in HandleTouch.
    ''' </summary>
    Public Const TOUCHEVENTF_MOVE As Integer = &H1
    Public Const TOUCHEVENTF_DOWN As Integer = &H2
    Public Const TOUCHEVENTF_UP As Integer = &H4
    Public Const TOUCHEVENTF_INRANGE As Integer = &H8
    Public Const TOUCHEVENTF_PRIMARY As Integer = &H10
    Public Const TOUCHEVENTF_NOCOALESCE As Integer = &H20
    Public Const TOUCHEVENTF_PEN As Integer = &H40
    Public Const TOUCHEVENTF_PALM As Integer = &H80

    <DllImport("user32", EntryPoint:="RegisterTouchWindow")>
    Public Shared Function RegisterTouchWindow(ByVal hWnd As IntPtr, ByVal flags As TouchWindowFlag) As Boolean
    End Function

    <DllImport("user32", EntryPoint:="GetTouchInputInfo")>
    Public Shared Function GetTouchInputInfo(ByVal hTouchInput As IntPtr, ByVal cInputs As Integer, <[In](), Out()> ByVal pInputs As devDept.Eyeshot.MultiTouch.Interop.TOUCHINPUT(), ByVal cbSize As Integer) As Boolean
    End Function

    <DllImport("user32", EntryPoint:="CloseTouchInputHandle")>
    Public Shared Sub CloseTouchInputHandle(ByVal lParam As IntPtr)
    End Sub

    Private Shared appGuid As String = "da6c80ba-7268-4af6-8873-b7357701dafd"

    ''' <summary>
    ''' A failure anywhere in this constructor is logged rather than rethrown, so the window is
    ''' still created.
    ''' </summary>
    Public Sub New()
        Try
            InitializeComponent()
            ' "/update" runs the version update and then ends the process at once, before any
            ' window is shown.
            For Each s As String In System.Environment.GetCommandLineArgs()
                Select Case s
                    Case "/updated"
                        InitialiseDisplayMessage = "arbEvolve has been updated"
                    Case "/update"
                        MainControllerVM.UpdateVersion()
                        End

                End Select
            Next


            If My.Computer.Name.StartsWith("ACW") Then
                mivoNor.BindingErrorTraceListener.SetTrace()
            End If


            If My.Computer.Name.StartsWith("ACL") Then
                BindingErrorTraceListener.SetTrace()
            End If

            Try
                ' Opening the configuration or reading a setting makes a corrupt user settings
                ' file fail here with ConfigurationErrorsException rather than later.
                Dim UserConfiguration As System.Configuration.Configuration = System.Configuration.ConfigurationManager.OpenExeConfiguration(System.Configuration.ConfigurationUserLevel.PerUserRoamingAndLocal)
                Dim updated As Boolean = My.Settings.PrivateSettingsNeedUpdating
                ' The old backup is deleted before the copy because File.Copy will not overwrite,
                ' so the backup is always the last file that loaded.
                Dim bs = UserConfiguration.FilePath & ".backup"
                If IO.File.Exists(bs) Then IO.File.Delete(bs)
                If IO.File.Exists(UserConfiguration.FilePath) Then
                    IO.File.Copy(UserConfiguration.FilePath, bs)
                End If
            Catch ex As System.Configuration.ConfigurationErrorsException
                ' The corrupt file is kept under its name plus a yyyyMMddHHmmss suffix. The backup
                ' is renamed into its place and the settings reloaded. A failed restore is
                ' ignored, and startup continues.
                My.Computer.FileSystem.RenameFile(ex.Filename, IO.Path.GetFileName(ex.Filename) & "." & Now.ToString("yyyyMMddHHmmss"))
                Dim bs = ex.Filename & ".backup"
                Try
                    If IO.File.Exists(bs) Then
                        My.Computer.FileSystem.RenameFile(bs, IO.Path.GetFileName(ex.Filename))
                        My.Settings.Reload()
                    End If
                Catch ex1 As Exception
                End Try
            End Try

            ' A single screen narrower than 1400 pixels gets a maximised window. Otherwise the
            ' saved size, location and state are restored.
            If Forms.Screen.AllScreens.Length = 1 AndAlso My.Computer.Screen.Bounds.Width < 1400 Then
                Me.WindowState = WindowState.Maximized
            Else
                ACUtilities.LoadForm(Me, My.Settings.MainScreenSize, My.Settings.MainScreenLocation, My.Settings.MainScreenState)
            End If
            ' The controller must be initialised before its ViewModel is read. Assigning the
            ' WithEvents field connects viewModel_PropertyChanged.
            MainControllerVM.Initialise(Me)
            ViewModel = MainControllerVM.ViewModel
        Catch ex As Exception
            mivoNor.EH.Log(ex)
        End Try
    End Sub
    ''' <summary>
    ''' The window handle only exists from this point, so the message hook and the touch
    ''' registration cannot be done in the constructor.
    ''' </summary>
    Protected Overrides Sub OnSourceInitialized(ByVal e As EventArgs)
        MyBase.OnSourceInitialized(e)
        Dim hwndParent As System.Windows.Interop.HwndSource = TryCast(PresentationSource.FromVisual(Me), System.Windows.Interop.HwndSource)
        hwndParent.AddHook(AddressOf WndProc)
        Dim hwndSource As System.Windows.Interop.HwndSource = PresentationSource.FromDependencyObject(Me)
        If hwndSource IsNot Nothing Then
            ' Registering the window makes Windows send it WM_TOUCH messages, which the hook added
            ' above receives.
            RegisterTouchWindow(hwndSource.Handle, TouchWindowFlag.WantPalm)
        Else
            Throw New Exception("Unable to find the parent element host.")
        End If
    End Sub

    ''' <summary>
    ''' Returns 1 for WM_TOUCH. Every other message passes through with handled left unchanged.
    ''' </summary>
    Private Function WndProc(ByVal hwnd As IntPtr, ByVal msg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr, ByRef handled As Boolean) As IntPtr
        Dim lret As IntPtr = IntPtr.Zero
        If msg = WM_TOUCH Then
            handled = HandleTouch(wParam, lParam)
            lret = New IntPtr(1)
        End If
        Return lret
    End Function

    Private Function HandleTouch(ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Boolean
        Dim retFlag As Boolean = False
        ' The low word of wParam holds the number of contacts, so wParam &H00010003 gives 3.
        Dim contactCount As Integer = wParam.ToInt32() And &HFFFF
        ' Allocate storage and interrogate touch frame.
        Dim touchInputs As devDept.Eyeshot.MultiTouch.Interop.TOUCHINPUT() = New devDept.Eyeshot.MultiTouch.Interop.TOUCHINPUT(contactCount - 1) {}
        ' cbSize is the size of one TOUCHINPUT structure. The handle is closed only when the read
        ' succeeds.
        If GetTouchInputInfo(lParam, contactCount, touchInputs, Runtime.InteropServices.Marshal.SizeOf(touchInputs(0))) Then
            For i As Integer = 0 To contactCount - 1
                Dim input As devDept.Eyeshot.MultiTouch.Interop.TOUCHINPUT = touchInputs(i)
                ' Touch coordinates come in hundredths of a screen pixel, so x = 51234 becomes
                ' 512.34 before it is converted to window coordinates.
                Dim pt As Point = PointFromScreen(New Point(CType(input.x, Double) * 0.01, CType(input.y, Double) * 0.01))
                ' Try to retrieve a touch device emulator keyed to the sensor device ID.
                ' If one is not found, create it.
                Dim tde As TouchDeviceEmulator = Nothing
                ' A contact ID not seen before gets a new emulator.
                If Me._devices.TryGetValue(input.dwID, tde) = False Then
                    tde = New TouchDeviceEmulator(input.dwID)
                    Me._devices.Add(input.dwID, tde)
                End If

                ' Update the position of the device.
                tde.Position = pt
                ' Report 'down'.
                If (input.dwFlags And TOUCHEVENTF_DOWN) > 0 Then
                    ' Set active source and activate the device.
                    tde.SetActiveSource(PresentationSource.FromVisual(Me))
                    Try
                        tde.Activate()
                    Catch ex As Exception

                    End Try

                    tde.ReportDown()
                    ' Report 'up'.
                ElseIf tde.IsActive AndAlso (input.dwFlags And TOUCHEVENTF_UP) > 0 Then
                    tde.ReportUp()
                    tde.Deactivate()
                    ' Removing the entry lets a later contact reuse the same ID with a fresh
                    ' emulator.
                    Me._devices.Remove(input.dwID)
                    ' Report 'move'.
                ElseIf tde.IsActive AndAlso (input.dwFlags And TOUCHEVENTF_MOVE) > 0 Then
                    tde.ReportMove()
                End If
            Next
            CloseTouchInputHandle(lParam)
            ' True marks the message as handled in WndProc.
            retFlag = True
        End If
        Return retFlag
    End Function

    ''' <summary>
    ''' A TouchDevice driven by hand: Shadows methods make its protected activate and report calls
    ''' public so HandleTouch can call them.
    ''' </summary>
    Private Class TouchDeviceEmulator
        Inherits TouchDevice

        ''' <summary>
        ''' Position in the main window's coordinates, set from PointFromScreen on each touch
        ''' message.
        ''' </summary>
        Public Position As Point

        Public Sub New(ByVal deviceId As Integer)
            MyBase.New(deviceId)
        End Sub


        ''' <summary>
        ''' The stored position is relative to the root visual, so it is transformed into
        ''' relativeTo's space when one is given. The point gets a 1 by 1 bounds and is always
        ''' reported as a Move.
        ''' </summary>
        Public Overrides Function GetTouchPoint(ByVal relativeTo As IInputElement) As TouchPoint
            ' Translate the position in the popup into coordinates relative 
            ' to ‘relativeTo’ argument.
            Dim pt As Point = Me.Position
            If relativeTo IsNot Nothing Then
                Dim root As Visual = Me.ActiveSource.RootVisual

                ' Transform from popup to relativeTo space (via screen space).
                Dim t As GeneralTransform = root.TransformToDescendant(CType(relativeTo, Visual))
                pt = t.Transform(Me.Position)
            End If

            Dim bounds = New Rect(pt, New Size(1, 1))
            Return New TouchPoint(Me, pt, bounds, TouchAction.Move)
        End Function


        Public Overrides Function GetIntermediateTouchPoints(ByVal relativeTo As IInputElement) As TouchPointCollection
            Throw New NotImplementedException()
        End Function

#Region "Exposing the protected methods on TouchDevice"

        Public Shadows Sub SetActiveSource(ByVal activeSource As PresentationSource)
            MyBase.SetActiveSource(activeSource)
        End Sub

        Public Shadows Sub Activate()
            MyBase.Activate()
        End Sub

        Public Shadows Sub ReportUp()
            MyBase.ReportUp()
        End Sub

        Public Shadows Sub ReportDown()
            MyBase.ReportDown()
        End Sub

        Public Shadows Sub ReportMove()
            MyBase.ReportMove()
        End Sub

        Public Shadows Sub Deactivate()
            MyBase.Deactivate()
        End Sub

#End Region
    End Class

    ''' <summary>
    ''' Flags passed to RegisterTouchWindow.
    ''' </summary>
    Public Enum TouchWindowFlag As UInteger
        FineTouch = 1
        WantPalm = 2
    End Enum

    ''' <summary>
    ''' On a tablet the user must confirm. Answering No cancels the close before anything is saved.
    ''' </summary>
    Private Sub MainWindow_Closing(sender As Object, e As CancelEventArgs) Handles MainWindow.Closing
        Try
            If XmlDataFile.IsTablet AndAlso EH.MsgBox("Do you want to close arbEvolve?", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.No Then
                e.Cancel = True
                Exit Sub
            End If
            ' A TextBox binding normally updates its source on lost focus, so without this the
            ' last edit in the focused box would not reach the data before saving.
            Dim f = FocusManager.GetFocusedElement(Me)
            If f IsNot Nothing AndAlso TypeOf f Is System.Windows.Controls.TextBox Then
                Dim tb As System.Windows.Controls.TextBox = f
                Dim e1 = tb.GetBindingExpression(System.Windows.Controls.TextBox.TextProperty)
                If e1 IsNot Nothing Then e1.UpdateSource()
            End If
            If MainControllerVM.ViewModel IsNot Nothing Then
                ' ForceSave is set so the current survey is written by Save.
                If MainControllerVM.ViewModel.CurrentSurvey IsNot Nothing Then MainControllerVM.ViewModel.CurrentSurvey.ForceSave = True
                MainControllerVM.ViewModel.Save()
            End If

            ACUtilities.SaveForm(Me, My.Settings.MainScreenSize, My.Settings.MainScreenLocation, My.Settings.MainScreenState)
            My.Settings.Save()
        Catch ex As Exception
            ' Any error while saving cancels the close, so the window stays open and the error is
            ' logged.
            e.Cancel = True
            mivoNor.EH.Log(ex)
        End Try
    End Sub

    Private WithEvents ViewModel As MainControllerVM
    ''' <summary>
    ''' Only the survey, job number and surveyor changes affect the title.
    ''' </summary>
    Private Sub viewModel_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Handles ViewModel.PropertyChanged
        Try
            Select Case e.PropertyName
                Case "CurrentSurvey", "JobNo", "Surveyor"
                    If ViewModel.CurrentSurvey Is Nothing Then
                        ' BeginInvoke queues the title change on the window's dispatcher, so the
                        ' event may be raised from another thread.
                        Me.Dispatcher.BeginInvoke(Sub()
                                                      Me.Title = "arbEvolve - Arboricultural Survey"
                                                  End Sub)
                    Else
                        Me.Dispatcher.BeginInvoke(Sub()
                                                      ' CurrentSurvey is read again inside the queued call
                                                      ' because it can change before the call runs.
                                                      Dim cs = ViewModel.CurrentSurvey
                                                      If cs Is Nothing Then
                                                          Me.Title = "arbEvolve - Arboricultural Survey"
                                                      Else
                                                          Me.Title = "arbEvolve - Arboricultural Survey: " & cs.JobNo & " " & cs.SurveyorInitials
                                                      End If
                                                  End Sub)
                    End If
            End Select
        Catch ex As Exception
            EH.Log(ex, EH.eErrorLogging.DebugMsgBox)
        End Try
    End Sub
End Class
