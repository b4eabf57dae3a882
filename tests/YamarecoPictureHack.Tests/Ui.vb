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
        ' Mono keeps the registry under the home folder: each run starts with an empty one.
        Environment.SetEnvironmentVariable("HOME", IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString())).FullName)
        Environment.CurrentDirectory = AppDomain.CurrentDomain.BaseDirectory
        Dim address = "http://127.0.0.1:" & port & "/"
        Global.YamarecoPictureHack.My.MySettings.Default("HomeUrl") = address & "photo_edit?did=1001"
        Return address
    End Function

    Private ReadOnly tests As New Concurrent.BlockingCollection(Of Action)

    ''' <summary>
    ''' The program's window thread: one for all tests, as the program has one.
    ''' </summary>
    Private ReadOnly WindowThread As Threading.Thread = StartWindowThread()

    Private Function StartWindowThread() As Threading.Thread
        Dim thread As New Threading.Thread(
            Sub()
                For Each test In tests.GetConsumingEnumerable()
                    test()
                Next
            End Sub) With {.IsBackground = True}
        thread.SetApartmentState(Threading.ApartmentState.STA)
        thread.Start()
        Return thread
    End Function

    ''' <summary>
    ''' Runs test on the window thread, closes the forms it left open and passes on its failure.
    ''' </summary>
    Friend Sub Run(test As Action)
        Dim failure As Exception = Nothing
        Using done As New Threading.ManualResetEventSlim()
            tests.Add(
                Sub()
                    Try
                        test()
                    Catch ex As Exception
                        failure = ex
                    End Try
                    For Each shown In Application.OpenForms.Cast(Of Form).ToList()
                        shown.Dispose()
                    Next
                    done.Set()
                End Sub)
            done.Wait()
        End Using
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

    Friend Sub Open(main As Form1, address As String)
        main.WebBrowser1.Navigate(address)
        WaitPage(main)
    End Sub

    ''' <summary>
    ''' The photo edit page of a record as the site stand-in serves it now.
    ''' </summary>
    Friend Function SitePage(did As String) As String
        Return New Net.WebClient With {.Encoding = Text.Encoding.UTF8}.DownloadString(Site & "photo_edit?did=" & did)
    End Function

    ''' <summary>
    ''' Opens the editing window as 入力ボックス does, lets act work in it, then closes it.
    ''' </summary>
    Friend Sub OpenEditBox(main As Form1, act As Action(Of frmEditBox))
        Answer(Of frmEditBox)(
            Sub(edit)
                act(edit)
                If Not edit.IsDisposed Then edit.Close()
            End Sub)
        main.InsertToolStripMenuItem.PerformClick()
    End Sub

    ''' <summary>
    ''' Answers the first form that match finds among those the program opens from now on, modal
    ''' ones included, from a timer that ticks inside their modal loops.
    ''' </summary>
    Private Sub AnswerWhen(match As Func(Of Form, Boolean), reply As Action(Of Form))
        Dim before = Application.OpenForms.Cast(Of Form).ToList()
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick,
            Sub()
                Dim shown = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Visible AndAlso Not before.Contains(f) AndAlso match(f))
                If shown Is Nothing Then Return
                timer.Dispose()
                reply(shown)
            End Sub
        timer.Start()
    End Sub

    Friend Sub Answer(Of T As Form)(reply As Action(Of T))
        AnswerWhen(Function(f) TypeOf f Is T, Sub(f) reply(CType(f, T)))
    End Sub

    ''' <summary>
    ''' Answers the next message box (under Mono a MessageBoxForm, its text in msgbox_text).
    ''' </summary>
    Friend Sub AnswerMessage(said As Action(Of String), Optional result As DialogResult = DialogResult.OK)
        AnswerWhen(Function(f) f.GetType().Name = "MessageBoxForm",
                   Sub(f)
                       said(CStr(Field(f, "msgbox_text")))
                       f.DialogResult = result
                   End Sub)
    End Sub

    ''' <summary>
    ''' Answers dialog by typing path as its file name and pressing its open or save button. named
    ''' gets the file name the program proposed; accepted runs once the dialog took the file.
    ''' </summary>
    Friend Sub AnswerFile(dialog As FileDialog, path As String, Optional named As Action(Of String) = Nothing, Optional accepted As Action = Nothing)
        AnswerWhen(Function(f) f Is Field(dialog, "form"),
                   Sub(f)
                       named?.Invoke(dialog.FileName)
                       CType(Field(dialog, "fileNameComboBox"), ComboBox).Text = path
                       CType(Field(dialog, "openSaveButton"), Button).PerformClick()
                       accepted?.Invoke()
                   End Sub)
    End Sub

    ''' <summary>
    ''' Answers the next InputBox (under Mono a plain form with one text box) with text.
    ''' </summary>
    Friend Sub AnswerInput(text As String)
        AnswerWhen(Function(f) f.GetType() Is GetType(Form) AndAlso f.Controls.OfType(Of TextBox).Any(),
                   Sub(f)
                       f.Controls.OfType(Of TextBox).Single().Text = text
                       CType(f.AcceptButton, Button).PerformClick()
                   End Sub)
    End Sub

    Friend Function Field(target As Object, name As String) As Object
        Dim type = target.GetType()
        Do Until type.GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance) IsNot Nothing
            type = type.BaseType
        Loop
        Return type.GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(target)
    End Function

    ''' <summary>
    ''' Calls a protected On... method of target, such as OnClick of a PictureBox.
    ''' </summary>
    Friend Sub Raise(target As Control, method As String, e As EventArgs)
        target.GetType().GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, {e})
    End Sub
End Module
