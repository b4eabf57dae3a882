Imports System.Text.RegularExpressions

Public Class EditBoxTests
    ''' <summary>
    ''' The edit window's Panel1 must hold exactly one TableLayoutPanel directly, the photo grid;
    ''' Single throws if there are none or several.
    ''' </summary>
    Private Shared Function Table(edit As frmEditBox) As TableLayoutPanel
        Return edit.Panel1.Controls.OfType(Of TableLayoutPanel).Single()
    End Function

    ''' <summary>
    ''' Find searches nested controls too, so a caption box such as "Caption102" is found wherever
    ''' it sits in the grid; a missing or doubled name fails the test.
    ''' </summary>
    Private Shared Function Box(edit As frmEditBox, id As String) As TextBox
        Return CType(edit.Panel1.Controls.Find(id, True).Single(), TextBox)
    End Function

    ''' <summary>
    ''' The icon palette is a second TableLayoutPanel placed directly on the form; sorting by Tag
    ''' makes list index i the icon whose Tag is i, which the tests compare with gicon row i.
    ''' </summary>
    Private Shared Function Icons(edit As frmEditBox) As List(Of PictureBox)
        Return edit.Controls.OfType(Of TableLayoutPanel).Single().Controls.OfType(Of PictureBox).OrderBy(Function(icon) CInt(icon.Tag)).ToList()
    End Function

    ''' <summary>
    ''' Field reads the form's ToolTip1 member, which holds each icon's tooltip.
    ''' </summary>
    Private Shared Function Tips(edit As frmEditBox) As ToolTip
        Return CType(Field(edit, "ToolTip1"), ToolTip)
    End Function

    ''' <summary>
    ''' Reads a caption as the site stub now stores it, from the textarea named caption_pid in its
    ''' edit page; Singleline lets a multi-line caption match, and the lazy group stops at that
    ''' textarea's own closing tag.
    ''' </summary>
    Private Shared Function SiteCaption(did As String, pid As String) As String
        Return Regex.Match(SitePage(did), "name=""caption_" & pid & """>(.*?)</textarea>", RegexOptions.Singleline).Groups(1).Value
    End Function

    <Fact>
    Public Sub OpeningListsEachPhotoAndTheIconPalette()
        Run(Sub()
                Dim main = StartForm1()
                OpenEditBox(main,
                    Sub(edit)
                        ' Each photo takes two rows: photo 101 uses rows 0 and 1, 102 rows 2 and 3
                        ' and 103 rows 4 and 5, so record 1001's three photos give 6 rows.
                        Assert.Equal(6, Table(edit).RowCount)
                        Dim thumb = CType(Table(edit).GetControlFromPosition(0, 2), PictureBox)
                        Assert.Equal(Site & "thumb/1001/102.jpg", thumb.ImageLocation)
                        ' The stub's thumb route scales each photo to 80 pixels wide, so a width
                        ' of 80 shows that the thumbnail arrived; it loads asynchronously, hence
                        ' the wait.
                        WaitFor(Function() thumb.Image?.Width = 80)
                        Assert.Equal("樹林帯の登り", Table(edit).GetControlFromPosition(1, 2).Text)
                        Assert.Equal("Caption102", Table(edit).GetControlFromPosition(1, 3).Name)
                        Assert.Equal("Canon EOS Kiss X7 1/60 F4 ISO800", Table(edit).GetControlFromPosition(2, 2).Text)
                        Assert.Equal(80, Icons(edit).Count)
                        ' An icon's tooltip is column 0 of its gicon row; a click inserts column
                        ' 1, as the caret test checks.
                        Assert.All(Icons(edit), Sub(icon) Assert.Equal(gicon(CInt(icon.Tag), 0), Tips(edit).GetToolTip(icon)))
                    End Sub)
            End Sub)
    End Sub

    <Fact>
    Public Sub OpeningWithoutPhotoListOrPhotosSaysSoAndCloses()
        Run(Sub()
                Dim main = StartForm1()
                ' Record 9999 has no data, so the stub answers 404 and the page lacks photo_list;
                ' record 1003 must serve a photo_list with no items to reach the second message.
                For Each page In {({"9999", "photo_listというidが見あたりません。" & vbCrLf & "写真の編集ページを表示してください。"}),
                                  ({"1003", "画像が一つも登録されていないようです。"})}
                    Open(main, Site & "photo_edit?did=" & page(0))
                    Dim said As String = Nothing
                    AnswerMessage(Sub(text) said = text)
                    main.InsertToolStripMenuItem.PerformClick()
                    Assert.Equal(page(1), said)
                    ' In both cases the edit window must have closed itself after the message.
                    Assert.Empty(Application.OpenForms.OfType(Of frmEditBox))
                Next
            End Sub)
    End Sub

    <Fact>
    Public Sub IconClickInsertsItsTextAtTheCaretOfTheLastFocusedBox()
        Run(Sub()
                Dim main = StartForm1()
                OpenEditBox(main,
                    Sub(edit)
                        Dim target = Box(edit, "Caption102")
                        target.Focus()
                        target.Text = "山頂到着"
                        ' The caret sits between 山頂 and 到着, so the icon text goes in at index 2
                        ' and the caret ends at 2 plus its length.
                        target.SelectionStart = 2
                        Raise(Icons(edit)(5), "OnClick", EventArgs.Empty)
                        Assert.Equal("山頂" & gicon(5, 1) & "到着", target.Text)
                        Assert.Equal(2 + gicon(5, 1).Length, target.SelectionStart)
                        ' Only the last focused box changes; the other boxes keep their text.
                        Assert.Equal("", Box(edit, "Caption101").Text)
                    End Sub)
            End Sub)
    End Sub

    <Fact>
    Public Sub TemporarySaveThenLoadBringsTheBoxesBack()
        ' A fresh GUID name keeps runs from reusing each other's file.
        Dim file = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString() & ".csv")
        Run(Sub()
                Dim main = StartForm1()
                OpenEditBox(main,
                    Sub(edit)
                        Box(edit, "Caption101").Text = "一行目" & vbCrLf & "二行目, 続き"
                        Box(edit, "Caption103").Text = "三枚目"
                        Dim proposed As String = Nothing
                        AnswerFile(edit.SaveFileDialog1, file, Sub(name) proposed = name)
                        edit.入力データの一時保存ToolStripMenuItem.PerformClick()
                        ' The proposed name carries the record id, 1001.
                        Assert.Equal("Yamareco_1001_mytext.csv", proposed)
                        Box(edit, "Caption101").Text = ""
                        Box(edit, "Caption103").Text = ""
                        AnswerFile(edit.OpenFileDialog1, file)
                        edit.一時保存データの読み込みToolStripMenuItem.PerformClick()
                        ' The line break survives the save, but the ASCII comma comes back
                        ' full-width: "二行目, 続き" reads back as "二行目， 続き".
                        Assert.Equal("一行目" & vbCrLf & "二行目， 続き", Box(edit, "Caption101").Text)
                        ' A box that was empty when saved stays empty after loading.
                        Assert.Equal("", Box(edit, "Caption102").Text)
                        Assert.Equal("三枚目", Box(edit, "Caption103").Text)
                    End Sub)
            End Sub)
    End Sub

    <Fact>
    Public Sub AppendAddsEachFilledBoxToItsCaptionOnTheSiteAndLeavesTheOthers()
        Run(Sub()
                Dim main = StartForm1()
                Open(main, Site & "photo_edit?did=1002")
                ' The caption as it stands before the append, so the expected result can be built
                ' from it.
                Dim before = SiteCaption("1002", "201")
                OpenEditBox(main,
                    Sub(edit)
                        Box(edit, "Caption201").Text = "追記" & vbCrLf & "二行目"
                        edit.テキストボックスを追加ToolStripMenuItem.PerformClick()
                    End Sub)
                ' Posting runs on a worker thread and the stub engine sends line breaks as CR LF,
                ' so the site caption should become the old one, CR LF, then the new text.
                WaitFor(Function() SiteCaption("1002", "201") = before & vbCrLf & "追記" & vbCrLf & "二行目")
                ' Photo 202's box was left empty, so its caption on the site must stay as it was.
                Assert.Equal("湯上がりの牛乳", SiteCaption("1002", "202"))
            End Sub)
    End Sub

    <Fact>
    Public Sub OverwriteReplacesTheCaptionsAfterOkAndCancelLeavesThem()
        Run(Sub()
                Dim main = StartForm1()
                Open(main, Site & "photo_edit?did=1002")
                Dim before = SiteCaption("1002", "201")
                OpenEditBox(main,
                    Sub(edit)
                        Box(edit, "Caption201").Text = "上書きした説明"
                        Dim said As String = Nothing
                        ' The confirmation is first answered Cancel: the window must stay open and
                        ' the site caption unchanged; the second click is answered with OK.
                        AnswerMessage(Sub(text) said = text, DialogResult.Cancel)
                        edit.テキストボックスで上書きToolStripMenuItem.PerformClick()
                        Assert.StartsWith("テキストボックスの文章で上書きします。", said)
                        Assert.False(edit.IsDisposed)
                        Assert.Equal(before, SiteCaption("1002", "201"))
                        AnswerMessage(Sub(text) said = text)
                        edit.テキストボックスで上書きToolStripMenuItem.PerformClick()
                    End Sub)
                WaitFor(Function() SiteCaption("1002", "201") = "上書きした説明")
                Assert.Equal("湯上がりの牛乳", SiteCaption("1002", "202"))
            End Sub)
    End Sub

    <Fact>
    Public Sub UserIconTextComesBackInTheNextWindow()
        Run(Sub()
                Dim main = StartForm1()
                OpenEditBox(main,
                    Sub(edit)
                        AnswerInput("山頂!")
                        edit.ユーザアイコン文字ToolStripMenuItem.PerformClick()
                        Assert.Equal("山頂!", Tips(edit).GetToolTip(Icons(edit)(0)))
                    End Sub)
                ' Only the registry can bring it back now.
                gicon(0, 0) = " (★) "
                gicon(0, 1) = " (★) "
                ' In this window no box has been focused yet, so the icon's text goes into
                ' Caption101, the first photo's box.
                OpenEditBox(main,
                    Sub(edit)
                        Assert.Equal("山頂!", Tips(edit).GetToolTip(Icons(edit)(0)))
                        Raise(Icons(edit)(0), "OnClick", EventArgs.Empty)
                        Assert.Equal("山頂!", Box(edit, "Caption101").Text)
                    End Sub)
            End Sub)
    End Sub

    <Fact>
    Public Sub ThumbnailClickShowsTheOriginalPhotoInAWindowThatKeepsItsBounds()
        Run(Sub()
                Dim main = StartForm1()
                OpenEditBox(main,
                    Sub(edit)
                        ' Cell (0, 0) holds photo 101's thumbnail.
                        Dim thumb = Table(edit).GetControlFromPosition(0, 0)
                        Raise(thumb, "OnClick", EventArgs.Empty)
                        Dim picture = Application.OpenForms.OfType(Of frmPicture).Single()
                        Assert.Equal("元画像", picture.Text)
                        Assert.Equal(Site & "photo/1001/101.jpg", picture.PictureBox1.ImageLocation)
                        ' The photo route serves the file unscaled, so the original's 160 × 120
                        ' size is expected here, against the thumbnail's 80-pixel width.
                        WaitFor(Function() picture.PictureBox1.Image?.Size = New Size(160, 120))
                        picture.Bounds = New Rectangle(30, 40, 500, 400)
                        picture.Close()
                        Raise(thumb, "OnClick", EventArgs.Empty)
                        ' The new picture window opened by the second click takes the bounds the
                        ' closed one had.
                        Assert.Equal(New Rectangle(30, 40, 500, 400), Application.OpenForms.OfType(Of frmPicture).Single().Bounds)
                    End Sub)
            End Sub)
    End Sub
End Class
