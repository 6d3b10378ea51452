' Declares the callback signatures raised when each asynchronous web service operation of the
' proxy in this namespace completes. Every delegate takes the sender and an event-args object
' whose type is named after the same operation. A handler is matched to its operation only by that
' pairing, so an operation and its delegate must keep the same event-args type.
Namespace GarreLia

  ''' <summary>
  ''' The attribute marks these declarations as produced by the System.Web.Services tooling, so code
  ''' analysis treats them as generated code.
  ''' </summary>
  <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
  Public Delegate Sub AuditLogCompletedEventHandler(ByVal sender As Object, ByVal e As AuditLogCompletedEventArgs)

  <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
  Public Delegate Sub CheckLicenseCompletedEventHandler(ByVal sender As Object, ByVal e As CheckLicenseCompletedEventArgs)

  <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
  Public Delegate Sub CheckLicenseVersionCompletedEventHandler(ByVal sender As Object, ByVal e As CheckLicenseVersionCompletedEventArgs)

  <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
  Public Delegate Sub ErrorApplicationsCompletedEventHandler(ByVal sender As Object, ByVal e As ErrorApplicationsCompletedEventArgs)

  ''' <summary>
  ''' ErrorFixed alone uses the plain AsyncCompletedEventArgs, so its handler sees only Error,
  ''' Cancelled and UserState, with no result value.
  ''' </summary>
  <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
  Public Delegate Sub ErrorFixedCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)

  <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
  Public Delegate Sub ErrorLogsCompletedEventHandler(ByVal sender As Object, ByVal e As ErrorLogsCompletedEventArgs)

  <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
  Public Delegate Sub HelloWorld2CompletedEventHandler(ByVal sender As Object, ByVal e As HelloWorld2CompletedEventArgs)

  <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
  Public Delegate Sub HelloWorldCompletedEventHandler(ByVal sender As Object, ByVal e As HelloWorldCompletedEventArgs)

  <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
  Public Delegate Sub LogErrorCompletedEventHandler(ByVal sender As Object, ByVal e As LogErrorCompletedEventArgs)

  <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
  Public Delegate Sub TaskLogCompletedEventHandler(ByVal sender As Object, ByVal e As TaskLogCompletedEventArgs)

  <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
  Public Delegate Sub TraceLogCompletedEventHandler(ByVal sender As Object, ByVal e As TraceLogCompletedEventArgs)

End Namespace
