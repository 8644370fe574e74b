' Stand-in for the servers that Form1 reaches, which can't be had here: the licence server
' (license.example, auth.example), which always refuses, and the shopping site's search and review
' pages (search.rakuten.co.jp, review.rakuten.co.jp), served from catalogue.txt beside it.
' It listens on 127.0.0.1 only, on the port given as its argument; the program reaches it by the
' setting http_proxy=http://127.0.0.1:<port>, so each request line holds the page's absolute URL.

Module Server
    Const PageSize As Integer = 2
    ' The products in catalogue order: "<shop>/<item>", name, "販売終了" or "", and reviews.
    ReadOnly products As New List(Of (Key As String, Name As String, Status As String, Reviews As List(Of String)))

    Sub Main(args() As String)
        For Each line In IO.File.ReadAllLines(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "catalogue.txt"))
            If line.StartsWith(vbTab) Then
                products.Last().Reviews.Add(line.Substring(1))
            ElseIf line <> "" AndAlso Not line.StartsWith("#") Then
                Dim fields = (line & vbTab).Split(vbTab)
                products.Add((fields(0), fields(1), fields(2), New List(Of String)))
            End If
        Next
        Dim listener As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        listener.Start()
        Do
            Using client = listener.AcceptTcpClient(), stream = client.GetStream()
                Dim reader As New IO.StreamReader(stream, Encoding.ASCII)
                Dim url As New Uri(reader.ReadLine().Split(" "c)(1))
                Do While reader.ReadLine() <> ""
                Loop
                Dim status = "200 OK", charset = "utf-8", body = ""
                Dim path = url.AbsolutePath.Split("/"c)
                Select Case url.Host
                    Case "license.example", "auth.example"
                        charset = "shift_jis"
                        body = "ng"
                    Case "search.rakuten.co.jp"
                        ' /search/mall/<keyword>/-/f.1-p.<n>-s.5-...
                        Dim keyword = HttpUtility.UrlDecode(path(3))
                        Dim page = CInt(Regex.Match(path(5), "-p\.(\d+)-").Groups(1).Value)
                        For Each found In products.Where(Function(p) p.Name.Contains(keyword)).Skip((page - 1) * PageSize).Take(PageSize)
                            body &= "<input type=""checkbox"" name=""itemCompare"" value=""1/" & found.Key & found.Status & """ id=""" & products.IndexOf(found) & """>" & found.Name & vbLf
                        Next
                    Case "review.rakuten.co.jp"
                        ' /item/1/<shop>_<item>/<n>.1/
                        charset = "euc-jp"
                        Dim key = path(3).Replace("_", "/")
                        Dim page = CInt(path(4).Split("."c)(0))
                        Dim product = products.FirstOrDefault(Function(p) p.Key = key)
                        If product.Key Is Nothing Then
                            status = "404 Not Found"
                        Else
                            For Each review In product.Reviews.Skip((page - 1) * PageSize).Take(PageSize)
                                body &= "<dd class=""text"">" & review & "</dd>" & vbLf
                            Next
                        End If
                    Case Else
                        status = "404 Not Found"
                End Select
                Dim bytes = Encoding.GetEncoding(charset).GetBytes(body)
                Dim head = Encoding.ASCII.GetBytes("HTTP/1.1 " & status & vbCrLf & "Content-Type: text/html; charset=" & charset & vbCrLf &
                                                         "Content-Length: " & bytes.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
                stream.Write(head, 0, head.Length)
                stream.Write(bytes, 0, bytes.Length)
            End Using
        Loop
    End Sub
End Module
