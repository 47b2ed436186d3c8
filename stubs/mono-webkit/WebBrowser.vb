' STAND-IN: a browser engine for Mono's WebBrowser control. Mono hosts Gecko through libgluezilla,
' which Debian doesn't ship; with MONO_BROWSER_ENGINE=webkit it loads the assembly "mono-webkit"
' instead and creates Mono.WebKit.WebBrowser as its Mono.WebBrowser.IWebBrowser. This one renders
' nothing: Navigation.Go(url) fetches the page and raises LoadFinished, and the page's text is
' Document.DocumentElement.OuterHTML, which is what the control's DocumentText and DocumentCompleted
' read. Reload, which the control's Refresh (a repaint) calls, does nothing: there is nothing to
' redraw, and fetching again would report the page a second time. A VB class cannot implement IWebBrowser (some of its events' delegates return a value), so
' a RealProxy answers every call, as the engine, its navigation, its document and the document's
' element alike.
Imports System.Runtime.Remoting.Activation
Imports System.Runtime.Remoting.Messaging
Imports System.Runtime.Remoting.Proxies
Imports System.Runtime.Remoting

Namespace Mono.WebKit

    <Engine>
    Public Class WebBrowser
        Inherits ContextBoundObject
    End Class

    <AttributeUsage(AttributeTargets.Class)>
    Public Class EngineAttribute
        Inherits ProxyAttribute

        Public Overrides Function CreateInstance(ByVal serverType As Type) As MarshalByRefObject
            Return CType(New EngineProxy(serverType).GetTransparentProxy(), MarshalByRefObject)
        End Function
    End Class

    Public Class EngineProxy
        Inherits RealProxy
        Implements IRemotingTypeInfo

        Private ReadOnly handlers As New Dictionary(Of String, [Delegate])
        Private html As String = Nothing

        Public Sub New(ByVal serverType As Type)
            MyBase.New(serverType)
        End Sub

        Public Overrides Function Invoke(ByVal message As IMessage) As IMessage
            If TypeOf message Is IConstructionCallMessage Then
                Return Services.EnterpriseServicesHelper.CreateConstructionReturnMessage(message, GetTransparentProxy())
            End If
            Dim methodCall = CType(message, IMethodCallMessage)
            Dim name = methodCall.MethodName
            Dim result As Object = Nothing
            If name.StartsWith("add_") Then
                handlers(name.Substring(4)) = [Delegate].Combine(If(handlers.ContainsKey(name.Substring(4)), handlers(name.Substring(4)), Nothing), methodCall.Args(0))
            ElseIf name.StartsWith("remove_") AndAlso handlers.ContainsKey(name.Substring(7)) Then
                handlers(name.Substring(7)) = [Delegate].Remove(handlers(name.Substring(7)), methodCall.Args(0))
            ElseIf name = "Go" AndAlso TypeOf methodCall.Args(0) Is String Then
                Go(methodCall.Args(0))
            ElseIf name = "get_Document" Or name = "get_DocumentElement" Then
                If html IsNot Nothing Then result = GetTransparentProxy()
            ElseIf name = "get_Navigation" Then
                result = GetTransparentProxy()
            ElseIf name = "get_OuterHTML" Then
                result = html
            ElseIf name = "Load" Then
                ' The control's finalizer would call Shutdown through this proxy while the process
                ' ends, which remoting can no longer serve; its Dispose on closing still does.
                GC.SuppressFinalize(Control.FromHandle(methodCall.Args(0)))
                result = True
            ElseIf name = "get_Initialized" Then
                result = True
            End If
            Dim returnType = CType(methodCall.MethodBase, Reflection.MethodInfo).ReturnType
            If result Is Nothing AndAlso returnType.IsValueType AndAlso returnType IsNot GetType(Void) Then result = Activator.CreateInstance(returnType)
            Return New ReturnMessage(result, Nothing, 0, methodCall.LogicalCallContext, methodCall)
        End Function

        ''' <summary>Fetches the page on a worker thread and raises LoadFinished on the caller's thread.</summary>
        Private Sub Go(ByVal address As String)
            Dim caller = Threading.SynchronizationContext.Current
            Threading.ThreadPool.QueueUserWorkItem(
                Sub()
                    Dim page As String
                    Try
                        page = New Net.WebClient().DownloadString(address)
                    Catch ex As Net.WebException
                        page = "The page " & address & " could not be loaded: " & ex.Message
                    End Try
                    Dim finish = Sub()
                                     html = page
                                     If handlers.ContainsKey("LoadFinished") AndAlso handlers("LoadFinished") IsNot Nothing Then
                                         handlers("LoadFinished").DynamicInvoke(GetTransparentProxy(), New Global.Mono.WebBrowser.LoadFinishedEventArgs(address))
                                     End If
                                 End Sub
                    If caller Is Nothing Then finish() Else caller.Post(Sub(state) finish(), Nothing)
                End Sub)
        End Sub

        Public Function CanCastTo(ByVal fromType As Type, ByVal o As Object) As Boolean Implements IRemotingTypeInfo.CanCastTo
            Return True
        End Function

        Public Property TypeName As String Implements IRemotingTypeInfo.TypeName

    End Class

End Namespace
