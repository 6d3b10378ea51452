' Defines XML-serializable data shapes for error log entries, application version records and a
' license check response, plus one event-argument type for each asynchronous web service call
' whose outcome is handed back to subscribers. The data classes are plain property bags over
' private fields with no validation; XmlSerializer reads and writes their public properties in the
' namespace set by XmlTypeAttribute. Each completed-args class keeps the raw results array given
' to its Friend constructor and exposes element 0 through Result. Result first calls
' RaiseExceptionIfNecessary, so a failed or cancelled call throws instead of returning data.
Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace GarreLia
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class ErrorLog
        
        ''' <summary>
        ''' Backing store for ErrorLogID; an Integer starts at 0, so a record whose ID element never
        ''' arrived reads as 0, the same as an explicit zero.
        ''' </summary>
        Private errorLogIDField As Integer
        
        ''' <summary>
        ''' Date is a value type and is never Nothing; when no value is set this holds Date.MinValue
        ''' rather than an empty marker.
        ''' </summary>
        Private errorDateField As Date
        
        ''' <summary>
        ''' Like the other String fields here, this stays Nothing until a value is assigned or
        ''' deserialized.
        ''' </summary>
        Private applicationField As String
        
        Private errorMessageField As String
        
        Private userNameField As String
        
        Private pCIDField As String
        
        Private otherDataField As String
        
        Private stackTraceField As String
        
        Private appVersionField As String
        
        ''' <summary>
        ''' Kept separate from errorDateField; nothing in this class keeps the two dates in any
        ''' order relative to each other.
        ''' </summary>
        Private appDateField As Date
        
        '''<remarks/>
        Public Property ErrorLogID() As Integer
            Get
                ' XmlSerializer names elements after the public properties, not the private
                ' fields, so renaming a property changes the element it reads and writes and stops
                ' it matching the service's XML.
                Return Me.errorLogIDField
            End Get
            Set
                ' The setter stores any Integer unchecked, including negative values.
                Me.errorLogIDField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property ErrorDate() As Date
            Get
                Return Me.errorDateField
            End Get
            Set
                ' No time-zone handling happens here; whatever Kind the assigned Date carries is
                ' stored as is.
                Me.errorDateField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Application() As String
            Get
                Return Me.applicationField
            End Get
            Set
                Me.applicationField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property ErrorMessage() As String
            Get
                Return Me.errorMessageField
            End Get
            Set
                ' Message text is stored verbatim with no length limit or trimming.
                Me.errorMessageField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property UserName() As String
            Get
                Return Me.userNameField
            End Get
            Set
                Me.userNameField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property PCID() As String
            Get
                Return Me.pCIDField
            End Get
            Set
                ' Stored and returned unchanged; this class puts no format on the value.
                Me.pCIDField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property OtherData() As String
            Get
                Return Me.otherDataField
            End Get
            Set
                ' Free-form text; this class gives it no structure.
                Me.otherDataField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property StackTrace() As String
            Get
                Return Me.stackTraceField
            End Get
            Set
                ' Holds a stack trace as plain text only, so it cannot be rethrown or walked as
                ' frames.
                Me.stackTraceField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property AppVersion() As String
            Get
                Return Me.appVersionField
            End Get
            Set
                Me.appVersionField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property AppDate() As Date
            Get
                Return Me.appDateField
            End Get
            Set
                Me.appDateField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class ApplicationVersion
        
        ''' <summary>
        ''' The version is a String, so any ordering is textual unless a caller parses it; ordinally
        ''' "10.0" sorts before "9.0" because '1' is less than '9'.
        ''' </summary>
        Private versionNoField As String
        
        ''' <summary>
        ''' Defaults to Date.MinValue when unset, like the dates in ErrorLog.
        ''' </summary>
        Private releaseDateField As Date
        
        ''' <summary>
        ''' State and state key are independent strings; this class does not tie one to the other.
        ''' </summary>
        Private applicationStateField As String
        
        Private applicationStateKeyField As String
        
        Private updateMessageField As String
        
        ''' <summary>
        ''' No check is made that this is a reachable location or has any particular format.
        ''' </summary>
        Private downloadSourceField As String
        
        '''<remarks/>
        Public Property VersionNo() As String
            Get
                Return Me.versionNoField
            End Get
            Set
                Me.versionNoField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property ReleaseDate() As Date
            Get
                Return Me.releaseDateField
            End Get
            Set
                Me.releaseDateField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property ApplicationState() As String
            Get
                Return Me.applicationStateField
            End Get
            Set
                Me.applicationStateField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property ApplicationStateKey() As String
            Get
                Return Me.applicationStateKeyField
            End Get
            Set
                Me.applicationStateKeyField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property UpdateMessage() As String
            Get
                Return Me.updateMessageField
            End Get
            Set
                Me.updateMessageField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property DownloadSource() As String
            Get
                Return Me.downloadSourceField
            End Get
            Set
                Me.downloadSourceField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class LicenseVersionResponse
        
        ''' <summary>
        ''' Text result of the license check, carried next to the version list in one response
        ''' object.
        ''' </summary>
        Private licenseResponseField As String
        
        ''' <summary>
        ''' Array of nested ApplicationVersion records; it is Nothing until set, so callers must
        ''' test for Nothing before looping.
        ''' </summary>
        Private versionsField() As ApplicationVersion
        
        '''<remarks/>
        Public Property LicenseResponse() As String
            Get
                Return Me.licenseResponseField
            End Get
            Set
                Me.licenseResponseField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Versions() As ApplicationVersion()
            Get
                ' Returns the stored array reference itself, so changing elements through it
                ' changes this response.
                Return Me.versionsField
            End Get
            Set
                ' Keeps the caller's array reference without copying it.
                Me.versionsField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class HelloWorldCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Raw return values of the call; index 0 holds the method's return value.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Friend limits construction to this assembly; the base constructor records the error, the
        ''' cancel flag and the caller's userState.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            ' Keeps the array reference; the contents are not copied.
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                ' AsyncCompletedEventArgs throws TargetInvocationException wrapping Error when one
                ' is set, or InvalidOperationException when Cancelled is True, so handlers should
                ' check those first.
                Me.RaiseExceptionIfNecessary
                ' Because the check above runs first, results is never indexed for a failed or
                ' cancelled call; a Nothing element converts to a Nothing String.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class HelloWorld2CompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        ''' <summary>
        ''' Same shape as HelloWorldCompletedEventArgs; the base stores the error, the cancel flag
        ''' and userState.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                ' Reading Result after a failure or cancellation throws here rather than returning
                ' stale data.
                Me.RaiseExceptionIfNecessary
                ' Element 0 is converted to String; Nothing stays Nothing.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class ErrorLogsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        ''' <summary>
        ''' The results array is passed in whole and only its first element is used below.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As ErrorLog()
            Get
                ' An error or cancellation raises before the cast, so the array below is only read
                ' for a successful call.
                Me.RaiseExceptionIfNecessary
                ' A direct array cast; if element 0 is not an ErrorLog array an
                ' InvalidCastException is raised, and Nothing passes through as Nothing.
                Return CType(Me.results(0),ErrorLog())
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class ErrorApplicationsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        ''' <summary>
        ''' Stores the results array for later unpacking by Result.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String()
            Get
                Me.RaiseExceptionIfNecessary
                ' Returns an array of strings taken from element 0; Nothing is returned as
                ' Nothing, not as an empty array.
                Return CType(Me.results(0),String())
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class LogErrorCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        ''' <summary>
        ''' Construction is limited to this assembly, as with the other completed-args classes.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                ' Check Error and Cancelled before reading Result to avoid this throw.
                Me.RaiseExceptionIfNecessary
                ' The returned String is passed through unchanged.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class TaskLogCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        ''' <summary>
        ''' Stores the results array for Result to unpack.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                ' A failed or cancelled call throws here rather than returning a value.
                Me.RaiseExceptionIfNecessary
                ' Element 0 converted to String.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class TraceLogCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        ''' <summary>
        ''' Stores the results array for Result to unpack.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                ' A failed or cancelled call throws here rather than returning a value.
                Me.RaiseExceptionIfNecessary
                ' Element 0 converted to String.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class AuditLogCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        ''' <summary>
        ''' Stores the results array for Result to unpack.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As Boolean
            Get
                ' As elsewhere, a stored error or cancellation throws before any result is read.
                Me.RaiseExceptionIfNecessary
                ' CType of Nothing to Boolean gives False in Visual Basic, so a missing element 0
                ' reads as False rather than throwing.
                Return CType(Me.results(0),Boolean)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class CheckLicenseCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        ''' <summary>
        ''' Stores the results array for Result to unpack.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As String
            Get
                ' A failed or cancelled call throws here rather than returning a value.
                Me.RaiseExceptionIfNecessary
                ' Element 0 converted to String; Nothing stays Nothing.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class CheckLicenseVersionCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        ''' <summary>
        ''' Stores the results array whose first element is the whole LicenseVersionResponse.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        '''<remarks/>
        Public ReadOnly Property Result() As LicenseVersionResponse
            Get
                ' Errors and cancellation surface here before the response object is touched.
                Me.RaiseExceptionIfNecessary
                ' Returns the LicenseVersionResponse held in element 0; its Versions array may
                ' still be Nothing and needs its own check.
                Return CType(Me.results(0),LicenseVersionResponse)
            End Get
        End Property
    End Class
    
End Namespace
