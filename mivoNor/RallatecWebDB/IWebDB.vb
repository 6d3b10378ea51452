Namespace RallatecWebDB

''' <summary>
''' WCF service contract. ConfigurationName must match the contract named on the client endpoint in
''' configuration, or endpoint lookup fails. Regenerating the service reference overwrites edits
''' here.
''' </summary>
<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), _
 System.ServiceModel.ServiceContractAttribute(ConfigurationName:="RallatecWebDB.IWebDB")> _
Public Interface IWebDB

  ''' <summary>
  ''' Each operation appears twice, synchronous and Task-based; both share one Action and
  ''' ReplyAction, so they are one operation on the wire.
  ''' </summary>
  <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWebDB/PerfMon1", ReplyAction:="http://tempuri.org/IWebDB/PerfMon1Response")> _
  Function PerfMon1() As String

  ''' <summary>
  ''' Keep this Action identical to its synchronous pair; if they differ, WCF treats them as
  ''' separate operations and the server receives an action it does not handle.
  ''' </summary>
  <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWebDB/PerfMon1", ReplyAction:="http://tempuri.org/IWebDB/PerfMon1Response")> _
  Function PerfMon1Async() As System.Threading.Tasks.Task(Of String)

  ''' <summary>
  ''' PerfMon2 is told apart from PerfMon1 only by the Action string. Two separate operations in one
  ''' contract may not share an Action, so a copy-paste that leaves PerfMon1 here breaks loading the
  ''' contract.
  ''' </summary>
  <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWebDB/PerfMon2", ReplyAction:="http://tempuri.org/IWebDB/PerfMon2Response")> _
  Function PerfMon2() As String

  ''' <summary>
  ''' WCF pairs this with PerfMon2 by name: dropping the Async suffix from PerfMon2Async gives
  ''' PerfMon2, and both carry the PerfMon2 Action. Renaming either side alone breaks the pairing.
  ''' </summary>
  <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWebDB/PerfMon2", ReplyAction:="http://tempuri.org/IWebDB/PerfMon2Response")> _
  Function PerfMon2Async() As System.Threading.Tasks.Task(Of String)

  ''' <summary>
  ''' Date values cross with their DateTimeKind: Utc and Local carry a zone, while an Unspecified
  ''' Date is sent with no offset for the server to interpret.
  ''' </summary>
  <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWebDB/PerfMonLog", ReplyAction:="http://tempuri.org/IWebDB/PerfMonLogResponse")> _
  Function PerfMonLog(ByVal ID As String, ByVal ServerTimeStamp As Date, ByVal dt As System.Data.DataTable) As Boolean

  ''' <summary>
  ''' The DataTable is serialized into the request, schema included. A table with no TableName
  ''' cannot be serialized, so the call fails on the client before anything is sent.
  ''' </summary>
  <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWebDB/PerfMonLog", ReplyAction:="http://tempuri.org/IWebDB/PerfMonLogResponse")> _
  Function PerfMonLogAsync(ByVal ID As String, ByVal ServerTimeStamp As Date, ByVal dt As System.Data.DataTable) As System.Threading.Tasks.Task(Of Boolean)

  ''' <summary>
  ''' A failed server call surfaces on the client as a FaultException or CommunicationException, not
  ''' as an empty table.
  ''' </summary>
  <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWebDB/TableFromSQL", ReplyAction:="http://tempuri.org/IWebDB/TableFromSQLResponse")> _
  Function TableFromSQL(ByVal command As String) As System.Data.DataTable

  ''' <summary>
  ''' The Task form sends the same single command string as TableFromSQL and completes with the
  ''' table rebuilt from the reply message.
  ''' </summary>
  <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWebDB/TableFromSQL", ReplyAction:="http://tempuri.org/IWebDB/TableFromSQLResponse")> _
  Function TableFromSQLAsync(ByVal command As String) As System.Threading.Tasks.Task(Of System.Data.DataTable)

  ''' <summary>
  ''' Unlike the others, this operation uses request and response message types, so its wire shape
  ''' comes from those classes rather than from parameters here.
  ''' </summary>
  <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWebDB/TableFromCommand", ReplyAction:="http://tempuri.org/IWebDB/TableFromCommandResponse")> _
  Function TableFromCommand(ByVal request As TableFromCommandRequest) As TableFromCommandResponse

  ''' <summary>
  ''' Pass the same TableFromCommandRequest you would pass to the synchronous form. The Task result
  ''' is the response wrapper, not a DataTable, so read the table from its members.
  ''' </summary>
  <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWebDB/TableFromCommand", ReplyAction:="http://tempuri.org/IWebDB/TableFromCommandResponse")> _
  Function TableFromCommandAsync(ByVal request As TableFromCommandRequest) As System.Threading.Tasks.Task(Of TableFromCommandResponse)

  ''' <summary>
  ''' Same wrapped request and response pattern as TableFromCommand.
  ''' </summary>
  <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWebDB/DataSetFromCommand", ReplyAction:="http://tempuri.org/IWebDB/DataSetFromCommandResponse")> _
  Function DataSetFromCommand(ByVal request As DataSetFromCommandRequest) As DataSetFromCommandResponse

  ''' <summary>
  ''' The Task completes with a DataSetFromCommandResponse wrapper. The DataSet sits inside that
  ''' wrapper, so unwrap it just as with the synchronous call.
  ''' </summary>
  <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWebDB/DataSetFromCommand", ReplyAction:="http://tempuri.org/IWebDB/DataSetFromCommandResponse")> _
  Function DataSetFromCommandAsync(ByVal request As DataSetFromCommandRequest) As System.Threading.Tasks.Task(Of DataSetFromCommandResponse)

  ''' <summary>
  ''' ExecuteDB sends one command string and gets a String back, not rows. The shown contract does
  ''' not define what that string means, so callers must not parse it as a table.
  ''' </summary>
  <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWebDB/ExecuteDB", ReplyAction:="http://tempuri.org/IWebDB/ExecuteDBResponse")> _
  Function ExecuteDB(ByVal command As String) As String

  ''' <summary>
  ''' This completes with the same String that ExecuteDB returns, and only after the server has
  ''' replied.
  ''' </summary>
  <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWebDB/ExecuteDB", ReplyAction:="http://tempuri.org/IWebDB/ExecuteDBResponse")> _
  Function ExecuteDBAsync(ByVal command As String) As System.Threading.Tasks.Task(Of String)

  ''' <summary>
  ''' GetServerHost takes a database name and returns a String. Parameter names become element names
  ''' in the request message, so renaming database changes what the server receives.
  ''' </summary>
  <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWebDB/GetServerHost", ReplyAction:="http://tempuri.org/IWebDB/GetServerHostResponse")> _
  Function GetServerHost(ByVal database As String) As String

  ''' <summary>
  ''' This is the Task-based pair of GetServerHost and uses the same Action. Keep its parameter list
  ''' identical to the synchronous form, or the two describe different messages.
  ''' </summary>
  <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWebDB/GetServerHost", ReplyAction:="http://tempuri.org/IWebDB/GetServerHostResponse")> _
  Function GetServerHostAsync(ByVal database As String) As System.Threading.Tasks.Task(Of String)

  ''' <summary>
  ''' GetLicense looks up by organisation string. Together with SetLicense, which takes
  ''' organisation, license and expiry, and ListLicenses, it is the license part of this contract.
  ''' </summary>
  <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWebDB/GetLicense", ReplyAction:="http://tempuri.org/IWebDB/GetLicenseResponse")> _
  Function GetLicense(ByVal organisation As String) As String

  ''' <summary>
  ''' The awaited String is the same value GetLicense would return for the same organisation.
  ''' </summary>
  <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWebDB/GetLicense", ReplyAction:="http://tempuri.org/IWebDB/GetLicenseResponse")> _
  Function GetLicenseAsync(ByVal organisation As String) As System.Threading.Tasks.Task(Of String)

  ''' <summary>
  ''' A Sub here still waits for the reply: IsOneWay is not set, so server faults reach the caller.
  ''' </summary>
  <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWebDB/SetLicense", ReplyAction:="http://tempuri.org/IWebDB/SetLicenseResponse")> _
  Sub SetLicense(ByVal organisation As String, ByVal license As String, ByVal expiry As Date)

  ''' <summary>
  ''' The Task completes only when the reply arrives; await it, or faults go unobserved.
  ''' </summary>
  <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWebDB/SetLicense", ReplyAction:="http://tempuri.org/IWebDB/SetLicenseResponse")> _
  Function SetLicenseAsync(ByVal organisation As String, ByVal license As String, ByVal expiry As Date) As System.Threading.Tasks.Task

  ''' <summary>
  ''' ListLicenses takes no arguments, so each call asks for the whole table the server chooses to
  ''' return. Any filtering happens on the client after the reply arrives.
  ''' </summary>
  <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWebDB/ListLicenses", ReplyAction:="http://tempuri.org/IWebDB/ListLicensesResponse")> _
  Function ListLicenses() As System.Data.DataTable

  ''' <summary>
  ''' This completes with a DataTable rebuilt from the reply. Its columns come from the schema in
  ''' the message, not from anything declared here.
  ''' </summary>
  <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWebDB/ListLicenses", ReplyAction:="http://tempuri.org/IWebDB/ListLicensesResponse")> _
  Function ListLicensesAsync() As System.Threading.Tasks.Task(Of System.Data.DataTable)

  ''' <summary>
  ''' GetAddress sends three strings by name: postCode, client and userName. Swapping two arguments
  ''' of the same type still compiles, so check the order at each call site.
  ''' </summary>
  <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWebDB/GetAddress", ReplyAction:="http://tempuri.org/IWebDB/GetAddressResponse")> _
  Function GetAddress(ByVal postCode As String, ByVal client As String, ByVal userName As String) As SEPAFLookup

  ''' <summary>
  ''' The Task result is an SEPAFLookup object, deserialized from the reply by its data contract.
  ''' </summary>
  <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWebDB/GetAddress", ReplyAction:="http://tempuri.org/IWebDB/GetAddressResponse")> _
  Function GetAddressAsync(ByVal postCode As String, ByVal client As String, ByVal userName As String) As System.Threading.Tasks.Task(Of SEPAFLookup)

  ''' <summary>
  ''' LogUse takes six strings in a fixed order. The exe and database versions go as text, so
  ''' nothing here checks their format before sending. It returns a String whose meaning the server
  ''' decides.
  ''' </summary>
  <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWebDB/LogUse", ReplyAction:="http://tempuri.org/IWebDB/LogUseResponse")> _
  Function LogUse(ByVal organisation As String, ByVal userName As String, ByVal pcID As String, ByVal exePath As String, ByVal exeVersion As String, ByVal dbVersion As String) As String

  ''' <summary>
  ''' The six parameters must stay in the same order and keep the same names as LogUse, since both
  ''' forms map onto one LogUse request message.
  ''' </summary>
  <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWebDB/LogUse", ReplyAction:="http://tempuri.org/IWebDB/LogUseResponse")> _
  Function LogUseAsync(ByVal organisation As String, ByVal userName As String, ByVal pcID As String, ByVal exePath As String, ByVal exeVersion As String, ByVal dbVersion As String) As System.Threading.Tasks.Task(Of String)

  ''' <summary>
  ''' GetBankName sends sortCode as a String, so any leading zeros or separators reach the server
  ''' exactly as the caller wrote them.
  ''' </summary>
  <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWebDB/GetBankName", ReplyAction:="http://tempuri.org/IWebDB/GetBankNameResponse")> _
  Function GetBankName(ByVal sortCode As String) As String

  ''' <summary>
  ''' Same single-string request as GetBankName. The Task yields the returned name once the reply
  ''' arrives.
  ''' </summary>
  <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWebDB/GetBankName", ReplyAction:="http://tempuri.org/IWebDB/GetBankNameResponse")> _
  Function GetBankNameAsync(ByVal sortCode As String) As System.Threading.Tasks.Task(Of String)

  ''' <summary>
  ''' GetTimeZone sends country and state as two strings and returns an SEWebTimeZoneCountry object
  ''' rather than an offset value.
  ''' </summary>
  <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWebDB/GetTimeZone", ReplyAction:="http://tempuri.org/IWebDB/GetTimeZoneResponse")> _
  Function GetTimeZone(ByVal country As String, ByVal state As String) As SEWebTimeZoneCountry

  ''' <summary>
  ''' This is the Task pair of GetTimeZone. Its result type must match the synchronous form for the
  ''' two to be treated as one operation.
  ''' </summary>
  <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWebDB/GetTimeZone", ReplyAction:="http://tempuri.org/IWebDB/GetTimeZoneResponse")> _
  Function GetTimeZoneAsync(ByVal country As String, ByVal state As String) As System.Threading.Tasks.Task(Of SEWebTimeZoneCountry)

  ''' <summary>
  ''' The data array travels whole in one message, so a large array can exceed the binding's message
  ''' size quota. The three Date parameters follow the DateTimeKind rule above.
  ''' </summary>
  <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWebDB/RallatecStats", ReplyAction:="http://tempuri.org/IWebDB/RallatecStatsResponse")> _
  Function RallatecStats(ByVal organisation As String, ByVal campaignID As Integer, ByVal campaign As String, ByVal campaignType As Integer, ByVal campaignStartDate As Date, ByVal campaignEndDate As Date, ByVal statisticsDate As Date, ByVal data() As SECampaignStatistic) As SECampaignStatistic()

  ''' <summary>
  ''' The Task form sends the same array and three Date values. It completes with an
  ''' SECampaignStatistic array built from the reply, which is a separate array from the one passed
  ''' in.
  ''' </summary>
  <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWebDB/RallatecStats", ReplyAction:="http://tempuri.org/IWebDB/RallatecStatsResponse")> _
  Function RallatecStatsAsync(ByVal organisation As String, ByVal campaignID As Integer, ByVal campaign As String, ByVal campaignType As Integer, ByVal campaignStartDate As Date, ByVal campaignEndDate As Date, ByVal statisticsDate As Date, ByVal data() As SECampaignStatistic) As System.Threading.Tasks.Task(Of SECampaignStatistic())

  ''' <summary>
  ''' A returned DataSet may be Nothing or hold no tables; check both before indexing Tables(0).
  ''' </summary>
  <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWebDB/TipOfTheDay", ReplyAction:="http://tempuri.org/IWebDB/TipOfTheDayResponse")> _
  Function TipOfTheDay(ByVal credentials As String, ByVal articleID As Integer) As System.Data.DataSet

  ''' <summary>
  ''' credentials and articleID are sent as given. The Task yields the DataSet, which can also be
  ''' Nothing or have no tables.
  ''' </summary>
  <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWebDB/TipOfTheDay", ReplyAction:="http://tempuri.org/IWebDB/TipOfTheDayResponse")> _
  Function TipOfTheDayAsync(ByVal credentials As String, ByVal articleID As Integer) As System.Threading.Tasks.Task(Of System.Data.DataSet)

  ''' <summary>
  ''' SearchHelp sends credentials and a free-text search string. As with TipOfTheDay, check the
  ''' returned DataSet and its Tables before you index them.
  ''' </summary>
  <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWebDB/SearchHelp", ReplyAction:="http://tempuri.org/IWebDB/SearchHelpResponse")> _
  Function SearchHelp(ByVal credentials As String, ByVal search As String) As System.Data.DataSet

  ''' <summary>
  ''' This completes with the same DataSet shape SearchHelp returns.
  ''' </summary>
  <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWebDB/SearchHelp", ReplyAction:="http://tempuri.org/IWebDB/SearchHelpResponse")> _
  Function SearchHelpAsync(ByVal credentials As String, ByVal search As String) As System.Threading.Tasks.Task(Of System.Data.DataSet)

  ''' <summary>
  ''' GetHelp finds an article by a string articleKey. TipOfTheDay, PublishHelp and DeleteHelp use
  ''' an Integer articleID instead, so the two identifiers cannot be swapped.
  ''' </summary>
  <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWebDB/GetHelp", ReplyAction:="http://tempuri.org/IWebDB/GetHelpResponse")> _
  Function GetHelp(ByVal credentials As String, ByVal articleKey As String) As System.Data.DataSet

  ''' <summary>
  ''' The Task form takes the same credentials and articleKey strings as GetHelp.
  ''' </summary>
  <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWebDB/GetHelp", ReplyAction:="http://tempuri.org/IWebDB/GetHelpResponse")> _
  Function GetHelpAsync(ByVal credentials As String, ByVal articleKey As String) As System.Threading.Tasks.Task(Of System.Data.DataSet)

  ''' <summary>
  ''' ListKeyHelp sends only credentials. It returns a DataSet, so the same check for Nothing and
  ''' empty Tables applies.
  ''' </summary>
  <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWebDB/ListKeyHelp", ReplyAction:="http://tempuri.org/IWebDB/ListKeyHelpResponse")> _
  Function ListKeyHelp(ByVal credentials As String) As System.Data.DataSet

  ''' <summary>
  ''' The Task pair of ListKeyHelp. It completes when the DataSet reply has been received and
  ''' deserialized.
  ''' </summary>
  <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWebDB/ListKeyHelp", ReplyAction:="http://tempuri.org/IWebDB/ListKeyHelpResponse")> _
  Function ListKeyHelpAsync(ByVal credentials As String) As System.Threading.Tasks.Task(Of System.Data.DataSet)

  ''' <summary>
  ''' PostHelp takes a title and body but no ID, and returns nothing. A caller that needs the
  ''' article's ID must look it up afterwards, unlike PublishHelp, which returns an Integer.
  ''' </summary>
  <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWebDB/PostHelp", ReplyAction:="http://tempuri.org/IWebDB/PostHelpResponse")> _
  Sub PostHelp(ByVal credentials As String, ByVal articleTitle As String, ByVal articleBody As String)

  ''' <summary>
  ''' This returns a plain Task with no result value, matching the Sub above. Its completion only
  ''' shows that the server replied without a fault.
  ''' </summary>
  <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWebDB/PostHelp", ReplyAction:="http://tempuri.org/IWebDB/PostHelpResponse")> _
  Function PostHelpAsync(ByVal credentials As String, ByVal articleTitle As String, ByVal articleBody As String) As System.Threading.Tasks.Task

  ''' <summary>
  ''' modifiedDate follows the same DateTimeKind rule as the other Date parameters.
  ''' </summary>
  <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWebDB/PublishHelp", ReplyAction:="http://tempuri.org/IWebDB/PublishHelpResponse")> _
  Function PublishHelp(ByVal credentials As String, ByVal articleID As Integer, ByVal articleTitle As String, ByVal articleBody As String, ByVal articleText As String, ByVal articleKey As String, ByVal modifiedDate As Date) As Integer

  ''' <summary>
  ''' The Task form of PublishHelp completes with the Integer the server returns. It takes the same
  ''' seven parameters, in the same order.
  ''' </summary>
  <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWebDB/PublishHelp", ReplyAction:="http://tempuri.org/IWebDB/PublishHelpResponse")> _
  Function PublishHelpAsync(ByVal credentials As String, ByVal articleID As Integer, ByVal articleTitle As String, ByVal articleBody As String, ByVal articleText As String, ByVal articleKey As String, ByVal modifiedDate As Date) As System.Threading.Tasks.Task(Of Integer)

  ''' <summary>
  ''' DeleteHelp identifies the article by its Integer articleID, the same kind of ID PublishHelp
  ''' takes and returns. Like SetLicense, it waits for a reply.
  ''' </summary>
  <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWebDB/DeleteHelp", ReplyAction:="http://tempuri.org/IWebDB/DeleteHelpResponse")> _
  Sub DeleteHelp(ByVal credentials As String, ByVal articleID As Integer)

  ''' <summary>
  ''' This returns a plain Task. A server fault shows up as the Task's exception, not as a return
  ''' value.
  ''' </summary>
  <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWebDB/DeleteHelp", ReplyAction:="http://tempuri.org/IWebDB/DeleteHelpResponse")> _
  Function DeleteHelpAsync(ByVal credentials As String, ByVal articleID As Integer) As System.Threading.Tasks.Task

  ''' <summary>
  ''' StateOfService sends only credentials and returns a DataSet. Its tables come from the reply's
  ''' schema.
  ''' </summary>
  <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWebDB/StateOfService", ReplyAction:="http://tempuri.org/IWebDB/StateOfServiceResponse")> _
  Function StateOfService(ByVal credentials As String) As System.Data.DataSet

  ''' <summary>
  ''' The Task pair of StateOfService, using the same Action and the same credentials parameter.
  ''' </summary>
  <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWebDB/StateOfService", ReplyAction:="http://tempuri.org/IWebDB/StateOfServiceResponse")> _
  Function StateOfServiceAsync(ByVal credentials As String) As System.Threading.Tasks.Task(Of System.Data.DataSet)

  ''' <summary>
  ''' Any returned value proves a full round trip over the configured binding. A faulted channel
  ''' cannot be reused; abort it and create a new client.
  ''' </summary>
  <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWebDB/Ping", ReplyAction:="http://tempuri.org/IWebDB/PingResponse")> _
  Function Ping() As Date

  ''' <summary>
  ''' PingAsync completes with the Date from the reply. A timeout or fault ends the Task with an
  ''' exception, not with a default Date.
  ''' </summary>
  <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWebDB/Ping", ReplyAction:="http://tempuri.org/IWebDB/PingResponse")> _
  Function PingAsync() As System.Threading.Tasks.Task(Of Date)

  ''' <summary>
  ''' Array results can be Nothing as well as empty; test for Nothing before reading Length.
  ''' </summary>
  <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWebDB/RallatecSetup", ReplyAction:="http://tempuri.org/IWebDB/RallatecSetupResponse")> _
  Function RallatecSetup(ByVal key As String) As SERallatecSetup()

  ''' <summary>
  ''' The Task result is the same SERallatecSetup array, which may be Nothing, so the Length check
  ''' applies here too.
  ''' </summary>
  <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWebDB/RallatecSetup", ReplyAction:="http://tempuri.org/IWebDB/RallatecSetupResponse")> _
  Function RallatecSetupAsync(ByVal key As String) As System.Threading.Tasks.Task(Of SERallatecSetup())

  ''' <summary>
  ''' ListIssues returns one SERallatecIssues object, not an array. UnReadIssues returns an array of
  ''' SERallatecIssue, so the two results are read differently.
  ''' </summary>
  <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWebDB/ListIssues", ReplyAction:="http://tempuri.org/IWebDB/ListIssuesResponse")> _
  Function ListIssues(ByVal key As String) As SERallatecIssues

  ''' <summary>
  ''' This takes the same single key string as ListIssues and completes with the same
  ''' SERallatecIssues type.
  ''' </summary>
  <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWebDB/ListIssues", ReplyAction:="http://tempuri.org/IWebDB/ListIssuesResponse")> _
  Function ListIssuesAsync(ByVal key As String) As System.Threading.Tasks.Task(Of SERallatecIssues)

  ''' <summary>
  ''' The 2-suffixed forms add allOrganisations; they are separate server operations, not overloads
  ''' of the unsuffixed ones.
  ''' </summary>
  <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWebDB/ListIssues2", ReplyAction:="http://tempuri.org/IWebDB/ListIssues2Response")> _
  Function ListIssues2(ByVal key As String, ByVal allOrganisations As Boolean) As SERallatecIssues

  ''' <summary>
  ''' The Task pair of ListIssues2. allOrganisations goes as a Boolean element in the ListIssues2
  ''' request, never in a ListIssues one.
  ''' </summary>
  <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWebDB/ListIssues2", ReplyAction:="http://tempuri.org/IWebDB/ListIssues2Response")> _
  Function ListIssues2Async(ByVal key As String, ByVal allOrganisations As Boolean) As System.Threading.Tasks.Task(Of SERallatecIssues)

  ''' <summary>
  ''' sinceDate follows the DateTimeKind rule above; a Local value is sent with the client's offset.
  ''' </summary>
  <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWebDB/UnReadIssues", ReplyAction:="http://tempuri.org/IWebDB/UnReadIssuesResponse")> _
  Function UnReadIssues(ByVal key As String, ByVal sinceDate As Date) As SERallatecIssue()

  ''' <summary>
  ''' The Task form takes the same key and sinceDate. The resulting SERallatecIssue array may be
  ''' Nothing, as with other array results.
  ''' </summary>
  <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWebDB/UnReadIssues", ReplyAction:="http://tempuri.org/IWebDB/UnReadIssuesResponse")> _
  Function UnReadIssuesAsync(ByVal key As String, ByVal sinceDate As Date) As System.Threading.Tasks.Task(Of SERallatecIssue())

  ''' <summary>
  ''' UnReadIssues2 adds allOrganisations after sinceDate. Because it has its own Action, passing
  ''' False is still a call to UnReadIssues2, not to UnReadIssues.
  ''' </summary>
  <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWebDB/UnReadIssues2", ReplyAction:="http://tempuri.org/IWebDB/UnReadIssues2Response")> _
  Function UnReadIssues2(ByVal key As String, ByVal sinceDate As Date, ByVal allOrganisations As Boolean) As SERallatecIssue()

  ''' <summary>
  ''' Keep the parameter order key, sinceDate, allOrganisations in step with UnReadIssues2, since
  ''' both map to one request message.
  ''' </summary>
  <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWebDB/UnReadIssues2", ReplyAction:="http://tempuri.org/IWebDB/UnReadIssues2Response")> _
  Function UnReadIssues2Async(ByVal key As String, ByVal sinceDate As Date, ByVal allOrganisations As Boolean) As System.Threading.Tasks.Task(Of SERallatecIssue())

  ''' <summary>
  ''' The brackets only escape the identifier; the parameter is still named user.
  ''' </summary>
  <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWebDB/PostIssue", ReplyAction:="http://tempuri.org/IWebDB/PostIssueResponse")> _
  Function PostIssue(ByVal title As String, ByVal [user] As String, ByVal issue As SERallatecIssueUpdate) As SERallatecIssue

  ''' <summary>
  ''' The Task form completes with the SERallatecIssue the server returns, built from the reply
  ''' rather than from the SERallatecIssueUpdate that was sent.
  ''' </summary>
  <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWebDB/PostIssue", ReplyAction:="http://tempuri.org/IWebDB/PostIssueResponse")> _
  Function PostIssueAsync(ByVal title As String, ByVal [user] As String, ByVal issue As SERallatecIssueUpdate) As System.Threading.Tasks.Task(Of SERallatecIssue)

  ''' <summary>
  ''' RecentSearches takes no parameters, unlike the issue operations, which all take a key. It
  ''' returns an array of SERallatecSearchRequests.
  ''' </summary>
  <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWebDB/RecentSearches", ReplyAction:="http://tempuri.org/IWebDB/RecentSearchesResponse")> _
  Function RecentSearches() As SERallatecSearchRequests()

  ''' <summary>
  ''' The Task result is an array and can be Nothing, so test it before reading Length.
  ''' </summary>
  <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IWebDB/RecentSearches", ReplyAction:="http://tempuri.org/IWebDB/RecentSearchesResponse")> _
  Function RecentSearchesAsync() As System.Threading.Tasks.Task(Of SERallatecSearchRequests())

End Interface

End Namespace
