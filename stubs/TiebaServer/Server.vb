''' <summary>
''' A stand-in for the forum's web pages and its picture server, which can't be reached here. It listens
''' on a loopback port as an HTTP proxy does, takes each full URL and makes every answer at request time
''' from a folder of pictures laid out &lt;root&gt;/&lt;forum&gt;/&lt;album&gt;/&lt;picID&gt;.jpg.
''' Usage: TiebaServer.exe &lt;root&gt; &lt;port&gt;
''' </summary>
Public Module Server

    ' Albums on one album-list page, and pictures on one album page.
    Const PageSize As Integer = 2

    Sub Main(ByVal args() As String)
        Start(args(0), CInt(args(1)))
        Console.WriteLine("Serving " & args(0) & " on port " & args(1))
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

    ''' <summary>Starts answering on the port in the background.</summary>
    Public Function Start(ByVal root As String, ByVal port As Integer) As HttpListener
        Dim listener As New HttpListener
        listener.Prefixes.Add("http://*:" & port & "/")
        listener.Start()
        Dim worker As New Threading.Thread(
            Sub()
                Do While listener.IsListening
                    Try
                        Dim context As HttpListenerContext = listener.GetContext()
                        Try
                            Answer(root, context)
                        Finally
                            context.Response.Close()
                        End Try
                    Catch ex As Exception
                        ' Once the listener is stopped, GetContext throws and the loop ends.
                        If listener.IsListening Then Console.Error.WriteLine(ex)
                    End Try
                Loop
            End Sub)
        worker.IsBackground = True
        worker.Start()
        Return listener
    End Function

    Private Sub Answer(ByVal root As String, ByVal context As HttpListenerContext)
        Dim parts() As String = context.Request.Url.AbsolutePath.Split(New Char() {"/"c}, StringSplitOptions.RemoveEmptyEntries)
        For i As Integer = 0 To parts.Length - 1
            parts(i) = Uri.UnescapeDataString(parts(i))
        Next
        Dim response As HttpListenerResponse = context.Response
        Dim body As New StringBuilder
        If parts.Length = 4 AndAlso String.Join("/", parts, 0, 3) = "forum/mpic/item" AndAlso parts(3).EndsWith(".jpg") Then
            ' A picture: the file of that picID in any album.
            Dim found() As String = Directory.GetFiles(root, parts(3), SearchOption.AllDirectories)
            If found.Length = 0 Then
                response.StatusCode = 404
                Return
            End If
            Dim bytes() As Byte = File.ReadAllBytes(found(0))
            response.ContentType = "image/jpeg"
            response.ContentLength64 = bytes.Length
            response.OutputStream.Write(bytes, 0, bytes.Length)
            Return
        ElseIf parts.Length = 4 AndAlso parts(1) = "tupian" AndAlso parts(2) = "view" Then
            ' A page of the forum's album list.
            body.AppendLine("var forumName = """ & parts(0) & """;")
            Dim forum As String = Path.Combine(root, parts(0))
            For Each album As String In OnPage(Names(forum, True), parts(3))
                body.AppendLine("albumName:""" & album & """,")
                body.AppendLine("albumPicNum:""" & Names(Path.Combine(forum, album), False).Length & """,")
            Next
        ElseIf parts.Length = 5 AndAlso parts(1) = "tupian" AndAlso parts(2) = "getalbum" Then
            ' A page of one album's pictures.
            For Each picture As String In OnPage(Names(Path.Combine(root, parts(0), parts(3)), False), parts(4))
                body.AppendLine("picID: '" & Path.GetFileNameWithoutExtension(picture) & "',")
            Next
        End If
        Dim text() As Byte = Encoding.UTF8.GetBytes(body.ToString())
        response.ContentType = "text/html; charset=utf-8"
        response.ContentLength64 = text.Length
        response.OutputStream.Write(text, 0, text.Length)
    End Sub

    ''' <summary>The albums (folders) or pictures (.jpg files) in a folder, in name order; none if it is missing.</summary>
    Private Function Names(ByVal folder As String, ByVal albums As Boolean) As String()
        If Not Directory.Exists(folder) Then Return New String() {}
        Dim found() As String = If(albums, Directory.GetDirectories(folder), Directory.GetFiles(folder, "*.jpg"))
        For i As Integer = 0 To found.Length - 1
            found(i) = Path.GetFileName(found(i))
        Next
        Array.Sort(found, StringComparer.Ordinal)
        Return found
    End Function

    ''' <summary>The names on a page, counted from 1; none past the end or for a page that is no number.</summary>
    Private Function OnPage(ByVal all() As String, ByVal page As String) As IEnumerable(Of String)
        Dim number As Integer
        If Not Integer.TryParse(page, number) OrElse number < 1 Then Return New String() {}
        Return all.Skip((number - 1) * PageSize).Take(PageSize)
    End Function

End Module
