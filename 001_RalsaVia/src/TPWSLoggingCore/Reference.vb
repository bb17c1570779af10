' Delegate types for the completion events of a System.Web.Services client proxy, one for each
' logging-service operation. Each takes the object that raised the event and an operation-specific
' completed-event argument class. A handler attached to an operation's Completed event thus
' receives that call's outcome when the asynchronous request finishes.
Namespace TPWSLoggingCore

    ''' <summary>
    ''' Being Subs, these delegates return nothing, so whatever an operation produces reaches the
    ''' handler only through its event-argument object.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub AddContentToLogListCompletedEventHandler(ByVal sender As Object, ByVal e As AddContentToLogListCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub GetContentLogListCompletedEventHandler(ByVal sender As Object, ByVal e As GetContentLogListCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub GetLogCompletedEventHandler(ByVal sender As Object, ByVal e As GetLogCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub LogFileCompletedEventHandler(ByVal sender As Object, ByVal e As LogFileCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub LogTextCompletedEventHandler(ByVal sender As Object, ByVal e As LogTextCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub LoggingIsOnCompletedEventHandler(ByVal sender As Object, ByVal e As LoggingIsOnCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub RemoveContentFromLogListCompletedEventHandler(ByVal sender As Object, ByVal e As RemoveContentFromLogListCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub TestAliveCompletedEventHandler(ByVal sender As Object, ByVal e As TestAliveCompletedEventArgs)
End Namespace
