' Declares matching PostCompletedEventHandler delegates in the RegWeb and RevManWeb namespaces,
' each taking that namespace's PostCompletedEventArgs.
Option Strict On
Option Explicit On


Namespace RegWeb
<System.CodeDom.Compiler.GeneratedCode("System.Web.Services", "2.0.50727.3053")> _
Public Delegate Sub PostCompletedEventHandler(ByVal sender As Object, ByVal e As PostCompletedEventArgs)
End Namespace

Namespace RevManWeb
<System.CodeDom.Compiler.GeneratedCode("System.Web.Services", "2.0.50727.3053")> _
Public Delegate Sub PostCompletedEventHandler(ByVal sender As Object, ByVal e As PostCompletedEventArgs)
End Namespace
