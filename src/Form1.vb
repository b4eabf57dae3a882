' Runs a web browser form that opens a home page from settings and reads data from the loaded
' page's HTML. One routine builds a timetable from course-time and arrival cells, and another
' shows the page body; both hand their text to Form2 through its Tag. Photo captions in the
' textareas under the element with id photo_list can be saved to a file as id,caption lines and
' written back later. Saving and restoring share the strFilter dialog filter and the enc encoding.
' The window's position and size are restored on load and stored on closing.
Imports System.IO

Public Class Form1

    '-----------------------------------------
    ' ホームに戻る
    '-----------------------------------------
    Private Sub subGoHome()
        ' The Uri constructor throws if HomeUrl is not a well-formed absolute URL.
        WebBrowser1.Url = New Uri(My.Settings.HomeUrl)
    End Sub

    '-----------------------------------------
    ' コースタイムの読み込み
    '-----------------------------------------
    Private Sub subGetCourseTime3()
        ' Names come from citem_name cells and times from arrive cells; the first arrive time
        ' minus a course time gives an extra start entry. So alTime holds one more entry than
        ' there are arrive cells, and the names must match that count.
        Dim intRemainingMin As Integer
        Dim dtArrive As DateTime
        Dim strResult As String = ""
        Dim resultTimeSpan As New TimeSpan
        Dim alName As New ArrayList
        Dim alTime As New ArrayList
        ' 名前を設定
        If Not WebBrowser1.Document.Body.InnerHtml Is Nothing Then
            For Each e As HtmlElement In WebBrowser1.Document.Body.GetElementsByTagName("td")
                If e.GetAttribute("className") = "citem_name" Then alName.Add(e.InnerHtml)
            Next
            ' コースタイムの取得
            Dim count0 As Integer = 0
            For Each e As HtmlElement In WebBrowser1.Document.Body.GetElementsByTagName("td")
                If e.GetAttribute("className") = "citem_time" Then
                    ' A select list in the cell's second child means the time can't be read, so
                    ' the user types minutes in; any non-numeric answer counts as 0.
                    If e.Children(1).InnerHtml.IndexOf("option value") > 0 Then
                        Dim strTime As String = InputBox(alName(0) & " 選択入力の時間を手入力して下さい。")
                        If IsNumeric(strTime) Then
                            intRemainingMin = CInt(strTime)
                        Else
                            intRemainingMin = 0
                        End If
                    Else
                        Dim ii As Integer
                        ' The text before 分 is read as minutes, so "45分" gives 45. Without 分,
                        ' intRemainingMin keeps its earlier value.
                        ii = e.Children(1).InnerHtml.IndexOf("分")
                        If ii > 0 Then intRemainingMin = CInt(e.Children(1).InnerHtml.Substring(0, ii))
                    End If
                    resultTimeSpan = TimeSpan.FromMinutes(intRemainingMin)
                    ' Only the first two citem_time cells are read, and the second overwrites the
                    ' first. With cells of 30 and 45 minutes, resultTimeSpan is 45 minutes.
                    If count0 = 1 Then Exit For
                    count0 += 1
                End If
            Next
            ' 到着時間（出発時刻）の取得
            For Each e As HtmlElement In WebBrowser1.Document.Body.GetElementsByTagName("td")
                If e.GetAttribute("className") = "arrive" Then
                    Dim ii As Integer
                    ii = e.InnerHtml.IndexOf("着")
                    ' "10:30着" becomes "10:30:00", which parses to 10:30 on the current date.
                    ' Without 着, dtArrive keeps its earlier value.
                    If ii > 0 Then dtArrive = DateTime.Parse(e.InnerHtml.Substring(0, ii) & ":00")
                    ' Only the first arrive cell adds a start time. With 10:30 and a 45-minute
                    ' span, the list begins 9:45, then 10:30.
                    If alTime.Count = 0 Then
                        ' スタート
                        alTime.Add(dtArrive - resultTimeSpan)
                    End If
                    alTime.Add(dtArrive)
                End If
            Next
            ' 取得結果
            If alName.Count < 1 Then
                MessageBox.Show("地点名が0個でした。")
                Exit Sub
            ElseIf alTime.Count < 1 Then
                MessageBox.Show("コースタイムが0個でした。")
                Exit Sub
            ElseIf alName.Count <> alTime.Count Then
                ' For example, three names with two arrive cells (three times) pass, but three
                ' names with three arrive cells (four times) stop here.
                MessageBox.Show("地点名とコースタイムの個数が異なっています。")
                Exit Sub
            Else
                ' 表示用文字列を作成
                For count1 As Integer = 0 To alName.Count - 1
                    ' Items are Objects, so ToShortTimeString is late-bound. Each line is the
                    ' time, a tab, then the name.
                    strResult &= alTime.Item(count1).ToShortTimeString & vbTab & alName(count1) & vbCrLf
                Next
                ' 表示
                Dim frm As Form = New Form2
                ' The text reaches Form2 only through Tag, before the modal ShowDialog.
                frm.Tag = strResult
                frm.ShowDialog()
                frm.Dispose()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs on every close, including the one started by the Exit menu item.
    ''' </summary>
    Private Sub Form1_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        '終了時の位置や大きさをレジストリに保存する
        RegSave(Me)
    End Sub

    ''' <summary>
    ''' The stored bounds are applied before the first navigation.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '位置や大きさの復元
        RegLoad(Me)

        ' ホームに移動する
        subGoHome()
    End Sub

    '-----------------------------------------
    ' ホームに戻る
    '-----------------------------------------
    Private Sub ホームに戻るHToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ホームに戻るHToolStripMenuItem.Click
        subGoHome()
    End Sub

    '-----------------------------------------
    ' 終了
    '-----------------------------------------
    Private Sub 終了XToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles 終了XToolStripMenuItem.Click
        Me.Close()
    End Sub

    '-----------------------------------------
    ' ソースの表示
    '-----------------------------------------
    Private Sub ソースの表示SToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ソースの表示SToolStripMenuItem.Click
        Dim strTemp As String = WebBrowser1.Document.Body.InnerHtml
        ' Line feeds in the page body become CRLF for display in Windows controls.
        strTemp = strTemp.Replace(vbLf, vbCrLf)

        Dim frm As Form = New Form2
        frm.Tag = strTemp
        frm.Text = "ソースの表示"
        frm.ShowDialog()
        frm.Dispose()

    End Sub

    '-----------------------------------------
    ' 地名へ移動
    '-----------------------------------------
    Private Sub subMoveName(ByVal str As String)
        ' Sets the first element named "p" and then calls the page's search_req script function,
        ' which reads that value.
        WebBrowser1.Document.All.GetElementsByName("p")(0).SetAttribute("value", str)
        WebBrowser1.Document.InvokeScript("search_req")
    End Sub

    '-----------------------------------------
    ' 文書の保存
    '-----------------------------------------
    Private Sub SaveDocToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveDocToolStripMenuItem.Click
        ' Keyed by textarea id, so a repeated id keeps only its last caption.
        Dim cc As New System.Collections.Hashtable
        Dim ele0 As HtmlElement = WebBrowser1.Document.GetElementById("photo_list")
        If Not IsNothing(ele0) Then
            Dim eles As HtmlElementCollection = ele0.Children
            For Each ele As HtmlElement In eles
                ' Each direct child of photo_list must contain a textarea; the first one's id and
                ' value are taken.
                Dim ele2 As HtmlElement = ele.GetElementsByTagName("textarea")(0)
                cc.Item(ele2.GetAttribute("id")) = ele2.GetAttribute("value")
            Next
            Dim strDID As String
            Dim strTemp As String = WebBrowser1.Url.ToString
            ' Everything after the last "did=" becomes part of the file name, so "...did=123"
            ' gives "123". With no "did=", LastIndexOf gives -1, so the text from the fourth
            ' character is used.
            strDID = strTemp.Substring(strTemp.LastIndexOf("did=") + 4)
            Dim strFileName As String = "Yamareco_" & strDID & "_original.csv"
            SaveFileDialog1.Filter = strFilter
            SaveFileDialog1.FilterIndex = 1
            SaveFileDialog1.RestoreDirectory = True
            SaveFileDialog1.FileName = strFileName
            If SaveFileDialog1.ShowDialog = Windows.Forms.DialogResult.Cancel Then
                cc.Clear()
                Exit Sub
            End If
            strTemp = ""
            ' Hashtable keys come out in no fixed order, so lines need not follow page order.
            For Each key As String In cc.Keys
                strTemp &= key & ","
                ' Line breaks in a caption become LF and commas become full-width commas so that
                ' restoring, which splits on vbCr and ",", gets exactly the id and the caption.
                strTemp &= CStr(cc.Item(key)).Replace(vbCrLf, vbLf).Replace(",", "，") & vbCrLf
            Next
            System.IO.File.WriteAllText(SaveFileDialog1.FileName, strTemp, enc)
        Else
            MessageBox.Show("photo_listというidが見あたりません。" & vbCrLf & _
                       "写真の編集ページを表示してください。")
        End If
        cc.Clear()
    End Sub

    '-----------------------------------------
    ' 入力ボックス
    '-----------------------------------------
    Private Sub InsertToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InsertToolStripMenuItem.Click
        Dim frm As Form = New frmEditBox
        frm.ShowDialog()
        frm.Dispose()
    End Sub

    '-----------------------------------------
    ' 保存済の文書を再現
    '-----------------------------------------
    Private Sub RestoreDocToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RestoreDocToolStripMenuItem.Click
        Dim bufStr As String = ""
        OpenFileDialog1.Filter = strFilter
        OpenFileDialog1.FilterIndex = 1
        OpenFileDialog1.RestoreDirectory = True
        OpenFileDialog1.FileName = ""
        If OpenFileDialog1.ShowDialog = Windows.Forms.DialogResult.Cancel Then
            Exit Sub
        End If
        Try
            ' A read failure reports the chosen file name and stops before the page is touched.
            bufStr = System.IO.File.ReadAllText(OpenFileDialog1.FileName, enc)
        Catch ex As Exception
            MsgBox("ファイルオープンエラー。" & vbCrLf & OpenFileDialog1.FileName)
            Exit Sub
        End Try
        Dim ele0 As HtmlElement = WebBrowser1.Document.GetElementById("photo_list")
        ' With no photo_list on the page, the file is read but nothing is changed or shown.
        If Not IsNothing(ele0) Then
            Dim eles As HtmlElementCollection = ele0.GetElementsByTagName("textarea")
            Dim buf() As String
            ' With a String argument, Split uses only its first character, vbCr. Each line after
            ' the first therefore starts with the LF from CRLF, while LFs inside captions stay
            ' whole.
            For Each str As String In bufStr.Split(vbCrLf)
                ' buf(0) is the textarea id and buf(1) the caption. Full-width commas in captions
                ' keep this to two parts.
                buf = str.Split(",")
                ' Strips the LF left over from the preceding CRLF so the id matches.
                If buf(0) <> "" AndAlso buf(0).Substring(0, 1) = vbLf Then buf(0) = buf(0).Substring(1)
                replaceTextarea(buf, eles)
            Next
        End If
    End Sub

    '-----------------------------------------
    ' テキストエリア置換
    '-----------------------------------------
    Private Sub replaceTextarea(str() As String, ByRef eles As HtmlElementCollection)
        Dim ele0 As HtmlElement
        Dim textareaID As String
        Dim searchID As String
        For Each ele0 In eles
            ' Ids are compared case-insensitively, and only the first matching textarea gets the
            ' caption.
            textareaID = ele0.GetAttribute("id").ToLower
            searchID = str(0).ToLower
            If textareaID = searchID Then
                ' The caption is set through the value attribute, the same attribute that saving
                ' reads.
                ele0.SetAttribute("value", str(1))
                Exit For
            End If
        Next
    End Sub

End Class
