' Webの代役: 127.0.0.1の指定ポートだけで待つHTTPプロキシ。
' GET http://host/path は stubs/web/site/host/path のファイルを返し(無ければ404)、
' POST /MAService/V1/parse (読みのサービス) は mecab の解析結果をXMLで返す。
' 起動: mono webstub.exe ポート [siteフォルダ]
Module WebStub
    Dim Site As String

    Sub Main(ByVal args() As String)
        Site = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "site")
        If args.Length > 1 Then Site = args(1)
        ' MonoのHttpListenerは他ホスト宛て(プロキシ形式)の要求を400で断り、ワイルドカードでは
        ' 全アドレスで待つため、127.0.0.1だけで待つTcpListenerで受ける
        Dim listener As New Sockets.TcpListener(IPAddress.Loopback, CInt(args(0)))
        listener.Start()
        Console.WriteLine("listening 127.0.0.1:" & args(0))
        Do
            Using client As Sockets.TcpClient = listener.AcceptTcpClient()
                Try
                    Answer(client.GetStream())
                Catch ex As Exception
                    Console.WriteLine(ex.Message)
                End Try
            End Using
        Loop
    End Sub

    ''' <summary>
    ''' 要求行とヘッダーを読み、Content-Lengthの分だけ本文を読んで一つ答え、接続を閉じる
    ''' </summary>
    Sub Answer(ByVal st As Stream)
        Dim head As New List(Of String)
        Dim line As String = ReadLine(st)
        Dim length As Integer = 0
        Do While line <> ""
            head.Add(line)
            ' Only a body announced by Content-Length is read; a request body sent with chunked
            ' transfer coding, which HTTP/1.1 servers accept, is left unread and treated as empty
            ' here.
            If LCase(line).StartsWith("content-length:") Then length = CInt(line.Substring(15).Trim)
            line = ReadLine(st)
        Loop
        If String.Join(vbLf, head.ToArray).ToLower.Contains("expect: 100-continue") Then
            st.Write(Encoding.ASCII.GetBytes("HTTP/1.1 100 Continue" & vbCrLf & vbCrLf), 0, 25)
        End If
        Dim req() As String = head(0).Split(" "c)
        Dim body(length - 1) As Byte
        Dim n As Integer = 0
        Do While n < length
            Dim r As Integer = st.Read(body, n, length - n)
            If r = 0 Then Exit Do
            n += r
        Loop
        Console.WriteLine(req(0) & " " & req(1))
        Dim url As New Uri(req(1), UriKind.RelativeOrAbsolute)
        If Not url.IsAbsoluteUri Then url = New Uri("http://localhost" & req(1))
        If req(0) = "POST" And url.AbsolutePath = "/MAService/V1/parse" Then
            Dim sentence As String = ""
            For Each kv As String In Encoding.UTF8.GetString(body).Split("&"c)
                If kv.StartsWith("sentence=") Then sentence = Uri.UnescapeDataString(kv.Substring(9).Replace("+", " "))
            Next
            Send(st, "200 OK", "text/xml; charset=UTF-8", Encoding.UTF8.GetBytes(Parse(sentence)))
            Return
        End If
        Dim file As String = Path.Combine(Site, url.Host, Uri.UnescapeDataString(url.AbsolutePath).TrimStart("/"c))
        If Not IO.File.Exists(file) Then
            Send(st, "404 Not Found", "text/plain", Encoding.ASCII.GetBytes("404 Not Found"))
            Return
        End If
        Dim types As New Dictionary(Of String, String) From {
            {".html", "text/html"}, {".xml", "application/rss+xml"}, {".zip", "application/zip"},
            {".png", "image/png"}, {".jpg", "image/jpeg"}, {".txt", "text/plain"}}
        Dim ext As String = LCase(Path.GetExtension(file))
        Send(st, "200 OK", If(types.ContainsKey(ext), types(ext), "application/octet-stream"), IO.File.ReadAllBytes(file))
    End Sub

    Function ReadLine(ByVal st As Stream) As String
        Dim bytes As New List(Of Byte)
        Do
            Dim b As Integer = st.ReadByte()
            If b < 0 Or b = 10 Then Exit Do
            If b <> 13 Then bytes.Add(CByte(b))
        Loop
        Return Encoding.ASCII.GetString(bytes.ToArray)
    End Function

    Sub Send(ByVal st As Stream, ByVal status As String, ByVal type As String, ByVal data() As Byte)
        ' Each connection carries one request and one answer, and the reply says Connection:
        ' close, whereas HTTP/1.1 lets a client keep a connection open for further requests.
        Dim head As String = "HTTP/1.1 " & status & vbCrLf & "Content-Type: " & type & vbCrLf &
            "Content-Length: " & data.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf
        Dim h() As Byte = Encoding.ASCII.GetBytes(head)
        st.Write(h, 0, h.Length)
        st.Write(data, 0, data.Length)
        st.Flush()
    End Sub

    ''' <summary>
    ''' mecab(IPA辞書)で文を語に分け、語ごとに表層形と読み(ひらがな)を返す。読みの無い語は表層形のまま
    ''' </summary>
    Function Parse(ByVal sentence As String) As String
        Dim psi As New Diagnostics.ProcessStartInfo("mecab")
        psi.UseShellExecute = False
        psi.RedirectStandardInput = True
        psi.RedirectStandardOutput = True
        psi.StandardOutputEncoding = Encoding.UTF8
        Dim p As Diagnostics.Process = Diagnostics.Process.Start(psi)
        Dim w As New StreamWriter(p.StandardInput.BaseStream, New UTF8Encoding(False))
        w.Write(sentence.Replace(vbCr, " ").Replace(vbLf, " ") & vbLf)
        w.Close()
        Dim sb As New StringBuilder("<?xml version=""1.0"" encoding=""UTF-8""?><ResultSet><ma_result><word_list>")
        Do
            Dim line As String = p.StandardOutput.ReadLine()
            If line Is Nothing Then Exit Do
            If Not line.Contains(vbTab) Then Continue Do
            Dim cols() As String = line.Split(vbTab)
            Dim surface As String = cols(0)
            Dim f() As String = cols(1).Split(","c)
            Dim reading As String = surface
            If f.Length > 7 AndAlso f(7) <> "*" Then reading = f(7)
            Dim hira As New StringBuilder
            For Each c As Char In reading
                If c >= "ァ"c And c <= "ヶ"c Then c = ChrW(AscW(c) - &H60)
                hira.Append(c)
            Next
            sb.Append("<word><surface>" & Security.SecurityElement.Escape(surface) & "</surface><reading>" &
                      Security.SecurityElement.Escape(hira.ToString) & "</reading></word>")
        Loop
        p.WaitForExit()
        Return sb.Append("</word_list></ma_result></ResultSet>").ToString
    End Function
End Module
