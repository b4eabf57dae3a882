''' <summary>
''' Stand-in for the hiking-record site, which can't be reached from here. Listens on 127.0.0.1 at the
''' port given as its argument and serves, for each record folder in data/: the photo edit page
''' (photo_edit?did=record), the photos (photo/record/pid.jpg) and their thumbnails (thumb/...). A POST
''' of the edit page's form stores the captions it carries, kept while the stand-in runs.
''' </summary>
Public Module Program
    ''' <summary>
    ''' Each record's photos as {pid, camera text, caption}, read from data/record/captions.txt.
    ''' </summary>
    Private ReadOnly records As New Dictionary(Of String, List(Of String()))
    Private ReadOnly data As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data")

    Sub Main(args As String())
        Dim listener As New HttpListener()
        listener.Prefixes.Add("http://127.0.0.1:" & args(0) & "/")
        listener.Start()
        Do
            Dim context = listener.GetContext()
            Try
                Serve(context.Request, context.Response)
            Catch ex As Exception
                Console.Error.WriteLine(ex)
                context.Response.StatusCode = 500
            End Try
            context.Response.Close()
        Loop
    End Sub

    Private Function Photos(did As String) As List(Of String())
        Dim file = IO.Path.Combine(data, did & "", "captions.txt")
        If did = "" OrElse Not IO.File.Exists(file) Then Return Nothing
        If Not records.ContainsKey(did) Then
            records(did) = IO.File.ReadAllLines(file).Select(Function(line) line.Split(ControlChars.Tab)).ToList()
        End If
        Return records(did)
    End Function

    Private Sub Serve(request As HttpListenerRequest, response As HttpListenerResponse)
        Dim parts = request.Url.AbsolutePath.Split("/"c)
        Dim did = If(parts(1) = "photo_edit", request.QueryString("did"), parts.ElementAtOrDefault(2))
        Dim rows = Photos(did)
        Dim body As Byte() = Nothing
        If rows IsNot Nothing AndAlso parts(1) = "photo_edit" Then
            If request.HttpMethod = "POST" Then
                Using reader As New IO.StreamReader(request.InputStream, Text.Encoding.UTF8)
                    Dim form = Web.HttpUtility.ParseQueryString(reader.ReadToEnd(), Text.Encoding.UTF8)
                    For Each row In rows.Where(Function(r) form("caption_" & r(0)) IsNot Nothing)
                        row(2) = form("caption_" & row(0))
                    Next
                End Using
            End If
            response.ContentType = "text/html; charset=utf-8"
            body = Text.Encoding.UTF8.GetBytes(EditPage(did, rows, "http://" & request.Url.Authority & "/"))
        ElseIf rows IsNot Nothing AndAlso (parts(1) = "photo" OrElse parts(1) = "thumb") Then
            Dim file = IO.Path.Combine(data, did, IO.Path.GetFileName(parts(3)))
            If IO.File.Exists(file) Then
                response.ContentType = "image/jpeg"
                body = If(parts(1) = "photo", IO.File.ReadAllBytes(file), Thumbnail(file))
            End If
        End If
        If body Is Nothing Then
            response.StatusCode = 404
        Else
            response.OutputStream.Write(body, 0, body.Length)
        End If
    End Sub

    ''' <summary>
    ''' The photo edit page: photo_list holds one item per photo, its left block the thumbnail and
    ''' three links (the third to the original photo), its right block the camera text and the
    ''' caption's textarea; the form is posted back to the page's own address.
    ''' </summary>
    Private Function EditPage(did As String, rows As List(Of String()), site As String) As String
        Dim page As New Text.StringBuilder()
        page.AppendLine("<html><head><meta charset=""utf-8""><title>写真の編集</title></head><body>")
        page.AppendLine("<form method=""post""><ul id=""photo_list"">")
        For Each row In rows
            Dim photo = site & "photo/" & did & "/" & row(0) & ".jpg"
            Dim thumb = site & "thumb/" & did & "/" & row(0) & ".jpg"
            page.AppendLine("<li id=""photo_" & row(0) & """>")
            page.AppendLine("<div class=""left""><a href=""" & photo & """><img src=""" & thumb & """></a>")
            page.AppendLine("<a href=""" & thumb & """>サムネイル</a> <a href=""" & photo & """>元画像</a></div>")
            page.AppendLine("<div class=""right""><span>" & Escape(row(1)) & "</span>")
            page.AppendLine("<textarea id=""Caption" & row(0) & """ name=""caption_" & row(0) & """>" & Escape(row(2)) & "</textarea></div>")
            page.AppendLine("</li>")
        Next
        page.AppendLine("</ul><button type=""submit"">保存して終了</button></form></body></html>")
        Return page.ToString()
    End Function

    Private Function Escape(text As String) As String
        Return text.Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;")
    End Function

    Private Function Thumbnail(file As String) As Byte()
        Using photo = Image.FromFile(file), thumb As New Bitmap(photo, 80, photo.Height * 80 \ photo.Width), stream As New IO.MemoryStream()
            thumb.Save(stream, Imaging.ImageFormat.Jpeg)
            Return stream.ToArray()
        End Using
    End Function
End Module
