'Stand-in for a browser engine of Mono's WebBrowser control, which has none on this machine.
'Mono.WebBrowser.Manager loads it (assembly mono-webkit, type Mono.WebKit.WebBrowser) when
'MONO_BROWSER_ENGINE=webkit. Navigating fetches the page over HTTP through the default proxy, then
'raises the load events that bring the control to Complete; the document's Body gives the fetched
'page's body as InnerHTML. It renders nothing; members that nothing reaches throw NotSupportedException.
'Visual Basic can't declare IWebBrowser's CreateNewWindow event (its delegate returns a value), so
'the engine answers the interface's calls as a proxy: the class's proxy attribute hands one out.
Imports System.Collections.Generic
Imports System.Net
Imports System.Runtime.CompilerServices
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Activation
Imports System.Runtime.Remoting.Messaging
Imports System.Runtime.Remoting.Proxies
Imports System.Runtime.Remoting.Services
Imports System.Text.RegularExpressions
Imports Mono.WebBrowser
Imports Mono.WebBrowser.DOM

Namespace Mono.WebKit

    <Engine>
    Public Class WebBrowser
        Inherits ContextBoundObject
    End Class

    <AttributeUsage(AttributeTargets.Class)>
    Friend Class EngineAttribute
        Inherits ProxyAttribute

        Public Overrides Function CreateInstance(ByVal serverType As Type) As MarshalByRefObject
            Return CType(New Engine(serverType).GetTransparentProxy(), MarshalByRefObject)
        End Function
    End Class

    'Answers IWebBrowser and INavigation
    Friend Class Engine
        Inherits RealProxy
        Implements IRemotingTypeInfo

        Private ReadOnly handlers As New Dictionary(Of String, [Delegate])
        Private page As IDocument
        Private address As String

        Public Sub New(ByVal type As Type)
            MyBase.New(type)
        End Sub

        Public Property TypeName As String Implements IRemotingTypeInfo.TypeName

        Public Function CanCastTo(ByVal type As Type, ByVal o As Object) As Boolean Implements IRemotingTypeInfo.CanCastTo
            Return type Is GetType(IWebBrowser) OrElse type Is GetType(INavigation) OrElse type.IsAssignableFrom(GetType(WebBrowser))
        End Function

        Private Sub Raise(ByVal name As String, ByVal e As EventArgs)
            Dim handler As [Delegate] = Nothing
            If handlers.TryGetValue(name, handler) Then handler.DynamicInvoke(GetTransparentProxy(), e)
        End Sub

        'Fetches the page, then loads it as a browser would
        Private Sub Go(ByVal url As String)
            address = url
            Raise("LoadStarted", New LoadStartedEventArgs(url, ""))
            Dim body As String = ""
            Try
                Using client As New WebClient()
                    Dim html As String = client.DownloadString(url)
                    Dim found As Match = Regex.Match(html, "<body[^>]*>(.*)</body>", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
                    body = If(found.Success, found.Groups(1).Value, html)
                End Using
            Catch ex As WebException
                'the page couldn't be had: an empty one
            End Try
            page = CType(New Node(GetType(IDocument), body).GetTransparentProxy(), IDocument)
            Raise("LoadCommited", New LoadCommitedEventArgs(url))
            Raise("LoadFinished", New LoadFinishedEventArgs(url))
        End Sub

        Public Overrides Function Invoke(ByVal message As IMessage) As IMessage
            If TypeOf message Is IConstructionCallMessage Then
                Return EnterpriseServicesHelper.CreateConstructionReturnMessage(CType(message, IConstructionCallMessage), CType(GetTransparentProxy(), MarshalByRefObject))
            End If
            Dim method_call As IMethodCallMessage = CType(message, IMethodCallMessage)
            Dim name As String = method_call.MethodName
            Dim result As Object = Nothing
            If name.StartsWith("add_") Then
                handlers.TryGetValue(name.Substring(4), result)
                handlers(name.Substring(4)) = [Delegate].Combine(CType(result, [Delegate]), CType(method_call.Args(0), [Delegate]))
                result = Nothing
            ElseIf name.StartsWith("remove_") Then
                handlers.TryGetValue(name.Substring(7), result)
                handlers(name.Substring(7)) = [Delegate].Remove(CType(result, [Delegate]), CType(method_call.Args(0), [Delegate]))
                result = Nothing
            Else
                Select Case name
                    Case "Load", "get_Initialized"
                        result = True
                    Case "get_Offline", "get_CanGoBack", "get_CanGoForward"
                        result = False
                    Case "get_HistoryCount"
                        result = 0
                    Case "get_Document"
                        result = page
                    Case "get_Navigation"
                        result = GetTransparentProxy()
                    Case "GetHashCode"
                        result = RuntimeHelpers.GetHashCode(Me)
                    Case "Equals"
                        result = Object.ReferenceEquals(GetTransparentProxy(), method_call.Args(0))
                    Case "Go"
                        If TypeOf method_call.Args(0) IsNot String Then Return New ReturnMessage(New NotSupportedException(name), method_call)
                        Go(CStr(method_call.Args(0)))
                    Case "Reload"
                        If address IsNot Nothing Then Go(address)
                    Case "get_Window", "Shutdown", "FocusIn", "FocusOut", "Activate", "Deactivate", "Resize", "Stop"
                        'no window of its own: nothing to do
                    Case Else
                        Return New ReturnMessage(New NotSupportedException(name), method_call)
                End Select
            End If
            Return New ReturnMessage(result, Nothing, 0, method_call.LogicalCallContext, method_call)
        End Function

    End Class

    'The fetched page as a document whose Body is an element with the page's body as InnerHTML
    Friend Class Node
        Inherits RealProxy

        Private ReadOnly html As String

        Public Sub New(ByVal type As Type, ByVal html As String)
            MyBase.New(type)
            Me.html = html
        End Sub

        Public Overrides Function Invoke(ByVal message As IMessage) As IMessage
            Dim method_call As IMethodCallMessage = CType(message, IMethodCallMessage)
            Dim result As Object
            Select Case method_call.MethodName
                Case "get_Body"
                    result = New Node(GetType(IElement), html).GetTransparentProxy()
                Case "get_InnerHTML"
                    result = html
                Case "GetHashCode"
                    result = RuntimeHelpers.GetHashCode(Me)
                Case Else
                    Return New ReturnMessage(New NotSupportedException(method_call.MethodName), method_call)
            End Select
            Return New ReturnMessage(result, Nothing, 0, method_call.LogicalCallContext, method_call)
        End Function

    End Class

End Namespace
