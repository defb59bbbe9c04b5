' 読みの取得(MS-IME・MeCab)、図書カードと.dat、ローマ字、タイトルと著者名の選定
Public Class ReadingTests
    ''' <summary>root\files\000123_三四郎 (上) [漱石].txt を書き、kanaを与えれば root\card000123.html (EUC-JP) も書く</summary>
    Private Function Book(ByVal kana As String, ByVal ParamArray head() As String) As String
        ' The card is written in EUC-JP next to the files folder and named after the number
        ' 000123. Its kana type comes from the argument, and an empty kana writes no card.
        Dim root As String = NewDir()
        Dim dir As String = Path.Combine(root, "files")
        Directory.CreateDirectory(dir)
        If kana <> "" Then
            Dim card As String = String.Join(vbLf, "<html><body><table>",
                "<tr><td class=""header"">作品名：</td><td><font size=""+2"">坊っちゃん</font></td></tr>",
                "<tr><td class=""header"">作品名読み：</td><td>ぼっちゃん</td></tr>",
                "<tr><td class=""header"">副題：</td><td>第一章</td></tr>",
                "<tr><td class=""header"">副題読み：</td><td>だいいっしょう</td></tr>",
                "<tr><td class=""header"">作家名：</td><td><a href=""../person148.html"">夏目 漱石</a></td></tr>",
                "<tr><td class=""header"">作家名読み：</td><td>なつめ そうせき</td></tr>",
                "<tr><td class=""header"">ローマ字表記：</td><td>Natsume, Soseki</td></tr>",
                "<tr><td class=""header"">仮名遣い種別：</td><td>" & kana & "</td></tr>", "</table></body></html>")
            IO.File.WriteAllText(Path.Combine(root, "card000123.html"), card, Encoding.GetEncoding("euc-jp"))
        End If
        ' With header lines given, the file is 000123_ruby.txt. Without them, the name also
        ' carries a title and [漱石], and the text gives 草枕 and 夏目金之助, so each source has its own
        ' title and author.
        Return WriteSJis(Path.Combine(dir, If(head.Length > 0, "000123_ruby.txt", "000123_三四郎 (上) [漱石].txt")),
                         If(head.Length > 0, head, {"草枕", "夏目金之助", "", "本文。"}))
    End Function

    Private Function Open(ByVal file As String, ByVal parse As Integer) As frmMain
        Dim f As frmMain = NewMain()
        g.Ini.Parse = parse
        Assert.True(f.SetInputFile(file, f.txtText))
        ' The engine setting is applied before the file is opened, and ViewTitleAndAuthor fills
        ' the title and author boxes.
        f.ViewTitleAndAuthor(True)
        Return f
    End Function

    <Theory>
    <InlineData(0, "ワガハイハネコデアル", "wagahaihanekodearu", "natsumesohseki")>
    <InlineData(1, "ワガハイ ハ ネコ デ アル", "wagahai ha neko de aru", "natsume sohseki")>
    <InlineData(2, "ワガハイ ハ ネコ デ アル", "wagahai ha neko de aru", "natsume sohseki")>
    Public Sub EngineReadsTitleAndAuthor(ByVal parse As Integer, ByVal yomi As String, ByVal roma As String, ByVal author As String)
        Dim file As String = Book("", "吾輩は猫である", "夏目漱石", "", "本文。")
        Dim f As frmMain = Open(file, parse)
        Dim t As frmMain.stuTitleAndAuthor = f.GetTitleAndAuthor(file, "", True)
        ' Engine 0 gives an unspaced reading, while 1 and 2 give spaced words. そう is romanized as
        ' soh in every case.
        Assert.Equal({yomi, roma, author}, {t.TitleYomi, t.TitleRoma, t.AuthorRoma})
        Assert.Equal({"W", "N", "吾輩は猫である"}, {f.txtITitle.Text, f.txtIAuthor.Text, f.txtTitle.Text})
    End Sub

    <Fact>
    Public Sub MeCabWithoutItsSettingsFileGivesNoReading()
        Dim f As frmMain = NewMain()
        ' When MECABRC points to a missing file, MeCab gives an empty reading. Setting the
        ' variable to Nothing in Finally removes it again for the tests that follow.
        Environment.SetEnvironmentVariable("MECABRC", Path.Combine(NewDir(), "none"))
        Try
            Assert.Equal("", f.Yomi("猫", f.txtTitle, frmMain.eParse.MeCab, False))
        Finally
            Environment.SetEnvironmentVariable("MECABRC", Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub CardGivesNamesReadingsAndOldKana()
        Dim file As String = Book("旧字旧仮名", "吾輩は猫である", "夏目漱石")
        Dim f As frmMain = Open(file, -1)
        Dim t As frmMain.stuTitleAndAuthor = f.GetTitleAndAuthor(file, "", True)
        ' The card wins over the text and file name. The subtitle is appended after a space, and
        ' 旧字旧仮名 adds (旧字) with its reading and romaji; っしょう is romanized as sshoh.
        Assert.Equal({"坊っちゃん 第一章 (旧字)", "ぼっちゃん だいいっしょう (きゅうじ)", "botchan daiisshoh (kyuuji)"},
                     {t.Title, t.TitleYomi, t.TitleRoma})
        Assert.Equal({"夏目 漱石", "なつめ そうせき", "Natsume, Soseki"}, {t.Author, t.AuthorYomi, t.AuthorRoma})
        Assert.Equal({"B", "N", "旧字旧仮名"}, {f.txtITitle.Text, f.txtIAuthor.Text, f.txtKana.Text})
    End Sub

    <Fact>
    Public Sub DatServesWithoutCard()
        Dim file As String = Book("", "草枕", "夏目金之助")
        ' The .dat file shares the text's base name. With no card present, it supplies the title
        ' and author, and its title reading gives the romaji.
        WriteSJis(Path.ChangeExtension(file, ".dat"), "[Num]", "123", "[Kana]", "新字新仮名", "[Author]", "夏目 漱石",
                  "[AuthorReading]", "なつめ そうせき", "[AuthorRoma]", "Natsume, Soseki", "[Title]", "吾輩は猫である",
                  "[TitleReading]", "わがはいはねこである", "[SubTitle]", "", "[SubTitleReading]", "")
        Dim f As frmMain = Open(file, -1)
        Dim t As frmMain.stuTitleAndAuthor = f.GetTitleAndAuthor(file, "", True)
        Assert.Equal({"吾輩は猫である", "wagahaihanekodearu", "夏目 漱石", "新字新仮名"}, {t.Title, t.TitleRoma, t.Author, t.Kana})
        Assert.Equal({"W", "N"}, {f.txtITitle.Text, f.txtIAuthor.Text})
    End Sub

    <Theory>
    <InlineData(0, 2, "坊っちゃん 第一章", "漱石")>
    <InlineData(1, 0, "草枕", "夏目 漱石")>
    <InlineData(2, 1, "000123_三四郎 (上)", "夏目金之助")>
    Public Sub SettingsChooseTitleAndAuthorSource(ByVal titlePrio As Integer, ByVal authorPrio As Integer, ByVal title As String, ByVal author As String)
        ' Title priority 0 takes the card, 1 the first line of the text, and 2 the file name
        ' without its bracketed part. Author priority 0 takes the card, 1 the text, and 2 the name
        ' in square brackets in the file name.
        Dim file As String = Book("新字新仮名")
        Dim f As frmMain = NewMain()
        g.Ini.TitlePrio = titlePrio : g.Ini.AuthorPrio = authorPrio
        Assert.True(f.SetInputFile(file, f.txtText))
        Dim t As frmMain.stuTitleAndAuthor = f.GetTitleAndAuthor(file, "", True)
        Assert.Equal({title, author}, {t.Title, t.Author})
    End Sub

    <Fact>
    Public Sub RomajiRules()
        ' ん: m before b/m/p, n' before a vowel; っ: doubled, t before ch, dropped at the end; ー and おう
        Assert.Equal("shimbun kin'en an katta matcha a", CTextConv.Kata2Roma("シンブン キンエン アン カッタ マッチャ アッ"))
        Assert.Equal("kohhii kaa -a tohkyoh", CTextConv.Kata2Roma("コーヒー カー ーア トウキョウ"))
        ' A leading ー becomes -, ヒェ and ヒォ become hye and hyo, and a lone ョ becomes lyo.
        Assert.Equal("byohki hyaku hye hyo bya lyo", CTextConv.Kata2Roma("ビョウキ ヒャク ヒェ ヒォ ビァ ョ"))
    End Sub

    <Fact>
    Public Sub KakkoNotesAndAuthorTags()
        ' With True, round brackets of both widths are kept and [] and 【】 are removed; with False,
        ' every bracketed part goes. GetKakkoValue joins several bracket values with a space and
        ' gives an empty string when there is none.
        Assert.Equal("物語 (3巻)（上）", CTextConv.TrimKakko("物語 (3巻)（上）[注]【完】", True))
        Assert.Equal("物語", CTextConv.TrimKakko("物語 (3巻)（上）[注]【完】", False))
        Assert.Equal("夏目漱石 森鴎外", CTextConv.GetKakkoValue("[夏目漱石][森鴎外] 吾輩は猫である", "[", "]"))
        Assert.Equal("", CTextConv.GetKakkoValue("吾輩は猫である", "[", "]"))
    End Sub
End Class
