' mobigen.exe の代役(スタンドイン)。Mobipocketの変換ツールはWindows用でここでは手に入らないため、
' frmMain.ExecMobigenが呼ぶ「mobigen.exe metadata.opf -c1 -unicode」の分だけを行う。
' OPFのdc:title・manifest・spineを読み、spineの順に各ページの<body>の中身をつないで、
' OPFと同じ名前の.mobi(PalmDB BOOK/MOBI、無圧縮、4096バイトずつの本文レコード)を書く。
' 圧縮(-c1は受け付けるだけ)・画像・目次・EXTHなど、本物のその他の働きはない。
Module mobigen
    Const RECORD_SIZE As Integer = 4096
    Const MOBI_HEADER_LENGTH As Integer = 232

    Function Main(ByVal args() As String) As Integer
        Dim opf As String = ""
        Dim bUnicode As Boolean = False
        For Each a As String In args
            If a.ToLower = "-unicode" Then
                bUnicode = True
            ElseIf Not a.StartsWith("-") And opf = "" Then
                opf = Path.GetFullPath(a)
            End If
        Next
        If opf = "" Then
            Console.WriteLine("使い方: mobigen 書籍.opf [-c1] [-unicode]")
            Return 1
        End If
        Try
            Dim enc As Encoding = Encoding.GetEncoding(1252)
            If bUnicode Then enc = New UTF8Encoding(False)
            Dim title As String = ""
            Dim text As String = ReadOpf(opf, title)
            WriteMobi(Path.ChangeExtension(opf, ".mobi"), title, enc.GetBytes(text), enc, bUnicode)
        Catch ex As Exception
            Console.WriteLine("エラー: " & ex.Message)
            Return 1
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' OPFの書名を title に入れ、spineの順に各ページの&lt;body&gt;の中身を改ページでつないだ本文を返す
    ''' </summary>
    Function ReadOpf(ByVal opf As String, ByRef title As String) As String
        Dim doc As New XmlDocument
        doc.Load(opf)
        Dim ns As New XmlNamespaceManager(doc.NameTable)
        ns.AddNamespace("opf", "http://www.idpf.org/2007/opf")
        ns.AddNamespace("dc", "http://purl.org/dc/elements/1.1/")
        Dim t As XmlNode = doc.SelectSingleNode("//dc:title", ns)
        If t IsNot Nothing Then title = t.InnerText
        Dim items As New Dictionary(Of String, String)
        For Each item As XmlElement In doc.SelectNodes("//opf:manifest/opf:item", ns)
            items(item.GetAttribute("id")) = item.GetAttribute("href")
        Next
        Dim pages As New List(Of String)
        For Each ref As XmlElement In doc.SelectNodes("//opf:spine/opf:itemref", ns)
            Dim page As String = File.ReadAllText(Path.Combine(Path.GetDirectoryName(opf), items(ref.GetAttribute("idref"))), Encoding.UTF8)
            Dim s As Integer = page.IndexOf(">", page.IndexOf("<body", StringComparison.Ordinal), StringComparison.Ordinal) + 1
            pages.Add(page.Substring(s, page.LastIndexOf("</body>", StringComparison.Ordinal) - s))
        Next
        Return "<html><head></head><body>" & String.Join("<mbp:pagebreak/>", pages) & "</body></html>"
    End Function

    ''' <summary>
    ''' PalmDBとして書く: ヘッダ78バイト、レコード表、2バイトの隙間、レコード0(PalmDOC+MOBIヘッダ+書名)、本文レコード
    ''' </summary>
    Sub WriteMobi(ByVal mobi As String, ByVal title As String, ByVal text() As Byte, ByVal enc As Encoding, ByVal bUnicode As Boolean)
        Dim count As Integer = (text.Length + RECORD_SIZE - 1) \ RECORD_SIZE
        Dim records As New List(Of Byte())
        records.Add(Record0(text.Length, count, enc.GetBytes(title), bUnicode))
        For i As Integer = 0 To count - 1
            Dim r(Math.Min(RECORD_SIZE, text.Length - i * RECORD_SIZE) - 1) As Byte
            Array.Copy(text, i * RECORD_SIZE, r, 0, r.Length)
            records.Add(r)
        Next

        Dim head(78 + 8 * records.Count + 2 - 1) As Byte
        ' 名前は31バイトまで(文字の途中では切らない)、残りは0
        Dim name As String = title
        Do While enc.GetByteCount(name) > 31
            name = name.Substring(0, name.Length - 1)
        Loop
        enc.GetBytes(name, 0, name.Length, head, 0)
        Dim now As Long = CLng((DateTime.UtcNow - New DateTime(1904, 1, 1)).TotalSeconds)
        Poke(head, 36, now, 4) '作成日時
        Poke(head, 40, now, 4) '更新日時
        Encoding.ASCII.GetBytes("BOOKMOBI", 0, 8, head, 60)
        Poke(head, 68, records.Count, 4) 'uniqueIDseed
        Poke(head, 76, records.Count, 2)
        Dim offset As Integer = head.Length
        For i As Integer = 0 To records.Count - 1
            Poke(head, 78 + 8 * i, offset, 4)
            Poke(head, 78 + 8 * i + 4, i, 4) '属性0とuniqueID
            offset += records(i).Length
        Next
        Using fs As FileStream = File.Create(mobi)
            fs.Write(head, 0, head.Length)
            For Each r As Byte() In records
                fs.Write(r, 0, r.Length)
            Next
        End Using
    End Sub

    ''' <summary>
    ''' レコード0: PalmDOCヘッダ(16バイト)、MOBIヘッダ、その後に書名
    ''' </summary>
    Function Record0(ByVal textLength As Integer, ByVal count As Integer, ByVal fullName() As Byte, ByVal bUnicode As Boolean) As Byte()
        Dim nameOffset As Integer = 16 + MOBI_HEADER_LENGTH
        Dim r(((nameOffset + fullName.Length + 2 + 3) \ 4) * 4 - 1) As Byte
        Poke(r, 0, 1, 2) '圧縮なし
        Poke(r, 4, textLength, 4)
        Poke(r, 8, count, 2)
        Poke(r, 10, RECORD_SIZE, 2)
        Encoding.ASCII.GetBytes("MOBI", 0, 4, r, 16)
        Poke(r, 20, MOBI_HEADER_LENGTH, 4)
        Poke(r, 24, 2, 4) '書籍
        Poke(r, 28, If(bUnicode, 65001, 1252), 4)
        Poke(r, 32, New Random().Next(), 4)
        Poke(r, 36, 6, 4) 'ファイルのバージョン
        For i As Integer = 40 To 76 Step 4
            Poke(r, i, &HFFFFFFFFL, 4) '索引なし
        Next
        Poke(r, 80, count + 1, 4) '本文の次のレコード
        Poke(r, 84, nameOffset, 4)
        Poke(r, 88, fullName.Length, 4)
        Poke(r, 104, 6, 4) '読むのに要るバージョン
        Poke(r, 108, &HFFFFFFFFL, 4) '画像なし
        Poke(r, 192, 1, 2) '本文の最初のレコード
        Poke(r, 194, count, 2) '本文の最後のレコード
        Poke(r, 244, &HFFFFFFFFL, 4) 'INDXなし
        Array.Copy(fullName, 0, r, nameOffset, fullName.Length)
        Return r
    End Function

    ''' <summary>
    ''' v を size バイトのビッグエンディアンで b(pos) から書く
    ''' </summary>
    Sub Poke(ByVal b() As Byte, ByVal pos As Integer, ByVal v As Long, ByVal size As Integer)
        For i As Integer = 0 To size - 1
            b(pos + i) = CByte((v >> (8 * (size - 1 - i))) And &HFF)
        Next
    End Sub
End Module
