' Client-side contracts and proxy for the IWebDB service. Two data contract classes carry records
' between client and service; they keep members they do not recognise for round trips and raise
' PropertyChanged when a setter actually changes a value. Four message contract classes wrap the
' TableFromCommand and DataSetFromCommand calls, whose replies send the command back beside the
' result. WebDBClient forwards each IWebDB operation, in synchronous and Task-based forms, through
' the channel owned by its ClientBase base. Its two unwrapped overloads build a request, call the
' interface member and copy the returned command into the caller's variable.
Option Strict On
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Diagnostics
Imports System.Runtime.Serialization
Imports System.ServiceModel

Namespace RallatecWebDB
    
    ''' <summary>
    ''' Data contract for one attachment record. The DataContract name and namespace, not the class
    ''' name, decide what the serializer matches on the wire, so renaming the class is harmless but
    ''' changing either attribute value breaks the exchange with the service. Serializable lets the
    ''' same type also go through runtime serialization, which is what the NonSerialized and
    ''' OptionalField attributes on the fields apply to.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="SERallatecIssueAttachment", [Namespace]:="http://schemas.datacontract.org/2004/07/Rallatec.wcf"),  _
     System.SerializableAttribute()>  _
    Public Class SERallatecIssueAttachment
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Holds elements the serializer received but this class has no member for, so they are
        ''' written back out when the object is sent again. Runtime serialization skips this field;
        ''' the data contract serializer reaches it only through the ExtensionData property.
        ''' </summary>
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        ''' <summary>
        ''' OptionalField lets runtime deserialization of a stream that lacks this field succeed,
        ''' leaving Nothing for strings and 0 for integers.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ActualFileNameField As String
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private IssueAttachmentIDField As Integer
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private IssueUpdateIDField As Integer
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private OriginalFileNameField As String
        
        ''' <summary>
        ''' Hidden from property grids and designers; the serializer fills and reads it, and callers
        ''' normally leave it alone.
        ''' </summary>
        <Global.System.ComponentModel.BrowsableAttribute(false)>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        ''' <summary>
        ''' With no Name or Order given, the element name is the property name and the data contract
        ''' serializer writes members in alphabetical order, so renaming a property changes its wire
        ''' name.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property ActualFileName() As String
            Get
                Return Me.ActualFileNameField
            End Get
            Set
                ' Strings are compared by reference, not by content: assigning a new String with
                ' the same text as the current one still stores it and raises PropertyChanged,
                ' while assigning Nothing over Nothing raises nothing.
                If (Object.ReferenceEquals(Me.ActualFileNameField, value) <> true) Then
                    Me.ActualFileNameField = value
                    Me.RaisePropertyChanged("ActualFileName")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property IssueAttachmentID() As Integer
            Get
                Return Me.IssueAttachmentIDField
            End Get
            Set
                ' Integer comparison is by value: setting 42 when the field already holds 42
                ' neither stores nor notifies, and any other value raises PropertyChanged for
                ' IssueAttachmentID.
                If (Me.IssueAttachmentIDField.Equals(value) <> true) Then
                    Me.IssueAttachmentIDField = value
                    Me.RaisePropertyChanged("IssueAttachmentID")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property IssueUpdateID() As Integer
            Get
                Return Me.IssueUpdateIDField
            End Get
            Set
                If (Me.IssueUpdateIDField.Equals(value) <> true) Then
                    Me.IssueUpdateIDField = value
                    Me.RaisePropertyChanged("IssueUpdateID")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property OriginalFileName() As String
            Get
                Return Me.OriginalFileNameField
            End Get
            Set
                If (Object.ReferenceEquals(Me.OriginalFileNameField, value) <> true) Then
                    Me.OriginalFileNameField = value
                    Me.RaisePropertyChanged("OriginalFileName")
                End If
            End Set
        End Property
        
        ''' <summary>
        ''' Raised by each setter after the field is stored, so a handler that reads the property
        ''' sees the new value.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' VB RaiseEvent does nothing when no handler is attached, so setters may call this before
        ''' anything subscribes. The name passed must match the property name exactly for bindings
        ''' to react.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' Data contract for one entry returned by RecentSearches. It follows the same naming,
    ''' round-trip and change-notification rules as SERallatecIssueAttachment.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.Runtime.Serialization.DataContractAttribute(Name:="SERallatecSearchRequests", [Namespace]:="http://schemas.datacontract.org/2004/07/Rallatec.wcf"),  _
     System.SerializableAttribute()>  _
    Public Class SERallatecSearchRequests
        Inherits Object
        Implements System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged
        
        <System.NonSerializedAttribute()>  _
        Private extensionDataField As System.Runtime.Serialization.ExtensionDataObject
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private ResultsField As Integer
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private SearchField As String
        
        ''' <summary>
        ''' When runtime deserialization finds no value, this stays at Date's default, midnight on 1
        ''' January of year 1.
        ''' </summary>
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private SearchDateField As Date
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private SearchIDField As Integer
        
        <System.Runtime.Serialization.OptionalFieldAttribute()>  _
        Private UserCredentialsField As String
        
        <Global.System.ComponentModel.BrowsableAttribute(false)>  _
        Public Property ExtensionData() As System.Runtime.Serialization.ExtensionDataObject Implements System.Runtime.Serialization.IExtensibleDataObject.ExtensionData
            Get
                Return Me.extensionDataField
            End Get
            Set
                Me.extensionDataField = value
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Results() As Integer
            Get
                Return Me.ResultsField
            End Get
            Set
                If (Me.ResultsField.Equals(value) <> true) Then
                    Me.ResultsField = value
                    Me.RaisePropertyChanged("Results")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property Search() As String
            Get
                Return Me.SearchField
            End Get
            Set
                If (Object.ReferenceEquals(Me.SearchField, value) <> true) Then
                    Me.SearchField = value
                    Me.RaisePropertyChanged("Search")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property SearchDate() As Date
            Get
                Return Me.SearchDateField
            End Get
            Set
                ' Date.Equals compares ticks only, so assigning the same instant with a different
                ' Kind (local versus UTC) counts as no change and the stored Kind is kept.
                If (Me.SearchDateField.Equals(value) <> true) Then
                    Me.SearchDateField = value
                    Me.RaisePropertyChanged("SearchDate")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property SearchID() As Integer
            Get
                Return Me.SearchIDField
            End Get
            Set
                If (Me.SearchIDField.Equals(value) <> true) Then
                    Me.SearchIDField = value
                    Me.RaisePropertyChanged("SearchID")
                End If
            End Set
        End Property
        
        <System.Runtime.Serialization.DataMemberAttribute()>  _
        Public Property UserCredentials() As String
            Get
                Return Me.UserCredentialsField
            End Get
            Set
                If (Object.ReferenceEquals(Me.UserCredentialsField, value) <> true) Then
                    Me.UserCredentialsField = value
                    Me.RaisePropertyChanged("UserCredentials")
                End If
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' Message contract for the TableFromCommand request. IsWrapped puts the body members inside
    ''' one wrapper element named by WrapperName and WrapperNamespace, and the service's contract
    ''' expects exactly that element name and namespace.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="TableFromCommand", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Public Class TableFromCommandRequest
        
        ''' <summary>
        ''' The only body member; Order 0 makes it the first child of the wrapper element.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public command As String
        
        ''' <summary>
        ''' Lets a caller build an empty request and fill command afterwards, as the
        ''' TableFromCommand overload on WebDBClient does.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal command As String)
            MyBase.New
            Me.command = command
        End Sub
    End Class
    
    ''' <summary>
    ''' Reply to TableFromCommand. Besides the table it carries command back from the service, which
    ''' is why the unwrapped overload takes its argument ByRef.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="TableFromCommandResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Public Class TableFromCommandResponse
        
        ''' <summary>
        ''' Order 0 and 1 fix the element order inside the wrapper: the result comes first, then the
        ''' returned command.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public TableFromCommandResult As System.Data.DataTable
        
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=1)>  _
        Public command As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal TableFromCommandResult As System.Data.DataTable, ByVal command As String)
            MyBase.New
            Me.TableFromCommandResult = TableFromCommandResult
            Me.command = command
        End Sub
    End Class
    
    ''' <summary>
    ''' Request wrapper for DataSetFromCommand, laid out like TableFromCommandRequest but under its
    ''' own wrapper element name.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="DataSetFromCommand", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Public Class DataSetFromCommandRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public command As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal command As String)
            MyBase.New
            Me.command = command
        End Sub
    End Class
    
    ''' <summary>
    ''' Reply to DataSetFromCommand: a DataSet result at Order 0 followed by the returned command at
    ''' Order 1.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="DataSetFromCommandResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=true)>  _
    Public Class DataSetFromCommandResponse
        
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public DataSetFromCommandResult As System.Data.DataSet
        
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=1)>  _
        Public command As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal DataSetFromCommandResult As System.Data.DataSet, ByVal command As String)
            MyBase.New
            Me.DataSetFromCommandResult = DataSetFromCommandResult
            Me.command = command
        End Sub
    End Class
    
    ''' <summary>
    ''' Proxy for the IWebDB contract. ClientBase owns the channel and opens it on the first call if
    ''' it was not opened explicitly, and each member here forwards to MyBase.Channel. Once a call
    ''' faults the channel the client cannot be reused and should be aborted and replaced. Close the
    ''' client when finished so the underlying connection is released.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Public Class WebDBClient
        Inherits System.ServiceModel.ClientBase(Of mivoNor.RallatecWebDB.IWebDB)
        Implements mivoNor.RallatecWebDB.IWebDB
        
        ''' <summary>
        ''' Uses the single client endpoint in the application configuration whose contract is
        ''' IWebDB; construction fails if the configuration has none or more than one.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Picks the named endpoint from configuration, for when several endpoints share the IWebDB
        ''' contract.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub
        
        ''' <summary>
        ''' Takes the binding and behaviours from the named configuration but sends to remoteAddress
        ''' instead of the configured address.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Builds the client entirely in code with no configuration file; the binding and address
        ''' must match what the service exposes.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Synchronous forward: blocks until the reply arrives, and service faults and timeouts
        ''' surface here as exceptions from the channel.
        ''' </summary>
        Public Function PerfMon1() As String Implements IWebDB.PerfMon1
            Return MyBase.Channel.PerfMon1
        End Function
        
        ''' <summary>
        ''' Each Async member returns the channel's Task directly without awaiting it, so exceptions
        ''' appear when the task is awaited rather than when this method returns.
        ''' </summary>
        Public Function PerfMon1Async() As System.Threading.Tasks.Task(Of String) Implements IWebDB.PerfMon1Async
            Return MyBase.Channel.PerfMon1Async
        End Function
        
        Public Function PerfMon2() As String Implements IWebDB.PerfMon2
            Return MyBase.Channel.PerfMon2
        End Function
        
        Public Function PerfMon2Async() As System.Threading.Tasks.Task(Of String) Implements IWebDB.PerfMon2Async
            Return MyBase.Channel.PerfMon2Async
        End Function
        
        ''' <summary>
        ''' The DataTable is written as XML inside the message, which needs dt to have a TableName
        ''' set; otherwise the call fails while the message is being built, before anything reaches
        ''' the service.
        ''' </summary>
        Public Function PerfMonLog(ByVal ID As String, ByVal ServerTimeStamp As Date, ByVal dt As System.Data.DataTable) As Boolean Implements IWebDB.PerfMonLog
            Return MyBase.Channel.PerfMonLog(ID, ServerTimeStamp, dt)
        End Function
        
        Public Function PerfMonLogAsync(ByVal ID As String, ByVal ServerTimeStamp As Date, ByVal dt As System.Data.DataTable) As System.Threading.Tasks.Task(Of Boolean) Implements IWebDB.PerfMonLogAsync
            Return MyBase.Channel.PerfMonLogAsync(ID, ServerTimeStamp, dt)
        End Function
        
        ''' <summary>
        ''' Takes plain parameters, so the command string goes in and the table comes straight back;
        ''' TableFromCommand instead goes through request and response wrappers and also returns the
        ''' command.
        ''' </summary>
        Public Function TableFromSQL(ByVal command As String) As System.Data.DataTable Implements IWebDB.TableFromSQL
            Return MyBase.Channel.TableFromSQL(command)
        End Function
        
        Public Function TableFromSQLAsync(ByVal command As String) As System.Threading.Tasks.Task(Of System.Data.DataTable) Implements IWebDB.TableFromSQLAsync
            Return MyBase.Channel.TableFromSQLAsync(command)
        End Function
        
        ''' <summary>
        ''' Explicit IWebDB.TableFromCommand implementation that takes and returns the wrappers.
        ''' EditorBrowsable Advanced keeps it out of the default IntelliSense list, and its prefixed
        ''' name leaves TableFromCommand free for the String overload below.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function RallatecWebDB_IWebDB_TableFromCommand(ByVal request As TableFromCommandRequest) As TableFromCommandResponse Implements IWebDB.TableFromCommand
            Return MyBase.Channel.TableFromCommand(request)
        End Function
        
        ''' <summary>
        ''' Unwrapped form of the call. Example: with cmd holding "x", TableFromCommand(cmd) sends
        ''' "x", returns the reply's table, and leaves cmd holding whatever command the reply
        ''' carried, which is Nothing if the reply had no command element.
        ''' </summary>
        Public Function TableFromCommand(ByRef command As String) As System.Data.DataTable
            Dim inValue As TableFromCommandRequest = New TableFromCommandRequest()
            inValue.command = command
            ' The cast reaches the IWebDB operation, implemented above as
            ' RallatecWebDB_IWebDB_TableFromCommand. On this class the name TableFromCommand means
            ' this unwrapped overload, which takes a String, not a request.
            Dim retVal As TableFromCommandResponse = CType(Me,IWebDB).TableFromCommand(inValue)
            ' Overwrites the caller's variable because the parameter is ByRef; passing a literal
            ' or an expression instead of a variable simply discards the returned value.
            command = retVal.command
            ' May be Nothing if the reply carried no table, so callers should check before using
            ' it.
            Return retVal.TableFromCommandResult
        End Function
        
        ''' <summary>
        ''' There is no unwrapped async overload, so async callers build a TableFromCommandRequest
        ''' themselves and read TableFromCommandResult and command from the completed response.
        ''' </summary>
        Public Function TableFromCommandAsync(ByVal request As TableFromCommandRequest) As System.Threading.Tasks.Task(Of TableFromCommandResponse) Implements IWebDB.TableFromCommandAsync
            Return MyBase.Channel.TableFromCommandAsync(request)
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Function RallatecWebDB_IWebDB_DataSetFromCommand(ByVal request As DataSetFromCommandRequest) As DataSetFromCommandResponse Implements IWebDB.DataSetFromCommand
            ' Wrapper-level DataSetFromCommand implementation, hidden and named like its
            ' TableFromCommand counterpart.
            Return MyBase.Channel.DataSetFromCommand(request)
        End Function
        
        ''' <summary>
        ''' Same ByRef pattern as TableFromCommand, returning a DataSet.
        ''' </summary>
        Public Function DataSetFromCommand(ByRef command As String) As System.Data.DataSet
            Dim inValue As DataSetFromCommandRequest = New DataSetFromCommandRequest()
            inValue.command = command
            Dim retVal As DataSetFromCommandResponse = CType(Me,IWebDB).DataSetFromCommand(inValue)
            ' Copies the returned command into the caller's variable, as TableFromCommand does.
            command = retVal.command
            Return retVal.DataSetFromCommandResult
        End Function
        
        Public Function DataSetFromCommandAsync(ByVal request As DataSetFromCommandRequest) As System.Threading.Tasks.Task(Of DataSetFromCommandResponse) Implements IWebDB.DataSetFromCommandAsync
            Return MyBase.Channel.DataSetFromCommandAsync(request)
        End Function
        
        ''' <summary>
        ''' Returns whatever String the service replies with; this proxy adds no interpretation or
        ''' checking.
        ''' </summary>
        Public Function ExecuteDB(ByVal command As String) As String Implements IWebDB.ExecuteDB
            Return MyBase.Channel.ExecuteDB(command)
        End Function
        
        Public Function ExecuteDBAsync(ByVal command As String) As System.Threading.Tasks.Task(Of String) Implements IWebDB.ExecuteDBAsync
            Return MyBase.Channel.ExecuteDBAsync(command)
        End Function
        
        ''' <summary>
        ''' This and the remaining operations pass their arguments to the channel unchanged and
        ''' return the reply as received.
        ''' </summary>
        Public Function GetServerHost(ByVal database As String) As String Implements IWebDB.GetServerHost
            Return MyBase.Channel.GetServerHost(database)
        End Function
        
        Public Function GetServerHostAsync(ByVal database As String) As System.Threading.Tasks.Task(Of String) Implements IWebDB.GetServerHostAsync
            Return MyBase.Channel.GetServerHostAsync(database)
        End Function
        
        Public Function GetLicense(ByVal organisation As String) As String Implements IWebDB.GetLicense
            Return MyBase.Channel.GetLicense(organisation)
        End Function
        
        Public Function GetLicenseAsync(ByVal organisation As String) As System.Threading.Tasks.Task(Of String) Implements IWebDB.GetLicenseAsync
            Return MyBase.Channel.GetLicenseAsync(organisation)
        End Function
        
        ''' <summary>
        ''' Sub operation: the synchronous form returns nothing, and SetLicenseAsync returns a plain
        ''' Task that completes when the call does.
        ''' </summary>
        Public Sub SetLicense(ByVal organisation As String, ByVal license As String, ByVal expiry As Date) Implements IWebDB.SetLicense
            MyBase.Channel.SetLicense(organisation, license, expiry)
        End Sub
        
        Public Function SetLicenseAsync(ByVal organisation As String, ByVal license As String, ByVal expiry As Date) As System.Threading.Tasks.Task Implements IWebDB.SetLicenseAsync
            Return MyBase.Channel.SetLicenseAsync(organisation, license, expiry)
        End Function
        
        Public Function ListLicenses() As System.Data.DataTable Implements IWebDB.ListLicenses
            Return MyBase.Channel.ListLicenses
        End Function
        
        Public Function ListLicensesAsync() As System.Threading.Tasks.Task(Of System.Data.DataTable) Implements IWebDB.ListLicensesAsync
            Return MyBase.Channel.ListLicensesAsync
        End Function
        
        ''' <summary>
        ''' The three strings are sent as separate parameters in the order shown, and because all
        ''' are String the compiler cannot catch client and userName passed in swapped positions.
        ''' </summary>
        Public Function GetAddress(ByVal postCode As String, ByVal client As String, ByVal userName As String) As mivoNor.RallatecWebDB.SEPAFLookup Implements IWebDB.GetAddress
            Return MyBase.Channel.GetAddress(postCode, client, userName)
        End Function
        
        Public Function GetAddressAsync(ByVal postCode As String, ByVal client As String, ByVal userName As String) As System.Threading.Tasks.Task(Of mivoNor.RallatecWebDB.SEPAFLookup) Implements IWebDB.GetAddressAsync
            Return MyBase.Channel.GetAddressAsync(postCode, client, userName)
        End Function
        
        ''' <summary>
        ''' Six String parameters in fixed order; as with GetAddress, arguments passed in the wrong
        ''' position are not caught at compile time.
        ''' </summary>
        Public Function LogUse(ByVal organisation As String, ByVal userName As String, ByVal pcID As String, ByVal exePath As String, ByVal exeVersion As String, ByVal dbVersion As String) As String Implements IWebDB.LogUse
            Return MyBase.Channel.LogUse(organisation, userName, pcID, exePath, exeVersion, dbVersion)
        End Function
        
        Public Function LogUseAsync(ByVal organisation As String, ByVal userName As String, ByVal pcID As String, ByVal exePath As String, ByVal exeVersion As String, ByVal dbVersion As String) As System.Threading.Tasks.Task(Of String) Implements IWebDB.LogUseAsync
            Return MyBase.Channel.LogUseAsync(organisation, userName, pcID, exePath, exeVersion, dbVersion)
        End Function
        
        Public Function GetBankName(ByVal sortCode As String) As String Implements IWebDB.GetBankName
            Return MyBase.Channel.GetBankName(sortCode)
        End Function
        
        Public Function GetBankNameAsync(ByVal sortCode As String) As System.Threading.Tasks.Task(Of String) Implements IWebDB.GetBankNameAsync
            Return MyBase.Channel.GetBankNameAsync(sortCode)
        End Function
        
        Public Function GetTimeZone(ByVal country As String, ByVal state As String) As mivoNor.RallatecWebDB.SEWebTimeZoneCountry Implements IWebDB.GetTimeZone
            Return MyBase.Channel.GetTimeZone(country, state)
        End Function
        
        Public Function GetTimeZoneAsync(ByVal country As String, ByVal state As String) As System.Threading.Tasks.Task(Of mivoNor.RallatecWebDB.SEWebTimeZoneCountry) Implements IWebDB.GetTimeZoneAsync
            Return MyBase.Channel.GetTimeZoneAsync(country, state)
        End Function
        
        ''' <summary>
        ''' The data array is serialized into the request and a separate array is built from the
        ''' reply, so changes made by the service appear only in the returned array and never in
        ''' data.
        ''' </summary>
        Public Function RallatecStats(ByVal organisation As String, ByVal campaignID As Integer, ByVal campaign As String, ByVal campaignType As Integer, ByVal campaignStartDate As Date, ByVal campaignEndDate As Date, ByVal statisticsDate As Date, ByVal data() As mivoNor.RallatecWebDB.SECampaignStatistic) As mivoNor.RallatecWebDB.SECampaignStatistic() Implements IWebDB.RallatecStats
            Return MyBase.Channel.RallatecStats(organisation, campaignID, campaign, campaignType, campaignStartDate, campaignEndDate, statisticsDate, data)
        End Function
        
        Public Function RallatecStatsAsync(ByVal organisation As String, ByVal campaignID As Integer, ByVal campaign As String, ByVal campaignType As Integer, ByVal campaignStartDate As Date, ByVal campaignEndDate As Date, ByVal statisticsDate As Date, ByVal data() As mivoNor.RallatecWebDB.SECampaignStatistic) As System.Threading.Tasks.Task(Of mivoNor.RallatecWebDB.SECampaignStatistic()) Implements IWebDB.RallatecStatsAsync
            Return MyBase.Channel.RallatecStatsAsync(organisation, campaignID, campaign, campaignType, campaignStartDate, campaignEndDate, statisticsDate, data)
        End Function
        
        ''' <summary>
        ''' Each help operation takes a credentials string as its first argument and passes it on
        ''' unchanged.
        ''' </summary>
        Public Function TipOfTheDay(ByVal credentials As String, ByVal articleID As Integer) As System.Data.DataSet Implements IWebDB.TipOfTheDay
            Return MyBase.Channel.TipOfTheDay(credentials, articleID)
        End Function
        
        Public Function TipOfTheDayAsync(ByVal credentials As String, ByVal articleID As Integer) As System.Threading.Tasks.Task(Of System.Data.DataSet) Implements IWebDB.TipOfTheDayAsync
            Return MyBase.Channel.TipOfTheDayAsync(credentials, articleID)
        End Function
        
        Public Function SearchHelp(ByVal credentials As String, ByVal search As String) As System.Data.DataSet Implements IWebDB.SearchHelp
            Return MyBase.Channel.SearchHelp(credentials, search)
        End Function
        
        Public Function SearchHelpAsync(ByVal credentials As String, ByVal search As String) As System.Threading.Tasks.Task(Of System.Data.DataSet) Implements IWebDB.SearchHelpAsync
            Return MyBase.Channel.SearchHelpAsync(credentials, search)
        End Function
        
        Public Function GetHelp(ByVal credentials As String, ByVal articleKey As String) As System.Data.DataSet Implements IWebDB.GetHelp
            Return MyBase.Channel.GetHelp(credentials, articleKey)
        End Function
        
        Public Function GetHelpAsync(ByVal credentials As String, ByVal articleKey As String) As System.Threading.Tasks.Task(Of System.Data.DataSet) Implements IWebDB.GetHelpAsync
            Return MyBase.Channel.GetHelpAsync(credentials, articleKey)
        End Function
        
        Public Function ListKeyHelp(ByVal credentials As String) As System.Data.DataSet Implements IWebDB.ListKeyHelp
            Return MyBase.Channel.ListKeyHelp(credentials)
        End Function
        
        Public Function ListKeyHelpAsync(ByVal credentials As String) As System.Threading.Tasks.Task(Of System.Data.DataSet) Implements IWebDB.ListKeyHelpAsync
            Return MyBase.Channel.ListKeyHelpAsync(credentials)
        End Function
        
        ''' <summary>
        ''' PostHelp and DeleteHelp return nothing, while PublishHelp returns an Integer from the
        ''' service.
        ''' </summary>
        Public Sub PostHelp(ByVal credentials As String, ByVal articleTitle As String, ByVal articleBody As String) Implements IWebDB.PostHelp
            MyBase.Channel.PostHelp(credentials, articleTitle, articleBody)
        End Sub
        
        Public Function PostHelpAsync(ByVal credentials As String, ByVal articleTitle As String, ByVal articleBody As String) As System.Threading.Tasks.Task Implements IWebDB.PostHelpAsync
            Return MyBase.Channel.PostHelpAsync(credentials, articleTitle, articleBody)
        End Function
        
        Public Function PublishHelp(ByVal credentials As String, ByVal articleID As Integer, ByVal articleTitle As String, ByVal articleBody As String, ByVal articleText As String, ByVal articleKey As String, ByVal modifiedDate As Date) As Integer Implements IWebDB.PublishHelp
            Return MyBase.Channel.PublishHelp(credentials, articleID, articleTitle, articleBody, articleText, articleKey, modifiedDate)
        End Function
        
        Public Function PublishHelpAsync(ByVal credentials As String, ByVal articleID As Integer, ByVal articleTitle As String, ByVal articleBody As String, ByVal articleText As String, ByVal articleKey As String, ByVal modifiedDate As Date) As System.Threading.Tasks.Task(Of Integer) Implements IWebDB.PublishHelpAsync
            Return MyBase.Channel.PublishHelpAsync(credentials, articleID, articleTitle, articleBody, articleText, articleKey, modifiedDate)
        End Function
        
        Public Sub DeleteHelp(ByVal credentials As String, ByVal articleID As Integer) Implements IWebDB.DeleteHelp
            MyBase.Channel.DeleteHelp(credentials, articleID)
        End Sub
        
        Public Function DeleteHelpAsync(ByVal credentials As String, ByVal articleID As Integer) As System.Threading.Tasks.Task Implements IWebDB.DeleteHelpAsync
            Return MyBase.Channel.DeleteHelpAsync(credentials, articleID)
        End Function
        
        Public Function StateOfService(ByVal credentials As String) As System.Data.DataSet Implements IWebDB.StateOfService
            Return MyBase.Channel.StateOfService(credentials)
        End Function
        
        Public Function StateOfServiceAsync(ByVal credentials As String) As System.Threading.Tasks.Task(Of System.Data.DataSet) Implements IWebDB.StateOfServiceAsync
            Return MyBase.Channel.StateOfServiceAsync(credentials)
        End Function
        
        ''' <summary>
        ''' Takes no arguments, so a successful return shows the channel and service answered; the
        ''' Date value comes from the service.
        ''' </summary>
        Public Function Ping() As Date Implements IWebDB.Ping
            Return MyBase.Channel.Ping
        End Function
        
        Public Function PingAsync() As System.Threading.Tasks.Task(Of Date) Implements IWebDB.PingAsync
            Return MyBase.Channel.PingAsync
        End Function
        
        Public Function RallatecSetup(ByVal key As String) As mivoNor.RallatecWebDB.SERallatecSetup() Implements IWebDB.RallatecSetup
            Return MyBase.Channel.RallatecSetup(key)
        End Function
        
        Public Function RallatecSetupAsync(ByVal key As String) As System.Threading.Tasks.Task(Of mivoNor.RallatecWebDB.SERallatecSetup()) Implements IWebDB.RallatecSetupAsync
            Return MyBase.Channel.RallatecSetupAsync(key)
        End Function
        
        Public Function ListIssues(ByVal key As String) As mivoNor.RallatecWebDB.SERallatecIssues Implements IWebDB.ListIssues
            Return MyBase.Channel.ListIssues(key)
        End Function
        
        Public Function ListIssuesAsync(ByVal key As String) As System.Threading.Tasks.Task(Of mivoNor.RallatecWebDB.SERallatecIssues) Implements IWebDB.ListIssuesAsync
            Return MyBase.Channel.ListIssuesAsync(key)
        End Function
        
        ''' <summary>
        ''' ListIssues2 and UnReadIssues2 add an allOrganisations flag to the arguments of
        ''' ListIssues and UnReadIssues and otherwise forward the same way.
        ''' </summary>
        Public Function ListIssues2(ByVal key As String, ByVal allOrganisations As Boolean) As mivoNor.RallatecWebDB.SERallatecIssues Implements IWebDB.ListIssues2
            Return MyBase.Channel.ListIssues2(key, allOrganisations)
        End Function
        
        Public Function ListIssues2Async(ByVal key As String, ByVal allOrganisations As Boolean) As System.Threading.Tasks.Task(Of mivoNor.RallatecWebDB.SERallatecIssues) Implements IWebDB.ListIssues2Async
            Return MyBase.Channel.ListIssues2Async(key, allOrganisations)
        End Function
        
        Public Function UnReadIssues(ByVal key As String, ByVal sinceDate As Date) As mivoNor.RallatecWebDB.SERallatecIssue() Implements IWebDB.UnReadIssues
            Return MyBase.Channel.UnReadIssues(key, sinceDate)
        End Function
        
        Public Function UnReadIssuesAsync(ByVal key As String, ByVal sinceDate As Date) As System.Threading.Tasks.Task(Of mivoNor.RallatecWebDB.SERallatecIssue()) Implements IWebDB.UnReadIssuesAsync
            Return MyBase.Channel.UnReadIssuesAsync(key, sinceDate)
        End Function
        
        Public Function UnReadIssues2(ByVal key As String, ByVal sinceDate As Date, ByVal allOrganisations As Boolean) As mivoNor.RallatecWebDB.SERallatecIssue() Implements IWebDB.UnReadIssues2
            Return MyBase.Channel.UnReadIssues2(key, sinceDate, allOrganisations)
        End Function
        
        Public Function UnReadIssues2Async(ByVal key As String, ByVal sinceDate As Date, ByVal allOrganisations As Boolean) As System.Threading.Tasks.Task(Of mivoNor.RallatecWebDB.SERallatecIssue()) Implements IWebDB.UnReadIssues2Async
            Return MyBase.Channel.UnReadIssues2Async(key, sinceDate, allOrganisations)
        End Function
        
        Public Function PostIssue(ByVal title As String, ByVal user As String, ByVal issue As mivoNor.RallatecWebDB.SERallatecIssueUpdate) As mivoNor.RallatecWebDB.SERallatecIssue Implements IWebDB.PostIssue
            Return MyBase.Channel.PostIssue(title, user, issue)
        End Function
        
        Public Function PostIssueAsync(ByVal title As String, ByVal user As String, ByVal issue As mivoNor.RallatecWebDB.SERallatecIssueUpdate) As System.Threading.Tasks.Task(Of mivoNor.RallatecWebDB.SERallatecIssue) Implements IWebDB.PostIssueAsync
            Return MyBase.Channel.PostIssueAsync(title, user, issue)
        End Function
        
        ''' <summary>
        ''' Returns an array of SERallatecSearchRequests objects; they raise PropertyChanged when
        ''' edited on the client, but this call sends no edits back.
        ''' </summary>
        Public Function RecentSearches() As mivoNor.RallatecWebDB.SERallatecSearchRequests() Implements IWebDB.RecentSearches
            Return MyBase.Channel.RecentSearches
        End Function
        
        Public Function RecentSearchesAsync() As System.Threading.Tasks.Task(Of mivoNor.RallatecWebDB.SERallatecSearchRequests()) Implements IWebDB.RecentSearchesAsync
            Return MyBase.Channel.RecentSearchesAsync
        End Function
    End Class
End Namespace
