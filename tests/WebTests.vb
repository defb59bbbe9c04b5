' Webの仕事: アドレスを開く、RSS巡回、青空ダウンローダー、Yahooの読み。
' 代役(stubs/web)を空いたループバックのポートで起こし、default.iniのプロキシをそこへ向ける
Public Class WebStand
    Implements IDisposable
    ''' <summary>
    ''' A loopback port that was free when the server was started; StartMain points the proxy
    ''' setting at it.
    ''' </summary>
    Public Port As Integer
    Private proc As Diagnostics.Process

    Public Sub New()
        Me.New("")
    End Sub

    ''' <summary>siteフォルダを指定して起こす(空なら見本のサイト)</summary>
    Friend Sub New(ByVal site As String)
        ' Port 0 lets the system choose a free port. The listener is stopped at once so the child
        ' process can bind that port.
        Dim l As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        l.Start() : Port = CType(l.LocalEndpoint, Net.IPEndPoint).Port : l.Stop()
        ' Climbs four folders up from the program folder to the server build under stubs/web.
        Dim exe As String = Path.Combine(g.GetAppPath(), "..", "..", "..", "..", "stubs", "web", "bin", "Debug", "net48", "webstub.exe")
        ' Arguments are the quoted full executable path, the port and, only when site is not
        ' empty, the quoted site folder. The whole command runs under mono.
        Dim psi As New Diagnostics.ProcessStartInfo("mono", """" & Path.GetFullPath(exe) & """ " & Port & If(site = "", "", " """ & site & """"))
        ' Output is redirected and drained asynchronously by BeginOutputReadLine.
        psi.UseShellExecute = False : psi.RedirectStandardOutput = True
        proc = Diagnostics.Process.Start(psi)
        proc.BeginOutputReadLine()
        ' Polls up to 100 times, 100 ms apart (about ten seconds), until a TCP connect succeeds.
        ' If none succeeds the constructor still returns, and the tests then fail on their own
        ' requests.
        For i As Integer = 1 To 100
            Try
                Using c As New Net.Sockets.TcpClient("127.0.0.1", Port)
                End Using
                Exit For
            Catch ex As Exception
                Threading.Thread.Sleep(100)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' WaitForExit after Kill makes sure the process has ended before the next test goes on.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        proc.Kill() : proc.WaitForExit()
    End Sub
End Class

''' <summary>
''' xUnit creates one WebStand for the whole class and hands it to every test instance. Dispose
''' below runs after each test.
''' </summary>
Public Class WebTests
    Implements IClassFixture(Of WebStand), IDisposable
    Private Const FEED As String = "http://www.example.com/rss.xml"
    Private ReadOnly Port As Integer
    Private ReadOnly IniFile As String = Path.Combine(g.GetAppPath(), "default.ini")
    Private ReadOnly RssIni As String = Path.Combine(g.GetAppPath(), "RSS.ini")

    Public Sub New(ByVal stand As WebStand)
        Port = stand.Port
    End Sub

    ''' <summary>
    ''' Deleting both files after every test means each test sees only what it wrote itself.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        IO.File.Delete(IniFile)
        IO.File.Delete(RssIni)
    End Sub

    ''' <summary>default.iniでプロキシを代役に向け、メインウィンドウを開く(frmMain_Loadが設定を写す)</summary>
    Private Function StartMain(Optional ByVal parse As Integer = -1, Optional ByVal yahooUrl As String = Nothing, Optional ByVal port As Integer = 0) As frmMain
        ' A new CIni is saved to default.ini before NewMain and Show, so the window starts from
        ' these values. Port 0 means the class server; any other value targets another server or a
        ' dead port.
        Dim ini As New CIni
        ini.bProxy = True : ini.ProxyUrl = "127.0.0.1" : ini.ProxyPort = CStr(If(port = 0, Me.Port, port))
        ini.Parse = parse
        ' Nothing keeps the CIni default reading address.
        If yahooUrl IsNot Nothing Then ini.YahooApiUrl = yahooUrl
        ini.Save(IniFile)
        Dim f As frmMain = NewMain()
        f.Show()
        Return f
    End Function

    ''' <summary>ePub(zip)の中の文書をつないだ文字列</summary>
    Private Function EPubText(ByVal file As String) As String
        ' Entries are appended in archive order, binary ones too. The tests only look for
        ' substrings in the result.
        Dim sb As New StringBuilder
        Using z As ZipArchive = ZipFile.OpenRead(file)
            For Each e As ZipArchiveEntry In z.Entries
                Using r As New StreamReader(e.Open())
                    sb.Append(r.ReadToEnd())
                End Using
            Next
        End Using
        Return sb.ToString
    End Function

    <Fact>
    Public Sub OpenFeedAddressShowsItemsAndSavesBook()
        Dim f As frmMain = StartMain()
        ' A feed address switches the window to XML mode, and items are shown with their text and
        ' links.
        Assert.True(f.SetInputFile(FEED, f.txtText))
        Assert.Equal(frmMain.eFileMode.XML, f.m_FileMode)
        Dim v As String = f.txtText.Text
        Assert.Contains("記事一", v)
        Assert.Contains("一つ目の記事です。", v)
        Assert.Contains("二つ目の記事です。", v)
        Assert.Contains("http://www.example.com/news/1.html", v)
        ' Exactly one top-level line has a child with a Figure, meaning one picture was taken from
        ' the feed.
        Assert.Equal(1, f.Aozora.Lines.Cast(Of CAozora.cALine).Count(Function(a) a.Children.Cast(Of CAozora.cALine).Any(Function(c) c.Figure IsNot Nothing)))
        f.ViewTitleAndAuthor(True)
        ' The title is the feed name plus its date, with the date's colons turned into hyphens.
        Assert.Equal("見本ニュース Mon, 01 Jan 2024 09-00-00 +0900", f.txtTitle.Text)
        Assert.Equal("RSS", f.txtAuthor.Text)
        Assert.Equal("R", f.txtIAuthor.Text)
        Dim book As String = Path.Combine(NewDir(), "feed.epub")
        ' The remaining arguments are Nothing, Nothing and False; only the epub is checked.
        f.SaveEPubAndMobi(book, f.txtTitle.Text, f.txtAuthor.Text, Nothing, Nothing, False)
        Assert.Contains("二つ目の記事です。", EPubText(book))
        f.Close()
    End Sub

    <Fact>
    Public Sub OpenPageAddressReadsBodyAndPicture()
        Dim f As frmMain = StartMain()
        Assert.True(f.SetInputFile("http://www.example.com/news/1.html", f.txtText))
        Assert.Equal(frmMain.eFileMode.HTML, f.m_FileMode)
        Assert.Contains("リンク先の本文です。", f.txtText.Text)
        ' The page's title text is kept out of the body and appears as the title instead.
        Assert.DoesNotContain("記事一のページ", f.txtText.Text)
        Assert.Contains(f.Aozora.Lines.Cast(Of CAozora.cALine), Function(a) a.Children.Cast(Of CAozora.cALine).Any(Function(c) c.Figure IsNot Nothing))
        f.ViewTitleAndAuthor(True)
        Assert.Equal("記事一のページ", f.txtTitle.Text)
        Assert.Equal("HTML", f.txtAuthor.Text)
        f.Close()
    End Sub

    ''' <summary>' を " にする</summary>
    Private Function Q(ByVal s As String) As String
        Return s.Replace("'", """")
    End Function

    <Fact>
    Public Sub RssDialogKeepsListAndConvertsEveryFeed()
        ' RSS.ini starts with one quoted line of seven fields and one bare address line.
        IO.File.WriteAllText(RssIni, Q("'見本ニュース, 朝刊','" & FEED & "','True','False','False','',''") & vbCrLf & "http://www.example.com/old.xml" & vbCrLf)
        Dim f As frmMain = StartMain()
        g.Ini.OutputRssPath = NewDir()
        Dim dlg As New frmRss
        Dim listed As New List(Of String)
        ' The handler records the starting list, deletes the bare address entry, and appends a new
        ' entry. It then selects and updates that entry, runs every feed with ExecRss, and closes
        ' the dialog.
        AddHandler dlg.Shown, Sub()
                                  For Each s As String In dlg.lstRss.Items : listed.Add(s) : Next
                                  dlg.lstRss.SelectedIndex = 1
                                  dlg.btnDelete.PerformClick()
                                  ' url を後に打っても追加・更新が押せる
                                  dlg.txtTitle.Text = "二つめ" : dlg.txtUrl.Text = FEED
                                  dlg.btnAppend.PerformClick()
                                  dlg.lstRss.SelectedIndex = 1
                                  ' The URL is cleared and typed again after the title to check
                                  ' that the buttons follow the URL typed last.
                                  dlg.txtUrl.Text = "" : dlg.txtTitle.Text = "見本 夕刊" : dlg.txtUrl.Text = FEED
                                  dlg.btnUpdate.PerformClick()
                                  dlg.ExecRss()
                                  dlg.Close()
                              End Sub
        dlg.ShowDlg(f)
        ' A titled line is listed by its title and a bare line by its address.
        Assert.Equal({"見本ニュース, 朝刊", "http://www.example.com/old.xml"}, listed.ToArray)
        Dim saved() As String = IO.File.ReadAllLines(RssIni)
        ' Only two lines remain: the original and the appended entry, renamed by the update.
        Assert.Equal(2, saved.Length)
        ' The rewritten first line carries one more empty field than the line written in.
        Assert.StartsWith(Q("'見本ニュース, 朝刊','" & FEED & "','True','False','False','','',''"), saved(0))
        Assert.StartsWith(Q("'見本 夕刊','" & FEED & "'"), saved(1))
        ' SplitEX keeps the comma inside the quoted title as part of the first field.
        Assert.Equal({"見本ニュース, 朝刊", FEED, "True", "False", "False", "", ""}, g.SplitEX(saved(0), ","c).Take(7).ToArray)
        ' Each feed gets a book named "[RSS] " plus its title. Both entries use the same feed, so
        ' both books hold the first article.
        For Each name As String In {"[RSS] 見本ニュース, 朝刊.ePub", "[RSS] 見本 夕刊.ePub"}
            Assert.Contains("一つ目の記事です。", EPubText(Path.Combine(g.Ini.OutputRssPath, name)))
        Next
        f.Close()
    End Sub

    ''' <summary>作者タブや新着のリストのダブルクリック(実行時に作られるリストはAddHandlerで結ばれる)</summary>
    Private Sub DoubleClick(ByVal lst As Windows.Forms.ListBox, ByVal index As Integer)
        ' OnDoubleClick is protected on Control, so reflection raises DoubleClick as a user would,
        ' reaching handlers added with AddHandler.
        lst.SelectedIndex = index
        GetType(Windows.Forms.Control).GetMethod("OnDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(lst, {EventArgs.Empty})
    End Sub

    ''' <summary>青空ダウンローダーで夏目漱石の二作(坊っちゃん、吾輩は猫である)を順に積む</summary>
    Private Function QueueTwoWorks(ByVal f As frmMain) As frmAozoraList
        ' Init loads the lists through the proxy, and books go to a new folder.
        f.AozoraCard.Init()
        g.Ini.OutputZenPath = NewDir()
        Dim dlg As New frmAozoraList
        dlg.Init(f, f.AozoraCard)
        dlg.Show()
        Dim tabs As New List(Of String)
        For Each tp As Windows.Forms.TabPage In dlg.tabAuthor.TabPages : tabs.Add(tp.Text) : Next
        ' The server's site yields these three tabs, and the first list holds two rows.
        Assert.Equal({"新着", "あ行", "な行"}, tabs.ToArray)
        Assert.Equal(2, dlg.lstAuthor.Items.Count)
        DoubleClick(dlg.lstAuthor, 0)
        dlg.tabAuthor.SelectedIndex = 2
        ' The list on a runtime-created tab is its first control. Double-clicking its first author
        ' fills lstTitle and puts the author in the caption.
        DoubleClick(CType(dlg.tabAuthor.TabPages(2).Controls(0), Windows.Forms.ListBox), 0)
        Assert.Equal("青空ダウンローダー [夏目 漱石]", dlg.Text)
        Assert.Equal(2, dlg.lstTitle.Items.Count)
        dlg.lstTitle.SetSelected(0, True)
        dlg.btnSelect.PerformClick()
        ' After the double clicks and Select, the queue holds both works, ID 2 first; btnExec
        ' works through this queue.
        Assert.Equal({"[夏目 漱石] 坊っちゃん (旧字旧仮名、作品ID：2)", "[夏目 漱石] 吾輩は猫である (新字新仮名、作品ID：1)"}, dlg.lstSelect.Items.Cast(Of String).ToArray)
        Return dlg
    End Function

    <Fact>
    Public Sub AozoraDownloaderQueuesWorksAndWritesBooks()
        Dim f As frmMain = StartMain()
        Dim dlg As frmAozoraList = QueueTwoWorks(f)
        dlg.btnExec.PerformClick()
        ' Exec empties the queue and writes each book into a folder named after the author.
        Assert.Equal(0, dlg.lstSelect.Items.Count)
        Dim dir As String = Path.Combine(g.Ini.OutputZenPath, "夏目 漱石")
        Assert.Contains("親譲", EPubText(Path.Combine(dir, "[夏目 漱石] 坊っちゃん (旧字旧仮名、作品ID：2).epub")))
        Assert.Contains("名前はまだ無い", EPubText(Path.Combine(dir, "[夏目 漱石] 吾輩は猫である (新字新仮名、作品ID：1).epub")))
        dlg.Close()
        f.Close()
    End Sub

    ''' <summary>見本のサイトの写し</summary>
    Private Function SiteCopy() As String
        Dim site As String = NewDir()
        FileIO.FileSystem.CopyDirectory(Path.Combine(g.GetAppPath(), "..", "..", "..", "..", "stubs", "web", "site"), site)
        Return site
    End Function

    <Fact>
    Public Sub AozoraDownloaderGoesOnAfterAFailedDownload()
        ' The copy is changed instead of the shared site. A second server on its own port serves
        ' it while the class server keeps running.
        Dim site As String = SiteCopy()
        IO.File.Delete(Path.Combine(site, "www.aozora.gr.jp", "cards", "000001", "files", "2_ruby_2.zip"))
        Using stand As New WebStand(site)
            Dim f As frmMain = StartMain(port:=stand.Port)
            Dim dlg As frmAozoraList = QueueTwoWorks(f)
            dlg.btnExec.PerformClick()
            Assert.Equal(0, dlg.lstSelect.Items.Count)
            Dim books() As String = Directory.GetFiles(Path.Combine(g.Ini.OutputZenPath, "夏目 漱石"))
            ' Single requires exactly one file: the failed work leaves no book, yet the queue
            ' still empties and the other book is written.
            Assert.Equal("[夏目 漱石] 吾輩は猫である (新字新仮名、作品ID：1).epub", Path.GetFileName(books.Single))
            Assert.Contains("名前はまだ無い", EPubText(books(0)))
            dlg.Close()
            f.Close()
        End Using
    End Sub

    <Fact>
    Public Sub YahooReadingsComeFromTheSettingsAddress()
        ' Readings come from the server through the reading address in the settings.
        Dim f As frmMain = StartMain(frmMain.eParse.YahooApi)
        f.SetInputFile(WriteSJis(Path.Combine(NewDir(), "neko.txt"), "吾輩は猫である", "夏目漱石", "", "本文。"), f.txtText)
        f.ViewTitleAndAuthor(True)
        ' The initials match the romanised readings: "W" from "wagahai", "N" for the author.
        Assert.Equal("W", f.txtITitle.Text)
        Assert.Equal("N", f.txtIAuthor.Text)
        Dim ta As frmMain.stuTitleAndAuthor = f.GetTitleAndAuthor(f.m_InputFile, "", True)
        Assert.Equal("わがはい は ねこ で ある", ta.TitleYomi)
        Assert.Equal("なつめ そうせき", ta.AuthorYomi)
        Assert.Equal("wagahai ha neko de aru", ta.TitleRoma)
        f.Close()
        ' 設定のアドレスが使われる: 代役に無いアドレスでは読みが返らない
        Dim f2 As frmMain = StartMain(frmMain.eParse.YahooApi, "http://www.example.com/none")
        ' An address the server does not serve gives an empty reading, so the settings address
        ' really is the one used.
        Assert.Equal("", f2.Yomi("猫", f2.txtTitle, frmMain.eParse.YahooApi, True))
        f2.Close()
    End Sub

    Private Function Reader(ByVal ParamArray lines() As String) As StreamReader
        ' Lines are joined with LF and encoded as UTF-8 in memory, so the parsers run without any
        ' network.
        Return New StreamReader(New MemoryStream(Encoding.UTF8.GetBytes(String.Join(vbLf, lines))))
    End Function

    <Fact>
    Public Sub AozoraPagesParseCategoriesCardsAndNewRows()
        Dim card As New CAozoraCard
        ' Only links under a category heading are kept. The top link, in-page anchors, outside
        ' pages and names starting with *, [, → or ● are dropped, while a direct zip address is
        ' kept.
        Dim idx As ArrayList = card.GetAozoraList(Reader("<a href=""x.html"">▲トップ</a>", "<h2><a name=""a"">あ行</a></h2>",
            "<li><a href=""p1.html"">相田 一</a></li>", "<a name=""b""></a>", "<li><a href=""#a"">上へ</a></li>",
            "<li><a href=""http://www.example.com/ad.html"">広告</a></li>", "<li><a href=""http://www.example.com/f.zip"">直</a></li>",
            "<li><a href=""p2.html"">*印</a></li>", "<li><a href=""p3.html"">[括弧]</a></li>", "<li><a href=""p4.html"">→矢印</a></li>",
            "<li><a href=""p5.html"">●丸</a></li>", "<h2><a name=""k"">か行</a></h2>", "<li><a href=""p6.html"">加藤 二</a></li>"))
        Dim got As New List(Of String)
        For Each s As CAozoraCard.sList In idx : got.Add(s.Cat & "|" & s.Name & "|" & s.link) : Next
        Assert.Equal({"あ行|相田 一|p1.html", "あ行|直|http://www.example.com/f.zip", "か行|加藤 二|p6.html"}, got.ToArray)

        ' The first work title wins and its full-width spaces become half-width. The number comes
        ' from the heading, and the last first-edition row wins.
        card.GetAozoraList(Reader("<tr><td>作品名：</td><td><font size=""+2"">猫　の　話</font></td></tr>", "<tr><td>作品名読み：</td><td>ねこのはなし</td></tr>",
             "<h1>図書カード：No.42</h1>", "<tr><td>作家名：</td><td><a href=""p.html"">某</a></td></tr>", "<tr><td>作品名：</td><td>二つめ</td></tr>",
             "<tr><td>仮名遣い種別：</td><td>旧字旧仮名</td></tr>", "<tr><td>初版発行日：</td><td>1年</td></tr>", "<tr><td>初版発行日：</td><td>2年</td></tr>",
             "<tr><td>底本：</td><td>本一</td></tr>"))
        Assert.Equal({"猫 の 話", "ねこのはなし", "42", "某", "旧字旧仮名", "2年", "本一"}, {card.Title, card.TitleReading, card.Num, card.Author, card.Kana, card.CreationDate, card.Book})
        ' 次のカードは前のカードの底本・初版発行日を引き継がない
        card.GetAozoraList(Reader("<tr><td>作品名：</td><td>犬の話</td></tr>", "<tr><td>底本：</td><td>本二</td></tr>"))
        Assert.Equal({"本二", ""}, {card.Book, card.CreationDate})

        ' The first table is skipped as navigation, and so is the header row. Cat takes the first
        ' cell, and Name is "[author] title" plus a full-width space and the subtitle, so an empty
        ' subtitle leaves trailing spaces.
        Dim rows As ArrayList = card.GetWhatsNewList(Reader("<table>", "<tr><td><a href=""nav.html"">ナビ</a></td></tr>", "</table>", "<table>",
            "<tr>", "<td>公開日</td>", "<td>作品名／副題</td>", "<td>著者名</td>", "</tr>",
            "<tr>", "<td>2024-01-01</td>", "<td><a href=""c1.html"">題</a></td>", "<td>副</td>", "<td>著者</td>", "</tr><tr>",
            "<td>2024-01-02</td>", "<td><a href=""c2.html"">題二</a></td>", "<td></td>", "<td>著者二</td>", "</tr>", "</table>"))
        got.Clear()
        For Each s As CAozoraCard.sList In rows : got.Add(s.Cat & "|" & s.Name & "|" & s.link) : Next
        Assert.Equal({"2024-01-01|[著者] 題　副|c1.html", "2024-01-02|[著者二] 題二　 |c2.html"}, got.ToArray)
        ' Reading a new-arrivals page also clears the card's title.
        Assert.Equal("", card.Title)
    End Sub

    <Fact>
    Public Sub FeedSkipsAdsAndFollowsLinks()
        ' With bRssLink, an item whose link loads is replaced by the linked body. An item whose
        ' link fails keeps its own text with a failure marker, and the ad item is skipped.
        Dim f As frmMain = StartMain()
        g.Ini.bRssLink = True
        Assert.True(f.SetInputFile(FEED, f.txtText))
        Dim v As String = f.txtText.Text
        Assert.DoesNotContain("広告", v)
        Assert.Contains("リンク先の本文です。", v)
        Assert.DoesNotContain("一つ目の記事です。", v)
        Assert.Contains("《リンク先にアクセスできませんでした》", v)
        Assert.Contains("二つ目の記事です。", v)
        ' With ad skipping off, the ad item is kept.
        g.Ini.bAdSkip = False
        Assert.True(f.SetInputFile(FEED, f.txtText))
        Assert.Contains("PR: 広告の記事", f.txtText.Text)
        f.Close()
    End Sub

    <Fact>
    Public Sub FeedMarkersTakeTheDateAndAnLzhAddressIsRead()
        Dim site As String = SiteCopy()
        Dim news As String = Path.Combine(site, "www.example.com", "news")
        ' 記事一のページは一行で、日付の段落から本文
        Dim day As String = DateTime.Parse("Mon, 01 Jan 2024 09:00:00 +0900").ToString("yy-MM-dd")
        IO.File.WriteAllText(Path.Combine(news, "1.html"), "<html><head><meta http-equiv=""Content-Type"" content=""text/html; charset=UTF-8""></head><body><p>前書き</p><p>" & day & "</p><p>日付の後の本文です。</p><p>終わり。</p></body></html>")
        WriteSJis(Path.Combine(news, "neko.txt"), "吾輩は猫である", "夏目漱石", "", "　名前はまだ無い。")
        ' Packs neko.txt into neko.lzh in the news folder so the server can serve it.
        Call New ArcTests().MakeArc(news, "neko.lzh", "neko.txt")
        Using stand As New WebStand(site)
            Dim f As frmMain = StartMain(port:=stand.Port)
            g.Ini.bRssLink = True : g.Ini.HtmlActiveStart = "%d0"
            Assert.True(f.SetInputFile(FEED, f.txtText))
            Assert.Contains("日付の後の本文です。", f.txtText.Text)
            Assert.DoesNotContain("前書き", f.txtText.Text)
            Assert.Contains("二つ目の記事です。", f.txtText.Text)
            ' Message boxes shown while the archive opens are closed by the timer, which is
            ' disposed right after the call.
            Using t As Windows.Forms.Timer = CloseMessageBoxes()
                Assert.True(f.SetInputFile("http://www.example.com/news/neko.lzh", f.txtText))
            End Using
            Assert.Contains("名前はまだ無い。", f.txtText.Text)
            f.Close()
        End Using
    End Sub

    <Fact>
    Public Sub UnreachableSiteLeavesAozoraListsEmpty()
        ' The port is freed so nothing listens there and every proxied request fails; Init must
        ' then leave both lists empty rather than throw.
        Dim l As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        l.Start()
        Dim dead As Integer = CType(l.LocalEndpoint, Net.IPEndPoint).Port
        l.Stop()
        Dim f As frmMain = StartMain(port:=dead)
        f.AozoraCard.Init()
        Assert.Equal(0, f.AozoraCard.TopList.Count)
        Assert.Equal(0, f.AozoraCard.WhatsNewList.Count)
        f.Close()
    End Sub
End Class
