' Stand-in for the browser engine behind Mono's WinForms WebBrowser and for the chat service's page,
' neither of which this machine has. Mono loads it when MONO_BROWSER_ENGINE is webkit (assembly
' mono-webkit, class Mono.WebKit.WebBrowser). Navigation.Go loads the page that the setting CHAT_PAGE
' names (else chat.xhtml beside this dll) as XHTML and raises LoadFinished; the DOM calls Mono's
' HtmlDocument, HtmlElement and HtmlElementCollection make are answered from the System.Xml nodes.
' It draws nothing and runs no script, focus, click or key.
Imports System.IO
Imports System.Reflection
Imports System.Runtime.Remoting.Messaging
Imports System.Runtime.Remoting.Proxies
Imports System.Xml
Imports Mono.WebBrowser
Imports Mono.WebBrowser.DOM

Namespace Mono.WebKit

    Public Class WebBrowser
        Implements IWebBrowser

        Private page As XmlDocument

        Friend Sub Go(url As String)
            page = New XmlDocument()
            ' The url never picks the page, unlike a real engine; it only rides along in
            ' LoadFinished. The file is read anew on each call, and a missing or malformed page
            ' throws from here.
            page.Load(If(Environment.GetEnvironmentVariable("CHAT_PAGE"), Path.Combine(Path.GetDirectoryName(GetType(WebBrowser).Assembly.Location), "chat.xhtml")))
            RaiseEvent LoadFinished(Me, New LoadFinishedEventArgs(url))
        End Sub

        Public ReadOnly Property Document As IDocument Implements IWebBrowser.Document
            Get
                Return If(page Is Nothing, Nothing, Dom.Wrap(Of IDocument)(page))
            End Get
        End Property

        Public ReadOnly Property Navigation As INavigation Implements IWebBrowser.Navigation
            Get
                Return Dom.Wrap(Of INavigation)(Me)
            End Get
        End Property

        ''' <summary>
        ''' No view is made on the handle and the size is ignored; the stub reports success every
        ''' time.
        ''' </summary>
        Public Function Load(handle As IntPtr, width As Integer, height As Integer) As Boolean Implements IWebBrowser.Load
            Return True
        End Function

        Public ReadOnly Property Initialized As Boolean Implements IWebBrowser.Initialized
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property Window As IWindow Implements IWebBrowser.Window
        Public Property Offline As Boolean Implements IWebBrowser.Offline
        Public Sub Shutdown() Implements IWebBrowser.Shutdown
        End Sub
        Public Sub FocusIn(focus As FocusOption) Implements IWebBrowser.FocusIn
        End Sub
        Public Sub FocusOut() Implements IWebBrowser.FocusOut
        End Sub
        Public Sub Activate() Implements IWebBrowser.Activate
        End Sub
        Public Sub Deactivate() Implements IWebBrowser.Deactivate
        End Sub
        Public Sub Resize(width As Integer, height As Integer) Implements IWebBrowser.Resize
        End Sub
        Public Sub Render(data As Byte()) Implements IWebBrowser.Render
        End Sub
        Public Sub Render(html As String) Implements IWebBrowser.Render
        End Sub
        Public Sub Render(html As String, uri As String, contentType As String) Implements IWebBrowser.Render
        End Sub
        Public Sub ExecuteScript(script As String) Implements IWebBrowser.ExecuteScript
        End Sub

        Public Event KeyDown As NodeEventHandler Implements IWebBrowser.KeyDown
        Public Event KeyPress As NodeEventHandler Implements IWebBrowser.KeyPress
        Public Event KeyUp As NodeEventHandler Implements IWebBrowser.KeyUp
        Public Event MouseClick As NodeEventHandler Implements IWebBrowser.MouseClick
        Public Event MouseDoubleClick As NodeEventHandler Implements IWebBrowser.MouseDoubleClick
        Public Event MouseDown As NodeEventHandler Implements IWebBrowser.MouseDown
        Public Event MouseEnter As NodeEventHandler Implements IWebBrowser.MouseEnter
        Public Event MouseLeave As NodeEventHandler Implements IWebBrowser.MouseLeave
        Public Event MouseMove As NodeEventHandler Implements IWebBrowser.MouseMove
        Public Event MouseUp As NodeEventHandler Implements IWebBrowser.MouseUp
        Public Event Focus As EventHandler Implements IWebBrowser.Focus
        Public Event CreateNewWindow(sender As Object, e As CreateNewWindowEventArgs) Implements IWebBrowser.CreateNewWindow
        Public Event Alert As AlertEventHandler Implements IWebBrowser.Alert
        Public Event LoadStarted As LoadStartedEventHandler Implements IWebBrowser.LoadStarted
        Public Event LoadCommited As LoadCommitedEventHandler Implements IWebBrowser.LoadCommited
        Public Event ProgressChanged As ProgressChangedEventHandler Implements IWebBrowser.ProgressChanged
        Public Event LoadFinished As LoadFinishedEventHandler Implements IWebBrowser.LoadFinished
        Public Event StatusChanged As StatusChangedEventHandler Implements IWebBrowser.StatusChanged
        Public Event SecurityChanged As SecurityChangedEventHandler Implements IWebBrowser.SecurityChanged
        Public Event ContextMenuShown As ContextMenuEventHandler Implements IWebBrowser.ContextMenuShown
        Public Event NavigationRequested As NavigationRequestedEventHandler Implements IWebBrowser.NavigationRequested
    End Class

    ''' <summary>
    ''' A transparent proxy that answers a DOM interface from its target: an XmlNode (IDocument,
    ''' IElement), a list of XmlElements (IElementCollection) or the browser (INavigation). Members
    ''' that Mono does not call here answer their default.
    ''' </summary>
    Friend Class Dom
        Inherits RealProxy

        Private ReadOnly target As Object

        Private Sub New(type As Type, target As Object)
            MyBase.New(type)
            Me.target = target
        End Sub

        Friend Shared Function Wrap(Of T)(target As Object) As T
            Return CType(New Dom(GetType(T), target).GetTransparentProxy(), T)
        End Function

        Public Overrides Function Invoke(msg As IMessage) As IMessage
            Dim message As IMethodCallMessage = msg
            Dim args() As Object = message.InArgs
            Dim node As XmlNode = TryCast(target, XmlNode)
            Dim list As List(Of XmlElement) = TryCast(target, List(Of XmlElement))
            Dim result As Object = Nothing
            If TypeOf target Is WebBrowser AndAlso message.MethodName = "Go" AndAlso TypeOf args(0) Is String Then
                DirectCast(target, WebBrowser).Go(args(0))
            ElseIf list IsNot Nothing Then
                Select Case message.MethodName
                    Case "GetEnumerator" : result = list.Select(Function(e) Wrap(Of IElement)(e)).ToList().GetEnumerator()
                    Case "get_Count" : result = list.Count
                    Case "get_Item" : result = Wrap(Of IElement)(list(args(0)))
                End Select
            ElseIf node IsNot Nothing Then
                Dim descendants = Function() node.SelectNodes(".//*").Cast(Of XmlElement)()
                Select Case message.MethodName
                    ' Tag names are compared case-sensitively against LocalName, unlike an HTML
                    ' DOM, which ignores case for HTML tags.
                    Case "GetElementsByTagName" : result = Wrap(Of IElementCollection)(descendants().Where(Function(e) e.LocalName = args(0)).ToList())
                    Case "GetElementById"
                        Dim found As XmlElement = descendants().FirstOrDefault(Function(e) e.GetAttribute("id") = args(0))
                        If found IsNot Nothing Then result = Wrap(Of IElement)(found)
                    Case "GetAttribute" : result = DirectCast(node, XmlElement).GetAttribute(If(args(0) = "classname", "class", args(0)))
                    Case "get_InnerText" : result = node.InnerText
                    Case "set_InnerText" : node.InnerText = args(0)
                    Case "get_Owner" : result = Wrap(Of IDocument)(node.OwnerDocument)
                End Select
            End If
            Dim returns As Type = DirectCast(message.MethodBase, MethodInfo).ReturnType
            ' Any member not handled above answers Nothing, or the zero value for a value type, so
            ' an unhandled Boolean reads False and an Integer 0, whatever the page holds.
            If result Is Nothing AndAlso returns.IsValueType AndAlso returns IsNot GetType(Void) Then result = Activator.CreateInstance(returns)
            Return New ReturnMessage(result, Nothing, 0, message.LogicalCallContext, message)
        End Function
    End Class

End Namespace
