' Wraps a remote SOAP web service with eleven operations covering greetings, error logs, task,
' trace and audit logging, and license checks, so callers can reach it in one of two ways. Each
' operation has a blocking function that calls Invoke and casts the first result. It also has two
' Async overloads that start InvokeAsync and hand the reply to a private completion handler, which
' raises the matching public event. The completion callbacks are created lazily and kept in
' per-operation fields. A single flag records whether the caller chose the credential setting, so
' that changing the endpoint address can undo only the automatic localhost default.
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace GarreLia
    
    ''' <summary>
    ''' Client proxy whose binding attribute ties every operation below to one SOAP binding and
    ''' namespace. The base SoapHttpClientProtocol serializes arguments and return values with the
    ''' XmlSerializer.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="wsGarreLiaSoap", [Namespace]:="http://tempuri.org/")>  _
    Public Class wsGarreLia
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' One cached SendOrPostCallback per operation. Each is Nothing until that operation's
        ''' first asynchronous call, then reused for every later call on this instance.
        ''' </summary>
        Private HelloWorldOperationCompleted As System.Threading.SendOrPostCallback
        
        Private HelloWorld2OperationCompleted As System.Threading.SendOrPostCallback
        
        Private ErrorLogsOperationCompleted As System.Threading.SendOrPostCallback
        
        Private ErrorApplicationsOperationCompleted As System.Threading.SendOrPostCallback
        
        Private ErrorFixedOperationCompleted As System.Threading.SendOrPostCallback
        
        Private LogErrorOperationCompleted As System.Threading.SendOrPostCallback
        
        Private TaskLogOperationCompleted As System.Threading.SendOrPostCallback
        
        Private TraceLogOperationCompleted As System.Threading.SendOrPostCallback
        
        Private AuditLogOperationCompleted As System.Threading.SendOrPostCallback
        
        Private CheckLicenseOperationCompleted As System.Threading.SendOrPostCallback
        
        Private CheckLicenseVersionOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' True when the credential setting came from the caller, or when the constructor saw a
        ''' non-local endpoint. False only while default credentials were switched on automatically
        ''' for a localhost endpoint, which lets the Url setter turn them off again.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        ''' <summary>
        ''' Reads the endpoint from application settings. It turns on default credentials when that
        ''' endpoint counts as local, and otherwise marks the setting as fixed so later Url changes
        ''' leave it alone.
        ''' </summary>
        Public Sub New()
            MyBase.New
            ' Goes through the shadowed Url setter. The base Url is still empty at this point, so
            ' the setter's reset condition is false and the value is simply stored.
            Me.Url = Global.mivoNor.My.MySettings.Default.mivoNor_GarreLia_wsGarreLia
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                ' Goes through the shadowed UseDefaultCredentials setter, which also sets the
                ' explicit flag to True as a side effect.
                Me.UseDefaultCredentials = true
                ' Must come after the assignment above. It overwrites the True that the setter
                ' just wrote, so the automatic default stays undoable. Swapping the two lines
                ' would leave the flag True and pin the credentials on.
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' For a non-local endpoint the flag starts True. Any later Url change therefore
                ' keeps whatever credential setting the base class holds.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Shadows the base Url so that moving away from a local endpoint can drop credentials that
        ''' were only turned on automatically.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' All three conditions must hold. The current address is local, nobody set
                ' credentials explicitly, and the new address is not local. For example, moving
                ' from localhost on port 8080 to a named server clears the automatic default.
                ' Moving from localhost:8080 to localhost:9090 leaves it on.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Writes the base property directly rather than the shadowed one, so the
                    ' explicit flag stays False.
                    MyBase.UseDefaultCredentials = false
                End If
                ' The new address is stored in every case. Only the credential reset is
                ' conditional.
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Shadows the base property so that any assignment by a caller is recorded as explicit.
        ''' After that, the Url setter no longer changes credentials.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        ''' <summary>
        ''' One completion event per operation, raised on completion only if it has at least one
        ''' subscriber. The arguments carry the error, cancellation state and caller's userState,
        ''' plus the result for operations that return one.
        ''' </summary>
        Public Event HelloWorldCompleted As HelloWorldCompletedEventHandler
        
        Public Event HelloWorld2Completed As HelloWorld2CompletedEventHandler
        
        Public Event ErrorLogsCompleted As ErrorLogsCompletedEventHandler
        
        Public Event ErrorApplicationsCompleted As ErrorApplicationsCompletedEventHandler
        
        Public Event ErrorFixedCompleted As ErrorFixedCompletedEventHandler
        
        Public Event LogErrorCompleted As LogErrorCompletedEventHandler
        
        Public Event TaskLogCompleted As TaskLogCompletedEventHandler
        
        Public Event TraceLogCompleted As TraceLogCompletedEventHandler
        
        Public Event AuditLogCompleted As AuditLogCompletedEventHandler
        
        Public Event CheckLicenseCompleted As CheckLicenseCompletedEventHandler
        
        Public Event CheckLicenseVersionCompleted As CheckLicenseVersionCompletedEventHandler
        
        ''' <summary>
        ''' The attribute gives the SOAPAction and the wrapped literal message shape. The first
        ''' argument of Invoke must equal this .NET method name, because the base class looks up the
        ''' method by that name to find the attribute and parameter list.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/HelloWorld", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function HelloWorld() As String
            ' New Object(-1) {} is an array whose upper bound is -1, that is, zero arguments,
            ' matching the parameterless operation. A fault returned by the server surfaces as an
            ' exception from Invoke.
            Dim results() As Object = Me.Invoke("HelloWorld", New Object(-1) {})
            ' Invoke returns the return value and any out values in one array. Index 0 holds the
            ' return value.
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Convenience overload that starts the call with no userState.
        ''' </summary>
        Public Overloads Sub HelloWorldAsync()
            Me.HelloWorldAsync(Nothing)
        End Sub
        
        ''' <summary>
        ''' Lazily creates the completion callback once and reuses it for later calls. The userState
        ''' is handed back in the completion event and is the key that CancelAsync uses to find this
        ''' call.
        ''' </summary>
        Public Overloads Sub HelloWorldAsync(ByVal userState As Object)
            If (Me.HelloWorldOperationCompleted Is Nothing) Then
                Me.HelloWorldOperationCompleted = AddressOf Me.OnHelloWorldOperationCompleted
            End If
            ' Returns at once. The reply later reaches OnHelloWorldOperationCompleted through the
            ' cached callback.
            Me.InvokeAsync("HelloWorld", New Object(-1) {}, Me.HelloWorldOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Receives the completion as a plain Object and turns it into the public
        ''' HelloWorldCompleted event.
        ''' </summary>
        Private Sub OnHelloWorldOperationCompleted(ByVal arg As Object)
            ' HelloWorldCompletedEvent is the backing delegate Visual Basic creates for the event.
            ' When it is Nothing nobody is listening, and the result, including any error, is
            ' dropped.
            If (Not (Me.HelloWorldCompletedEvent) Is Nothing) Then
                ' The base class always passes InvokeCompletedEventArgs here. The cast exposes
                ' Results, Error, Cancelled and UserState.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Passes the whole Results array, not just element 0, into the typed event
                ' arguments together with the error and cancellation state.
                RaiseEvent HelloWorldCompleted(Me, New HelloWorldCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same pattern as HelloWorld: no arguments and a single String result at index 0.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/HelloWorld2", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function HelloWorld2() As String
            Dim results() As Object = Me.Invoke("HelloWorld2", New Object(-1) {})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub HelloWorld2Async()
            Me.HelloWorld2Async(Nothing)
        End Sub
        
        Public Overloads Sub HelloWorld2Async(ByVal userState As Object)
            If (Me.HelloWorld2OperationCompleted Is Nothing) Then
                Me.HelloWorld2OperationCompleted = AddressOf Me.OnHelloWorld2OperationCompleted
            End If
            Me.InvokeAsync("HelloWorld2", New Object(-1) {}, Me.HelloWorld2OperationCompleted, userState)
        End Sub
        
        Private Sub OnHelloWorld2OperationCompleted(ByVal arg As Object)
            If (Not (Me.HelloWorld2CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent HelloWorld2Completed(Me, New HelloWorld2CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Sends the user ID, application name and date range, and receives an array of ErrorLog
        ''' records.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ErrorLogs", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ErrorLogs(ByVal userID As String, ByVal application As String, ByVal dateFrom As Date, ByVal dateTo As Date) As ErrorLog()
            ' The argument order must match the parameter order of this method, because the array
            ' is matched to the parameters position by position.
            Dim results() As Object = Me.Invoke("ErrorLogs", New Object() {userID, application, dateFrom, dateTo})
            ' The XmlSerializer has already built the ErrorLog array, so a direct cast of element
            ' 0 is enough.
            Return CType(results(0),ErrorLog())
        End Function
        
        Public Overloads Sub ErrorLogsAsync(ByVal userID As String, ByVal application As String, ByVal dateFrom As Date, ByVal dateTo As Date)
            Me.ErrorLogsAsync(userID, application, dateFrom, dateTo, Nothing)
        End Sub
        
        ''' <summary>
        ''' Asynchronous form of ErrorLogs. The same four values are packed into the argument array
        ''' in the same order as the blocking call.
        ''' </summary>
        Public Overloads Sub ErrorLogsAsync(ByVal userID As String, ByVal application As String, ByVal dateFrom As Date, ByVal dateTo As Date, ByVal userState As Object)
            If (Me.ErrorLogsOperationCompleted Is Nothing) Then
                Me.ErrorLogsOperationCompleted = AddressOf Me.OnErrorLogsOperationCompleted
            End If
            Me.InvokeAsync("ErrorLogs", New Object() {userID, application, dateFrom, dateTo}, Me.ErrorLogsOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises ErrorLogsCompleted only when a handler is attached, passing the Results array
        ''' along for the typed event arguments.
        ''' </summary>
        Private Sub OnErrorLogsOperationCompleted(ByVal arg As Object)
            If (Not (Me.ErrorLogsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ErrorLogsCompleted(Me, New ErrorLogsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Takes one user ID and returns an array of strings from element 0 of the results.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ErrorApplications", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ErrorApplications(ByVal userID As String) As String()
            Dim results() As Object = Me.Invoke("ErrorApplications", New Object() {userID})
            Return CType(results(0),String())
        End Function
        
        Public Overloads Sub ErrorApplicationsAsync(ByVal userID As String)
            Me.ErrorApplicationsAsync(userID, Nothing)
        End Sub
        
        Public Overloads Sub ErrorApplicationsAsync(ByVal userID As String, ByVal userState As Object)
            If (Me.ErrorApplicationsOperationCompleted Is Nothing) Then
                Me.ErrorApplicationsOperationCompleted = AddressOf Me.OnErrorApplicationsOperationCompleted
            End If
            Me.InvokeAsync("ErrorApplications", New Object() {userID}, Me.ErrorApplicationsOperationCompleted, userState)
        End Sub
        
        Private Sub OnErrorApplicationsOperationCompleted(ByVal arg As Object)
            If (Not (Me.ErrorApplicationsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ErrorApplicationsCompleted(Me, New ErrorApplicationsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Returns nothing, so Invoke's result array is ignored, and the call succeeds unless
        ''' Invoke throws.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/ErrorFixed", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub ErrorFixed(ByVal log As ErrorLog, ByVal Comments As String)
            ' The ErrorLog object and comments are serialized as two wrapped parameters, in this
            ' order.
            Me.Invoke("ErrorFixed", New Object() {log, Comments})
        End Sub
        
        Public Overloads Sub ErrorFixedAsync(ByVal log As ErrorLog, ByVal Comments As String)
            Me.ErrorFixedAsync(log, Comments, Nothing)
        End Sub
        
        ''' <summary>
        ''' Asynchronous form of ErrorFixed, packing the log and comments in the same order as the
        ''' blocking call.
        ''' </summary>
        Public Overloads Sub ErrorFixedAsync(ByVal log As ErrorLog, ByVal Comments As String, ByVal userState As Object)
            If (Me.ErrorFixedOperationCompleted Is Nothing) Then
                Me.ErrorFixedOperationCompleted = AddressOf Me.OnErrorFixedOperationCompleted
            End If
            Me.InvokeAsync("ErrorFixed", New Object() {log, Comments}, Me.ErrorFixedOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' With no return value there is no Results array to carry. The event therefore uses the
        ''' plain AsyncCompletedEventArgs with only error, cancellation and userState.
        ''' </summary>
        Private Sub OnErrorFixedOperationCompleted(ByVal arg As Object)
            If (Not (Me.ErrorFixedCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ErrorFixedCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Sends six strings describing one error and returns the server's string reply.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/LogError", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function LogError(ByVal application As String, ByVal userName As String, ByVal pcID As String, ByVal errorMessage As String, ByVal stackTrace As String, ByVal otherData As String) As String
            ' Six arguments in declared order. Reordering this array without changing the
            ' parameter list would send each value under the wrong element name.
            Dim results() As Object = Me.Invoke("LogError", New Object() {application, userName, pcID, errorMessage, stackTrace, otherData})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub LogErrorAsync(ByVal application As String, ByVal userName As String, ByVal pcID As String, ByVal errorMessage As String, ByVal stackTrace As String, ByVal otherData As String)
            Me.LogErrorAsync(application, userName, pcID, errorMessage, stackTrace, otherData, Nothing)
        End Sub
        
        ''' <summary>
        ''' Asynchronous form of LogError. The same six strings go into the argument array in the
        ''' same order.
        ''' </summary>
        Public Overloads Sub LogErrorAsync(ByVal application As String, ByVal userName As String, ByVal pcID As String, ByVal errorMessage As String, ByVal stackTrace As String, ByVal otherData As String, ByVal userState As Object)
            If (Me.LogErrorOperationCompleted Is Nothing) Then
                Me.LogErrorOperationCompleted = AddressOf Me.OnLogErrorOperationCompleted
            End If
            Me.InvokeAsync("LogError", New Object() {application, userName, pcID, errorMessage, stackTrace, otherData}, Me.LogErrorOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises LogErrorCompleted only when a handler is attached, passing the Results array to
        ''' the typed event arguments.
        ''' </summary>
        Private Sub OnLogErrorOperationCompleted(ByVal arg As Object)
            If (Not (Me.LogErrorCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent LogErrorCompleted(Me, New LogErrorCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Mixes a Date, a String, a Boolean and a String. Each is boxed into the Object array and
        ''' serialized according to this method's parameter types.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/TaskLog", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function TaskLog(ByVal taskDate As Date, ByVal taskKey As String, ByVal taskComplete As Boolean, ByVal log As String) As String
            Dim results() As Object = Me.Invoke("TaskLog", New Object() {taskDate, taskKey, taskComplete, log})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub TaskLogAsync(ByVal taskDate As Date, ByVal taskKey As String, ByVal taskComplete As Boolean, ByVal log As String)
            Me.TaskLogAsync(taskDate, taskKey, taskComplete, log, Nothing)
        End Sub
        
        Public Overloads Sub TaskLogAsync(ByVal taskDate As Date, ByVal taskKey As String, ByVal taskComplete As Boolean, ByVal log As String, ByVal userState As Object)
            If (Me.TaskLogOperationCompleted Is Nothing) Then
                Me.TaskLogOperationCompleted = AddressOf Me.OnTaskLogOperationCompleted
            End If
            Me.InvokeAsync("TaskLog", New Object() {taskDate, taskKey, taskComplete, log}, Me.TaskLogOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises TaskLogCompleted only when a handler is attached, passing the Results array to
        ''' the typed event arguments.
        ''' </summary>
        Private Sub OnTaskLogOperationCompleted(ByVal arg As Object)
            If (Not (Me.TaskLogCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent TaskLogCompleted(Me, New TaskLogCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Sends a date, machine name, key and payload, and returns a string.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/TraceLog", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function TraceLog(ByVal traceDate As Date, ByVal PCName As String, ByVal traceKey As String, ByVal traceData As String) As String
            Dim results() As Object = Me.Invoke("TraceLog", New Object() {traceDate, PCName, traceKey, traceData})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub TraceLogAsync(ByVal traceDate As Date, ByVal PCName As String, ByVal traceKey As String, ByVal traceData As String)
            Me.TraceLogAsync(traceDate, PCName, traceKey, traceData, Nothing)
        End Sub
        
        Public Overloads Sub TraceLogAsync(ByVal traceDate As Date, ByVal PCName As String, ByVal traceKey As String, ByVal traceData As String, ByVal userState As Object)
            If (Me.TraceLogOperationCompleted Is Nothing) Then
                Me.TraceLogOperationCompleted = AddressOf Me.OnTraceLogOperationCompleted
            End If
            Me.InvokeAsync("TraceLog", New Object() {traceDate, PCName, traceKey, traceData}, Me.TraceLogOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises TraceLogCompleted only when a handler is attached, passing the Results array to
        ''' the typed event arguments.
        ''' </summary>
        Private Sub OnTraceLogOperationCompleted(ByVal arg As Object)
            If (Not (Me.TraceLogCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent TraceLogCompleted(Me, New TraceLogCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Takes one string and returns a Boolean.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/AuditLog", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function AuditLog(ByVal data As String) As Boolean
            Dim results() As Object = Me.Invoke("AuditLog", New Object() {data})
            ' Element 0 is unboxed to Boolean.
            Return CType(results(0),Boolean)
        End Function
        
        Public Overloads Sub AuditLogAsync(ByVal data As String)
            Me.AuditLogAsync(data, Nothing)
        End Sub
        
        Public Overloads Sub AuditLogAsync(ByVal data As String, ByVal userState As Object)
            If (Me.AuditLogOperationCompleted Is Nothing) Then
                Me.AuditLogOperationCompleted = AddressOf Me.OnAuditLogOperationCompleted
            End If
            Me.InvokeAsync("AuditLog", New Object() {data}, Me.AuditLogOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises AuditLogCompleted only when a handler is attached, passing the Results array to
        ''' the typed event arguments.
        ''' </summary>
        Private Sub OnAuditLogOperationCompleted(ByVal arg As Object)
            If (Not (Me.AuditLogCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent AuditLogCompleted(Me, New AuditLogCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Takes one string and returns a string. Interpreting that string is left to the caller.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/CheckLicense", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CheckLicense(ByVal data As String) As String
            Dim results() As Object = Me.Invoke("CheckLicense", New Object() {data})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub CheckLicenseAsync(ByVal data As String)
            Me.CheckLicenseAsync(data, Nothing)
        End Sub
        
        Public Overloads Sub CheckLicenseAsync(ByVal data As String, ByVal userState As Object)
            If (Me.CheckLicenseOperationCompleted Is Nothing) Then
                Me.CheckLicenseOperationCompleted = AddressOf Me.OnCheckLicenseOperationCompleted
            End If
            Me.InvokeAsync("CheckLicense", New Object() {data}, Me.CheckLicenseOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises CheckLicenseCompleted only when a handler is attached, passing the Results array
        ''' to the typed event arguments.
        ''' </summary>
        Private Sub OnCheckLicenseOperationCompleted(ByVal arg As Object)
            If (Not (Me.CheckLicenseCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent CheckLicenseCompleted(Me, New CheckLicenseCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Like CheckLicense, but the reply is deserialized into a LicenseVersionResponse object
        ''' instead of a plain string.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/CheckLicenseVersion", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CheckLicenseVersion(ByVal data As String) As LicenseVersionResponse
            Dim results() As Object = Me.Invoke("CheckLicenseVersion", New Object() {data})
            ' Casting element 0 to LicenseVersionResponse works because the serializer built it as
            ' that type from this method's return type.
            Return CType(results(0),LicenseVersionResponse)
        End Function
        
        Public Overloads Sub CheckLicenseVersionAsync(ByVal data As String)
            Me.CheckLicenseVersionAsync(data, Nothing)
        End Sub
        
        ''' <summary>
        ''' Same lazy callback caching as the other Async methods.
        ''' </summary>
        Public Overloads Sub CheckLicenseVersionAsync(ByVal data As String, ByVal userState As Object)
            If (Me.CheckLicenseVersionOperationCompleted Is Nothing) Then
                Me.CheckLicenseVersionOperationCompleted = AddressOf Me.OnCheckLicenseVersionOperationCompleted
            End If
            Me.InvokeAsync("CheckLicenseVersion", New Object() {data}, Me.CheckLicenseVersionOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises CheckLicenseVersionCompleted only when a handler is attached, passing the Results
        ''' array to the typed event arguments.
        ''' </summary>
        Private Sub OnCheckLicenseVersionOperationCompleted(ByVal arg As Object)
            If (Not (Me.CheckLicenseVersionCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent CheckLicenseVersionCompleted(Me, New CheckLicenseVersionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Cancels the pending call started with the same userState. That call's completion event
        ''' is then raised with Cancelled set.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' Passes straight to the base class, which matches pending calls by userState.
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Decides whether an endpoint counts as local. The host must equal localhost, ignoring
        ''' case, and the port must be 1024 or higher.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' Nothing and an empty string count as not local. This covers the constructor's first
            ' Url assignment, when the base Url has not been set yet.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' Throws UriFormatException for a relative or malformed address, so any value assigned
            ' to Url is expected to be an absolute URI.
            Dim wsUri As System.Uri = New System.Uri(url)
            ' For example, localhost on port 8080 gives True. Localhost on the default HTTP port
            ' 80 gives False, because 80 is below 1024. A named host on port 8080 also gives
            ' False.
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            ' Every other address is treated as not local, so the constructor leaves the
            ' credential choice fixed.
            Return false
        End Function
    End Class
    
End Namespace
