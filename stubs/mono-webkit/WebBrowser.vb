''' <summary>
''' Stand-in for the browser engine (Gecko or WebKit under Mono, IE on Windows), which can't be had
''' here. Mono's System.Windows.Forms.WebBrowser creates it when MONO_BROWSER_ENGINE=webkit. It draws
''' nothing: Engine fetches each page, parses it with HtmlAgilityPack and hands its DOM to HtmlDocument.
''' Visual Basic can't declare IWebBrowser's CreateNewWindow event (its handler returns a value), so
''' this class is a shell: a new one is the proxy of an EngineForwarder, which passes each IWebBrowser
''' call to the Engine member of the same name and gives the type's default for one Engine lacks.
''' </summary>
<ForwardToEngine>
Public Class WebBrowser
    Inherits ContextBoundObject
End Class

Public Class ForwardToEngineAttribute
    Inherits ProxyAttribute

    Public Overrides Function CreateInstance(serverType As Type) As MarshalByRefObject
        Return CType(New EngineForwarder(serverType).GetTransparentProxy(), MarshalByRefObject)
    End Function
End Class

Public Class EngineForwarder
    Inherits RealProxy
    Implements IRemotingTypeInfo

    Private ReadOnly engine As New Engine()

    Public Sub New(serverType As Type)
        MyBase.New(serverType)
    End Sub

    Public Property TypeName As String Implements IRemotingTypeInfo.TypeName

    Public Function CanCastTo(fromType As Type, o As Object) As Boolean Implements IRemotingTypeInfo.CanCastTo
        Return fromType.IsAssignableFrom(GetType(IWebBrowser))
    End Function

    Public Overrides Function Invoke(msg As IMessage) As IMessage
        Dim construction = TryCast(msg, IConstructionCallMessage)
        If construction IsNot Nothing Then
            Return EnterpriseServicesHelper.CreateConstructionReturnMessage(construction, CType(GetTransparentProxy(), MarshalByRefObject))
        End If
        Dim c = DirectCast(msg, IMethodCallMessage)
        Dim method = GetType(Engine).GetMethod(c.MethodName, CType(c.MethodSignature, Type()))
        Dim type = DirectCast(c.MethodBase, MethodInfo).ReturnType
        Try
            Dim result = If(method IsNot Nothing, method.Invoke(engine, c.Args),
                            If(type.IsValueType AndAlso type IsNot GetType(Void), Activator.CreateInstance(type), Nothing))
            Return New ReturnMessage(result, Nothing, 0, c.LogicalCallContext, c)
        Catch ex As TargetInvocationException
            Return New ReturnMessage(ex.InnerException, c)
        End Try
    End Function
End Class

Public Class Engine
    Implements INavigation

    Private owner As System.Windows.Forms.Control
    Private page As Document

    Public Function Load(handle As IntPtr, width As Integer, height As Integer) As Boolean
        owner = System.Windows.Forms.Control.FromHandle(handle)
        Return True
    End Function

    Public ReadOnly Property Document As IDocument
        Get
            Return page
        End Get
    End Property

    Public ReadOnly Property Navigation As INavigation
        Get
            Return Me
        End Get
    End Property

    Public Sub Go(url As String) Implements INavigation.Go
        Open(url, Nothing)
    End Sub

    ''' <summary>
    ''' Mono's WinForms also reloads the page each time a modal dialog disables or enables the window
    ''' (Control.OnEnabledChanged calls Refresh, which WebBrowser turns into a reload). A browser keeps
    ''' its page then, so such a reload finishes at once on the page as it is.
    ''' </summary>
    Public Sub Reload(opt As ReloadOption) Implements INavigation.Reload
        If New StackTrace().GetFrames().Any(Function(f) f.GetMethod().Name = "OnEnabledChanged") Then
            If page IsNot Nothing Then RaiseEvent LoadFinished(Me, New LoadFinishedEventArgs(page.Url))
        Else
            Open(page.Url, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Loads url, or posts form (form-urlencoded) to it, as a browser does: LoadStarted at once, the
    ''' fetch on a worker thread, then LoadCommited and LoadFinished with the final address on the
    ''' window's thread after the caller has returned.
    ''' </summary>
    Friend Sub Open(url As String, form As String)
        RaiseEvent LoadStarted(Me, New LoadStartedEventArgs(url, ""))
        Threading.ThreadPool.QueueUserWorkItem(Sub() Fetch(url, form))
    End Sub

    Private Sub Fetch(url As String, form As String)
        Dim loaded As Document
        Try
            Dim request = WebRequest.Create(url)
            If form IsNot Nothing Then
                Dim body = Text.Encoding.UTF8.GetBytes(form)
                request.Method = "POST"
                request.ContentType = "application/x-www-form-urlencoded"
                Using stream = request.GetRequestStream()
                    stream.Write(body, 0, body.Length)
                End Using
            End If
            Dim response As WebResponse
            Try
                response = request.GetResponse()
            Catch ex As WebException When ex.Response IsNot Nothing
                ' A page with an error status is shown all the same.
                response = ex.Response
            End Try
            Using reader As New IO.StreamReader(response.GetResponseStream(), Text.Encoding.UTF8)
                loaded = New Document(Me, response.ResponseUri.AbsoluteUri, reader.ReadToEnd())
            End Using
        Catch ex As System.Exception
            ' A page that can't be fetched at all shows the error, as a browser's error page does.
            loaded = New Document(Me, url, "<html><body>" & WebUtility.HtmlEncode(ex.Message) & "</body></html>")
        End Try
        owner.BeginInvoke(New Action(
            Sub()
                page = loaded
                RaiseEvent LoadCommited(Me, New LoadCommitedEventArgs(loaded.Url))
                RaiseEvent LoadFinished(Me, New LoadFinishedEventArgs(loaded.Url))
            End Sub))
    End Sub

    Public Event LoadStarted As LoadStartedEventHandler
    Public Event LoadCommited As LoadCommitedEventHandler
    Public Event LoadFinished As LoadFinishedEventHandler

    ' Members the program never calls: each is the shortest that compiles.
    Public Function Back() As Boolean Implements INavigation.Back
    End Function
    Public Function Forward() As Boolean Implements INavigation.Forward
    End Function
    Public ReadOnly Property CanGoBack As Boolean Implements INavigation.CanGoBack
    Public ReadOnly Property CanGoForward As Boolean Implements INavigation.CanGoForward
    Public ReadOnly Property HistoryCount As Integer Implements INavigation.HistoryCount
    Public Sub Go(index As Integer) Implements INavigation.Go
    End Sub
    Public Sub Go(index As Integer, relative As Boolean) Implements INavigation.Go
    End Sub
    Public Sub Go(url As String, flags As LoadFlags) Implements INavigation.Go
    End Sub
    Public Sub Home() Implements INavigation.Home
    End Sub
    Public Sub Reload() Implements INavigation.Reload
    End Sub
    Public Sub [Stop]() Implements INavigation.Stop
    End Sub
End Class
