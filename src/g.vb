Option Explicit On

''' <summary>
''' 全フォームで共有する設定と、プログラムの開始(Sub Main)
''' </summary>
''' <remarks></remarks>
Public Module g
    ''' <summary>
    ''' 設定 default.iniから読み込み、終了時に保存する
    ''' </summary>
    Public Ini As New CIni
    ''' <summary>
    ''' 引数二つ(入力・出力)で起動した場合、ウィンドウを出さずに変換する
    ''' </summary>
    Public bBatch As Boolean = False
    ''' <summary>
    ''' 引数一つで起動した場合に、起動時に開くファイルまたはURL
    ''' </summary>
    Public BatchInputFile As String = ""

    ''' <summary>
    ''' 引数なし:メインウィンドウ 引数一つ:開いて表示 引数二つ:一括変換
    ''' </summary>
    Public Sub Main(ByVal args() As String)
        Application.EnableVisualStyles()
        ' Two or more arguments select batch mode, and only the first two are used, as input and
        ' output.
        If args.Length >= 2 Then
            bBatch = True
            Dim frm As New frmMain
            ' Settings and both tables are loaded here only in batch mode, and their results are
            ' not checked, so a missing file leaves the defaults or an empty table.
            Ini.Load(YenMark(GetAppPath()) & "default.ini")
            frm.GaijiTable.LoadINI(YenMark(GetAppPath()) & "gaiji.ini")
            frm.AccentTable.LoadINI(YenMark(GetAppPath()) & "accent.ini")
            frm.AozoraCard.bProxy = Ini.bProxy
            frm.AozoraCard.ProxyUrl = Ini.ProxyUrl
            frm.AozoraCard.ProxyPort = Ini.ProxyPort
            frm.AozoraCard.ProxyID = Ini.ProxyId
            frm.AozoraCard.ProxyPW = Ini.ProxyPw
            frm.AozoraCard.YahooAPI = Ini.YahooApiUrl
            ' Nothing is written unless the input is read successfully, and in either case the
            ' form is disposed afterwards.
            If frm.SetInputFile(args(0), frm.txtText) Then
                frm.ViewTitleAndAuthor(True)
                Dim title As String = frm.txtTitle.Text
                ' A non-empty txtITitle is put in front with a colon, so Title "B" and ITitle "A"
                ' give "A:B"; the author follows the same rule.
                If frm.txtITitle.Text <> "" Then title = frm.txtITitle.Text & ":" & frm.txtTitle.Text
                Dim author As String = frm.txtAuthor.Text
                If frm.txtIAuthor.Text <> "" Then author = frm.txtIAuthor.Text & ":" & frm.txtAuthor.Text
                If IO.File.Exists(args(1)) Then IO.File.Delete(args(1))
                frm.SaveEPubAndMobi(args(1), title, author, Nothing, Nothing, Ini.bMobi)
            End If
            frm.Dispose()
        Else
            If args.Length = 1 Then BatchInputFile = args(0)
            Application.Run(New frmMain)
        End If
    End Sub

    ''' <summary>
    ''' プログラムのあるフォルダ
    ''' </summary>
    Public Function GetAppPath() As String
        Return IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
    End Function

    ''' <summary>
    ''' パスの末尾に\を付ける 空の場合は空のまま
    ''' </summary>
    Public Function YenMark(ByVal path As String) As String
        ' An empty path stays empty, so a bare file name stays relative, while "C:\app" gives
        ' "C:\app\".
        If path = "" Or path.EndsWith("\") Then Return path
        Return path & "\"
    End Function

    ''' <summary>
    ''' "A","u","False"の形式の一行を分割する 引用符の中の区切り文字はそのまま残す
    ''' </summary>
    Public Function SplitEX(ByVal line As String, ByVal sep As Char) As String()
        Dim ret As New List(Of String)
        Dim sb As New System.Text.StringBuilder
        Dim bQuote As Boolean = False
        For Each c As Char In line
            ' Quote characters only toggle the state and are dropped, so "A,B",c split on a comma
            ' gives A,B and c.
            If c = """"c Then
                bQuote = Not bQuote
            ElseIf c = sep And Not bQuote Then
                ret.Add(sb.ToString) : sb.Length = 0
            Else
                sb.Append(c)
            End If
        Next
        ' The last field is always added, so an empty line yields one empty field and n separators
        ' yield n+1 fields.
        ret.Add(sb.ToString)
        Return ret.ToArray
    End Function
End Module
