' 書庫(zip/lzh/7z/rar)を開く・挿絵・ePub保存・青空・全・引数二つの一括変換
Public Class ArcTests
    Private ReadOnly Neko() As String = {"吾輩は猫である", "夏目漱石", "", "　吾輩《わがはい》は猫である。", "［＃挿絵（fig01.png、横64×縦32）入る］", "［＃改ページ］", "　名前はまだ無い。"}

    ''' <summary>dirの中のfilesを書庫にする zip/7zは7z、lzhはlha、rarはRAR 4の無圧縮ブロックを組み立てる</summary>
    Friend Function MakeArc(ByVal dir As String, ByVal name As String, ByVal ParamArray files() As String) As String
        Dim arc As String = Path.Combine(dir, name)
        Select Case Path.GetExtension(name)
            Case ".rar"
                Dim ms As New MemoryStream
                ' A RAR 4 archive opens with this fixed seven-byte marker, followed by a header
                ' block with six zero bytes of body.
                ms.Write(New Byte() {&H52, &H61, &H72, &H21, &H1A, 7, 0}, 0, 7)
                RarBlock(ms, &H73, 0, New Byte(5) {})
                For Each f As String In files
                    Dim d() As Byte = File.ReadAllBytes(Path.Combine(dir, f))
                    ' The stored name uses backslashes, so an entry such as img/fig01.png is
                    ' written as img\fig01.png.
                    Dim n() As Byte = Encoding.ASCII.GetBytes(f.Replace("/", "\"))
                    Dim b As New MemoryStream
                    Dim w As New BinaryWriter(b)
                    ' BinaryWriter writes little-endian. Packed and unpacked sizes are both the
                    ' data length because the data follows the header as is, uncompressed. The
                    ' body is 4+4+1+4+4+1+1+2+4 = 25 bytes plus the name, so neko.txt (8 bytes)
                    ' gives a 33-byte body and a 40-byte header.
                    w.Write(d.Length) : w.Write(d.Length) : w.Write(CByte(2)) : w.Write(Crc32(d))
                    w.Write(&H5A8F0000) : w.Write(CByte(20)) : w.Write(CByte(&H30)) : w.Write(CShort(n.Length)) : w.Write(&H20) : w.Write(n)
                    ' The file data is written straight after its header block, and the end block
                    ' closes the archive.
                    RarBlock(ms, &H74, &H8000US, b.ToArray)
                    ms.Write(d, 0, d.Length)
                Next
                RarBlock(ms, &H7B, &H4000US, New Byte() {})
                File.WriteAllBytes(arc, ms.ToArray)
            Case ".lzh"
                Run(dir, "lha", "aq " & name & " " & String.Join(" ", files))
            Case Else
                ' The -t switch takes the last three characters of the name with any leading dot
                ' removed: a.zip gives zip and a.7z gives 7z.
                Run(dir, "7z", "a -bd -t" & name.Substring(name.Length - 3).TrimStart("."c) & " " & name & " " & String.Join(" ", files))
        End Select
        Return arc
    End Function

    ''' <summary>
    ''' The block is laid out as CRC (2 bytes), type (1), flags (2), size (2), then the body, so the
    ''' size is 7 plus the body length: the empty end block has size 7. The CRC covers everything
    ''' after the CRC field and is cut to its low 16 bits.
    ''' </summary>
    Private Sub RarBlock(ByVal ms As MemoryStream, ByVal type As Byte, ByVal flags As UShort, ByVal body() As Byte)
        Dim h As New List(Of Byte) From {type}
        h.AddRange(BitConverter.GetBytes(flags))
        h.AddRange(BitConverter.GetBytes(CShort(7 + body.Length)))
        h.AddRange(body)
        ms.Write(BitConverter.GetBytes(CUShort(Crc32(h.ToArray) And &HFFFFUI)), 0, 2)
        ms.Write(h.ToArray, 0, h.Count)
    End Sub

    ''' <summary>CRC-32 RARの見出しはその下位16ビット</summary>
    Private Function Crc32(ByVal d() As Byte) As UInteger
        ' This is the usual reflected CRC-32 with polynomial EDB88320, starting from all ones and
        ' inverted at the end, so an empty array gives 0.
        Dim c As UInteger = &HFFFFFFFFUI
        For Each x As Byte In d
            c = c Xor x
            For k As Integer = 1 To 8
                c = If((c And 1UI) <> 0, (c >> 1) Xor &HEDB88320UI, c >> 1)
            Next
        Next
        Return c Xor &HFFFFFFFFUI
    End Function

    Private Sub Run(ByVal dir As String, ByVal exe As String, ByVal args As String)
        Dim p As Process = Process.Start(New ProcessStartInfo(exe, args) With {.WorkingDirectory = dir, .UseShellExecute = False, .RedirectStandardOutput = True})
        ' Standard output is read to the end before waiting, so a child process that fills the
        ' pipe cannot block. The exit-code assert fails the test if the archive tool fails.
        p.StandardOutput.ReadToEnd()
        p.WaitForExit()
        Assert.Equal(0, p.ExitCode)
    End Sub

    ''' <summary>単色の絵を書く</summary>
    Private Sub Picture(ByVal file As String, ByVal w As Integer, ByVal h As Integer, ByVal c As Color)
        Using b As New Bitmap(w, h), gr As Graphics = Graphics.FromImage(b)
            gr.Clear(c)
            b.Save(file, Imaging.ImageFormat.Png)
        End Using
    End Sub

    ''' <summary>ePubの中身 名前→バイト列</summary>
    Private Function Entries(ByVal epub As String) As Dictionary(Of String, Byte())
        ' Each entry is read whole into memory. A later entry with the same full name overwrites
        ' an earlier one.
        Dim ret As New Dictionary(Of String, Byte())
        Using z As ZipArchive = ZipFile.OpenRead(epub)
            For Each e As ZipArchiveEntry In z.Entries
                Dim ms As New MemoryStream
                e.Open().CopyTo(ms)
                ret(e.FullName) = ms.ToArray
            Next
        End Using
        Return ret
    End Function

    Private Function Save(ByVal f As frmMain, ByVal dir As String) As Dictionary(Of String, Byte())
        Dim epub As String = Path.Combine(dir, "out.epub")
        ' The earlier out.epub is deleted first, so the entries read afterwards come only from
        ' this save, even when one test saves the same form twice.
        If File.Exists(epub) Then File.Delete(epub)
        f.SaveEPubAndMobi(epub, "吾輩は猫である", "夏目漱石", Nothing, Nothing, False)
        ' After saving, the working folder ePubTemp under the application path must be gone.
        Assert.False(Directory.Exists(Path.Combine(g.GetAppPath(), "ePubTemp")))
        Return Entries(epub)
    End Function

    Private Function Text(ByVal e As Dictionary(Of String, Byte()), ByVal name As String) As String
        Return Encoding.UTF8.GetString(e(name))
    End Function

    <Fact>
    Public Sub OpenArchiveOfEachFormatReadsItsText()
        Dim dir As String = NewDir()
        WriteSJis(Path.Combine(dir, "neko.txt"), Neko)
        For Each name As String In {"a.zip", "a.lzh", "a.7z", "a.rar"}
            Dim f As frmMain = NewMain()
            ' The ruby notation 吾輩《わがはい》 in the text must come through as HTML ruby for every
            ' archive format, and the text after the page break must be there too.
            Assert.True(f.SetInputFile(MakeArc(dir, name, "neko.txt"), f.txtText), name)
            Assert.Contains("吾輩</rb><rp>(</rp><rt>わがはい</rt><rp>)</rp></ruby>は猫である。", f.txtText.Text)
            Assert.Contains("名前はまだ無い。", f.txtText.Text)
        Next
        File.WriteAllText(Path.Combine(dir, "readme.md"), "x")
        Dim con As New StringWriter, old As TextWriter = Console.Out
        Console.SetOut(con)
        Try
            Dim f As frmMain = NewMain()
            ' In batch mode the message is expected on the console, which is why the console is
            ' captured. The console and bBatch are restored in Finally, so a failing assert does
            ' not leave the shared g state changed for other tests.
            g.bBatch = True
            Assert.False(f.SetInputFile(MakeArc(dir, "none.zip", "readme.md"), f.txtText))
        Finally
            Console.SetOut(old)
            g.bBatch = False
        End Try
        Assert.Contains("選択した圧縮ファイルにテキストが見つかりませんでした。", con.ToString)
    End Sub

    <Fact>
    Public Sub IllustrationIsTakenFromTheArchiveAndFromTheFolderOfTheText()
        Dim dir As String = NewDir()
        Directory.CreateDirectory(Path.Combine(dir, "img"))
        Picture(Path.Combine(dir, "img/fig01.png"), 64, 32, Color.Red)
        ' The picture is placed both in img and next to the text. The loop opens it once from a
        ' zip and once from the plain text file, and both must give the same resources entry.
        File.Copy(Path.Combine(dir, "img/fig01.png"), Path.Combine(dir, "fig01.png"))
        WriteSJis(Path.Combine(dir, "neko.txt"), Neko)
        For Each input As String In {MakeArc(dir, "a.zip", "neko.txt", "img/fig01.png"), Path.Combine(dir, "neko.txt")}
            Dim f As frmMain = NewMain()
            Assert.True(f.SetInputFile(input, f.txtText))
            Dim e As Dictionary(Of String, Byte()) = Save(f, dir)
            ' The PNG named fig01.png in the text ends up as img0001.jpg, with the width and
            ' height given in the notation, 64 and 32.
            Assert.True(e.ContainsKey("content/resources/img0001.jpg"), input)
            Assert.Contains("<p class=""center""><img src=""resources/img0001.jpg"" width=""64"" height=""32"" /></p>", Text(e, "content/index_0000.xhtml"))
            Assert.Contains("href=""content/resources/img0001.jpg"" media-type=""image/jpeg""", Text(e, "metadata.opf"))
        Next
    End Sub

    <Fact>
    Public Sub SaveWritesTheEPubWithEveryCharacter()
        Dim dir As String = NewDir()
        Dim f As frmMain = NewMain()
        Assert.True(f.SetInputFile(WriteSJis(Path.Combine(dir, "neko.txt"), "吾輩は猫である", "夏目漱石", "", "　吾輩は猫である。", "　名前はまだ無い。"), f.txtText))
        Dim e As Dictionary(Of String, Byte()) = Save(f, dir)
        ' Sorting with an ordinal comparer makes the order of the expected list fixed. The book
        ' must hold exactly these six entries, with no image entries and only one page.
        Assert.Equal({"META-INF/container.xml", "content/index_0000.xhtml", "content/resources/index_0.css", "metadata.opf", "mimetype", "toc.ncx"}, e.Keys.OrderBy(Function(k) k, StringComparer.Ordinal).ToArray)
        Assert.StartsWith("application/epub+zip", Text(e, "mimetype"))
        Assert.Contains("full-path=""metadata.opf""", Text(e, "META-INF/container.xml"))
        Assert.Contains("<dc:title>吾輩は猫である</dc:title>", Text(e, "metadata.opf"))
        Assert.Contains("<content src=""content/index_0000.xhtml""/>", Text(e, "toc.ncx"))
        Dim page As String = Text(e, "content/index_0000.xhtml")
        Assert.Contains("<p>夏目漱石</p>", page)
        Assert.Contains("<p>　吾輩は猫である。</p>", page)
        Assert.Contains("<p>　名前はまだ無い。</p>", page)
        ' & や < を含む名前もXMLとして読め、unique-identifier は識別子の id を指す
        Dim amp As String = Path.Combine(dir, "amp.epub")
        ' Title and author containing & and < must be escaped. Parsing metadata.opf and the page
        ' as XML would throw otherwise, and the parsed values must come back unescaped.
        f.SaveEPubAndMobi(amp, "猫 & 犬 <上>", "夏目 & 正岡", Nothing, Nothing, False)
        e = Entries(amp)
        Dim opf As Xml.Linq.XDocument = Xml.Linq.XDocument.Parse(Text(e, "metadata.opf"))
        Dim dc As Xml.Linq.XNamespace = "http://purl.org/dc/elements/1.1/"
        Assert.Equal({"猫 & 犬 <上>", "夏目 & 正岡"}, {opf.Descendants(dc + "title").Single.Value, opf.Descendants(dc + "creator").Single.Value})
        Assert.Equal(opf.Root.Attribute("unique-identifier").Value, opf.Descendants(dc + "identifier").First.Attribute("id").Value)
        Assert.Equal("猫 & 犬 <上>", Xml.Linq.XDocument.Parse(Text(e, "content/index_0000.xhtml")).Descendants.First(Function(x) x.Name.LocalName = "title").Value)
    End Sub

    <Fact>
    Public Sub NotesAreWrittenAsWellFormedPages()
        Dim dir As String = NewDir()
        Picture(Path.Combine(dir, "fig3.png"), 64, 32, Color.Red)
        Picture(Path.Combine(dir, "fig4.png"), 64, 32, Color.Blue)
        Dim f As frmMain = NewMain()
        Assert.True(f.SetInputFile(WriteSJis(Path.Combine(dir, "neko.txt"), "吾輩は猫である", "夏目漱石", "", "　猫が好き［＃「猫が好き」に傍点］。",
            "［＃ここから２字下げ、折り返して３字下げ］", "　折り返す段落。", "［＃ここで字下げ終わり］",
            "三枚目。［＃挿絵（fig3.png、横64×縦32）入る］", "四枚目。<img src=""fig4.png"">", "［＃挿絵（none.png）入る］"), f.txtText))
        Dim e As Dictionary(Of String, Byte()) = Save(f, dir)
        Dim pages As New StringBuilder
        For Each k As String In e.Keys.Where(Function(n) n.StartsWith("content/index_"))
            ' XDocument.Parse throws on a page that is not well-formed XML, so this loop checks
            ' every page, whatever the page breaks turn out to be.
            Xml.Linq.XDocument.Parse(Text(e, k))
            pages.Append(Text(e, k))
        Next
        Dim all As String = pages.ToString
        ' Emphasis dots appear as ruby with ・ over each single character, from 猫 through き.
        Assert.Contains("<p>　<ruby><rb>猫</rb><rp>(</rp><rt>・</rt><rp>)</rp></ruby><ruby><rb>が</rb>", all)
        Assert.Contains("<ruby><rb>き</rb><rp>(</rp><rt>・</rt><rp>)</rp></ruby>。</p>", all)
        Assert.Contains("<p class=""left2"">　折り返す段落。</p>", all)
        Assert.Contains("<p>三枚目。</p>", all)
        Assert.Contains("<p>四枚目。</p>", all)
        ' img0002.jpg shows that both pictures are taken, the one from the notation and the one
        ' from the HTML img tag. The missing none.png leaves only its file name as text.
        Assert.True(e.ContainsKey("content/resources/img0002.jpg"))
        Assert.Contains("<p>none.png</p>", all)
        Assert.Contains("  margin-right: 0em;", Text(e, "content/resources/index_0.css"))
    End Sub

    ''' <summary>入力フォルダ(サブフォルダに_rubyのzip、直下にもう一つのzip)を青空・全で変換し、出力フォルダを返す</summary>
    Private Function RunAozoraZen(ByVal bMobi As Boolean) As String
        ' The ruby zip is built in in and then moved into in\sub. neko_2.zip stays directly in in
        ' and must not be converted, as the log check in the next test shows.
        Dim dir As String = NewDir(), inDir As String = Path.Combine(dir, "in"), outDir As String = Path.Combine(dir, "out")
        Directory.CreateDirectory(Path.Combine(inDir, "sub"))
        Directory.CreateDirectory(outDir)
        WriteSJis(Path.Combine(inDir, "neko.txt"), Neko)
        File.Move(MakeArc(inDir, "neko_ruby_1.zip", "neko.txt"), Path.Combine(inDir, "sub", "neko_ruby_1.zip"))
        MakeArc(inDir, "neko_2.zip", "neko.txt")
        Dim z As frmAozoraZen = NewZen()
        g.Ini.OutputZenPath = outDir
        g.Ini.bMobi = bMobi
        ' The Shift-JIS log is closed by Using before the output folder is returned, so the
        ' callers can read it.
        Using log As New StreamWriter(Path.Combine(outDir, "log.txt"), False, SJis)
            z.ExecAozoraZen(log, inDir, True)
        End Using
        Return outDir
    End Function

    ''' <summary>メインウィンドウを持ち主にした青空・全(ShowDlgの代わり)</summary>
    Private Function NewZen() As frmAozoraZen
        Dim z As New frmAozoraZen
        ' GetField returns Nothing if the private field mOwner is renamed, and SetValue then
        ' throws. The field has to be set because ShowDlg is not called here.
        GetType(frmAozoraZen).GetField("mOwner", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(z, NewMain())
        Return z
    End Function

    <Fact>
    Public Sub AozoraZenConvertsEveryRubyZipIntoItsAuthorFolder()
        Dim outDir As String = RunAozoraZen(False)
        Assert.Equal({Path.Combine(outDir, "夏目漱石", "[夏目漱石] 吾輩は猫である.ePub")}, Directory.GetFiles(Path.Combine(outDir, "夏目漱石")))
        ' The text has a page break, so the line after it is on the second page, index_0001.
        Assert.Contains("<p>　名前はまだ無い。</p>", Text(Entries(Directory.GetFiles(Path.Combine(outDir, "夏目漱石"))(0)), "content/index_0001.xhtml"))
        Dim l As String = File.ReadAllText(Path.Combine(outDir, "log.txt"), SJis)
        Assert.Contains("選択圧縮ファイル=neko.txt", l)
        Assert.Contains("出力ファイル:[夏目漱石] 吾輩は猫である.ePub", l)
        Assert.DoesNotContain("neko_2.zip", l)
    End Sub

    <Fact>
    Public Sub AozoraZenNamesMobiBooksMobi()
        Dim books() As String = Directory.GetFiles(Path.Combine(RunAozoraZen(True), "夏目漱石"))
        Assert.Equal("[夏目漱石] 吾輩は猫である.mobi", Path.GetFileName(books.Single))
        ' Bytes 60 to 67 of a Palm database header hold the type and creator, BOOKMOBI for a
        ' Mobipocket book.
        Assert.Equal("BOOKMOBI", Encoding.ASCII.GetString(File.ReadAllBytes(books(0)), 60, 8))
    End Sub

    <Fact>
    Public Sub AozoraZenRunEndsAtAFolderItCannotRead()
        Dim outDir As String = NewDir()
        Dim f As frmMain = NewMain()
        g.Ini.OutputZenPath = outDir
        ' The input folder does not exist, so the run has nothing it can read.
        g.Ini.InputZenPath = Path.Combine(outDir, "none")
        Dim z As New frmAozoraZen
        ' The click happens once the dialog is shown, inside the Using scope of the timer from
        ' CloseMessageBoxes, so the run starts with the dialog open and ShowDlg can return.
        AddHandler z.Shown, Sub()
                                Using t As Windows.Forms.Timer = CloseMessageBoxes()
                                    z.btnExec.PerformClick()
                                End Using
                            End Sub
        Assert.False(z.ShowDlg(f))
        Assert.True(z.btnInput.Enabled)
        ' Opening with FileShare.None needs log.txt to exist and not be held open by the run. This
        ' checks that the log was created and then closed.
        Using log As New FileStream(Path.Combine(outDir, "log.txt"), FileMode.Open, FileAccess.ReadWrite, FileShare.None)
        End Using
    End Sub

    <Fact>
    Public Sub MainWithTwoArgumentsConvertsTheFirstTextOfTheArchive()
        Dim dir As String = NewDir()
        WriteSJis(Path.Combine(dir, "a.txt"), "三四郎", "夏目漱石", "", "　うとうととして目が覚めると女は何時の間にか、隣の爺さんと話を始めている。")
        WriteSJis(Path.Combine(dir, "b.txt"), "それから", "夏目漱石", "", "　誰か慌ただしく門前を馳けて行く足音がした。")
        Dim epub As String = Path.Combine(dir, "out.epub")
        Try
            ' A fresh CIni drops settings left by earlier tests before Main runs. bBatch is reset
            ' in Finally so later tests in the shared state are not left in batch mode.
            g.Ini = New CIni
            g.Ini.Parse = -1
            g.Main({MakeArc(dir, "two.rar", "a.txt", "b.txt"), epub})
        Finally
            g.bBatch = False
        End Try
        Dim e As Dictionary(Of String, Byte()) = Entries(epub)
        ' Only the first text in the archive, a.txt, is converted, so its title and a line of its
        ' text must show up.
        Assert.Contains(":三四郎</dc:title>", Text(e, "metadata.opf"))
        Assert.Contains("隣の爺さんと話を始めている。</p>", Text(e, "content/index_0000.xhtml"))
    End Sub

    <Fact>
    Public Sub ZipKakkoFindsAnEntryWithBrackets()
        Dim dir As String = NewDir()
        Directory.CreateDirectory(Path.Combine(dir, "v[1]"))
        WriteSJis(Path.Combine(dir, "v[1]", "neko[1].txt"), Neko)
        Dim f As frmMain = NewMain()
        g.Ini.bZipKakko = True
        Assert.True(f.SetInputFile(MakeArc(dir, "a.zip", "v[1]/neko[1].txt"), f.txtText))
        Assert.Contains("名前はまだ無い。", f.txtText.Text)
    End Sub

    <Fact>
    Public Sub PagesBreakAtKaiPageAndAtFileLimit()
        Dim dir As String = NewDir()
        Dim f As frmMain = NewMain()
        ' The 改ページ note splits the book into two pages, and 二 and 三 share the second one.
        Assert.True(f.SetInputFile(WriteSJis(Path.Combine(dir, "neko.txt"), "吾輩は猫である", "夏目漱石", "", "　一。", "［＃改ページ］", "　二。", "　三。"), f.txtText))
        Dim e As Dictionary(Of String, Byte()) = Save(f, dir)
        Assert.Equal(2, e.Keys.Where(Function(k) k.StartsWith("content/index_")).Count)
        Assert.Contains("<p>　二。</p>", Text(e, "content/index_0001.xhtml"))
        Assert.Contains("<p>　三。</p>", Text(e, "content/index_0001.xhtml"))
        ' With FileLimit set to 1 the same text gives six pages, 三 lands on the last one,
        ' index_0005, and the toc has one navPoint per page.
        g.Ini.FileLimit = 1
        e = Save(f, dir)
        Assert.Equal(6, e.Keys.Where(Function(k) k.StartsWith("content/index_")).Count)
        Assert.Contains("<p>　三。</p>", Text(e, "content/index_0005.xhtml"))
        Assert.Equal(6, Regex.Matches(Text(e, "toc.ncx"), "<navPoint ").Count)
    End Sub

    <Fact>
    Public Sub IllustrationsAreScaledToTheLimitsAndMadeGray()
        Dim dir As String = NewDir()
        Picture(Path.Combine(dir, "a.png"), 200, 100, Color.Red)
        Picture(Path.Combine(dir, "b.png"), 60, 30, Color.Blue)
        Picture(Path.Combine(dir, "c.png"), 95, 10, Color.Red)
        Dim f As frmMain = NewMain()
        g.Ini.LimitWidth = 100 : g.Ini.LimitHeight = 40 : g.Ini.BoundSize = 90 : g.Ini.bFigPageBreak = False
        Assert.True(f.SetInputFile(WriteSJis(Path.Combine(dir, "neko.txt"), "吾輩は猫である", "夏目漱石", "", "［＃挿絵（a.png）入る］", "［＃挿絵（b.png）入る］", "［＃挿絵（c.png）入る］"), f.txtText))
        Dim e As Dictionary(Of String, Byte()) = Save(f, dir)
        Dim page As String = Text(e, "content/index_0000.xhtml")
        ' a (200×100) is shrunk to fit 100×40; height is the tighter limit, 40/100 = 0.4, giving
        ' 80×40. b (60×30) already fits and keeps its size. c (95×10) comes out as 100×11, its
        ' height 10×100/95 ≈ 10.5 rounded up.
        Assert.Contains("img0001.jpg"" width=""80"" height=""40""", page)
        Assert.Contains("img0002.jpg"" width=""60"" height=""30""", page)
        Assert.Contains("img0003.jpg"" width=""100"" height=""11""", page)
        ' 赤(255,0,0)は(2*255+0+0)/7=73、青(0,0,255)は255/7=36の灰色になる
        For Each c In {New With {.Img = "img0001.jpg", .Gray = 73}, New With {.Img = "img0002.jpg", .Gray = 36}}
            Using b As New Bitmap(New MemoryStream(e("content/resources/" & c.Img)))
                ' Only the green channel of the middle pixel is checked, and the ±6 range allows
                ' for JPEG error.
                Assert.InRange(CInt(b.GetPixel(b.Width \ 2, b.Height \ 2).G), c.Gray - 6, c.Gray + 6)
            End Using
        Next
    End Sub
End Class
