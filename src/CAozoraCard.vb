Imports System.IO
Imports System.Net
Imports System.Web
Imports System.Text

''' <summary>
''' Scrapes the e-book library's HTML pages and keeps the results in public fields that callers read
''' back. Init fetches the author index and the new-release table into TopList and WhatsNewList as
''' sList entries. GetAozoraList run on a book card page also fills the card fields (Author, Title,
''' Num and the rest), which SaveInfo writes to a Shift-JIS info file and LoadInfo or GetInfo read
''' back. Small shared string scanners (GetNoneTag, GetHrefUrl, GetSubText, GetHrefTag) do all HTML
''' parsing by walking characters and tracking quote and tag state. YahooYomi posts text to a
''' reading service, GetAmazonImageList pages through shopping-site search results collecting image
''' tags, and every network method applies the same optional proxy settings.
''' </summary>
Public Class CAozoraCard
    ''' <summary>
    ''' Chunk size for Download, 32767 bytes per read.
    ''' </summary>
    Const BUFF_SIZE As Integer = 1024 * 32 - 1    'バッファサイズ

    ''' <summary>
    ''' Cleared and set only by Download, so it describes the last Download; the other methods
    ''' swallow their errors without touching it.
    ''' </summary>
    Public ErrMsg As String = ""
    Public TopUrl As String = "http://www.aozora.gr.jp/index_pages/person_all.html"
    ''' <summary>
    ''' Holds sList values from the author index, filled by Init.
    ''' </summary>
    Public TopList As New ArrayList
    ''' <summary>
    ''' Set to the page URL by the URL overloads of GetAozoraList and GetWhatsNewList before the
    ''' request, so it holds the last page asked for even when the fetch failed.
    ''' </summary>
    Public curUrl As String = ""
    Public WhatsNew As String = "http://www.aozora.gr.jp/index_pages/whatsnew1.html"
    Public WhatsNewList As New ArrayList
    Public Sub Init()
        ' Author index first, new-release list second; both parse through the shared card fields,
        ' and GetWhatsNewList clears Title, SubTitle and Author, so a card should be loaded after
        ' Init, not before. Network errors leave a list empty rather than throwing.
        TopList = GetAozoraList(TopUrl)
        WhatsNewList = GetWhatsNewList(WhatsNew)
    End Sub

    Public YahooAPI As String = "http://jlp.yahooapis.jp/MAService/V1/parse"
    Public YahooAppId As String = "YOUR_YAHOO_APP_ID"

    '--------------------------------------------------------------------------------
    'Amazon
    Public AmazonURL As String = "http://www.amazon.co.jp/gp/search?field-keywords={0}&index=blended&tag=mozillajapan-fx-22&sourceid=Mozilla-search&__mk_ja_JP=%E3%82%AB%E3%82%BF%E3%82%AB%E3%83%8A&linkCode=qs"
    ''' <summary>
    ''' Value of the id attribute that marks the next-results link; GetPagnNextLink compares it
    ''' ignoring case.
    ''' </summary>
    Public AmazonNextID As String = "pagnNextLink"  '次へ
    ''' <summary>
    ''' Upper bound on result pages GetAmazonImageList fetches for one search.
    ''' </summary>
    Public AmazonNextMax As Integer = 3             '取得
    '--------------------------------------------------------------------------------

    'プロキシ
    Public bProxy As Boolean = False
    ''' <summary>
    ''' Joined as host ":" port into one WebProxy address, e.g. "proxy" with port "8080" gives
    ''' "proxy:8080", with ProxyID and ProxyPW as its credentials; used only while bProxy is True.
    ''' </summary>
    Public ProxyUrl As String = "xxxx.xx.jp"
    Public ProxyPort As String = "8080"
    Public ProxyID As String = ""
    Public ProxyPW As String = ""
    '--------------------------------------------------------------------------------

    'タイトル情報表示用
    Public Author As String = ""
    Public AuthorRoma As String = ""
    Public AuthorReading As String = ""
    Public Title As String = ""
    Public TitleReading As String = ""
    Public SubTitle As String = ""
    Public SubTitleReading As String = ""
    Public Publisher As String = ""
    Public Kana As String = ""
    Public Num As String = ""
    Public Memo As String = ""
    ''' <summary>
    ''' CreationDate has no initial value; GetAozoraList and LoadInfo reset it and Book with the
    ''' other fields. SaveInfo writes an empty line while CreationDate is Nothing.
    ''' </summary>
    Public CreationDate As String
    Public Book As String = ""
    '--------------------------------------------------------------------------------
    ''' <summary>
    ''' ファイルのダウンロード
    ''' </summary>
    ''' <param name="url">URL</param>
    ''' <param name="filename">ファイル名</param>
    ''' <returns>成功</returns>
    ''' <remarks></remarks>
    Public Function Download(ByVal url As String, ByVal filename As String) As Boolean
        ' Streams the response body to filename in BUFF_SIZE chunks; FileMode.Create truncates an
        ' existing file. Any exception, including an HTTP error status thrown by GetResponse,
        ' gives False with the message in ErrMsg, which is cleared first so a success leaves it
        ' empty. A failure while reading the body closes the file and the response.
        ErrMsg = ""
        Dim res As HttpWebResponse = Nothing
        Dim fs As FileStream = Nothing
        Try
            Dim req As HttpWebRequest = System.Net.WebRequest.Create(url)
            If bProxy Then
                Dim proxy As New System.Net.WebProxy(ProxyUrl & ":" & ProxyPort)
                proxy.Credentials = New System.Net.NetworkCredential(ProxyID, ProxyPW)
                req.Proxy = proxy
            End If
            res = req.GetResponse()
            fs = New FileStream(filename, FileMode.Create, FileAccess.Write)
            Dim st As Stream = res.GetResponseStream
            Dim readSize As Integer
            ' Read may return fewer bytes than asked, so only readSize bytes are written; a zero
            ' return marks the end of the stream.
            Do
                Dim tmpBytes(0 To BUFF_SIZE - 1) As Byte
                readSize = st.Read(tmpBytes, 0, BUFF_SIZE)
                If readSize > 0 Then
                    fs.Write(tmpBytes, 0, readSize)
                End If
            Loop While readSize <> 0
            st.Close()
            fs.Close()
            st.Dispose()
            fs.Dispose()
        Catch ex As Exception
            ErrMsg = ex.Message
            If fs IsNot Nothing Then fs.Close()
            If res IsNot Nothing Then res.Close()
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Tagから指定された属性値を取り出す
    ''' </summary>
    ''' <param name="tag"></param>
    ''' <param name="prp"></param>
    ''' <returns></returns>
    Public Shared Function GetInnerText(ByVal tag As String, ByVal prp As String) As String
        ' Returns an attribute's value from a tag string. prp is found ignoring case, and scanning
        ' starts at pos + prp.Length - 1, which as a zero-based index is the character just after
        ' prp. Double quotes toggle quoted mode and are dropped; outside quotes a space or ">"
        ' ends the value, and a "/" just before that ">" is dropped. Example: tag <img src="a
        ' b.jpg"> with prp "src=" gives pos 6, so the scan starts at index 9, the opening quote,
        ' and returns a b.jpg. A missing prp returns "".
        Dim lp, pos As Integer
        Dim txt As String
        Dim s As String
        Dim bt, be As Boolean
        pos = InStr(LCase(tag), LCase(prp))
        If pos <= 0 Then
            GetInnerText = ""
            Exit Function
        End If
        txt = ""
        bt = False
        be = False
        For lp = pos + prp.Length - 1 To tag.Length - 1
            s = tag.Substring(lp, 1)
            Select Case s
                '【テキスト中に " が含まれる場合は置換しておくこと】
                Case """"         '"
                    bt = Not bt
                Case Else
                    If bt Then
                        txt = txt & s
                    Else
                        If s = " " Then Exit For
                        If s = ">" Then
                            If be = False Then
                                Exit For
                            Else
                                txt = txt.Substring(0, txt.Length - 1)
                                Exit For
                            End If
                        Else
                            txt = txt & s
                            be = (s = "/")      'su対応
                        End If
                    End If
            End Select
        Next
        Return txt
    End Function
    ''' <summary>
    ''' 画像のダウンロード
    ''' </summary>
    ''' <param name="url">URL</param>
    ''' <returns></returns>
    Public Function DownloadImage(ByVal url As String) As Bitmap
        ' A fresh temp file receives the bytes, and Bitmap loads from a copy of them in memory so
        ' the temp file can be deleted; a failed download or unreadable image data both return
        ' Nothing, with a reason in ErrMsg only for the download case.
        Dim filename As String = IO.Path.GetTempFileName
        If Download(url, filename) Then
            Try
                Dim img As Bitmap = New Bitmap(New MemoryStream(IO.File.ReadAllBytes(filename)))
                IO.File.Delete(filename)
                Return img
            Catch ex As Exception
            End Try
        End If
        IO.File.Delete(filename)
        Return Nothing
    End Function
    ''' <summary>
    ''' 青空文庫の名簿一覧を取得
    ''' </summary>
    ''' <param name="url">名簿ページのＵＲＬ</param>
    ''' <returns>名寄せArrayList</returns>
    Public Function GetAozoraList(ByVal url As String) As ArrayList
        ' The page is decoded as EUC-JP and handed to the stream overload; any failure, including
        ' network errors, returns whatever was built, normally an empty list.
        Dim arr As New ArrayList
        Try
            'ページ取得
            curUrl = url
            Dim req As HttpWebRequest = System.Net.WebRequest.Create(url)
            If bProxy Then
                Dim proxy As New System.Net.WebProxy(ProxyUrl & ":" & ProxyPort)
                proxy.Credentials = New System.Net.NetworkCredential(ProxyID, ProxyPW)
                req.Proxy = proxy
            End If
            Dim res As HttpWebResponse = req.GetResponse()
            Dim st As Stream = res.GetResponseStream
            Dim sr As New StreamReader(st, System.Text.Encoding.GetEncoding("euc-jp"))
            arr = GetAozoraList(sr)
            sr.Close()
            st.Close()
        Catch fx As Exception
        End Try
        Return arr

    End Function
    ''' <summary>
    ''' 青空文庫の名簿一覧を取得（ストリーム）
    ''' </summary>
    ''' <param name="sr">StreamReader</param>
    ''' <returns></returns>
    Public Function GetAozoraList(ByRef sr As StreamReader) As ArrayList
        ' Parses one HTML page line by line for two purposes at once: labelled lines (作家名：, 作品名：,
        ' 底本： and so on) fill the card fields, and anchor lines become sList entries. The first
        ' five labels are matched in the tag-stripped line, the rest in the raw line. The value is
        ' the text between the first and second full-width colon, with full-width spaces turned
        ' into ASCII ones. Each field keeps its first match, except CreationDate, which takes the
        ' last.
        Dim arr As New ArrayList
        Author = "" : AuthorRoma = "" : AuthorReading = ""
        Title = "" : TitleReading = "" : SubTitle = "" : SubTitleReading = ""
        Publisher = "" : Kana = "" : Num = "" : Memo = "" : Book = "" : CreationDate = ""

        Try
            Dim line As String
            Dim l As String
            Dim sTag As sList
            Dim cat As String = ""
            Dim href, name As String
            While sr.EndOfStream = False
                line = sr.ReadLine
                ' l is the line with tags and quoted text removed and <br> turned into line
                ' breaks; it supplies both the label values and the entry names.
                l = GetNoneTag(line, 0)

                If l.Contains("作家名：") Then
                    If Author = "" Then
                        Author = CAozora.TrimTag(l.Split("："c)(1).Replace("　", " "))
                    End If
                ElseIf l.Contains("作家名読み：") Then
                    If AuthorReading = "" Then
                        AuthorReading = l.Split("："c)(1).Replace("　", " ")
                    End If
                ElseIf l.Contains("ローマ字表記：") Then
                    If AuthorRoma = "" Then
                        AuthorRoma = l.Split("："c)(1).Replace("　", " ")
                    End If
                ElseIf l.Contains("作品名：") Then
                    If Title = "" Then
                        Title = CAozora.TrimTag(l.Split("："c)(1).Replace("　", " "))
                    End If
                ElseIf l.Contains("作品名読み：") Then
                    If TitleReading = "" Then
                        TitleReading = l.Split("："c)(1).Replace("　", " ")
                    End If
                ElseIf line.Contains("副題：") Then
                    If SubTitle = "" Then
                        SubTitle = l.Split("："c)(1).Replace("　", " ")
                    End If
                ElseIf line.Contains("副題読み：") Then
                    If SubTitleReading = "" Then
                        SubTitleReading = l.Split("："c)(1).Replace("　", " ")
                    End If
                ElseIf line.Contains("出版社：") Then
                    If Publisher = "" Then
                        Publisher = l.Split("："c)(1).Replace("　", " ")
                    End If
                ElseIf line.Contains("図書カード：No.") Then
                    If Num = "" Then
                        ' Num splits on the ASCII period, e.g. 図書カード：No.123 gives 123.
                        Num = l.Split("."c)(1).Replace("　", " ")
                    End If
                ElseIf line.Contains("作品について：") Then
                    If Memo = "" Then
                        ' Memo keeps full-width spaces and any line breaks that came from <br>.
                        Memo = l.Split("："c)(1)
                    End If
                ElseIf line.Contains("仮名遣い種別：") Then
                    If Kana = "" Then
                        Kana = l.Split("："c)(1).Replace("　", " ")
                    End If
                ElseIf line.Contains("初版発行日：") Then
                    CreationDate = l.Split("："c)(1).Replace("　", " ")
                ElseIf line.Contains("底本：") Then
                    If Book = "" Then
                        Book = l.Split("："c)(1).Replace("　", " ")
                    End If
                End If

                ' A named anchor starts a new category: the text after it on the line becomes cat
                ' for every later entry, and a line where that text is empty keeps the current
                ' category. The start index is the zero-based position of "<a name=", so text
                ' before the anchor is ignored.
                If line.Contains("<a name=") Then
                    Dim txt = GetNoneTag(line, InStr(line, "<a name=") - 1)
                    If txt = "" Then Continue While

                    cat = txt
                    Continue While
                End If
                ' Kept links are non-empty, not in-page (#), and, if absolute http, only those
                ' pointing at .zip or .txt files; relative links are all kept. The name is the
                ' whole tag-stripped line, not just the link text, and names starting with *, [,
                ' →, ▲ or ● are skipped.
                If line.Contains("<a ") Then
                    href = GetHrefUrl(line)
                    name = l
                    If href = "" Then Continue While
                    If href.Substring(0, 1) = "#" Then Continue While
                    If href.Length > 4 AndAlso href.Substring(0, 4) = "http" And href.Contains(".zip") = False And href.Contains(".txt") = False Then Continue While

                    If name = "" Then Continue While
                    If name.Substring(0, 1) = "*" Then Continue While
                    If name.Substring(0, 1) = "["c Then Continue While
                    If name.Substring(0, 1) = "→"c Then Continue While
                    If name.Substring(0, 1) = "▲"c Then Continue While
                    If name.Substring(0, 1) = "●"c Then Continue While

                    ' sTag is a structure, so Add stores a boxed copy and reusing the variable for
                    ' the next entry does not change earlier ones.
                    sTag.Cat = cat
                    sTag.Name = CAozora.TrimTag(name)
                    sTag.link = href
                    arr.Add(sTag)
                    Continue While
                End If
            End While
        Catch ex As Exception
        End Try
        Return arr
    End Function

    ''' <summary>
    ''' 青空文庫の新刊を取得
    ''' </summary>
    ''' <param name="url">新刊ページのＵＲＬ</param>
    ''' <returns>新刊ArrayList</returns>
    Public Function GetWhatsNewList(ByVal url As String) As ArrayList
        ' Same fetch and EUC-JP decoding as the index overload; failures give an empty list.
        Dim arr As New ArrayList
        Try
            'ページ取得
            curUrl = url
            Dim req As HttpWebRequest = System.Net.WebRequest.Create(url)
            If bProxy Then
                Dim proxy As New System.Net.WebProxy(ProxyUrl & ":" & ProxyPort)
                proxy.Credentials = New System.Net.NetworkCredential(ProxyID, ProxyPW)
                req.Proxy = proxy
            End If
            Dim res As HttpWebResponse = req.GetResponse()
            Dim st As Stream = res.GetResponseStream
            Dim sr As New StreamReader(st, System.Text.Encoding.GetEncoding("euc-jp"))
            arr = GetWhatsNewList(sr)
            sr.Close()
            st.Close()
        Catch fx As Exception
        End Try
        Return arr
    End Function
    ''' <summary>
    ''' 青空文庫の新刊一覧を取得（ストリーム）
    ''' </summary>
    ''' <param name="sr">StreamReader</param>
    ''' <returns></returns>
    Public Function GetWhatsNewList(ByRef sr As StreamReader) As ArrayList
        ' Walks the new-release table as a row state machine. Lines containing "<table" are
        ' counted, and only rows of the second table produce entries. Inside a row each "<td" line
        ' opens a cell whose tag-stripped text fills the next empty slot in the fixed order c1,
        ' Title, SubTitle, Author, c2, c3, c4; an empty cell is stored as " " so it still counts
        ' as filled. The last "<a " link seen in the row becomes href.
        Dim arr As New ArrayList
        Dim href As String
        Dim c1 As String = ""
        Dim c2 As String = ""
        Dim c3 As String = ""
        Dim c4 As String = ""
        href = ""

        ' Title, SubTitle and Author are cleared here and after every row, so on return they
        ' belong to no card.
        Title = "" : SubTitle = "" : Author = ""

        Try
            Dim flg, bReg As Boolean
            Dim line As String = ""
            Dim tbl As Integer = 0
            flg = False : bReg = False : tbl = 0 : line = ""

            While sr.EndOfStream = False
                line = sr.ReadLine
                Dim txt As String = GetNoneTag(line, 0)
                If line.Contains("<table") Then
                    tbl += 1
                ElseIf tbl = 2 And line.Contains("</tr") Then
                    '■登録
                    If href <> "" Then
                        Dim sTag As sList
                        sTag.Cat = c1
                        sTag.Name = "[" & Author & "] " & Title & "　" & SubTitle
                        sTag.link = href
                        arr.Add(sTag)
                    End If
                    ' A line holding both "</tr" and the next "<tr" opens the next row at once.
                    flg = False : bReg = False
                    c1 = "" : c2 = "" : c3 = "" : c4 = "" : href = ""
                    Title = "" : SubTitle = "" : Author = ""

                    If line.Contains("<tr") Then flg = True
                    Continue While
                ElseIf tbl = 2 And line.Contains("<tr") Then
                    flg = True
                Else
                    ' A "<td" line counts only after a row has opened; outside a cell, lines are
                    ' skipped until the next "<td".
                    If flg And line.Contains("<td") Then
                        bReg = True
                    ElseIf bReg = False Then
                        Continue While
                    End If

                    ' Most slots reset bReg after filling, so only one line per cell is read. The
                    ' Title slot does not, so lines after the title in the same cell go on to fill
                    ' SubTitle and the later slots, and blank lines before the title are passed
                    ' over because Title is set only from non-empty text.
                    If c1 = "" Then
                        c1 = Trim(txt)
                        If c1 = "" Then c1 = " "
                        bReg = False
                    ElseIf Title = "" Then
                        If Trim(txt) <> "" Then
                            ' A line mentioning 副題 fills Title and SubTitle with the column names,
                            ' so the following cells land in Author and c2 onward.
                            If line.Contains("副題") And line.Contains("副題") Then
                                '2010/11/22 副題がない
                                Title = "作品名"
                                SubTitle = "副題"
                                bReg = False
                            Else
                                Title = Trim(CAozora.TrimTag(txt))
                                If Title = "" Then Title = " "
                            End If
                        End If
                    ElseIf SubTitle = "" Then
                        SubTitle = Trim(CAozora.TrimTag(txt))
                        If SubTitle = "" Then SubTitle = " "
                        bReg = False
                    ElseIf Author = "" Then
                        Author = Trim(CAozora.TrimTag(txt))
                        If Author = "" Then Author = " "
                        bReg = False
                    ElseIf c2 = "" Then
                        c2 = Trim(txt)
                        If c2 = "" Then c2 = " "         '2012/05/31　製作者対応
                        bReg = False
                    ElseIf c3 = "" Then
                        c3 = Trim(txt)
                        If c3 = "" Then c3 = " "
                        bReg = False
                    ElseIf c4 = "" Then
                        c4 = Trim(txt)
                        If c4 = "" Then c4 = " "
                        bReg = False
                    End If
                    ' Named anchors never supply href.
                    If line.Contains("<a name=") Then Continue While
                    If line.Contains("<a ") Then
                        href = GetHrefUrl(line)
                    End If
                End If
            End While
        Catch ex As Exception
        End Try
        Return arr
    End Function
    ''' <summary>
    ''' ルビＺＩＰを取得保存
    ''' </summary>
    ''' <param name="url">ＵＲＬ</param>
    ''' <param name="filename">ファイル名</param>
    ''' <param name="bInfoSave"></param>
    ''' <returns>成功</returns>
    ''' <remarks></remarks>
    Public Function GetRubyZip(ByVal url As String, ByVal filename As String, ByVal bInfoSave As Boolean) As Boolean
        ' When bInfoSave is set and the target is not itself a .dat file, the current card fields
        ' are saved after the download. The info file name keeps only the base name, e.g.
        ' work\abc.zip gives abc.dat, resolved against the current directory. A failed save does
        ' not change the True result.
        If Download(url, filename) Then
            If bInfoSave And LCase(IO.Path.GetExtension(filename)) <> ".dat" Then
                '■情報保存
                Dim infoFile As String = Path.GetFileNameWithoutExtension(filename) & ".dat"
                SaveInfo(infoFile)
            End If
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' 情報ファイルに保存
    ''' </summary>
    ''' <param name="infoFile">ファイル名</param>
    ''' <returns></returns>
    Public Function SaveInfo(ByVal infoFile As String) As Boolean
        ' Writes each card field as a "[Key]" header line followed by its value line, in
        ' Shift-JIS, overwriting infoFile. The order matters to GetInfo: [Title] comes before
        ' [SubTitle], so the subtitle is appended to a title already set. Empty values become
        ' blank lines, which the readers skip. Any write error returns False.
        Dim sw As System.IO.StreamWriter
        Try
            Dim enc = System.Text.Encoding.GetEncoding("Shift-JIS")
            sw = New System.IO.StreamWriter(infoFile, False, enc)
            sw.WriteLine("[Num]")
            sw.WriteLine(Num)
            sw.WriteLine("[Kana]")
            sw.WriteLine(Kana)
            sw.WriteLine("[Author]")
            sw.WriteLine(Author)
            sw.WriteLine("[AuthorReading]")
            sw.WriteLine(AuthorReading)
            sw.WriteLine("[AuthorRoma]")
            sw.WriteLine(AuthorRoma)
            sw.WriteLine("[Title]")
            sw.WriteLine(Title)
            sw.WriteLine("[TitleReading]")
            sw.WriteLine(TitleReading)
            sw.WriteLine("[SubTitle]")
            sw.WriteLine(SubTitle)
            sw.WriteLine("[SubTitleReading]")
            sw.WriteLine(SubTitleReading)
            sw.WriteLine("[Publisher]")
            sw.WriteLine(Publisher)
            sw.WriteLine("[Book]")
            sw.WriteLine(Book)
            sw.WriteLine("[CreationDate]")
            sw.WriteLine(CreationDate)
            sw.WriteLine("[Memo]")
            sw.WriteLine(Memo)
            sw.Close() : sw.Dispose()
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' 情報ファイルを読み込み
    ''' </summary>
    ''' <param name="infoFile"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function LoadInfo(ByVal infoFile As String) As Boolean
        ' Reverse of SaveInfo. A line starting with "[" becomes the current section and each later
        ' non-empty line overwrites that section's field, so a multi-line value keeps only its
        ' last line and a value starting with "[" is read as a header. Unknown sections are
        ' ignored. A missing file returns False with the fields untouched; an open failure returns
        ' False after they were cleared.
        If System.IO.File.Exists(infoFile) = False Then Return False

        Author = "" : AuthorRoma = "" : AuthorReading = ""
        Title = "" : TitleReading = "" : SubTitle = "" : SubTitleReading = ""
        Publisher = "" : Kana = "" : Num = "" : Memo = "" : Book = "" : CreationDate = ""

        Dim sr As System.IO.StreamReader
        Try
            Dim enc = System.Text.Encoding.GetEncoding("Shift-JIS")
            sr = New System.IO.StreamReader(infoFile, enc)
        Catch ex As Exception
            Return False
        End Try
        Dim CurTag As String = ""
        While sr.EndOfStream = False
            Dim line As String = sr.ReadLine
            If line = "" Then Continue While
            If line.Substring(0, 1) = "[" Then
                CurTag = line : Continue While
            End If
            Select Case CurTag
                Case "[Num]" : Num = line
                Case "[Kana]" : Kana = line
                Case "[Author]" : Author = line
                Case "[AuthorReading]" : AuthorReading = line
                Case "[AuthorRoma]" : AuthorRoma = line
                Case "[Title]" : Title = line
                Case "[TitleReading]" : TitleReading = line
                Case "[SubTitle]" : SubTitle = line
                Case "[SubTitleReading]" : SubTitleReading = line
                Case "[Publisher]" : Publisher = line
                Case "[Book]" : Book = line
                Case "[CreationDate]" : CreationDate = line
                Case "[Memo]" : Memo = line
            End Select
        End While
        sr.Close() : sr.Dispose()
        Return True
    End Function
    Public Function GetInfo(ByRef DocInfo As CDocInfo, ByVal infoFile As String, ByVal bRoma As String) As Boolean
        ' Reads the same file format into DocInfo without touching this object's fields. bRoma
        ' picks the reading: [AuthorRoma] when true, [AuthorReading] otherwise. Subtitle and its
        ' reading are appended to Title and TitleReading with a space, e.g. T and S give "T S"; an
        ' empty subtitle line is skipped, so no trailing space appears. [Book] goes to Label, each
        ' [Memo] line is appended to FreeText with CRLF between lines, and Num, Kana and
        ' CreationDate are ignored.
        If System.IO.File.Exists(infoFile) = False Then Return False

        Dim sr As System.IO.StreamReader
        Try
            Dim enc = System.Text.Encoding.GetEncoding("Shift-JIS")
            sr = New System.IO.StreamReader(infoFile, enc)
        Catch ex As Exception
            Return False
        End Try
        Dim CurTag As String = ""
        While sr.EndOfStream = False
            Dim line As String = sr.ReadLine
            If line = "" Then Continue While
            If line.Substring(0, 1) = "[" Then
                CurTag = line : Continue While
            End If
            Select Case CurTag
                Case "[Author]" : DocInfo.Author = line
                Case "[AuthorReading]" : If bRoma = False Then DocInfo.AuthorReading = line
                Case "[AuthorRoma]" : If bRoma = True Then DocInfo.AuthorReading = line
                Case "[Title]" : DocInfo.Title = line
                Case "[TitleReading]" : DocInfo.TitleReading = line
                Case "[SubTitle]" : DocInfo.Title &= " " & line
                Case "[SubTitleReading]" : DocInfo.TitleReading &= " " & line
                Case "[Publisher]" : DocInfo.Publisher = line
                Case "[Book]" : DocInfo.Label = line
                Case "[Memo]"
                    If DocInfo.FreeText <> "" Then DocInfo.FreeText &= vbCrLf
                    DocInfo.FreeText &= line
            End Select
        End While
        sr.Close() : sr.Dispose()
        Return True
    End Function
    ''' <summary>
    ''' 読み（ひらなが）を取得
    ''' </summary>
    ''' <param name="txt"></param>
    ''' <param name="bWakati">分かち書きする</param>
    ''' <returns></returns>
    Public Function YahooYomi(ByVal txt As String, ByVal bWakati As Boolean) As String
        ' Posts the text as form data to YahooAPI and joins the reading of each word element in
        ' the XML reply. Empty input returns "" without a request, and any error, including
        ' network or XML failure, also returns "".
        Dim res As String = ""
        Try


            If txt = "" Then
                Return ""
            End If

            ' The sentence is URL-encoded inside the body, and the whole body is sent as UTF-8
            ' bytes whose count sets ContentLength.
            Dim Params As String = String.Format("appid={0}&results=ma&response=reading&sentence={1}", YahooAppId, HttpUtility.UrlEncode(txt))
            Dim bs() As Byte = System.Text.Encoding.UTF8.GetBytes(Params)

            Dim reg As System.Net.WebRequest = System.Net.WebRequest.Create(YahooAPI)
            reg.Method = "POST"
            reg.ContentType = "application/x-www-form-urlencoded"
            reg.ContentLength = bs.Length
            If bProxy Then
                Dim proxy As New System.Net.WebProxy(ProxyUrl & ":" & ProxyPort)
                proxy.Credentials = New System.Net.NetworkCredential(ProxyID, ProxyPW)
                reg.Proxy = proxy
            End If
            Dim ReqStream As System.IO.Stream = reg.GetRequestStream()
            ReqStream.Write(bs, 0, bs.Length)
            ReqStream.Close() : ReqStream.Dispose()

            Dim wrs As System.Net.WebResponse = reg.GetResponse
            Dim xml As New System.Xml.XmlDocument
            Dim sr As New IO.StreamReader(wrs.GetResponseStream)
            xml.Load(sr)
            sr.Close() : sr.Dispose()
            Dim w As System.Xml.XmlNodeList = xml.GetElementsByTagName("word")
            ' Only the first reading child of each word is used. With bWakati each reading is
            ' followed by a space and a word with an empty reading adds nothing; without it
            ' readings run together and an empty reading adds one space. Example: readings わたし and
            ' は give "わたし は" with bWakati and "わたしは" without, after the final Trim.
            For Each word As System.Xml.XmlNode In w
                For Each n As System.Xml.XmlNode In word.ChildNodes
                    If n.Name = "reading" Then
                        If n.InnerText = "" Then
                            If bWakati Then Exit For
                            res &= " "
                            Exit For
                        End If
                        res &= n.InnerText
                        If bWakati Then res &= " "
                        Exit For
                    End If
                Next
            Next
            res = Trim(res)
        Catch ex As Exception
            Return ""
        End Try
        Return res
    End Function
    ''' <summary>
    ''' Amazonの画像を一覧取得
    ''' </summary>
    ''' <param name="Title">Amazon検索のキーワード（複数も可能）</param>
    ''' <returns>ArrayList(Of sImgAlt)</returns>
    ''' <remarks></remarks>
    Public Function GetAmazonImageList(ByVal Title As String) As ArrayList
        ' The title is URL-encoded into the {0} slot of AmazonURL. Each page is decoded as
        ' Shift_JIS, its image tags are appended to one list, and the next-results link replaces
        ' strURL; the loop stops after AmazonNextMax pages or when no next link exists. The result
        ' holds sImgAlt values: an empty list when none are found, and Nothing, after a message
        ' box, on failure.
        Dim strURL As String = String.Format(AmazonURL, HttpUtility.UrlEncode(Title))
        Dim proxy As System.Net.WebProxy = Nothing
        If bProxy Then
            proxy = New System.Net.WebProxy(ProxyUrl & ":" & ProxyPort)
            proxy.Credentials = New System.Net.NetworkCredential(ProxyID, ProxyPW)
        End If
        Try
            Dim arr As New ArrayList
            For lp As Integer = 1 To AmazonNextMax
                Dim req As System.Net.WebRequest
                req = System.Net.WebRequest.Create(strURL)
                ' With bProxy off, proxy is Nothing, and a null Proxy sends the request direct,
                ' bypassing the system default proxy that the other methods here leave in place.
                req.Proxy = proxy
                Dim res As System.Net.WebResponse = req.GetResponse()
                Dim sjisEnc As Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")
                Dim resSt As System.IO.Stream = res.GetResponseStream()
                Dim sr As System.IO.StreamReader = _
                    New System.IO.StreamReader(resSt, sjisEnc)
                Dim txt As String = sr.ReadToEnd()
                sr.Close()
                resSt.Close()
                AppendImageTag(arr, txt)
                ' The returned href, often relative, is resolved against the page just read.
                strURL = GetPagnNextLink(txt, AmazonNextID)
                If strURL = "" Then Exit For
                strURL = New Uri(req.RequestUri, strURL).AbsoluteUri
            Next
            Return arr
        Catch ex As Exception
            MsgBox("Amazonへの接続に失敗しました。" & vbCrLf & ex.Message, MsgBoxStyle.Exclamation)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' id=pagnNextLingのhrefを取得
    ''' </summary>
    ''' <param name="html"></param>
    ''' <param name="pagnNextLink"></param>
    ''' <returns></returns>
    Public Shared Function GetPagnNextLink(ByVal html As String, ByVal pagnNextLink As String) As String
        ' For each "<a " tag, reads the href value and then looks for "id=" after it; the first
        ' tag whose id equals pagnNextLink, ignoring case, gives its href, otherwise "". p + 4 and
        ' q + 2 are the zero-based indexes just past "href=" and "id=". Example: <a href="/s?p=2"
        ' id="pagnNextLink"> returns /s?p=2. An id placed before href in a tag is not seen.
        Dim tags As ArrayList = GetHrefTag(html)
        For Each tag As String In tags
            If tag = "" Then Continue For
            Dim p As Integer = InStr(LCase(tag), "href=")
            If p <> 0 Then
                Dim href As String = CAozoraCard.GetSubText(tag, p + 4)
                Dim q As Integer = InStr(p + 4 + href.Length, LCase(tag), "id=")
                If q <> 0 Then
                    Dim id As String = CAozoraCard.GetSubText(tag, q + 2)
                    If LCase(id) = LCase(pagnNextLink) Then
                        Return href
                    End If
                End If
            End If
        Next
        Return ""
    End Function
    ''' <summary>
    ''' HTML中のhrefを含むタグを配列で返す
    ''' </summary>
    ''' <param name="html"></param>
    ''' <returns></returns>
    Public Shared Function GetHrefTag(ByVal html As String) As ArrayList
        ' Collects every "<...>" span and keeps those starting "<a " in any case, discarding text
        ' outside tags. Quotes are not tracked, so a ">" inside an attribute value ends the tag
        ' there. The length check keeps Substring(0, 3) in range.
        Dim flg As Boolean = False
        Dim tagArr As New ArrayList
        flg = False
        Dim tag As String = ""
        For Each c As String In html
            Select Case c
                Case "<"
                    flg = True
                    tag &= "<"
                Case ">"
                    flg = False
                    tag &= ">"

                    If tag.Length > 2 Then
                        If LCase(tag).Substring(0, 3) = "<a " Then
                            tagArr.Add(tag)
                        End If
                    End If
                    tag = ""
                Case Else
                    If flg Then
                        tag &= c
                    End If
            End Select
        Next
        Return tagArr
    End Function
    ''' <summary>
    ''' Amazonのタグを配列に追加する
    ''' </summary>
    ''' <param name="tags"></param>
    ''' <param name="html"></param>

    Public Shared Sub AppendImageTag(ByRef tags As ArrayList, ByVal html As String)
        ' Character scanner that pairs each image with a title. An <img> tag mentioning .jpg that
        ' has both src and alt adds an sImgAlt with Title 不明; the next "<a href" tag arms title
        ' capture, and the text up to the next "<" is trimmed and written into the last list
        ' entry. Example: <img src="a.jpg" alt="x"> then <a href="p">Some Book</a> gives src
        ' a.jpg, alt x, Title Some Book. Whitespace-only text leaves 不明 in place.
        Dim htmlFlg As Boolean = False
        Dim TitleFlg As Boolean = False
        Dim Title As String = ""
        Dim tmpTitleFlg As Boolean = False
        Dim tag As String = ""
        Dim sTag As sImgAlt
        For Each t As String In html
            Select Case t
                Case "<"
                    htmlFlg = True
                    tag &= "<"
                    If TitleFlg = True And Title <> "" Then
                        Title = Trim(Title)
                        If Title <> "" And tags.Count > 0 Then
                            ' The ArrayList holds boxed copies of the structure, so the entry is
                            ' copied out, changed and stored back; changing k alone would leave
                            ' the list as it was.
                            Dim k As sImgAlt = tags(tags.Count - 1)
                            k.Title = Title
                            tags(tags.Count - 1) = k
                        End If
                        Title = ""
                        TitleFlg = False
                    End If
                Case ">"
                    htmlFlg = False
                    tag &= ">"

                    ' A length above 7 keeps the Substring(0, 4) and Substring(0, 7) checks in
                    ' range.
                    If tag.Length > 7 Then
                        If LCase(tag).Substring(0, 4) = "<img" And LCase(tag).Contains(".jpg") Then
                            Dim posSrc As Integer = InStr(LCase(tag), "src=")
                            Dim posAlt As Integer = InStr(LCase(tag), "alt=")
                            Dim posWdh As Integer = InStr(LCase(tag), "width=")     '2012/09/29 追加
                            Dim posHgh As Integer = InStr(LCase(tag), "height=")    '2012/09/29 追加
                            If posSrc = 0 Or posAlt = 0 Then
                                tag = ""
                                Continue For
                            End If
                            ' GetSubText takes a zero-based start, and InStr is one-based, so
                            ' adding the attribute name's length minus one lands just after "=",
                            ' e.g. posSrc + 3 for "src=" and posHgh + 6 for "height=". Width and
                            ' height are kept as attribute text, and are empty when the tag lacks them.
                            sTag.src = GetSubText(tag, posSrc + 3)
                            sTag.alt = GetSubText(tag, posAlt + 3)
                            sTag.width = If(posWdh = 0, "", GetSubText(tag, posWdh + 5))      '2012/09/29 追加
                            sTag.height = If(posHgh = 0, "", GetSubText(tag, posHgh + 6))     '2012/09/29 追加
                            sTag.Title = "不明"
                            tags.Add(sTag)
                            tmpTitleFlg = True
                        ElseIf tmpTitleFlg AndAlso LCase(tag).Substring(0, 7) = "<a href" Then
                            tmpTitleFlg = False
                            TitleFlg = True
                        End If
                    End If
                    tag = ""
                Case Else
                    If htmlFlg Then
                        tag &= t
                    ElseIf TitleFlg Then
                        Title &= t
                    End If
            End Select
        Next
    End Sub
    ''' <summary>
    ''' One image from the search results: tag attributes as raw strings plus the captured title, 不明
    ''' until one is found.
    ''' </summary>
    Structure sImgAlt
        Dim alt As String
        Dim src As String
        Dim width As String
        Dim height As String
        Dim Title As String
    End Structure
    ''' <summary>
    ''' One listed link: category or first cell, display name, and href as found in the page,
    ''' possibly relative.
    ''' </summary>
    Public Structure sList
        Dim Cat As String
        Dim Name As String
        Dim link As String
    End Structure
    Public Shared Function GetSubText(ByVal tag As String, ByVal pos As Integer) As String
        ' Reads an attribute value from zero-based index pos. Double quotes toggle quoted mode and
        ' are dropped; outside quotes a space or ">" ends the value, inside quotes both are kept.
        ' Example: <img src="a b.jpg"> with pos at the opening quote returns a b.jpg; unquoted
        ' alt=x> returns x.
        Dim txt As String = ""
        Dim s As String
        Dim bt As Boolean = False
        For lp As Integer = pos To tag.Length - 1
            s = tag.Substring(lp, 1)
            Select Case s
                Case """"         '"
                    bt = Not bt
                Case " "
                    If bt = True Then
                        txt = txt & s
                    Else
                        Exit For
                    End If
                Case ">"
                    If bt = True Then
                        txt = txt & s
                    Else
                        Exit For
                    End If
                Case Else
                    txt = txt & s
            End Select
        Next
        Return txt
    End Function
    ''' <summary>
    ''' 画像を取得する
    ''' </summary>
    ''' <param name="url">URL</param>
    ''' <returns>image</returns>
    ''' <remarks></remarks>
    Public Function GetImage(ByVal url As String) As System.Drawing.Image

        Try
            ' Decodes the image straight from the response stream rather than through a temp file;
            ' any failure returns Nothing.
            Dim req As HttpWebRequest = WebRequest.Create(url)
            If bProxy Then
                Dim proxy As New System.Net.WebProxy(ProxyUrl & ":" & ProxyPort)
                proxy.Credentials = New System.Net.NetworkCredential(ProxyID, ProxyPW)
                req.Proxy = proxy
            End If
            Dim res As HttpWebResponse = req.GetResponse()
            ' The image is copied so the response can be closed and its connection released.
            Dim src As Drawing.Image = Drawing.Image.FromStream(res.GetResponseStream)
            Dim img As Drawing.Image = New Bitmap(src)
            src.Dispose() : res.Close()
            Return img
        Catch ex As Exception
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' リンクをしていないＵＲＬを取得する
    ''' </summary>
    ''' <param name="txt"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetNoneLinkUrl(ByVal txt As String) As String
        ' pos ends as the one-based position of the last "/", which equals the length of the text
        ' up to and including it, so the prefix ending in that slash is returned, e.g.
        ' cards/12/files/x.zip gives cards/12/files/. Text without "/" is returned whole.
        Dim pos As Integer = 0
        Do
            Dim p As Integer = InStr(pos + 1, txt, "/")
            If p = 0 Then Exit Do
            pos = p
        Loop
        If pos = 0 Then Return txt
        Return txt.Substring(0, pos)
    End Function
    ''' <summary>
    ''' リンクをしていないファイル名を取得する
    ''' </summary>
    ''' <param name="txt"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetNoneUrlLink(ByVal txt As String) As String
        ' Same scan, but returns what follows the last "/", e.g. cards/12/files/x.zip gives x.zip;
        ' a trailing "/" gives "" and text without "/" is returned whole.
        Dim pos As Integer = 0
        Do
            Dim p As Integer = InStr(pos + 1, txt, "/")
            If p = 0 Then Exit Do
            pos = p
        Loop
        If pos = 0 Then Return txt
        Return txt.Substring(pos)
    End Function
    Public Shared Function GetHrefUrl(ByVal txt As String) As String
        Dim pos As Integer
        Dim c As Char
        Dim s As String = ""
        Dim flg As Boolean = False

        ' Finds the first "href=", matched with case, and reads from zero-based index pos + 4,
        ' just past "=". Quotes toggle and are dropped; outside quotes a space, "<" or ">" ends
        ' the value, while inside quotes those characters are skipped rather than kept. Example:
        ' <a href="cards/1.html">X</a> gives cards/1.html. No "href=" returns "".
        pos = InStr(txt, "href=")
        If pos = 0 Then Return ""
        For lp As Integer = pos + 4 To txt.Length - 1
            c = CChar(txt.Substring(lp, 1))
            Select Case CStr(c)
                Case """"         '"
                    flg = Not (flg)
                Case " "
                    If flg Then Continue For
                    Exit For
                Case "<"
                    If flg Then Continue For
                    Exit For
                Case ">"
                    If flg Then Continue For
                    Exit For
                Case Else
                    s &= c
            End Select
        Next
        Return s
    End Function
    ''' <summary>
    ''' タグを除去
    ''' </summary>
    ''' <param name="txt"></param>
    ''' <param name="start"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetNoneTag(ByVal txt As String, ByVal start As Integer) As String
        ' Turns <br> and <BR> into line breaks, then from zero-based start copies the text outside
        ' tags. Quoted text is dropped everywhere, but a quote character outside a tag is kept,
        ' and "<" or ">" inside quotes neither opens nor closes a tag. Example: <td>作家名：<a
        ' href="x">Y</a></td> gives 作家名：Y.
        Dim s As String = ""
        Dim bt As Boolean = False
        Dim mt As Boolean = False
        txt = txt.Replace("<br>", vbCrLf)
        txt = txt.Replace("<BR>", vbCrLf)
        For lp As Integer = start To txt.Length - 1
            Dim c As Char = CChar(txt.Substring(lp, 1))
            Select Case CStr(c)
                Case """"      '"
                    bt = Not bt
                    If mt = False Then
                        s &= c
                    End If
                Case Else
                    If bt Then
                    ElseIf c = "<"c Then
                        mt = True
                    ElseIf c = ">"c Then
                        mt = False
                    Else
                        If mt = False Then
                            s &= c
                        End If
                    End If
            End Select
        Next
        Return s
    End Function
End Class
