Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs the program's forms as a user would: the site stand-in on 127.0.0.1, the browser engine
''' stand-in, the home setting pointing at a sample record, the output folder as current folder.
''' </summary>
Friend Module Ui
    Friend ReadOnly Site As String = StartSite()

    Private Function StartSite() As String
        Dim free As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        free.Start()
        Dim port = CType(free.LocalEndpoint, Net.IPEndPoint).Port
        free.Stop()
        Dim server As New Threading.Thread(Sub() Global.Site.Program.Main({port.ToString()})) With {.IsBackground = True}
        server.Start()
        WaitFor(Function() Net.NetworkInformation.IPGlobalProperties.GetIPGlobalProperties().GetActiveTcpListeners().Any(Function(e) e.Port = port))
        Environment.SetEnvironmentVariable("MONO_BROWSER_ENGINE", "webkit")
        Environment.CurrentDirectory = AppDomain.CurrentDomain.BaseDirectory
        Dim address = "http://127.0.0.1:" & port & "/"
        Global.YamarecoPictureHack.My.MySettings.Default("HomeUrl") = address & "photo_edit?did=1001"
        Return address
    End Function

    ''' <summary>
    ''' Runs test on a thread of its own, as the program's window thread, and passes on its failure.
    ''' </summary>
    Friend Sub Run(test As Action)
        Dim failure As Exception = Nothing
        Dim thread As New Threading.Thread(
            Sub()
                Try
                    test()
                Catch ex As Exception
                    failure = ex
                End Try
                For Each open In Application.OpenForms.Cast(Of Form).ToList()
                    open.Dispose()
                Next
            End Sub)
        thread.SetApartmentState(Threading.ApartmentState.STA)
        thread.Start()
        thread.Join()
        If failure IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(failure).Throw()
    End Sub

    ''' <summary>
    ''' Lets the window thread work until condition holds, for 20 seconds at most.
    ''' </summary>
    Friend Sub WaitFor(condition As Func(Of Boolean))
        Dim limit = DateTime.Now.AddSeconds(20)
        Do Until condition()
            If DateTime.Now > limit Then Throw New TimeoutException()
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
    End Sub

    ''' <summary>
    ''' Form1 as My.Forms creates it, shown, with its home page loaded.
    ''' </summary>
    Friend Function StartForm1() As Form1
        Dim main = Global.YamarecoPictureHack.My.MyProject.Forms.Form1
        main.Show()
        WaitPage(main)
        Return main
    End Function

    Friend Sub WaitPage(main As Form1)
        WaitFor(Function() main.WebBrowser1.ReadyState = WebBrowserReadyState.Complete AndAlso main.WebBrowser1.Document IsNot Nothing)
    End Sub
End Module
