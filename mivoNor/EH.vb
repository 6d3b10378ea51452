' Centralises error reporting. Every Log overload forwards to the four-argument Log, which tests
' the eErrorLogging flags and calls LogAccord, LogFile, LogStandardOut, LogDatabase and LogDisplay
' in that order. LogAccord sends the error through wsGarreLia; if that throws, LogFileForLater
' writes it to a dated XML file that LoadFilesFromEarlier later resends and deletes. Log first
' stores the error number and the extra data in shared fields, which LogFileOutput, LogDatabase
' and LogStandardOut read, so those helpers depend on Log having run. Helpers for assembly paths,
' version strings, message boxes marshalled to the UI thread and app-setting lookups support the
' logging.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports System.Windows
Imports System.Windows.Threading
Imports System.Xml

Public Class EH
    ''' <summary>
    ''' Flags are combined with Or, and Log tests each one with And. DisplayAndFile is 1+2+128 =
    ''' 131, so it includes LogAccord. Everywhere is 223 and leaves out DebugMsgBox. Log acts only
    ''' on Display, File, Database, StandardOut and LogAccord.
    ''' </summary>
    <Flags()> Public Enum eErrorLogging
        Display = 1
        File = 2
        Database = 4
        EventLog = 8
        Email = 16
        DebugMsgBox = 32
        StandardOut = 64
        LogAccord = 128
        DisplayAndFile = Display + File + LogAccord
        NotSpecified = 0
        Everywhere = Display + File + Database + EventLog + Email + StandardOut + LogAccord
    End Enum


    ''' <summary>
    ''' Both events are raised by LogDisplay, just before and just after the message box, with
    ''' sender Nothing.
    ''' </summary>
    Public Shared Event DisplayingError(ByVal sender As Object, ByVal e As EventArgs)
    Public Shared Event ErrorDisplayed(ByVal sender As Object, ByVal e As EventArgs)
    ''' <summary>
    ''' Used only by the single-argument Log overload.
    ''' </summary>
    Private Shared DefaultLogging As eErrorLogging = eErrorLogging.DisplayAndFile
    ''' <summary>
    ''' Set from Err.Number on each Log call and written out by the file, database and console
    ''' outputs.
    ''' </summary>
    Private Shared mnErrNo As Integer
    Private Shared msModule As String
    Private Shared msConnectionString As String
    ''' <summary>
    ''' Holds the Data passed to the most recent Log call. LogFileOutput appends it when it is
    ''' non-empty.
    ''' </summary>
    Private Shared msData As String
    ''' <summary>
    ''' When this is non-empty, AppVersion returns it instead of reading the assembly's file
    ''' version.
    ''' </summary>
    Public Shared Property FullAppVersion As String = ""

    ''' <summary>
    ''' Owner window for every message box shown through MainWindow-based MsgBox overloads.
    ''' </summary>
    Public Shared MainWindow As System.Windows.Window
    ''' <summary>
    ''' MsgBox compares the current thread to this one to decide whether to marshal through the
    ''' dispatcher.
    ''' </summary>
    Public Shared UIThread As Thread
    ''' <summary>
    ''' Stores the message displayed to the user when in error
    ''' </summary>
    Public Shared ErrorMessageTail As String = "Please contact cymeBex on 020 0000 0000 or email support@vendor.example"
    ''' <summary>
    ''' Messages shown recently, with the time each was shown. LogDisplay reads and prunes this list
    ''' only under SyncLock.
    ''' </summary>
    Private Shared DisplayedErrors As New List(Of DisplayedError)

    ''' <summary>
    ''' True only when the upper-cased machine name is one of a fixed list. It gates DebugLog and
    ''' the debugger break in LogDisplay.
    ''' </summary>
    Public Shared ReadOnly Property IsAccordPC As Boolean
        Get
            Select Case My.Computer.Name.ToUpper
                Case "DEVWKS05", "DEVWKS06", "DEVWKS07", "DEVLAP03", "DEVLAP04", "DESKTOP-DEV0001"
                    Return True
                Case Else
                    Return False
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Scans backwards for the last backslash and returns everything before it, so "C:\App\x.exe"
    ''' gives "C:\App" with no trailing backslash. A path with no backslash, or any exception, gives
    ''' "".
    ''' </summary>
    Public Shared Function AppPath() As String
        Dim sPath As String = Assembly.GetExecutingAssembly.Location
        Dim i As Integer = Len(sPath)

        Try
            i = Len(sPath)
            Do While i >= 1
                If Mid(sPath, i, 1) = "\" Then
                    Return Left(sPath, i - 1)
                End If
                i -= 1
            Loop

            Return ""
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' If the version info cannot be read, returns the assembly's full path instead. LogPath then
    ''' uses that value as a folder name.
    ''' </summary>
    Public Shared Function CompanyName() As String
        Try
            Dim assemblyVersionInfo As FileVersionInfo = FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly.Location)
            Return assemblyVersionInfo.CompanyName
        Catch ex As System.Exception
            Return Assembly.GetExecutingAssembly.Location
        End Try
    End Function

    ''' <summary>
    ''' Falls back to the executable's file name when the version info cannot be read.
    ''' </summary>
    Public Shared Function ProductName() As String
        Try
            Dim assemblyVersionInfo As FileVersionInfo = FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly.Location)
            Return assemblyVersionInfo.ProductName
        Catch ex As System.Exception
            Return AppEXEName()
        End Try
    End Function

    Public Shared Function WorkingDirectory() As String
        ' TrimEnd strips every trailing backslash before one is added, so the result always ends
        ' in exactly one.
        Return System.Environment.CurrentDirectory.TrimEnd("\"c) & "\"
    End Function

    Public Shared Function AppEXEName() As String
        Return System.IO.Path.GetFileName(Assembly.GetExecutingAssembly.Location)
    End Function

    Public Shared ReadOnly Property AppVersion As String
        Get
            ' The > "" test treats Nothing and "" alike, so only a non-empty value overrides.
            If FullAppVersion > "" Then Return FullAppVersion
            Dim fileName As String = Assembly.GetExecutingAssembly.Location
            Return FileVersionInfo.GetVersionInfo(fileName).FileMajorPart & "." & FileVersionInfo.GetVersionInfo(fileName).FileMinorPart & "." & FileVersionInfo.GetVersionInfo(fileName).FileBuildPart.ToString("0000") & "." & FileVersionInfo.GetVersionInfo(fileName).FilePrivatePart
        End Get
    End Property

    ''' <summary>
    ''' The file version of the given file, in the same form as AppVersion.
    ''' </summary>
    Public Shared ReadOnly Property AppVersion(fileName As String) As String
        Get
            ' Uses the same format as the parameterless AppVersion, for any file path given.
            Dim v = FileVersionInfo.GetVersionInfo(fileName)
            Return v.FileMajorPart & "." & v.FileMinorPart & "." & v.FileBuildPart.ToString("0000") & "." & v.FilePrivatePart
        End Get
    End Property

    ''' <summary>
    ''' The assembly's last write time, used as the build date in the log headers.
    ''' </summary>
    Public Shared Function AppDate() As Date
        Dim fileName As String = Assembly.GetExecutingAssembly.Location
        Return File.GetLastWriteTime(fileName)
    End Function

    ''' <summary>
    ''' The backing field is shared, so setting this through any instance changes the connection
    ''' LogDatabase uses.
    ''' </summary>
    Public Property ConnectionString() As String
        Get
            Return msConnectionString
        End Get
        Set(ByVal Value As String)
            msConnectionString = Value
        End Set
    End Property

    ''' <summary>
    ''' Late-bound creation by class name. Any failure is rethrown as an ApplicationException that
    ''' names the class.
    ''' </summary>
    Public Shared Function CreateObject(ClassName As String) As Object
        Try
            Return Interaction.CreateObject(ClassName)
        Catch ex As System.Exception
            Throw New ApplicationException("Unable to create object of type; " & ClassName)
        End Try
    End Function


    Public Shared Function GetUserName() As String
        ' An app setting "UserID" overrides the Windows user name. An empty setting falls back to
        ' the Windows name.
        Return DynamicProperty("UserID", System.Environment.UserName)
    End Function

    Private Shared msLogPath As String

    ''' <summary>
    ''' Built on first use and then cached: the ApplicationData folder, then CompanyName, then
    ''' ProductName, each followed by a backslash. The folder is not created here; LogFile and
    ''' LogFileForLater create it when needed.
    ''' </summary>
    Public Shared ReadOnly Property LogPath As String
        Get
            If String.IsNullOrEmpty(msLogPath) Then
                msLogPath = Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData)
                If Not msLogPath.EndsWith("\") Then msLogPath &= "\"
                msLogPath &= EH.CompanyName() & "\" & EH.ProductName & "\"
            End If
            Return msLogPath
        End Get
    End Property

    ''' <summary>
    ''' Deletes .log files in LogPath whose last write time is more than nDaysOld days ago. Any
    ''' failure, such as a missing log folder, ends the sweep silently.
    ''' </summary>
    Public Shared Sub TidyOldLogs(Optional ByVal nDaysOld As Integer = 10)
        Dim s As String

        Try
            For Each s In Directory.GetFiles(LogPath, "*.log").Select(AddressOf Path.GetFileName)
                ' Takes the 8 characters after "<exe name>_", which is the yyyyMMdd stamp in
                ' LogFileName. Files whose stamp is not numeric fall into the empty branch and are
                ' kept; only stamped files are age-checked.
                If Not IsNumeric(Mid(s, Len(AppEXEName() & "_") + 1, 8)) Then
                ElseIf FileDateTime(LogPath & s) < Now.AddDays(-nDaysOld) Then
                    File.Delete(LogPath & s)
                End If
            Next
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Runs only when IsAccordPC is true. It appends a tab-separated, time-stamped line to a file
    ''' named for the day, tries three times with 50 ms pauses between attempts, and then drops the
    ''' message.
    ''' </summary>
    Public Shared Sub DebugLog(ByVal message As String)
        If Not IsAccordPC Then Exit Sub
        Try
            ' The current millisecond is spliced into the format string, so each line starts with
            ' the time as hh:mm:ss.mmm.
            System.IO.File.AppendAllText("P:\Logs\aE_" & Today.ToString("yyyyMMdd") & ".log", Now.ToString("HH:mm:ss." & Now.Millisecond.ToString("000")) & Chr(9) & message & vbCrLf)
        Catch ex As Exception
            Thread.Sleep(50)
            Try
                System.IO.File.AppendAllText("P:\Logs\aE_" & Today.ToString("yyyyMMdd") & ".log", Now.ToString("HH:mm:ss." & Now.Millisecond.ToString("000")) & Chr(9) & message & vbCrLf)
            Catch ex2 As Exception
                Thread.Sleep(50)
                Try
                    System.IO.File.AppendAllText("P:\Logs\aE_" & Today.ToString("yyyyMMdd") & ".log", Now.ToString("HH:mm:ss." & Now.Millisecond.ToString("000")) & Chr(9) & message & vbCrLf)
                Catch ex3 As Exception
                    'Just don't log the message.
                End Try
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Uses DefaultLogging.
    ''' </summary>
    Public Shared Sub Log(ByVal ex As Exception)
        Log(ex, "", DefaultLogging)
    End Sub

    Public Shared Sub Log(ByVal ex As Exception, eLogging As eErrorLogging)
        Log(ex, "", eLogging)
    End Sub

    <System.ComponentModel.Description("Log the Error")>
    Public Shared Sub Log(ByVal ex As Exception, ByVal Data As String)
        ' Always uses DisplayAndFile and ignores DefaultLogging.
        Log(ex, Data, eErrorLogging.DisplayAndFile)
    End Sub

    <System.ComponentModel.Description("Log the Error")>
    Public Shared Sub Log(ByVal ex As Exception, ByVal Data As String, ByVal eLogging As eErrorLogging)

        Dim bLogSuccess As Boolean = True

        ' A Nothing exception is ignored completely, and the shared error number and data are left
        ' unchanged.
        If ex Is Nothing Then Return
        ' Err.Number is the VB error state of the calling thread, read before any logging step can
        ' change it.
        mnErrNo = Err.Number
        msData = Data

        'Log to the site first.
        If (eLogging And eErrorLogging.LogAccord) = eErrorLogging.LogAccord Then _
            bLogSuccess = LogAccord(ex, (eLogging And eErrorLogging.Display) <> eErrorLogging.Display)

        ' bLogSuccess starts True, so file logging runs when File is requested or when a requested
        ' LogAccord failed. LogAccord's silent argument is True when Display is not requested.
        If ((eLogging And eErrorLogging.File) = eErrorLogging.File) Or Not bLogSuccess Then
            Try
                LogFile(ex)
            Catch ex2 As Exception
                ' The permission warning appears only when File was explicitly requested. When
                ' file logging was only a fallback, its failure stays silent.
                If (eLogging And eErrorLogging.File) = eErrorLogging.File Then _
                    MsgBox("Check that you have sufficient permissions to access the application." & vbNewLine & "Refer to Microsoft Security Permissions for .Net framework for more information" & vbNewLine & ex2.Message, MessageBoxImage.Exclamation)
            End Try
        End If
        If (eLogging And eErrorLogging.StandardOut) = eErrorLogging.StandardOut Then LogStandardOut(ex)
        If (eLogging And eErrorLogging.Database) = eErrorLogging.Database Then LogDatabase(ex)
        ' Debug output is written whatever flags are set.
        Debug.WriteLine(Now.ToShortTimeString & " " & ex.Source)
        Debug.WriteLine(Now.ToShortTimeString & " " & ExtractErrorMessage(ex))
        ' Display comes last, so the modal box, which blocks this thread, appears only after every
        ' other destination has been written. bLogSuccess lets the text say whether logging
        ' worked.
        If (eLogging And eErrorLogging.Display) = eErrorLogging.Display Then LogDisplay(ex, bLogSuccess)
    End Sub

    ''' <summary>
    ''' Same as the three-argument overload with the last two arguments in the other order.
    ''' </summary>
    Public Shared Sub Log(ByVal ex As Exception, ByVal eLogging As eErrorLogging, ByVal sData As String)
        Try
            Log(ex, sData, eLogging)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Inserts one row through a parameterised command using the shared connection string. Every
    ''' failure, including an unset connection string, is swallowed, and the connection is closed in
    ''' Finally.
    ''' </summary>
    Private Shared Sub LogDatabase(ByVal ex As Exception)
        Dim ErrorCon As New SqlConnection
        ErrorCon.ConnectionString = msConnectionString

        Dim ErrorCmd As New SqlCommand("INSERT INTO tblErrorLogs (ErrorDate, ErrorNo, ErrorMsg, StackTrace) VALUES(@ErrorDate, @ErrorNo, @ErrorMsg, @StackTrace)", ErrorCon)
        Try
            ErrorCon.Open()
            ErrorCmd.Parameters.AddWithValue("@ErrorDate", Now)
            ErrorCmd.Parameters.AddWithValue("@ErrorNo", mnErrNo)
            ErrorCmd.Parameters.AddWithValue("@ErrorMsg", ExtractErrorMessage(ex))
            ErrorCmd.Parameters.AddWithValue("@StackTrace", ex.StackTrace)

            ErrorCmd.ExecuteNonQuery()
        Catch
        Finally
            ErrorCon.Close()
        End Try
    End Sub
    ''' <summary>
    ''' One entry per message recently shown by LogDisplay.
    ''' </summary>
    Private Class DisplayedError
        Public Property Message As String
        Public Property Displayed As Date
    End Class

    ''' <summary>
    ''' Shows an OK-only box.
    ''' </summary>
    Public Shared Function MsgBox(ByVal Prompt As String, Optional ByVal icon As MessageBoxImage = MessageBoxImage.Asterisk) As MessageBoxResult
        Return MsgBox(Prompt, MessageBoxButton.OK, icon)
    End Function
    Public Shared Function MsgBox(ByVal Prompt As String, Optional ByVal button As MessageBoxButton = MessageBoxButton.OK, Optional ByVal icon As MessageBoxImage = MessageBoxImage.Asterisk) As MessageBoxResult
        ' From any other thread, Dispatcher.Invoke runs the box on the UI thread and waits for the
        ' user's answer, so the result still comes back to the caller.
        If Not Thread.CurrentThread Is UIThread Then
            Dim iResult = Application.Current.Dispatcher.Invoke(DispatcherPriority.Background, New Func(Of MessageBoxResult)(Function() MessageBox.Show(MainWindow, Prompt, "cymeBex", button, icon)))
            Return iResult
        Else
            Return MessageBox.Show(MainWindow, Prompt, "cymeBex", button, icon)
        End If
    End Function
    ''' <summary>
    ''' This overload and the next two call MessageBox.Show directly without marshalling, so call
    ''' them on the UI thread.
    ''' </summary>
    Public Shared Function MsgBox(ByVal Prompt As String, button As MessageBoxButton, icon As MessageBoxImage, title As String) As MessageBoxResult
        Return MessageBox.Show(MainWindow, Prompt, title, button, icon)
    End Function
    Public Shared Function MsgBox(ByVal Prompt As String, ByVal button As MessageBoxButton, ByVal icon As MessageBoxImage, ByVal defaultResult As MessageBoxResult) As MessageBoxResult
        Return MessageBox.Show(MainWindow, Prompt, "cymeBex", button, icon, defaultResult)
    End Function

    Public Shared Function MsgBox(ByVal Prompt As String, ByVal button As MessageBoxButton, ByVal icon As MessageBoxImage, ByVal defaultResult As MessageBoxResult, ByVal title As String) As MessageBoxResult
        Return MessageBox.Show(MainWindow, Prompt, title, button, icon, defaultResult)
    End Function
    ''' <summary>
    ''' Uses the VB Interaction.MsgBox with MsgBoxStyle buttons and no owner window.
    ''' </summary>
    Public Shared Function MsgBox(ByVal Prompt As String, Optional ByVal Buttons As MsgBoxStyle = MsgBoxStyle.OkOnly) As MsgBoxResult
        Return Interaction.MsgBox(Prompt, Buttons, "cymeBex")
    End Function
    Private Shared Sub LogDisplay(ByVal ex As Exception, ByVal hasBeenLogged As Boolean)
        Try
            Dim sMess As String = ExtractErrorMessage(ex)
            ' Repeats are matched on the innermost error, which is the same for every file of a failed update.
            Dim sRepeat As String = ExtractErrorMessage(ex.GetBaseException)

            Dim i As Integer

            SyncLock DisplayedErrors 'Several background tasks can fail at once.
                If DisplayedErrors.Count > 0 Then 'Avoid error messages popping up every second: one shown in the last 10 seconds is not shown again.
                    For i = DisplayedErrors.Count - 1 To 0 Step -1 'Start from the top to remove entries older than 10 seconds as it goes and avoid increasing list.
                        Dim de As DisplayedError = DisplayedErrors(i)
                        ' For example, an entry shown 12 seconds ago is removed. One shown 4
                        ' seconds ago with the same innermost message ends the call without a box.
                        ' Exit Sub releases the SyncLock.
                        If de.Displayed < Now.AddSeconds(-10) Then
                            DisplayedErrors.RemoveAt(i)
                        ElseIf de.Message = sRepeat Then
                            Exit Sub
                        End If
                    Next
                End If
                ' The entry is recorded before the box is shown, so a second call for the same
                ' error, made while the first box is still open, is suppressed.
                DisplayedErrors.Add(New DisplayedError With {.Message = sRepeat, .Displayed = Now})
            End SyncLock

            ' Messages from types whose name contains ValidationException are shown raw unless
            ' DataManager.InDesignMode is true. All others are wrapped with a heading and
            ' ErrorMessageTail, plus the stack trace on machines whose names start DEVWKS or
            ' DEVLAP.
            If Not TypeName(ex).Contains("ValidationException") OrElse DataManager.InDesignMode Then
                sMess = "The following error has occurred:" & vbNewLine & sMess & vbNewLine & "The error has been logged. " & vbNewLine & ErrorMessageTail
                If Environment.MachineName.StartsWith("DEVWKS") OrElse Environment.MachineName.StartsWith("DEVLAP") Then
                    sMess &= vbNewLine & ex.StackTrace
                End If
            End If


            ' Only wrapped text contains the phrase, so a raw validation message is unchanged.
            If Not hasBeenLogged Then sMess = sMess.Replace("The error has been logged", "The error could not be logged")

            RaiseEvent DisplayingError(Nothing, New EventArgs)
            ' Validation errors get the information icon; everything else gets the warning icon.
            If TypeName(ex).Contains("ValidationException") Then
                MsgBox(sMess, MessageBoxImage.Asterisk)
            Else
                MsgBox(sMess, MessageBoxImage.Exclamation)
            End If
            RaiseEvent ErrorDisplayed(Nothing, New EventArgs)
        Catch ex2 As Exception
            ' Any failure while displaying is swallowed. It breaks into the debugger only on
            ' IsAccordPC machines.
            If EH.IsAccordPC Then Debugger.Break()
        End Try
    End Sub
    ''' <summary>
    ''' For OleDb and Sql exceptions, joins every contained error's message with newlines and drops
    ''' the final newline, so two errors "A" and "B" give "A", newline, "B". Otherwise uses
    ''' ex.Message.
    ''' </summary>
    Private Shared Function ExtractErrorMessage(ex As Exception) As String
        Dim sErr As String = ""
        If TypeOf ex Is System.Data.OleDb.OleDbException Then

            For Each oErr As System.Data.OleDb.OleDbError In DirectCast(ex, System.Data.OleDb.OleDbException).Errors
                sErr &= oErr.Message & vbNewLine
            Next
            If Right(sErr, 2) = vbNewLine Then sErr = Left(sErr, Len(sErr) - 2)

        ElseIf TypeOf ex Is SqlException Then
            For Each oErr As SqlError In DirectCast(ex, SqlException).Errors
                sErr &= oErr.Message & vbNewLine
            Next
            If Right(sErr, 2) = vbNewLine Then sErr = Left(sErr, Len(sErr) - 2)
        Else
            sErr = ex.Message
        End If
        ' Masks a fixed list of strings, ignoring case: three become asterisks and one becomes
        ' hashes. Every message path here goes through this.
        sErr = Replace(sErr, "<SECRET_1>", "****", , , CompareMethod.Text)
        sErr = Replace(sErr, "<SECRET_2>", "****", , , CompareMethod.Text)
        sErr = Replace(sErr, "<SECRET_3>", "****", , , CompareMethod.Text)
        sErr = Replace(sErr, "<SECRET_4>", "####", , , CompareMethod.Text)
        Return sErr
    End Function
    ''' <summary>
    ''' Validation exceptions are skipped, whether matched by type or by a type name containing the
    ''' text.
    ''' </summary>
    Private Shared Sub LogFile(ByVal ex As Exception)
        If TypeOf ex Is ValidationException Then Exit Sub
        If TypeName(ex).Contains("ValidationException") Then Exit Sub

        Dim sMessage As String = LogFileOutput(ex)
        Dim nFileNum As Integer
        ' Static, so the permission warning below is shown at most once per process.
        Static msgDisp As Boolean

        Try
            nFileNum = FreeFile()
            Try
                If Not Directory.Exists(LogPath) Then Directory.CreateDirectory(LogPath)
                ' Append mode creates the day's file if it is absent. The name matches LogFileName
                ' and the pattern TidyOldLogs checks.
                FileOpen(nFileNum, LogPath & AppEXEName() & "_" & Today.ToString("yyyyMMdd") & ".log", OpenMode.Append)
                PrintLine(nFileNum, sMessage)
            Catch ex2 As Exception
                'Repeat for the old log name
                Try
                    ' The fallback reuses the same file number and writes a differently named
                    ' dated file in the same folder.
                    FileOpen(nFileNum, LogPath & "Accord_" & Today.ToString("yyyyMMdd") & ".log", OpenMode.Append)
                    PrintLine(nFileNum, sMessage)
                Catch ex3 As Exception
                    ' If both files fail, the whole log text is shown to the user instead.
                    MsgBox(sMessage, MessageBoxImage.Exclamation)
                End Try
            End Try
        Catch ex4 As Exception
            If Not msgDisp Then MsgBox("Unable to log error messages to " & LogPath & AppEXEName() & "_" & Today.ToString("yyyyMMdd") & ".log" & vbNewLine & "Check that you have write permissions to this directory", MessageBoxImage.Asterisk)
            msgDisp = True
        Finally
            ' Runs on every path, closing whichever file number was allocated.
            FileClose(nFileNum)
        End Try
    End Sub
    ''' <summary>
    ''' Store the exception in a file that can update the server at a later date
    ''' The file is deleted once recorded on the server
    ''' </summary>
    ''' <param name="ex">Details of the error</param>
    ''' <remarks></remarks>
    Private Shared Sub LogFileForLater(ByVal ex As Exception, ByVal silent As Boolean)
        ' Appends an Error element with Date, Message, Stack and Other attributes to a per-day XML
        ' file named after the executable without its extension. Every failure is ignored.
        If TypeOf ex Is ValidationException Then Exit Sub
        If TypeName(ex).Contains("ValidationException") Then Exit Sub

        Try
            'Gather the infomration about the exception so that it can be later uploaded to the server
            Dim sOtherData As String = "Ver: " & AppVersion & " " & AppDate.ToString("yyyy-MM-dd HH:mm:ss") & vbNewLine
            ' This phrase is shortened to "NO MSG" below, so the stored text is always the short
            ' form.
            If silent Then sOtherData &= vbNewLine & "No message displayed to user"
            Dim sMessage As String = ExtractErrorMessage(ex)
            Dim sStackTrace As String = ex.StackTrace

            Dim e As Exception = ex.InnerException
            Do While Not e Is Nothing
                sMessage &= vbNewLine & vbNewLine & "Inner-Exception: " & TypeName(e) & vbNewLine & ExtractErrorMessage(e) & vbNewLine
                sStackTrace &= vbNewLine & vbNewLine & "Stack Trace: " & vbNewLine & e.StackTrace & vbNewLine

                e = e.InnerException
            Loop

            Dim sExtra As String = TypeName(ex)
            If Not sStackTrace Is Nothing Then sExtra &= vbNewLine & sStackTrace

            sOtherData = sOtherData.Replace("No message displayed to user", "NO MSG")
            sExtra = sExtra.Replace(Chr(2), " ").Replace(Chr(3), " ") 'XML doesn't like this char.

            'The error will be recorded in a file that can be read at a later date
            Dim sFileName As String = LogPath & Path.GetFileNameWithoutExtension(AppEXEName()) & "_" & Today.ToString("yyyyMMdd") & ".xml"
            Try
                If Not Directory.Exists(LogPath) Then Directory.CreateDirectory(LogPath)
                Dim xDoc As New XmlDocument
                If File.Exists(sFileName) Then xDoc.Load(sFileName)      'Load the current file
                ' A new document has no children unless a file was loaded, so the root Errors
                ' element is created only for a new file.
                If xDoc.ChildNodes.Count = 0 Then
                    xDoc.AppendChild(xDoc.CreateNode(XmlNodeType.Element, "Errors", ""))
                End If

                'now store this error.
                Dim xError As XmlNode = xDoc.CreateNode(XmlNodeType.Element, "Error", "")

                xError.Attributes.Append(xDoc.CreateAttribute("Date")).Value = Now.ToString("dd-MMM-yyyy HH:mm:ss")
                xError.Attributes.Append(xDoc.CreateAttribute("Message")).Value = sMessage
                xError.Attributes.Append(xDoc.CreateAttribute("Stack")).Value = sStackTrace
                xError.Attributes.Append(xDoc.CreateAttribute("Other")).Value = sOtherData

                xDoc.DocumentElement.AppendChild(xError)

                xDoc.Save(sFileName)
            Catch errFile As Exception
                'We can't do much!  We'll just ignore it
            End Try
        Catch errFile As Exception
            'We can't do much!  We'll just ignore it
        End Try
    End Sub
    ''' <summary>
    ''' Look through the log file directory for any files that need to be loaded to the server
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Sub LoadFilesFromEarlier()
        ' Every .xml file in LogPath is resent, one LogAccord call per child element. A file is
        ' deleted only after all its elements were sent. On any failure the file stays for the
        ' next call, so elements already sent from it will be sent again.
        If Not Directory.Exists(LogPath) Then Exit Sub
        For Each sFile As String In Directory.GetFiles(LogPath, "*.xml")
            Try
                Dim xDoc As New XmlDocument
                xDoc.Load(sFile)

                For Each n As XmlNode In xDoc.DocumentElement.ChildNodes
                    Dim sMessage As String = n.Attributes("Message").Value
                    Dim sStack As String = n.Attributes("Stack").Value
                    ' The stored date is put before the Other text, separated by a space.
                    Dim sOther As String = n.Attributes("Date").Value & " " & n.Attributes("Other").Value
                    LogAccord(sMessage, sStack, sOther)
                Next

                File.Delete(sFile)
            Catch errFile As Exception
            End Try
        Next
    End Sub
    ''' <summary>
    ''' Gives the same primary name that LogFile writes to for today.
    ''' </summary>
    Public Shared Function LogFileName() As String
        Return LogPath & AppEXEName() & "_" & Today.ToString("yyyyMMdd") & ".log"
    End Function
    ''' <summary>
    ''' Builds one block: a 60-dash separator, a header with time, version, build date, user and
    ''' machine, then the message, error number, type, stack, each inner exception in turn, and
    ''' Data. Header failures are skipped. Any later failure returns what was built so far.
    ''' </summary>
    Private Shared Function LogFileOutput(ByVal ex As Exception) As String
        LogFileOutput = ""

        Try
            LogFileOutput &= New String("-"c, 60) & vbNewLine
            Try
                LogFileOutput &= Now.ToString("dd/MM/yy HH:mm:ss")
                LogFileOutput &= " Version:" & AppVersion & " "
                LogFileOutput &= AppDate.ToString("dd/MM/yy")
                LogFileOutput &= "  UID:" & GetUserName()
                LogFileOutput &= "  PCID:" & System.Environment.MachineName
            Catch ex2 As Exception
            End Try

            LogFileOutput &= vbNewLine
            LogFileOutput &= "Error: " & ExtractErrorMessage(ex) & vbNewLine
            LogFileOutput &= "Err No: " & mnErrNo & vbNewLine
            LogFileOutput &= "Exception: " & TypeName(ex) & vbNewLine
            LogFileOutput &= "Stack Trace: " & vbNewLine & ex.StackTrace & vbNewLine

            Dim e As Exception = ex.InnerException
            Do While Not e Is Nothing
                LogFileOutput &= "Inner-Exception: " & TypeName(e) & vbNewLine & ExtractErrorMessage(e) & vbNewLine
                LogFileOutput &= "Stack Trace: " & vbNewLine & e.StackTrace & vbNewLine
                e = e.InnerException
            Loop

            If msData > "" Then LogFileOutput &= "Data: " & msData
        Catch
        End Try
    End Function
    ''' <summary>
    ''' Returns True only when the service call does not throw. Validation exceptions return False
    ''' without sending anything, so Log then tries LogFile, which skips them too.
    ''' </summary>
    Private Shared Function LogAccord(ByVal ex As Exception, ByVal silent As Boolean) As Boolean
        LogAccord = False
        Try
            If TypeOf ex Is ValidationException Then Exit Function
            If TypeName(ex).Contains("ValidationException") Then Exit Function

            Dim sOtherData As String = "Ver: " & AppVersion & " " & AppDate.ToString("yyyy-MM-dd HH:mm:ss") & vbNewLine
            If silent Then sOtherData &= vbNewLine & "No message displayed to user"
            ' The licence key from arbDBStatic.Settings is added only when Settings exists.
            If Not arbDBStatic.Settings Is Nothing Then
                sOtherData &= vbNewLine & arbDBStatic.Settings.LicenseKey
            End If
            Dim sMessage As String = ExtractErrorMessage(ex)
            Dim sStackTrace As String = ex.StackTrace
            Dim e As Exception = ex.InnerException
            Do While Not e Is Nothing
                sMessage &= vbNewLine & vbNewLine & "Inner-Exception: " & TypeName(e) & vbNewLine & ExtractErrorMessage(e) & vbNewLine
                sStackTrace &= vbNewLine & vbNewLine & "Stack Trace: " & vbNewLine & e.StackTrace & vbNewLine

                e = e.InnerException
            Loop
            ' Control characters 0–8 and 14–31 become "?". Tab, line feed, vertical tab, form feed
            ' and carriage return are kept.
            For i As Integer = 0 To 8
                If sMessage.Contains(Chr(i)) Then sMessage = sMessage.Replace(Chr(i), "?")
                If sStackTrace IsNot Nothing AndAlso sStackTrace.Contains(Chr(i)) Then sStackTrace = sStackTrace.Replace(Chr(i), "?")
            Next
            For i As Integer = 14 To 31
                If sMessage.Contains(Chr(i)) Then sMessage = sMessage.Replace(Chr(i), "?")
                If sStackTrace IsNot Nothing AndAlso sStackTrace.Contains(Chr(i)) Then sStackTrace = sStackTrace.Replace(Chr(i), "?")
            Next
            ' Chr maps 128–255 through the current ANSI code page, so which characters are
            ' replaced depends on that page.
            For i As Integer = 128 To 255
                If sMessage.Contains(Chr(i)) Then sMessage = sMessage.Replace(Chr(i), "?")
                If sStackTrace IsNot Nothing AndAlso sStackTrace.Contains(Chr(i)) Then sStackTrace = sStackTrace.Replace(Chr(i), "?")
            Next

            ' The type name followed by the stack text is what the service receives as its stack
            ' argument.
            Dim sExtra As String = TypeName(ex)
            If Not sStackTrace Is Nothing Then sExtra &= vbNewLine & sStackTrace

            sOtherData = sOtherData.Replace("No message displayed to user", "NO MSG")
            sExtra = sExtra.Replace(Chr(2), " ").Replace(Chr(3), " ") 'XML doesn't like this char.

            LogAccord(sMessage, sExtra, sOtherData)
            Return True
        Catch ex2 As Exception
            ' When the setting "ShowExLog" is "1", each message in the failure's inner-exception
            ' chain is shown.
            If DynamicProperty("ShowExLog") = "1" Then
                While ex2 IsNot Nothing
                    MsgBox(ex2.Message, MessageBoxImage.Asterisk)
                    ex2 = ex2.InnerException
                End While
            End If
            ' The error is kept on disk, with the same silent flag, for LoadFilesFromEarlier to
            ' resend.
            LogFileForLater(ex, silent)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Exceptions from building the proxy or from the service call propagate to the caller. For
    ''' example, a non-numeric ProxyPort makes CInt throw, so LogAccord stores the error for later.
    ''' </summary>
    Private Shared Sub LogAccord(ByVal msg As String, ByVal stackLog As String, ByVal otherData As String)
        Using servError As New mivoNor.GarreLia.wsGarreLia

            If DynamicProperty("ProxyServer") > "" Then
                Dim proxyObject As System.Net.WebProxy
                If DynamicProperty("ProxyPort") > "" Then
                    proxyObject = New System.Net.WebProxy(DynamicProperty("ProxyServer"), CInt(DynamicProperty("ProxyPort")))
                Else
                    proxyObject = New System.Net.WebProxy(DynamicProperty("ProxyServer"))
                End If

                If DynamicProperty("ProxyLogin") = "1" Then
                Else
                    ' When ProxyLogin is not "1", the proxy uses the default credentials.
                    proxyObject.UseDefaultCredentials = True
                End If
                servError.Proxy = proxyObject
            End If

            'If this throws, the caller stores the error in a file for later.
            Dim appName As String = ProductName()
            ' An empty product name falls back to a fixed application name.
            If String.IsNullOrEmpty(appName) Then appName = "cymeBex"
            Dim sRetMessage As String = servError.LogError(appName, GetGarreLiaUserName, System.Environment.MachineName, msg, stackLog, otherData)
        End Using
    End Sub
    ''' <summary>
    ''' Passed ByRef, so handlers can replace the user name before it is sent.
    ''' </summary>
    Friend Shared Event GarreLiaUserName(ByRef user As String)
    Private Shared Function GetGarreLiaUserName() As String
        Dim sName As String = GetUserName()
        RaiseEvent GarreLiaUserName(sName)
        Return sName
    End Function

    ''' <summary>
    ''' Writes five lines to the console. Validation exceptions are skipped, as in LogFile.
    ''' </summary>
    Private Shared Sub LogStandardOut(ByVal ex As Exception)
        If TypeOf ex Is ValidationException Then Exit Sub
        If TypeName(ex).Contains("ValidationException") Then Exit Sub

        Try
            Console.WriteLine(New String("-"c, 60))
            Console.WriteLine(Now.ToString("dd/MM/yy HH:mm:ss") & " Version:" & AppVersion)
            Console.WriteLine("Error: " & ExtractErrorMessage(ex))
            Console.WriteLine("Err No:" & mnErrNo)
            Console.WriteLine("Stack Trace:" & vbNewLine & ex.StackTrace)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' The count includes this process, so True means at least one other process has the same name.
    ''' </summary>
    Public Shared Function RunningMultipleInstances() As Boolean
        Dim myProcessArr As System.Diagnostics.Process()

        Dim sProcessName As String = System.Diagnostics.Process.GetCurrentProcess.ProcessName

        myProcessArr = System.Diagnostics.Process.GetProcessesByName(sProcessName)

        If myProcessArr.Length > 1 Then
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Returns "" when the key is missing.
    ''' </summary>
    Friend Shared Function DynamicProperty(ByVal Key As String) As String
        Return DynamicProperty(Key, "")
    End Function

    Public Shared Function DynamicProperty(ByVal Key As String, ByVal DefaultValue As String) As String
        Dim sVal As String = System.Configuration.ConfigurationManager.AppSettings(Key)
        ' A missing or empty setting gives the default, so an empty value can never override it.
        If sVal > "" Then Return sVal
        Return DefaultValue
    End Function
End Class
