''' <summary>
''' Drives Form1 through its menu items on the one shared window thread that Run uses. Each test
''' starts the form with StartForm1, which waits until the home page (did=1001, from the HomeUrl
''' setting) has loaded. Modal file dialogs, message boxes and Form2 are answered by handlers
''' registered before the click that opens them. A timer answers each one from inside its modal
''' loop. Saved and restored CSV files live in the temp folder and are checked after Run returns.
''' </summary>
Public Class Form1Tests
    <Fact>
    Public Sub ExitStoresBoundsAndNextStartRestoresThem()
        Run(Sub()
                Dim main = StartForm1()
                main.Bounds = New Rectangle(40, 50, 700, 500)
                ' Exit disposes the form, and the bounds it stores are what the next start must
                ' restore.
                main.終了XToolStripMenuItem.PerformClick()
                Assert.True(main.IsDisposed)
                ' The old instance is disposed, so this start gets a new Form1.
                Dim again = StartForm1()
                Assert.Equal(New Rectangle(40, 50, 700, 500), again.Bounds)
            End Sub)
    End Sub

    <Fact>
    Public Sub BrowserEngineLoadsAPage()
        Dim page = IO.Path.GetTempFileName()
        IO.File.WriteAllText(page, "<html><body><p id=""greeting"">こんにちは</p></body></html>")
        Run(Sub()
                Dim main = StartForm1()
                ' The temp file is opened through its file URI, so the page loads without the
                ' site.
                Open(main, New Uri(page).AbsoluteUri)
                Assert.Equal("こんにちは", main.WebBrowser1.Document.GetElementById("greeting").InnerText)
            End Sub)
    End Sub

    <Fact>
    Public Sub GoHomeLoadsTheHomePageAgain()
        Run(Sub()
                Dim main = StartForm1()
                Assert.Equal(Site & "photo_edit?did=1001", main.WebBrowser1.Url.ToString())
                Open(main, Site & "photo_edit?did=1002")
                main.ホームに戻るHToolStripMenuItem.PerformClick()
                ' Navigation finishes asynchronously, so the URL is checked only after the page is
                ' complete.
                WaitPage(main)
                Assert.Equal(Site & "photo_edit?did=1001", main.WebBrowser1.Url.ToString())
                Assert.NotNull(main.WebBrowser1.Document.GetElementById("Caption101"))
            End Sub)
    End Sub

    <Fact>
    Public Sub SaveWritesEveryCaptionWithFullWidthCommas()
        Dim file = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString() & ".csv")
        Run(Sub()
                Dim main = StartForm1()
                Dim proposed As String = Nothing
                ' Registered before the click, because the save dialog blocks the click until it
                ' is answered.
                AnswerFile(main.SaveFileDialog1, file, Sub(name) proposed = name)
                main.SaveDocToolStripMenuItem.PerformClick()
                ' The proposed name carries the record's did of 1001.
                Assert.Equal("Yamareco_1001_original.csv", proposed)
            End Sub)
        ' Lines are sorted because their order is not checked. The comma inside the third caption
        ' is expected as the full-width ，, which leaves the first ASCII comma as the only
        ' separator on each line.
        Assert.Equal({"Caption101,登山口から見た山頂", "Caption102,樹林帯の登り", "Caption103,山頂で昼食， 温かいうどん"},
                     IO.File.ReadAllText(file, Text.Encoding.UTF8).Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries).OrderBy(Function(line) line))
    End Sub

    <Fact>
    Public Sub ACaptionOfSeveralLinesSavedComesBackWhole()
        Dim file = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString() & ".csv")
        Run(Sub()
                Dim main = StartForm1()
                Dim caption = main.WebBrowser1.Document.GetElementById("Caption102")
                ' A CrLf inside one caption checks that the save and restore keep a value of
                ' several lines together.
                caption.SetAttribute("value", "一行目" & vbCrLf & "二行目")
                AnswerFile(main.SaveFileDialog1, file)
                main.SaveDocToolStripMenuItem.PerformClick()
                ' The value is cleared so that only the restore can bring it back.
                caption.SetAttribute("value", "")
                AnswerFile(main.OpenFileDialog1, file)
                main.RestoreDocToolStripMenuItem.PerformClick()
                ' Line endings are made the same before comparing, so a value returned with CrLf
                ' or with LF both pass.
                Assert.Equal("一行目" & vbLf & "二行目", main.WebBrowser1.Document.GetElementById("Caption102").GetAttribute("value").Replace(vbCrLf, vbLf))
            End Sub)
    End Sub

    <Fact>
    Public Sub SaveWithoutPhotoListSaysSoAndWritesNothing()
        Run(Sub()
                Dim main = StartForm1()
                ' This page has no photo_list element, so saving must stop with a message.
                Open(main, Site & "photo_edit?did=9999")
                Dim said As String = Nothing
                AnswerMessage(Sub(text) said = text)
                main.SaveDocToolStripMenuItem.PerformClick()
                Assert.StartsWith("photo_listというidが見あたりません。", said)
            End Sub)
    End Sub

    <Fact>
    Public Sub RestorePutsCaptionsBackByIdIgnoringCase()
        Dim file = IO.Path.GetTempFileName()
        ' The ids differ in case from the page's, and there is no line for Caption102, so that
        ' caption must keep its value.
        IO.File.WriteAllText(file, "caption101,新しい説明" & vbCrLf & "CAPTION103,別の説明" & vbCrLf, Text.Encoding.UTF8)
        Run(Sub()
                Dim main = StartForm1()
                AnswerFile(main.OpenFileDialog1, file)
                main.RestoreDocToolStripMenuItem.PerformClick()
                Dim document = main.WebBrowser1.Document
                Assert.Equal("新しい説明", document.GetElementById("Caption101").GetAttribute("value"))
                Assert.Equal("樹林帯の登り", document.GetElementById("Caption102").GetAttribute("value"))
                Assert.Equal("別の説明", document.GetElementById("Caption103").GetAttribute("value"))
            End Sub)
    End Sub

    <Fact>
    Public Sub RestoreOfAFileThatCantBeReadSaysSoAndChangesNothing()
        Dim file = IO.Path.GetTempFileName()
        IO.File.WriteAllText(file, "Caption101,新しい説明" & vbCrLf)
        Run(Sub()
                Dim main = StartForm1()
                Dim said As String = Nothing
                ' The file goes once the dialog has accepted it, before the program reads it.
                AnswerFile(main.OpenFileDialog1, file, accepted:=Sub() IO.File.Delete(file))
                AnswerMessage(Sub(text) said = text)
                main.RestoreDocToolStripMenuItem.PerformClick()
                ' The message is the error text, then the path on a second line.
                Assert.Equal("ファイルオープンエラー。" & vbCrLf & file, said)
                Assert.Equal("登山口から見た山頂", main.WebBrowser1.Document.GetElementById("Caption101").GetAttribute("value"))
            End Sub)
    End Sub

    <Fact>
    Public Sub ShowSourceShowsTheBodyWithCrLfAndCtrlASelectsAll()
        Run(Sub()
                Dim main = StartForm1()
                Dim source As String = Nothing
                Dim selected As String = Nothing
                Answer(Of Form2)(
                    Sub(shown)
                        source = shown.TextBox1.Text
                        ' Raise calls the protected OnKeyDown, as if Ctrl+A had been pressed in
                        ' the form.
                        Raise(shown, "OnKeyDown", New KeyEventArgs(Keys.Control Or Keys.A))
                        selected = shown.TextBox1.SelectedText
                        shown.Close()
                    End Sub)
                main.ソースの表示SToolStripMenuItem.PerformClick()
                Assert.Contains("<ul id=""photo_list"">" & vbCrLf & "<li id=""photo_101"">", source)
                ' Once every CrLf is removed, no LF may remain, so every line break is CrLf.
                Assert.DoesNotContain(vbLf, source.Replace(vbCrLf, ""))
                Assert.Equal(source, selected)
            End Sub)
    End Sub
End Class
