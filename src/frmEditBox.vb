''' <summary>
''' A caption editor for the photos on the page loaded in Form1's browser. On Shown, it reads each
''' child of the photo_list element into li and builds two table rows per photo: thumbnail, current
''' caption, an editable textbox and exif text. The icon strip docked at the bottom, built on Load
''' from gicon, inserts text into whichever textbox was last entered. The edits can be saved to or
''' loaded from a comma-separated file keyed by textarea id. They can also be written back into the
''' page's textareas, after which the page's save button is clicked. Arrays txtBody, pictureBox,
''' lblBody and lblExif share li's indexes, so every handler that reads txtBody depends on Shown
''' having filled li first.
''' </summary>
Public Class frmEditBox
    Dim iconLayoutPanel As TableLayoutPanel
    ''' <summary>
    ''' Indexed like the rows of gicon; element 0 is the user icon whose tooltip the user-text menu
    ''' updates.
    ''' </summary>
    Dim iconBox() As PictureBox
    Dim tableLayoutPanel As TableLayoutPanel
    Dim pictureBox() As PictureBox
    Dim lblBody() As Label
    Dim txtBody() As TextBox
    Dim lblExif() As Label
    ''' <summary>
    ''' Each entry is a six-string array from one photo_list child, in this order: textarea id,
    ''' textarea value, thumbnail src, link href, child id and exif text.
    ''' </summary>
    Dim li = New List(Of Array)()
    Dim ToolTip1 As ToolTip
    ''' <summary>
    ''' Index of the textbox entered last; starting at 0 means icon clicks before any textbox has
    ''' focus go to the first photo.
    ''' </summary>
    Dim txtBodyTag As Integer = 0

    Private Function CountChar(ByVal s As String, ByVal c As Char) As Integer
        ' Counts by deleting every occurrence and comparing lengths, e.g. "a" & Lf & "b" & Lf &
        ' "c" is 5 long, "abc" is 3, giving 2.
        Return s.Length - s.Replace(c.ToString(), "").Length
    End Function

    ''' <summary>
    ''' The searchClass functions return the string "1" when no child has the expected class.
    ''' </summary>
    Private Function searchClassSrc(eleLi As HtmlElement) As String

        ' The first descendant whose ClassName is "left" wins; the class is read through the DOM
        ' property name ClassName rather than "class".
        For Each he In eleLi.All
            If he.GetAttribute("ClassName") = "left" Then
                ' The first img inside the left block supplies the thumbnail URL.
                Dim elehs As HtmlElement = he.GetElementsByTagName("img")(0)
                Return elehs.GetAttribute("src")
            End If
        Next

        Return 1
    End Function
    Private Function searchClassHref(eleLi As HtmlElement) As String

        For Each he In eleLi.All
            If he.GetAttribute("ClassName") = "left" Then
                ' The third anchor (index 2) in the left block supplies the href that becomes the
                ' picture box Tag and is later handed to frmPicture.
                Dim elehs As HtmlElement = he.GetElementsByTagName("a")(2)
                Return elehs.GetAttribute("href")
            End If
        Next

        Return 1
    End Function
    Private Function searchClassExif(eleLi As HtmlElement) As String

        For Each he In eleLi.All
            ' Exif text is the visible text of the first span inside the first "right" descendant.
            If he.GetAttribute("ClassName") = "right" Then
                Dim elehs As HtmlElement = he.GetElementsByTagName("span")(0)
                Return elehs.InnerText
            End If
        Next

        Return 1
    End Function
    ''' <summary>
    ''' Builds a grid of 20 columns by 4 rows of 23-pixel cells and fills it row by row with one
    ''' picture box per gicon row.
    ''' </summary>
    Private Sub subIcon()

        Dim r As Integer
        Dim c As Integer
        Dim nr As Integer
        Dim nc As Integer
        Dim cnt As Integer
        'newをしてから設定すること
        Me.iconLayoutPanel = New TableLayoutPanel()
        ' 列数を指定
        iconLayoutPanel.ColumnCount = 20
        ' 行数を指定
        iconLayoutPanel.RowCount = 4
        ' 大きさを指定
        iconLayoutPanel.Height = 95
        ' 列のスタイルを設定
        For c = 1 To iconLayoutPanel.ColumnCount
            iconLayoutPanel.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 23))
        Next c
        ' 行のスタイルを設定
        For r = 1 To iconLayoutPanel.RowCount
            iconLayoutPanel.RowStyles.Add(New RowStyle(SizeType.Absolute, 23))
        Next r

        ' ReDim takes an upper bound, so the array gets one slot more than gicon has rows.
        ReDim iconBox(gicon.GetLength(0))

        ToolTip1 = New ToolTip()
        ToolTip1.InitialDelay = 200
        ToolTip1.ReshowDelay = 100
        ToolTip1.AutoPopDelay = 3000
        ToolTip1.ShowAlways = True

        nr = 0 'カレントセル行
        nc = 0 'カレントセル列
        For cnt = 0 To (gicon.GetLength(0) - 1)
            iconBox(cnt) = New PictureBox
            iconBox(cnt).SizeMode = PictureBoxSizeMode.AutoSize
            ' Column 2 of gicon is an image file path; FromFile throws if the file cannot be read.
            iconBox(cnt).Image = System.Drawing.Image.FromFile(gicon(cnt, 2))
            ' The row index in Tag lets iconBox_Click look up the text to insert.
            iconBox(cnt).Tag = cnt
            ' Column 0 is the tooltip text, while column 1 is what gets inserted.
            ToolTip1.SetToolTip(iconBox(cnt), gicon(cnt, 0))
            ' Wraps after column 19, e.g. the icon at cnt 20 finds nc = 20 and moves to row 1,
            ' column 0.
            If nc > (iconLayoutPanel.ColumnCount - 1) Then
                nr += 1
                nc = 0
            End If
            ' セルに追加
            iconLayoutPanel.Controls.Add(iconBox(cnt), nc, nr)
            nc += 1
            AddHandler iconBox(cnt).Click, AddressOf iconBox_Click
        Next
        'ドッキング
        iconLayoutPanel.Dock = DockStyle.Bottom
        iconLayoutPanel.CellBorderStyle = TableLayoutPanelCellBorderStyle.Single
        ' コントロールに追加
        Me.Controls.Add(Me.iconLayoutPanel)

    End Sub

    ''' <summary>
    ''' Uses two table rows per photo: row i*2 holds the caption label, row i*2+1 the textbox.
    ''' Picture and exif span both rows, so photo 3 uses rows 6 and 7.
    ''' </summary>
    Private Sub subLayout(ByVal did As String)
        If li.Count > 0 Then
            ReDim pictureBox(li.Count)
            ReDim lblBody(li.Count)
            ReDim txtBody(li.Count)
            ReDim lblExif(li.Count)

            Dim lblHeight As Single
            Dim i As Integer

            Me.SuspendLayout()

            For i = 0 To li.Count - 1

                ' Gives 13 pixels per line, e.g. a caption with two line feeds gets 2*13+13 = 39
                ' pixels.
                lblHeight = CountChar(li(i)(1), ControlChars.Lf) * 13 + 13
                tableLayoutPanel.RowStyles.Add(New RowStyle(SizeType.Absolute, lblHeight))
                ' The textbox row sizes itself.
                tableLayoutPanel.RowStyles.Add(New RowStyle(SizeType.AutoSize))

                pictureBox(i) = New PictureBox
                pictureBox(i).SizeMode = PictureBoxSizeMode.AutoSize
                ' ImageLocation loads the thumbnail from its URL.
                pictureBox(i).ImageLocation = li(i)(2)


                ' The link href is kept in Tag for pictureBox_Click.
                pictureBox(i).Tag = li(i)(3)
                AddHandler pictureBox(i).Click, AddressOf pictureBox_Click
                tableLayoutPanel.Controls.Add(pictureBox(i), 0, i * 2)
                tableLayoutPanel.SetRowSpan(pictureBox(i), 2)

                lblBody(i) = New Label
                lblBody(i).Text = li(i)(1)
                lblBody(i).Dock = DockStyle.Fill
                tableLayoutPanel.Controls.Add(lblBody(i), 1, i * 2)


                txtBody(i) = New TextBox
                txtBody(i).Multiline = True
                txtBody(i).Dock = DockStyle.Fill
                ' The textarea id in Name is the key that getId, replaceTextarea and the CSV
                ' export match on.
                txtBody(i).Name = li(i)(0)
                ' Tag carries the array index so txtBody_Enter can record which box is active.
                txtBody(i).Tag = i
                AddHandler txtBody(i).Enter, AddressOf txtBody_Enter
                tableLayoutPanel.Controls.Add(txtBody(i), 1, i * 2 + 1)

                lblExif(i) = New Label
                lblExif(i).Text = li(i)(5)
                lblExif(i).Dock = DockStyle.Fill
                tableLayoutPanel.Controls.Add(lblExif(i), 2, i * 2)
                tableLayoutPanel.SetRowSpan(lblExif(i), 2)

            Next

            'コントロール配置
            Me.ResumeLayout(False)

        End If
    End Sub
    ''' <summary>
    ''' Downloads the photo detail page for did and pid as EUC-JP and collects every td's inner
    ''' HTML. Each cell equal to one of the seven labels is paired with the following cell as its
    ''' value, one label:value per line, the last without a line break.
    ''' </summary>
    Private Function getExif(ByVal did As String, ByVal pid As String) As String
        Dim urlstr As String = "https://www.yamareco.com/modules/yamareco/photodetail.php?did=" & did & "&pid=" & pid
        Dim exifstring As String = ""

        ' Any download or read failure is swallowed, leaving exifstring empty, so no cells match
        ' and an empty string is returned.
        Try
            'Web ページが取得できない場合、例外が発生する
            Dim wc As New System.Net.WebClient()
            Dim sr As New System.IO.StreamReader(
                wc.OpenRead(urlstr),
                System.Text.Encoding.GetEncoding("EUC-JP"))
            exifstring = sr.ReadToEnd()
            sr.Close()
        Catch ex As Exception
        End Try

        ' Singleline lets the dot cross newlines, and the lazy .*? stops each cell at its first
        ' </td>.
        Dim regex = New System.Text.RegularExpressions.Regex(
        "<td\b[^>]*>(.*?)</td>",
        System.Text.RegularExpressions.RegexOptions.IgnoreCase Or
        System.Text.RegularExpressions.RegexOptions.Singleline) ' 単一行モードを有効にする

        Dim matches = regex.Matches(exifstring)
        Dim outstr As String = ""
        For i As Integer = 0 To matches.Count - 1
            ' The comparison is against the whole cell content, so a label with surrounding
            ' whitespace or markup is not recognized.
            Select Case matches(i).Groups(1).Value
                Case "公開範囲"
                    outstr &= "公開範囲:" & matches(i + 1).Groups(1).Value & vbCrLf
                Case "カメラモデル"
                    outstr &= "カメラモデル:" & matches(i + 1).Groups(1).Value & vbCrLf
                Case "日付"
                    outstr &= "日付:" & matches(i + 1).Groups(1).Value & vbCrLf
                Case "ISO感度"
                    outstr &= "ISO感度:" & matches(i + 1).Groups(1).Value & vbCrLf
                Case "シャッタースピード"
                    outstr &= "シャッタースピード:" & matches(i + 1).Groups(1).Value & vbCrLf
                Case "絞り"
                    outstr &= "絞り:" & matches(i + 1).Groups(1).Value & vbCrLf
                Case "焦点距離"
                    outstr &= "焦点距離:" & matches(i + 1).Groups(1).Value
            End Select

        Next

        Return outstr

    End Function
    ''' <summary>
    ''' Linear search over the textbox Names, returning -1 when no textbox carries the id; txtBody
    ''' must already be built by subLayout.
    ''' </summary>
    Private Function getId(ByVal id As String) As Integer
        Dim i As Integer
        For i = 0 To li.Count - 1
            If txtBody(i).Name = id Then
                Return i
            End If

        Next

        Return -1
    End Function
    Private Sub frmEditBox_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        'RegistryからFormの状態などを読み込む
        RegLoad(Me)
        Dim username As String = RegLoadEx("user1")
        ' An empty stored name keeps the existing gicon values.
        If username <> "" Then
            gicon(0, 0) = username
            gicon(0, 1) = username
        End If
        subIcon()

        ' Panel1 takes the space above the docked icon strip and later receives the photo table.
        Panel1.Dock = DockStyle.Fill
    End Sub

    Private Sub frmEditBox_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        Dim elestr As String
        Dim htmlids As String()
        Dim eleid As HtmlElement
        Dim eletextarea As HtmlElement
        Dim elehiddenCollection As HtmlElementCollection
        Dim did As String
        Dim elehidden As HtmlElement
        Dim strExif As String


        elestr = "photo_list"
        ' Reads the document already loaded in Form1; each direct child of photo_list is treated
        ' as one photo.
        eleid = Form1.WebBrowser1.Document.GetElementById(elestr)
        If IsNothing(eleid) = False Then
            elehiddenCollection = eleid.Children

            For Each elehidden In elehiddenCollection
                ' The first textarea holds the current caption; its id becomes the photo's key.
                eletextarea = elehidden.GetElementsByTagName("textarea")(0)
                Dim imgsrc As String = searchClassSrc(elehidden)
                Dim hrefsrc = searchClassHref(elehidden)
                strExif = searchClassExif(elehidden)

                htmlids = {eletextarea.GetAttribute("id"), eletextarea.GetAttribute("value"), imgsrc, hrefsrc, elehidden.GetAttribute("id"), strExif}
                li.Add(htmlids)
            Next

            If li.Count > 0 Then
                tableLayoutPanel = New TableLayoutPanel()
                tableLayoutPanel.Dock = DockStyle.Fill
                tableLayoutPanel.Location = New System.Drawing.Point(0, 28)
                tableLayoutPanel.ColumnCount = 3
                ' Two rows per photo; columns are auto-sized thumbnail, caption/textbox taking the
                ' remaining width, and a 100-pixel exif column.
                tableLayoutPanel.RowCount = li.Count * 2
                tableLayoutPanel.AutoScroll = True
                tableLayoutPanel.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
                tableLayoutPanel.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
                tableLayoutPanel.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 100))
                Panel1.Controls.Add(tableLayoutPanel)

                ' Keeps the text after the last "=", e.g. a query "?did=123" gives "123".
                did = Form1.WebBrowser1.Url.Query
                did = did.Substring(did.LastIndexOf("=") + 1)
                subLayout(did)
            Else
                ' With no photos, or no photo_list element, there is nothing to edit and the form
                ' closes at once.
                MessageBox.Show("画像が一つも登録されていないようです。")
                Me.Close()
            End If
        Else
            MessageBox.Show("photo_listというidが見あたりません。" & vbCrLf & "写真の編集ページを表示してください。")
            Me.Close()

        End If

    End Sub

    Private Sub frmEditBox_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' Saves form state and the user icon text so the next Load can restore them.
        RegSave(Me)
        RegSaveEx("user1", gicon(0, 1))

    End Sub

    Private Sub 入力データの一時保存ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles 入力データの一時保存ToolStripMenuItem.Click
        Dim tempurl As String = Form1.WebBrowser1.Url.ToString()
        ' The default file name uses everything after the last "did=" in the URL.
        Dim did As String = tempurl.Substring(tempurl.LastIndexOf("did=") + 4)
        Dim filename As String = "Yamareco_" + did + "_mytext.csv"
        SaveFileDialog1.Filter = strFilter
        SaveFileDialog1.FilterIndex = 1
        SaveFileDialog1.RestoreDirectory = True
        SaveFileDialog1.FileName = filename

        If SaveFileDialog1.ShowDialog = Windows.Forms.DialogResult.Cancel Then
            Exit Sub
        End If

        Dim s As String = ""
        For i As Integer = 0 To li.Count - 1
            s &= txtBody(i).Name & ","
            Dim t As String = txtBody(i).Text
            ' CRLF becomes LF and ASCII commas become full-width commas, so each record stays a
            ' single CR-terminated line with exactly one separating comma.
            t = t.Replace(vbCrLf, vbLf)
            t = t.Replace(",", "，")

            s &= t & vbCrLf
        Next

        System.IO.File.WriteAllText(SaveFileDialog1.FileName, s, enc)

    End Sub

    ''' <summary>
    ''' Reads a file written by the export menu and puts each saved text back into the textbox whose
    ''' Name matches the record's id.
    ''' </summary>
    Private Sub 一時保存データの読み込みToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles 一時保存データの読み込みToolStripMenuItem.Click
        Dim s As String = ""
        OpenFileDialog1.Filter = strFilter
        OpenFileDialog1.FilterIndex = 1
        OpenFileDialog1.RestoreDirectory = True 'ダイアログ終了時に状態を復元
        OpenFileDialog1.FileName = ""
        If OpenFileDialog1.ShowDialog = Windows.Forms.DialogResult.Cancel Then
            Exit Sub
        End If

        Try

            s = System.IO.File.ReadAllText(OpenFileDialog1.FileName, enc)
        Catch ex As Exception
            MsgBox("ファイルオープンエラー。" & vbCrLf & OpenFileDialog1.FileName, MsgBoxStyle.OkOnly)
            Exit Sub
        End Try

        Dim sBuffer As String
        Dim str As String()
        ' 改行文字で分割
        For Each sBuffer In s.Split(vbCr)
            ' カンマで分割
            str = sBuffer.Split(",")
            ' The empty check keeps Substring from failing on an empty field.
            If str(0) <> "" AndAlso str(0).Substring(0, 1) = vbLf Then
                str(0) = str(0).Substring(1)
            End If
            replaceTextarea(str)
        Next

    End Sub
    ''' <summary>
    ''' Updates only the first textbox whose Name equals str(0), converting LF back to CRLF for
    ''' display; ids with no textbox are ignored.
    ''' </summary>
    Private Sub replaceTextarea(ByVal str As String())
        For i As Integer = 0 To li.Count - 1
            If str(0) = txtBody(i).Name Then
                txtBody(i).Text = str(1).Replace(vbLf, vbCrLf)
                Exit For
            End If
        Next

    End Sub

    Private Sub pictureBox_Click(sender As Object, e As EventArgs)
        Dim frmN As Form = New frmPicture()
        frmN.Text = "元画像"
        ' The photo's link href travels to the new form through its Tag.
        frmN.Tag = CType(sender, PictureBox).Tag
        frmN.Show()

    End Sub
    Private Sub txtBody_Enter(sender As Object, e As EventArgs)
        txtBodyTag = CType(sender, TextBox).Tag
    End Sub

    ''' <summary>
    ''' Inserts gicon column 1 text at the caret of the last-entered textbox and moves the caret
    ''' past it, e.g. caret 5 plus a 3-character text leaves it at 8.
    ''' </summary>
    Private Sub iconBox_Click(sender As Object, e As EventArgs)
        Dim iconNumber As Integer = CType(sender, PictureBox).Tag
        Dim p As Integer = txtBody(txtBodyTag).SelectionStart
        txtBody(txtBodyTag).Text = txtBody(txtBodyTag).Text.Insert(p, gicon(iconNumber, 1))
        txtBody(txtBodyTag).SelectionStart = p + gicon(iconNumber, 1).Length
        txtBody(txtBodyTag).SelectionLength = 0

    End Sub

    Private Sub テキストボックスを追加ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles テキストボックスを追加ToolStripMenuItem.Click
        SaveWeb(True)

    End Sub

    Private Sub テキストボックスで上書きToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles テキストボックスで上書きToolStripMenuItem.Click
        SaveWeb(False)

    End Sub

    ''' <summary>
    ''' Writes textbox contents into the page's textareas, either replacing them or, when append is
    ''' True, adding below the existing text. It then clicks the page's save button and closes.
    ''' </summary>
    Private Sub SaveWeb(ByVal append As Boolean)

        If append = False Then
            If MessageBox.Show("テキストボックスの文章で上書きします。" & vbCrLf & "オリジナルの文章は消えます。" & vbCrLf & "よろしいですか？", "テキストボックスで上書き", MessageBoxButtons.OKCancel) = Windows.Forms.DialogResult.Cancel Then
                Exit Sub
            End If
        End If

        ' The first loop waits until the reload has left the Complete state; without it, the
        ' second loop could exit on the old page's state. The second waits for the fresh page, and
        ' the sleep gives scripts time to finish.
        Form1.WebBrowser1.Refresh()
        While Form1.WebBrowser1.ReadyState = WebBrowserReadyState.Complete
            Application.DoEvents()
        End While
        While Form1.WebBrowser1.ReadyState <> WebBrowserReadyState.Complete
            Application.DoEvents()
        End While
        Threading.Thread.Sleep(1000)
        Application.DoEvents()

        Dim id As Integer
        Dim elestr As String
        Dim eleid As HtmlElement
        Dim eletextarea As HtmlElement
        Dim elebutton As HtmlElement
        Dim elehiddenCollection As HtmlElementCollection
        Dim buttonCollection As HtmlElementCollection
        Dim elehidden As HtmlElement
        Dim s As String

        elestr = "photo_list"
        eleid = Form1.WebBrowser1.Document.GetElementById(elestr)
        If IsNothing(eleid) = False Then

            elehiddenCollection = eleid.Children

            For Each elehidden In elehiddenCollection
                eletextarea = elehidden.GetElementsByTagName("textarea")(0)

                id = getId(eletextarea.GetAttribute("id"))
                If id > -1 Then
                    ' An empty textbox leaves its textarea untouched in both modes.
                    If txtBody(id).Text <> "" Then
                        s = ""
                        If append = True Then
                            s = txtBody(id).Text.Replace(vbCrLf, vbLf)
                            ' Appending joins existing and new text with LF; an empty existing
                            ' value gets the new text alone.
                            If eletextarea.GetAttribute("value") <> "" Then
                                s = eletextarea.GetAttribute("value") & vbLf & s
                            End If
                        Else
                            s = txtBody(id).Text.Replace(vbCrLf, vbLf)
                        End If
                        eletextarea.SetAttribute("value", s)
                    End If

                End If
            Next

            buttonCollection = Form1.WebBrowser1.Document.GetElementsByTagName("button")

            For Each elebutton In buttonCollection
                ' Raises onclick on every button whose inner HTML is exactly this label, letting
                ' the page's own handler submit.
                If elebutton.InnerHtml = "保存して終了" Then
                    elebutton.RaiseEvent("onclick")

                End If
            Next
            Me.Close()

        Else
            MessageBox.Show("photo_listというidが見あたりません。" & vbCrLf & "写真の編集ページを表示してください。")
            Me.Close()

        End If

    End Sub

    Private Sub ユーザアイコン文字ToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ユーザアイコン文字ToolStripMenuItem.Click

        Dim strUser As String

        ' InputBox returns an empty string on Cancel, so cancelling and entering nothing both
        ' leave the user icon unchanged.
        strUser = InputBox("ユーザアイコンに設定したい文字列を入力してください。", "ユーザアイコンの設定", gicon(0, 1))

        If strUser <> "" Then
            gicon(0, 0) = strUser
            gicon(0, 1) = strUser
            ' The new text is stored at once, and also again on FormClosing, and the tooltip of
            ' icon 0 is refreshed to match.
            RegSaveEx("user1", gicon(0, 1))
            ToolTip1.SetToolTip(iconBox(0), strUser)

        End If

    End Sub

End Class
