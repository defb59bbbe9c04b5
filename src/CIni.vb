''' <summary>
''' 点情報の上下ペアです
''' </summary>
''' <remarks></remarks>
Public Class CLoHi
    Public Lo As Integer '下端
    Public Hi As Integer '上端

    Public Sub New(ByVal rLo As Integer, ByVal rHi As Integer)
        Lo = rLo
        Hi = rHi
    End Sub

    ''' <summary>
    ''' Length counts both ends, so Lo=3 and Hi=7 give 7-3+1 = 5.
    ''' </summary>
    Public Property Length() As Integer
        Get
            Return Hi - Lo + 1
        End Get
        Set(ByVal value As Integer)
            ' Any length below 1 is clamped to 1, so the pair never becomes empty or reversed
            ' through this setter. Lo stays fixed and only Hi moves, so setting 4 on Lo=3 gives
            ' Hi=6.
            If value < 1 Then value = 1
            Hi = Lo + value - 1
        End Set
    End Property
    ''' <summary>
    ''' Integer division truncates toward zero, so Lo=3 and Hi=8 give (11)\2 = 5, the lower of the
    ''' two middle points when the count is even.
    ''' </summary>
    ReadOnly Property Center() As Integer
        Get
            Return ((Hi + Lo) \ 2)
        End Get
    End Property

End Class
''' <summary>
''' 濃淡レベルの白黒グレーです
''' </summary>
''' <remarks></remarks>
Public Class CLevel
    Public Black As Integer
    Public Gray As Integer
    Public White As Integer

    Public Sub New(ByVal b As Integer, ByVal g As Integer, ByVal w As Integer)
        Black = b
        Gray = g
        White = w
    End Sub
    ''' <summary>
    ''' Returns a separate object with the same three levels, so the copy can be changed without
    ''' touching the original.
    ''' </summary>
    Public Function Clone() As CLevel
        Return New CLevel(Black, Gray, White)
    End Function
End Class
''' <summary>
''' 設定の一覧です
''' </summary>
''' <remarks></remarks>
Public Class CIni
    ''' <summary>
    ''' Every field starts with a default, and Load overwrites only the keys it finds, so a missing
    ''' or unreadable key keeps the value set here.
    ''' </summary>
    Public FontFace As String = "res:///Data/fonts/ipagp-mona.ttf"  'フォントフェイス名
    Public RubyMode As Integer = 0  '0:自動振り仮名除去,1:自動振り仮名残す
    Public bRubyHan As Boolean = True
    '全般
    '縦書き本文
    Public LineWeight As String = "1.5"    '行間
    Public InputPath As String = ""
    Public OutputPath As String = ""
    Public MarTop As String = "0em"
    Public MarBottom As String = "0em"
    Public MarRight As String = "0em"
    Public FontSize As String = "medium"
    '横書き本文
    Public ZIP_Comp As String = "6" 'Zip圧縮レベル
    Public bZipKakko As Boolean = True
    Public FileLimit As Integer = 50000 '文字制限
    '縦書き画像
    Public Gamma As Single = 1.0F '画像γ
    Public Quality As Integer = 80 'jpg品質
    Public LimitWidth As Integer = 584  '横
    Public LimitHeight As Integer = 754 '縦
    Public InputZenPath As String = ""  '画像を含むフォルダパスでenterした場合の一括入力
    Public OutputZenPath As String = "" '生成するepubの置く場所
    'プロキシ
    Public bProxy As Boolean = False
    Public ProxyUrl As String = ""
    Public ProxyPort As String = ""
    Public ProxyId As String = ""
    Public ProxyPw As String = ""
    '読み上げ
    Public bAutoRoma As Boolean = False '自動ローマ字変換
    Public bInitial As Boolean = True   'タグ位置の頭文字を用いるモード
    Public Parse As Integer = frmMain.eParse.YahooApi '文節ふりがな法
    Public bWakati As Boolean = True    '分かち書き
    Public YahooApiUrl As String = "http://jlp.yahooapis.jp/MAService/V1/parse" 'Yahooの使用url
    '文字列を板に流す
    Public TitlePrio As Integer = 0 'タイトル自動選定補助
    Public AuthorPrio As Integer = 0    '著者名自動選定補助
    Public GetAuthorS As String = "["    'タイトルから著者名を自動取得するための著者タグ始・終
    Public GetAuthorE As String = "]"
    Public bVolume As Boolean = True    '巻情報を生成するか
    Public bFigPageBreak As Boolean = True  '挿絵で改ページ
    Public BoundSize As Integer = 90    '枠線
    'プレビューの表示行数
    Public PreviewLine As Integer = 500 '(行)
    Public bAozoraTag As Boolean = True '青空文庫タグを有効化
    'レンタルタグ
    Public OutputRssPath As String = ""
    Public bAdSkip As Boolean = True    '広告をスキップする
    Public bRssFolder As Boolean = False    'RSSの出力フォルダー
    Public bRssDate As Boolean = False
    Public bRssFigure As Boolean = True
    Public bRssLink As Boolean = False
    Public RssFigUnder As Integer = 150    'RSS挿絵縦幅
    Public bRssPageBreak As Boolean = False '挿絵前改ページ
    Public HtmlActiveStart As String = ""    'アクティブタグ開始
    Public HtmlActiveEnd As String = ""      '終了
    Public RssIndent As Integer = 1
    Public bMobi As Boolean = False

    ''' <summary>
    ''' Opens the file as UTF-8 and hands it to the stream overload. It returns False if the file
    ''' cannot be opened or reading throws, and the reader is closed and disposed on every path
    ''' after it was opened.
    ''' </summary>
    Public Function Load(ByVal filename As String) As Boolean
        Dim fn As System.IO.StreamReader

        Dim bo As Boolean = False
        Try
            fn = New System.IO.StreamReader(filename, System.Text.Encoding.UTF8)
        Catch ex As Exception
            Return False
        End Try
        Try
            ' Whatever the stream overload returns is passed through unchanged, so success depends
            ' on that overload's rule about the "-" line.
            bo = Load(fn)
        Catch ex As Exception
            fn.Close()
            fn.Dispose()
            Return False
        End Try
        fn.Close()
        fn.Dispose()
        Return bo
    End Function
    ''' <summary>
    ''' Reads key=value lines until a line that is exactly "-" and returns True there, leaving the
    ''' rest of the stream unread for the caller. If the stream ends first it returns False, even
    ''' though every key read before then has already been applied.
    ''' </summary>
    Public Function Load(ByRef fn As System.IO.StreamReader) As Boolean
        Dim lin As String
        Dim i As Integer
        Dim o() As String
        Do Until fn.EndOfStream
            lin = fn.ReadLine()
            If lin = "-" Then Return True '構成ファイル外
            ' Lines without "=" are skipped, so blank lines and free text do not stop the load.
            If Not lin.Contains("=") Then
                '何もしない
            Else
                ' InStr is 1-based and finds the first "=", so a value may itself hold "=".
                i = InStr(lin, "=")
                ' A value that fails to convert, such as "Quality=abc" hitting CInt or
                ' "bProxy=yes" hitting CBool, throws here and is swallowed. That field keeps its
                ' old value and loading goes on with the next line.
                Try
                    ' For "HtmlActiveStart=<a x=1>", i is 16, so Substring(0, 15) gives the key
                    ' "HtmlActiveStart" and Substring(16) gives the value "<a x=1>". A line
                    ' starting with "=" gives an empty key that matches no case.
                    o = {lin.Substring(0, i - 1), lin.Substring(i)}
                    ' Keys must match these names exactly, and unknown keys fall through without
                    ' effect. A new setting needs a case here and a matching line in Save, or it
                    ' will not survive a save and load.
                    Select Case o(0)
                        '縦書き本文
                    Case "FontFace"
                        FontFace = o(1)
                    Case "RubyMode"
                        RubyMode = CInt(o(1))
                    Case "bRubyHan"
                        bRubyHan = CBool(o(1))
                    Case "LineWeight"
                        LineWeight = o(1)
                    Case "InputPath"
                        InputPath = o(1)
                    Case "OutputPath"
                        OutputPath = o(1)
                    Case "MarTop"
                        MarTop = o(1)
                    Case "MarBottom"
                        MarBottom = o(1)
                    Case "MarRight"
                        MarRight = o(1)
                    Case "FontSize"
                        FontSize = o(1)
                        '横書き本文
                    Case "ZIP_Comp"
                        ZIP_Comp = o(1)
                    Case "bZipKakko"
                        bZipKakko = CBool(o(1))
                    Case "FileLimit"
                        FileLimit = CInt(o(1))
                        '縦書き画像
                    Case "Gamma"
                        Gamma = CSng(o(1))
                    Case "Quality"
                        Quality = CInt(o(1))
                    Case "LimitWidth"
                        LimitWidth = CInt(o(1))
                    Case "LimitHeight"
                        LimitHeight = CInt(o(1))
                    Case "InputZenPath"
                        InputZenPath = o(1)
                    Case "OutputZenPath"
                        OutputZenPath = o(1)
                        'プロキシ
                    Case "bProxy"
                        bProxy = CBool(o(1))
                    Case "ProxyUrl"
                        ProxyUrl = o(1)
                    Case "ProxyPort"
                        ProxyPort = o(1)
                    Case "ProxyId"
                        ProxyId = o(1)
                    Case "ProxyPw"
                        ProxyPw = o(1)
                        '読み上げ
                    Case "bAutoRoma"
                        bAutoRoma = CBool(o(1))
                    Case "bInitial"
                        bInitial = CBool(o(1))
                    Case "Parse"
                        Parse = CInt(o(1))
                    Case "bWakati"
                        bWakati = CBool(o(1))
                    Case "YahooApiUrl"
                        YahooApiUrl = o(1)
                        '文字列を板に流す
                    Case "TitlePrio"
                        TitlePrio = CInt(o(1))
                    Case "AuthorPrio"
                        AuthorPrio = CInt(o(1))
                    Case "GetAuthorS"
                        GetAuthorS = o(1)
                    Case "GetAuthorE"
                        GetAuthorE = o(1)
                    Case "bVolume"
                        bVolume = CBool(o(1))
                    Case "bFigPageBreak"
                        bFigPageBreak = CBool(o(1))
                    Case "BoundSize"
                        BoundSize = CInt(o(1))
                    Case "PreviewLine"
                        PreviewLine = CInt(o(1))
                    Case "bAozoraTag"
                        bAozoraTag = CBool(o(1))
                    Case "OutputRssPath"
                        OutputRssPath = o(1)
                    Case "bAdSkip"
                        bAdSkip = CBool(o(1))
                    Case "bRssFolder"
                        bRssFolder = CBool(o(1))
                    Case "bRssDate"
                        bRssDate = CBool(o(1))
                    Case "bRssFigure"
                        bRssFigure = CBool(o(1))
                    Case "bRssLink"
                        bRssLink = CBool(o(1))
                    Case "RssFigUnder"
                        RssFigUnder = CInt(o(1))
                    Case "bRssPageBreak"
                        bRssPageBreak = CBool(o(1))
                    Case "HtmlActiveStart"
                        HtmlActiveStart = o(1)
                    Case "HtmlActiveEnd"
                        HtmlActiveEnd = o(1)
                    Case "RssIndent"
                        RssIndent = CInt(o(1))
                    Case "bMobi"
                        bMobi = CBool(o(1))
                    End Select
                Catch ex As Exception
                End Try
            End If
        Loop
        ' The stream reached its end without a "-" line.
        Return False
    End Function

    ''' <summary>
    ''' Opens the file for overwrite (append is False) as UTF-8. It returns False if it cannot be
    ''' opened or if writing throws, and True after all keys are written and the writer is closed.
    ''' </summary>
    Public Function Save(ByVal Filename As String) As Boolean
        Dim fn As System.IO.StreamWriter
        Try
            fn = New System.IO.StreamWriter(Filename, False, System.Text.Encoding.UTF8)
        Catch ex As Exception
            Return False
        End Try
        Try
            Save(fn)
        Catch ex As Exception
            fn.Close()
            fn.Dispose()
            Return False
        End Try
        fn.Close()
        fn.Dispose()
        Return True
    End Function
    ''' <summary>
    ''' Writes every field as one "Key=Value" line, using the same key names that Load matches.
    ''' Booleans come out as "True" or "False", which CBool reads back. Numbers, including Gamma,
    ''' are formatted with the current culture, as CSng and CInt in Load expect. No "-" line is
    ''' written, so a caller can keep writing to the same stream after this.
    ''' </summary>
    Public Sub Save(ByRef fn As System.IO.StreamWriter)
        With fn
            '縦書き本文
            .Write("FontFace=") : .WriteLine(FontFace)
            .Write("RubyMode=") : .WriteLine(RubyMode)
            .Write("bRubyHan=") : .WriteLine(bRubyHan)
            .Write("LineWeight=") : .WriteLine(LineWeight)
            .Write("InputPath=") : .WriteLine(InputPath)
            .Write("OutputPath=") : .WriteLine(OutputPath)
            .Write("MarTop=") : .WriteLine(MarTop)
            .Write("MarBottom=") : .WriteLine(MarBottom)
            .Write("MarRight=") : .WriteLine(MarRight)
            .Write("FontSize=") : .WriteLine(FontSize)
            '横書き本文
            .Write("ZIP_Comp=") : .WriteLine(ZIP_Comp)
            .Write("bZipKakko=") : .WriteLine(bZipKakko)
            .Write("FileLimit=") : .WriteLine(FileLimit)
            '縦書き画像
            .Write("Gamma=") : .WriteLine(Gamma)
            .Write("Quality=") : .WriteLine(Quality)
            .Write("LimitWidth=") : .WriteLine(LimitWidth)
            .Write("LimitHeight=") : .WriteLine(LimitHeight)
            .Write("InputZenPath=") : .WriteLine(InputZenPath)
            .Write("OutputZenPath=") : .WriteLine(OutputZenPath)
            'プロキシ
            .Write("bProxy=") : .WriteLine(bProxy)
            .Write("ProxyUrl=") : .WriteLine(ProxyUrl)
            .Write("ProxyPort=") : .WriteLine(ProxyPort)
            .Write("ProxyId=") : .WriteLine(ProxyId)
            .Write("ProxyPw=") : .WriteLine(ProxyPw)
            '読み上げ
            .Write("bAutoRoma=") : .WriteLine(bAutoRoma)
            .Write("bInitial=") : .WriteLine(bInitial)
            .Write("Parse=") : .WriteLine(Parse)
            .Write("bWakati=") : .WriteLine(bWakati)
            .Write("YahooApiUrl=") : .WriteLine(YahooApiUrl)
            '文字列を板に流す
            .Write("TitlePrio=") : .WriteLine(TitlePrio)
            .Write("AuthorPrio=") : .WriteLine(AuthorPrio)
            .Write("GetAuthorS=") : .WriteLine(GetAuthorS)
            .Write("GetAuthorE=") : .WriteLine(GetAuthorE)
            .Write("bVolume=") : .WriteLine(bVolume)
            .Write("bFigPageBreak=") : .WriteLine(bFigPageBreak)
            .Write("BoundSize=") : .WriteLine(BoundSize)
            'プレビュー
            .Write("PreviewLine=") : .WriteLine(PreviewLine)
            .Write("bAozoraTag=") : .WriteLine(bAozoraTag)
            'レンタルタグ
            .Write("OutputRssPath=") : .WriteLine(OutputRssPath)
            .Write("bAdSkip=") : .WriteLine(bAdSkip)
            .Write("bRssFolder=") : .WriteLine(bRssFolder)
            .Write("bRssDate=") : .WriteLine(bRssDate)
            .Write("bRssFigure=") : .WriteLine(bRssFigure)
            .Write("bRssLink=") : .WriteLine(bRssLink)
            .Write("RssFigUnder=") : .WriteLine(RssFigUnder)
            .Write("bRssPageBreak=") : .WriteLine(bRssPageBreak)
            .Write("HtmlActiveStart=") : .WriteLine(HtmlActiveStart)
            .Write("HtmlActiveEnd=") : .WriteLine(HtmlActiveEnd)
            .Write("RssIndent=") : .WriteLine(RssIndent)
            .Write("bMobi=") : .WriteLine(bMobi)
        End With
    End Sub
End Class

'形態素解析ライブラリMeCabのDLLの利用;
Public Class CMeCab

    ''' <summary>
    ''' Ansi marshalling converts the .NET strings to the system ANSI code page on the way in. The
    ''' DLL is loaded from this fixed path on first call, and if it cannot be loaded the call
    ''' throws.
    ''' </summary>
    Public Declare Ansi Function mecab_new2 Lib "C:\Program Files\MeCab\bin\libmecab.dll" (ByVal arg As String) As IntPtr
    Public Declare Ansi Function mecab_sparse_tostr Lib "C:\Program Files\MeCab\bin\libmecab.dll" (ByVal m As IntPtr, <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPStr)> ByVal str As String) As IntPtr
    ''' <summary>
    ''' Frees the tagger made by mecab_new2. It must be called once per handle after the last parse.
    ''' </summary>
    Public Declare Sub mecab_destroy Lib "C:\Program Files\MeCab\bin\libmecab.dll" (ByVal m As IntPtr)

    Const LIBMECABPATH As String = "C:\Program Files\MeCab\bin\libmecab.dll"    'MeCabのパス

    ''' <summary>
    ''' Returns the readings of txt joined in order, one output line per input line. With wakati on,
    ''' readings are separated by single spaces. Returns "" for empty input or when the tagger
    ''' cannot be created.
    ''' </summary>
    Public Shared Function Kanji2Yomi(ByVal hWnd As IntPtr, ByVal txt As String, _
        ByVal han As Boolean, ByVal wakati As Boolean, ByVal SubIME As Boolean) As String
        If txt = "" Then Return ""
        ' With han on, only full-width Latin letters and digits are narrowed before parsing, so
        ' "ＡＢ１" becomes "AB1" while kana, kanji and other symbols are left as they are.
        If han = True Then
            Dim tmp As String = ""
            For n As Integer = 0 To txt.Length - 1
                Dim c As String = txt.Chars(n)
                If c >= "Ａ" And c <= "Ｚ" Then
                    tmp += StrConv(c, VbStrConv.Narrow)
                ElseIf c >= "ａ" And c <= "ｚ" Then
                    tmp += StrConv(c, VbStrConv.Narrow)
                ElseIf c = "０" Or (c >= "１" And c <= "９") Then
                    tmp += StrConv(c, VbStrConv.Narrow)
                Else
                    tmp += c
                End If
            Next
            txt = tmp
        End If

        '文字列の取得
        Dim res As String = ""

        'IntPtr型変数pを定義する
        Dim p As IntPtr
        ' A missing DLL or failed entry point surfaces here as an exception, and the method then
        ' returns "" without parsing anything.
        Try
            '引数""を指定してMeCabプロセスを起動、IntPtr型のポインタを返す
            p = mecab_new2("")
        Catch ex As Exception
            Return ""
        End Try
        ' A tagger that cannot be made, e.g. without its dictionary, comes back as a null handle.
        If p = IntPtr.Zero Then Return ""

        Dim tr As IO.StringReader = New System.IO.StringReader(txt)
        ' Each line of the input is parsed on its own. The loop stops once Peek returns -1 at the
        ' end of the text, or 0 for a NUL character.
        Do While tr.Peek() > 0
            Dim s As String
            Dim ss As String
            s = tr.ReadLine
            '文字列の変換
            Dim ptr As IntPtr
            '文字列解析
            ptr = mecab_sparse_tostr(p, s)
            ' Copies the tagger's output into a managed string straight away, decoding it with the
            ' same ANSI code page used for the input.
            ss = Runtime.InteropServices.Marshal.PtrToStringAnsi(ptr)
            If ss <> "" Then
                ' Tagger output lines are split again below, and each node becomes one line of the
                ' form "surface<TAB>feature,feature,...".
                ss = ss.Replace(vbLf, vbCrLf)
                Dim tr2 As IO.StringReader = New System.IO.StringReader(ss)
                Do While tr2.Peek() > 0
                    Dim line As String = tr2.ReadLine()
                    If line IsNot Nothing AndAlso line.Length > 0 Then
                        ' When the surface itself is a comma, splitting on commas would leave an
                        ' empty first field and misplace the reading. So a comma token is copied
                        ' through as ",", with a leading space when words are being separated.
                        If line.Substring(0, 1) = "," Then
                            If res = "" Or wakati = False Then
                                res += ","
                            Else
                                res += " ,"
                            End If
                        Else
                            ' Splitting on both comma and tab puts the surface in tmp(0) and the
                            ' feature fields after it.
                            Dim tmp() As String = line.Split(","c, ControlChars.Tab)
                            If tmp.Length > 1 Then
                                ' The next-to-last field is taken as the reading. For a node whose
                                ' features end in "...,カンジ,カンジ" this yields "カンジ".
                                Dim temp As String = tmp(tmp.Length - 2)
                                ' "*" marks a field with no value, as for unknown words, so the
                                ' surface text is used in its place.
                                If temp = "*" Then temp = tmp(0)
                                ' Each reading is passed on once more through CTextConv.Kanji2Yomi
                                ' when SubIME is set.
                                If SubIME Then temp = CTextConv.Kanji2Yomi(hWnd, temp, True)
                                ' The separator test looks at the whole result built so far, not
                                ' the current line. So after the first token, every token gets a
                                ' leading space in wakati mode, including one that follows a line
                                ' break.
                                If res = "" Or wakati = False Then
                                    res += temp
                                Else
                                    res += " " + temp
                                End If
                            Else
                                ' A line with no comma or tab, which is the "EOS" line the tagger
                                ' ends each sentence with, becomes a line break. This way input
                                ' line breaks are kept in the output.
                                res += vbCrLf
                            End If
                        End If
                    End If
                Loop
            End If
        Loop
        ' The tagger is destroyed only on this normal path, after every input line has been
        ' parsed.
        tr.Close()

        'MeCabプロセスを終了する
        mecab_destroy(p)

        ' The joined text goes through CTextConv.TrimDoubleSpace before it is returned.
        Return CTextConv.TrimDoubleSpace(res)
    End Function

End Class
