Option Explicit On
Imports System.IO
Imports System.Text
Imports Arc
Imports System.Windows.Forms
Imports Microsoft.VisualBasic.FileIO
Imports System.ComponentModel

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Drives the main window. An input path, dropped file or web address goes through the short
    ''' SetInputFile overload, which picks an archive entry if needed and hands off to the long
    ''' overload; that overload rebuilds the shared Aozora object and reads the text into it.
    ''' ViewAozora then previews Aozora's Lines, and ViewTitleAndAuthor fills the title, author and
    ''' initial boxes from GetTitleAndAuthor. Saving builds an ePub folder tree in ePubTemp beside
    ''' the program, then either zips it or runs the MOBIGEN executable on it, and finally deletes
    ''' the tree. While work runs, bBusy and SetButton lock the controls, and the m_ fields remember
    ''' the current input so that illustrations can later be read again from the same archive.
    ''' </summary>
    Const MOBIGEN = "mobigen.exe"

    ''' <summary>
    ''' Kinds of input. The negative values mark documents read as XML (RSS) or HTML.
    ''' GetTitleAndAuthor takes names from Aozora for those two, and ViewTitleAndAuthor forces their
    ''' author to RSS or HTML. Text is 0 and the archive kinds count up from it: Lha 1, Zip 2,
    ''' SevenZip 3, Rar 4.
    ''' </summary>
    Public Enum eFileMode
        HTML = -2
        XML = -1
        Text
        Lha
        Zip
        SevenZip
        Rar
    End Enum

    ''' <summary>
    ''' Reading engine chosen by Ini.Parse. Yomi and Roma switch on it to pick the kana or romaji
    ''' conversion applied to titles and author names.
    ''' </summary>
    Public Enum eParse
        MSIME
        MeCab
        MeCab_MSIME
        YahooApi
    End Enum

    ''' <summary>
    ''' Starts True so that chkAozoraTag_CheckedChanged ignores the value set from Ini during load.
    ''' frmMain_Load clears it, and SetInputFile sets it again while a read runs. The RSS, Aozora
    ''' and downloader buttons do nothing while it is set.
    ''' </summary>
    Public bBusy As Boolean = True
    ''' <summary>
    ''' Path or address of the last input that was read successfully. GetTitleAndAuthor derives
    ''' names from it, btnOpen_Click uses it as the dialog's start file, and CreateIndexXhtmlFile
    ''' opens it again to pull illustrations out of the archive.
    ''' </summary>
    Public m_InputFile As String = ""
    ''' <summary>
    ''' Kind of the last successful input. Only the long SetInputFile sets it, and only on success;
    ''' ViewTitleAndAuthor and CreateIndexXhtmlFile branch on it.
    ''' </summary>
    Public m_FileMode As eFileMode = eFileMode.Text
    ''' <summary>
    ''' Entry chosen inside the archive, its uncompressed size, and whether it was taken without
    ''' asking. A later call with bReuseSelArc True rereads the same entry from these.
    ''' GetTitleAndAuthor uses the entry name when the archive held several texts.
    ''' </summary>
    Dim m_SelArcFileName As String
    Dim m_SelArcOriginalSize As UInt32
    Dim m_SelArcSingle As Boolean
    ''' <summary>
    ''' Tables loaded from gaiji.ini and accent.ini at startup. Every new CAozora receives them, so
    ''' they outlive each individual read.
    ''' </summary>
    Public GaijiTable As CGaiji = New CGaiji
    Public AccentTable As CAccent = New CAccent
    ''' <summary>
    ''' Holds the parsed lines of the current input. It is disposed and replaced on every read, so
    ''' no other code should keep the old reference. SetButton enables Save only while it has lines.
    ''' </summary>
    Public Aozora As CAozora = New CAozora
    ''' <summary>
    ''' Shared across reads. It carries proxy settings copied from Ini, the card metadata read by
    ''' GetTitleAndAuthor, the reading service that Yomi and Roma use, and the list used by the
    ''' downloader.
    ''' </summary>
    Public AozoraCard As CAozoraCard = New CAozoraCard

    ''' <summary>
    ''' Sound played by PlayWave. It is assigned only in interactive runs, so it stays Nothing in
    ''' batch mode.
    ''' </summary>
    Public waveFile As String
    ''' <summary>
    ''' When True, page files are written in Shift_JIS and declare that charset. Otherwise they are
    ''' written and declared as UTF-8. The stylesheet link always declares UTF-8.
    ''' </summary>
    Private bShiftJis As Boolean = False

    ''' <summary>
    ''' Result of GetTitleAndAuthor: the display title and author, their kana readings (Yomi), their
    ''' romaji forms (Roma) and the kana-usage label shown in txtKana. The romaji forms supply the
    ''' initials and, with Ini.bAutoRoma, the edit boxes.
    ''' </summary>
    Public Structure stuTitleAndAuthor
        Dim Title As String
        Dim TitleRoma As String
        Dim TitleYomi As String
        Dim Author As String
        Dim AuthorYomi As String
        Dim AuthorRoma As String
        Dim Kana As String
    End Structure

    ''' <summary>
    ''' In interactive runs, loads the settings and tables from files beside the program. It then
    ''' mirrors the settings into the controls and AozoraCard, fixes a few RSS and HTML options for
    ''' this session, and clears bBusy. If a start-up file was given, it is read. SetButton runs
    ''' last, so Save is enabled only if a text was actually read.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not bBatch Then
            Ini.Load(YenMark(GetAppPath()) & "default.ini")
            GaijiTable.LoadINI(YenMark(GetAppPath()) & "gaiji.ini")
            AccentTable.LoadINI(YenMark(GetAppPath()) & "accent.ini")
            waveFile = YenMark(GetAppPath()) & "complete.wav"
        End If

        radePub.Checked = Not Ini.bMobi
        radMobi.Checked = Ini.bMobi
        chkAozoraTag.Checked = Ini.bAozoraTag
        AozoraCard.bProxy = Ini.bProxy
        AozoraCard.ProxyUrl = Ini.ProxyUrl
        AozoraCard.ProxyPort = Ini.ProxyPort
        AozoraCard.ProxyID = Ini.ProxyId
        AozoraCard.ProxyPW = Ini.ProxyPw
        AozoraCard.YahooAPI = Ini.YahooApiUrl
        ' These four settings are overwritten on every start, so the values saved in the ini for
        ' them never reach this session's reads.
        Ini.bRssFigure = True
        Ini.bRssPageBreak = False
        Ini.HtmlActiveStart = ""
        Ini.HtmlActiveEnd = ""
        bBusy = False

        ' A path given at start-up is opened immediately, but only when the window is interactive.
        If Not bBatch And BatchInputFile <> "" Then
            If SetInputFile(BatchInputFile, txtText) Then
                ViewTitleAndAuthor(True)
            End If
        End If

        SetButton(True)
    End Sub

    ''' <summary>
    ''' Writes the settings back to default.ini on close, so the last folders, output format and
    ''' options persist. Skipped in batch mode.
    ''' </summary>
    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) _
        Handles MyBase.FormClosing
        If Not bBatch Then
            Ini.Save(YenMark(GetAppPath()) & "default.ini")
        End If
    End Sub

    ''' <summary>
    ''' Play starts the sound asynchronously and returns. A missing or unreadable file is ignored,
    ''' so finishing a conversion can never fail here. Load reads the file first on this thread, so
    ''' under Mono a missing file is caught here rather than raised on Play's worker thread.
    ''' </summary>
    Public Sub PlayWave()
        Try
            Dim sp As New System.Media.SoundPlayer(waveFile)
            sp.Load()
            sp.Play()
        Catch ex As Exception
            'エラーが発生した時には、何もしない
        End Try
    End Sub

    ''' <summary>
    ''' Shared by the form, both text boxes and the Open button, so a file can be dropped anywhere.
    ''' Only file drops show the copy cursor, which keeps other data from reaching _DragDrop.
    ''' </summary>
    Private Sub _DragEnter(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) _
        Handles MyBase.DragEnter, txtInput.DragEnter, txtText.DragEnter, btnOpen.DragEnter
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.Copy 'マウスカーソルの形をコピーに対応するものに変える
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    ''' <summary>
    ''' Opens only the first dropped file; any others are ignored. The controls are disabled during
    ''' the read, and the name fields are cleared when the read fails.
    ''' </summary>
    Private Sub _DragDrop(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) _
        Handles MyBase.DragDrop, txtInput.DragDrop, txtText.DragDrop, btnOpen.DragDrop
        Dim files As String()
        files = e.Data.GetData(DataFormats.FileDrop, False)
        Cursor.Current = Cursors.WaitCursor
        SetButton(False)
        If SetInputFile(files(0), txtText) Then
            ViewTitleAndAuthor(True)
        Else
            ViewTitleAndAuthor(False)
        End If
        SetButton(True)
        Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Ignored while bBusy is set, so loading the setting into the box at startup does not write it
    ''' back. Otherwise the choice is stored at once and used by the next read and by
    ''' GetTitleAndAuthor.
    ''' </summary>
    Private Sub chkAozoraTag_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles chkAozoraTag.CheckedChanged
        If bBusy Then Exit Sub
        Ini.bAozoraTag = chkAozoraTag.Checked
    End Sub

    ''' <summary>
    ''' Enables or disables every input control together. Save also needs at least one parsed line
    ''' in Aozora, so it stays off with ena True when nothing was read.
    ''' </summary>
    Sub SetButton(ByVal ena As Boolean)
        txtInput.Enabled = ena
        chkAozoraTag.Enabled = ena
        btnOpen.Enabled = ena
        btnSave.Enabled = ena And (Aozora.Lines.Count > 0)
        btnDownload.Enabled = ena
        btnAozoraZen.Enabled = ena
        btnRss.Enabled = ena
        btnSetting.Enabled = ena
        txtTitle.Enabled = ena
        txtAuthor.Enabled = ena
        txtITitle.Enabled = ena
        txtIAuthor.Enabled = ena
        txtText.Enabled = ena
        txtKana.Enabled = ena
    End Sub

    ''' <summary>
    ''' While Ctrl is held, btnOpen_MouseMove changes the button text to URL, so the same click
    ''' either prompts for an address or shows a file dialog. An empty address cancels without
    ''' touching the current input.
    ''' </summary>
    Private Sub btnOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles btnOpen.Click
        If LCase(btnOpen.Text).Contains("url") Then
            Dim url As String
            url = InputBox("取得したいURLを入力してください。", "インターネットアクセス")
            If url = "" Then Exit Sub
            SetButton(False)
            If SetInputFile(url, txtText) Then
                ViewTitleAndAuthor(True)
            Else
                ViewTitleAndAuthor(False)
            End If
            SetButton(True)
        Else
            Dim dlg As OpenFileDialog
            dlg = New OpenFileDialog
            dlg.Filter = _
                "対応ファイル(*.zip;*.lzh;*.7z;*.rar;*.txt)|*.zip;*.lzh;*.7z;*.rar;*.txt|" & _
                "テキストファイル(*.txt)|*.txt|" & _
                "XMLファイル(*.xml)|*.xml|" & _
                "すべてのファイル(*.*)|*.*"
            ' Starting point for the dialog: the last opened input if there is one, else the last
            ' input folder plus the supported wildcard pattern as the file name. If neither is
            ' set, the dialog uses its own default.
            Dim dirInit As String = m_InputFile
            If dirInit = "" Then
                If Ini.InputPath <> "" Then
                    dirInit = Ini.InputPath
                    dlg.FileName = YenMark(dirInit) & "*.zip;*.lzh;*.7z;*.rar;*.txt"
                End If
            Else
                dlg.FileName = dirInit
            End If
            Dim res As DialogResult
            ' If the retry with a cleared name also throws, the first exception's message is shown
            ' and nothing is opened.
            Try
                res = dlg.ShowDialog(Me)
            Catch ex As Exception
                Try
                    'ファイル名が存在しない場合に発生する。そのエラーを回避するため
                    dlg.FileName = ""
                    res = dlg.ShowDialog(Me)
                Catch ex2 As Exception
                    MsgBox(ex.Message, MsgBoxStyle.Exclamation)
                    Exit Sub
                End Try
            End Try
            If res = Windows.Forms.DialogResult.OK Then
                SetButton(False)
                If SetInputFile(dlg.FileName, txtText) Then
                    ViewTitleAndAuthor(True)
                Else
                    ViewTitleAndAuthor(False)
                End If
                SetButton(True)
            End If
            dlg.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' With enb True, fills the fields from GetTitleAndAuthor for the current input; with False,
    ''' clears them all. Initials are the upper-cased first letter of the romaji forms, so TitleRoma
    ''' "wagahai" gives W. They are refreshed only when Ini.bInitial is on; otherwise the previous
    ''' initials stay. RSS and HTML inputs then override the author as RSS/R or HTML/H, whatever was
    ''' found.
    ''' </summary>
    Public Sub ViewTitleAndAuthor(ByVal enb As Boolean)
        If enb Then
            Dim TitleAndAuthor As stuTitleAndAuthor = GetTitleAndAuthor(m_InputFile, m_SelArcFileName, m_SelArcSingle)
            If Ini.bInitial Then
                txtITitle.Text = ""
                If TitleAndAuthor.TitleRoma <> "" Then
                    txtITitle.Text = UCase(TitleAndAuthor.TitleRoma.Substring(0, 1))
                End If
                txtIAuthor.Text = ""
                If TitleAndAuthor.AuthorRoma <> "" Then
                    txtIAuthor.Text = UCase(TitleAndAuthor.AuthorRoma.Substring(0, 1))
                End If
            End If
            If Ini.bAutoRoma Then
                txtTitle.Text = TitleAndAuthor.TitleRoma
                txtAuthor.Text = TitleAndAuthor.AuthorRoma
            Else
                txtTitle.Text = TitleAndAuthor.Title
                txtAuthor.Text = TitleAndAuthor.Author
            End If
            txtKana.Text = TitleAndAuthor.Kana
            If m_FileMode = eFileMode.XML Then
                txtIAuthor.Text = "R"
                txtAuthor.Text = "RSS"
            ElseIf m_FileMode = eFileMode.HTML Then
                txtIAuthor.Text = "H"
                txtAuthor.Text = "HTML"
            End If
        Else
            txtITitle.Text = ""
            txtIAuthor.Text = ""
            txtTitle.Text = ""
            txtAuthor.Text = ""
            txtKana.Text = ""
        End If
    End Sub
    ''' <summary>
    ''' Front end for opening a path or an address. It stores the folder as the next input folder,
    ''' then dispatches by kind. Addresses and plain text go straight to the long overload. Archives
    ''' first check the extractor library, list their text entries and settle on one entry, asking
    ''' the user when there are several. On success the preview is rebuilt by ViewAozora. With
    ''' bReuseSelArc True, listing is skipped and the entry remembered from the previous read is
    ''' reused; with bInputValue False, Ini.InputPath is left alone.
    ''' </summary>
    Public Function SetInputFile(ByVal file As String, ByVal txtBox As TextBox, _
        Optional ByVal bReuseSelArc As Boolean = False, _
        Optional ByVal bInputValue As Boolean = True) As Boolean
        bBusy = True
        If bInputValue Then
            Ini.InputPath = Path.GetDirectoryName(file)
        End If

        'インターネットアクセスの場合
        If LCase(file).Contains("http:") Then
            ' Any path containing http: is treated as an address, whatever its extension. The long
            ' overload applies the same test, so the two checks must change together.
            Console.WriteLine("インターネットアクセスを行います。")
            If SetInputFile(file, "", 0, True, ProgressBar1, Nothing, txtBox) Then
                Call ViewAozora()
            Else
                txtText.Text = ""
                Return False
            End If
            Console.WriteLine("インターネットアクセスが終了しました。")
            Return True
        End If

        'アーカイブの場合
        Select Case LCase(Path.GetExtension(file))
            ' The extension chooses both the archive mode and the library name; the library name
            ' is used only in the error message.
            Case ".lzh", ".zip", ".rar", ".7z"
                Dim tmpMode As eFileMode = eFileMode.Text
                Dim tmpDllName As String = ""
                Select Case LCase(Path.GetExtension(file))
                    Case ".lzh"
                        tmpMode = eFileMode.Lha
                        tmpDllName = "UnLha32.dll"
                    Case ".zip"
                        tmpMode = eFileMode.Zip
                        tmpDllName = "UnZip32.dll"
                    Case ".rar"
                        tmpMode = eFileMode.Rar
                        tmpDllName = "UnRar32.dll"
                    Case ".7z"
                        tmpMode = eFileMode.SevenZip
                        tmpDllName = "7-Zip32.dll"
                End Select
                Try
                    ' GetVersion is called only as a probe. If the extraction library cannot be
                    ' loaded, the call throws and the archive is refused before anything is read.
                    Dim i As Int16 = GetVersion(tmpMode)
                Catch ex As Exception
                    MsgBox(tmpDllName & "にアクセス出来ないため、解凍できませんでした。" & vbCrLf & _
                        "以下のサイトから入手して下さい。" & vbCrLf & _
                        "http://www.madobe.net/archiver/index.html", MsgBoxStyle.Exclamation)
                    bBusy = False
                    Return False
                End Try
                Dim bSingle As Boolean = True
                Dim selArcFile As String = ""
                Dim selArcOriginalSize As UInt32 = 0
                ' bReuseSelArc False means a fresh open, where the archive listing decides which
                ' entry is read.
                If bReuseSelArc = False Then

                    'アーカイブに含まれる最初のファイルを解凍する
                    Dim AozoraFiles As ArrayList = GetArcAozoraFile(tmpMode, file)
                    If AozoraFiles.Count = 0 Then
                        Dim msg As String = "選択した圧縮ファイルにテキストが見つかりませんでした。"
                        If bBatch Then
                            Console.WriteLine(msg)
                        Else
                            MsgBox(msg & vbCrLf & file, MsgBoxStyle.Exclamation)
                        End If
                        bBusy = False
                        Return False
                    ElseIf AozoraFiles.Count = 1 Or (bBatch And AozoraFiles.Count >= 1) Then
                        'ファイルが単独の場合
                        bSingle = True
                        ' A single text entry, or any number of them in batch mode, takes the
                        ' first listed entry without asking. A batch archive holding three .txt
                        ' files therefore converts only the first.
                        selArcFile = AozoraFiles(0).szFileName
                        selArcOriginalSize = AozoraFiles(0).dwOriginalSize
                    Else
                        'アーカイブ内に二つ以上テキストファイルがあったときの処理。
                        'フォームを表示して選択してもらう

                        bSingle = False
                        ' Lists every text entry with the first one preselected. The choice is
                        ' matched back by name, so with duplicate names the last match wins.
                        ' Cancelling leaves selArcFile empty, and the open then fails without a
                        ' message.
                        Dim dlg As frmSelect = New frmSelect
                        Dim AozoraFile As INDIVIDUALINFO
                        Dim SelAozoraFile As INDIVIDUALINFO
                        For Each AozoraFile In AozoraFiles
                            dlg.lstAozora.Items.Add(AozoraFile.szFileName)
                        Next
                        If dlg.lstAozora.Items.Count > 0 Then dlg.lstAozora.SelectedIndex = 0
                        If dlg.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                            For Each SelAozoraFile In AozoraFiles
                                If dlg.lstAozora.Text = SelAozoraFile.szFileName Then
                                    selArcFile = SelAozoraFile.szFileName
                                    selArcOriginalSize = SelAozoraFile.dwOriginalSize
                                End If
                            Next
                        End If
                        dlg.Dispose()
                        If selArcFile = "" Or selArcOriginalSize = 0 Then
                            bBusy = False
                            Return False
                        End If
                    End If
                Else
                    ' Reuse path: the entry and size remembered from the last successful archive
                    ' read.
                    selArcFile = m_SelArcFileName
                    selArcOriginalSize = m_SelArcOriginalSize
                End If

                '展開ファイルサイズを求めて、解凍する
                If selArcOriginalSize = 0 Or selArcFile = "" Then
                    ' An empty entry name or a zero size stops here with a message, so the long
                    ' overload never receives an unset entry.
                    Dim msg As String = "選択した圧縮ファイルは読み込めませんでした。"
                    If bBatch Then
                        Console.WriteLine(msg)
                    Else
                        MsgBox(msg & vbCrLf & selArcFile, MsgBoxStyle.Exclamation)
                    End If
                    txtText.Text = ""
                    bBusy = False
                    Return False
                End If
                Console.WriteLine("テキスト変換を行います。")
                If SetInputFile(file, selArcFile, selArcOriginalSize, bSingle, ProgressBar1, Nothing, txtBox) Then
                    Call ViewAozora()
                Else
                    txtText.Text = ""
                    Return False
                End If
                Console.WriteLine("テキスト変換が終了しました。")
                Return True

            Case ".txt", ".text"
                ' .txt and .text files are read directly as text, with no entry name and a size of
                ' 0.
                Console.WriteLine("テキスト変換を行います。")
                If SetInputFile(file, "", 0, True, ProgressBar1, Nothing, txtBox) Then
                    Call ViewAozora()
                Else
                    txtText.Text = ""
                    Return False
                End If
                Console.WriteLine("テキスト変換が終了しました。")
                Return True

            Case Else
                ' Any other extension, for example .html or .xml, goes to the long overload's
                ' general reader, which reports the detected mode back through Aozora.FileMode.
                Console.WriteLine("ファイル変換を行います。")
                If SetInputFile(file, "", 0, True, ProgressBar1, Nothing, txtBox) Then
                    Call ViewAozora()
                Else
                    txtText.Text = ""
                    Return False
                End If
                Console.WriteLine("ファイル変換が終了しました。")
                Return True
        End Select
    End Function

    ''' <summary>
    ''' Reads one input into a fresh CAozora and, only on success, records it as current:
    ''' m_FileMode, m_InputFile, the archive entry fields and txtInput. On failure the message goes
    ''' to the console in batch mode or to a message box, the previous m_ values stay as they were,
    ''' and False is returned. Prog and log are passed to the text reader; the address and general
    ''' readers use ProgressBar1 instead.
    ''' </summary>
    Public Function SetInputFile(ByVal file As String, ByVal arcFile As String, ByVal arcSize As UInt32, _
    ByVal bSingle As Boolean, _
    ByRef Prog As ProgressBar, _
    ByRef log As StreamWriter, _
    ByVal txtBox As TextBox) As Boolean
        Dim bRet As Boolean = False
        bBusy = True
        ' The previous object is disposed and replaced before reading, so a failed read still
        ' discards the earlier text.
        If Not Aozora Is Nothing Then
            Call Aozora.Dispose()
        End If
        Aozora = New CAozora(GaijiTable, AccentTable)
        ' Settings are copied onto the new object before any read call, so they are in place
        ' during the read. ViewAozora copies the first eight of them again before previewing.
        Aozora.bAdSkip = Ini.bAdSkip
        Aozora.RssIndent = Ini.RssIndent
        Aozora.bRssFigure = Ini.bRssFigure
        Aozora.RssFigUnder = Ini.RssFigUnder
        Aozora.RubyMode = Ini.RubyMode
        Aozora.bRubyHan = Ini.bRubyHan
        Aozora.bAozoraTag = Ini.bAozoraTag
        Aozora.bZipKakko = Ini.bZipKakko
        Aozora.bRssPageBreak = Ini.bRssPageBreak
        Aozora.bRssLink = Ini.bRssLink
        Aozora.HtmlActiveStart = Ini.HtmlActiveStart
        Aozora.HtmlActiveEnd = Ini.HtmlActiveEnd

        If LCase(file).Contains("http:") Then
            ' Address branch: the downloader decides the mode (XML, HTML or another) and reports
            ' it through Aozora.FileMode.
            If Aozora.Download(Me, file, ProgressBar1, txtBox) Then
                m_FileMode = Aozora.FileMode
                m_InputFile = file
                txtInput.Text = file
                bBusy = False
                Return True
            Else
                Dim msg As String
                ' When the downloader leaves no message of its own, a generic "no valid text" line
                ' is used instead.
                msg = file & "へのアクセスに失敗しました。" & vbCrLf & _
                    IIf(Aozora.ErrMsg = "", "有効なデータテキストを取得できませんでした。", Aozora.ErrMsg)
                If bBatch Then
                    Console.WriteLine(msg)
                Else
                    MsgBox(msg, MsgBoxStyle.Exclamation)
                End If
            End If
        Else
            'アーカイブの場合
            Select Case LCase(Path.GetExtension(file))
                Case ".lzh", ".zip", ".rar", ".7z"
                    Dim tmpMode As eFileMode = eFileMode.Text
                    Select Case LCase(Path.GetExtension(file))
                        Case ".lzh" : tmpMode = eFileMode.Lha
                        Case ".zip" : tmpMode = eFileMode.Zip
                        Case ".rar" : tmpMode = eFileMode.Rar
                        Case ".7z" : tmpMode = eFileMode.SevenZip
                    End Select
                    ' arcFile and arcSize name the entry chosen by the short overload. They are
                    ' remembered only when the read succeeds, so a failed read keeps the previous
                    ' entry.
                    If Aozora.ReadText(Me, Nothing, tmpMode, file, arcFile, arcSize, Prog, False, log) Then
                        m_FileMode = tmpMode
                        m_InputFile = file
                        txtInput.Text = file
                        m_SelArcFileName = arcFile
                        m_SelArcOriginalSize = arcSize
                        m_SelArcSingle = bSingle
                        bBusy = False
                        Return True
                    Else
                        Dim msg As String = Path.GetFileName(file) & "をオープンできませんでした。"
                        If bBatch Then
                            Console.WriteLine(msg)
                        Else
                            MsgBox(msg, MsgBoxStyle.Exclamation)
                        End If
                    End If
                Case ".txt", ".text"
                    If Aozora.ReadText(Me, Nothing, eFileMode.Text, file, "", 0, Prog, False, log) Then
                        m_FileMode = eFileMode.Text
                        m_InputFile = file
                        txtInput.Text = file
                        bBusy = False
                        Return True
                    Else
                        Dim msg As String = Path.GetFileName(file) & "をオープンできませんでした。"
                        If bBatch Then
                            Console.WriteLine(msg)
                        Else
                            MsgBox(msg, MsgBoxStyle.Exclamation)
                        End If
                    End If
                Case Else
                    ' Unknown extensions go to ReadUnkown, and its own error text is appended to
                    ' the failure message.
                    If Aozora.ReadUnkown(Me, file, "", ProgressBar1, txtBox) Then
                        m_FileMode = Aozora.FileMode
                        m_InputFile = file
                        txtInput.Text = file
                        bBusy = False
                        Return True
                    Else
                        Dim msg As String = Path.GetFileName(file) & "をオープンできませんでした。" & Aozora.ErrMsg
                        If bBatch Then
                            Console.WriteLine(msg)
                        Else
                            MsgBox(msg, MsgBoxStyle.Exclamation)
                        End If
                    End If
            End Select
        End If
        ' Every failure path falls through to here, so bBusy is always cleared before False is
        ' returned.
        bBusy = False
        Return False
    End Function

    ''' <summary>
    ''' Works out the title and author, with readings and romaji, for the current input. With Aozora
    ''' tags on and an input that is not RSS/HTML, it first looks for card data: a card page, else a
    ''' .dat file. Ini.TitlePrio and Ini.AuthorPrio at 0 prefer that card data. Otherwise names come
    ''' from the file name or from Aozora's parsed title and author. Results are stripped of
    ''' characters that file names cannot hold, empty values fall back to 不明 or the file name, and
    ''' cards marked 旧 get a suffix. bln records whether card data was loaded.
    ''' </summary>
    Public Function GetTitleAndAuthor(ByVal filePath As String, ByVal arcFile As String, ByVal bSingle As Boolean) As stuTitleAndAuthor
        Dim TitleAndAuthor As stuTitleAndAuthor
        TitleAndAuthor.Title = ""
        TitleAndAuthor.Author = ""

        Dim dir As String = Path.GetDirectoryName(filePath)
        Dim filename As String = Path.GetFileNameWithoutExtension(filePath)
        Dim ext As String = Path.GetExtension(filePath)
        ' For RSS and HTML inputs, every card and file-name branch below is skipped and the names
        ' come from Aozora instead.
        Dim bXmlOrHtml As Boolean = (Aozora.FileMode = eFileMode.XML Or Aozora.FileMode = eFileMode.HTML)

        'ファイルがRSS・HTMLでない時は、カードファイルを検索する
        Dim bln As Boolean = False
        If Not bXmlOrHtml And Ini.bAozoraTag And filename.Contains("_") Then
            ' The card is looked for one folder above the text. Its name is card plus the part of
            ' the file name before the first underscore, so C:\books\files\000123_ruby.txt leads
            ' to C:\books\card000123.html. The card is read as EUC-JP, and names without an
            ' underscore skip this search.
            Dim CardFile As String = dir & "\..\card" & filename.Split("_")(0) & ".html"
            If File.Exists(CardFile) Then
                Try
                    Dim r As New StreamReader(CardFile, Encoding.GetEncoding("euc-jp"))
                    Dim aozoras As ArrayList = AozoraCard.GetAozoraList(r)
                    r.Close() : r.Dispose()
                    ' Card values are cleaned of ruby, tags and ― dashes before use. A card with
                    ' an empty title counts as not found, and any read error is swallowed, so the
                    ' .dat or file-name route is used instead.
                    If AozoraCard.Title <> "" Then
                        AozoraCard.Title = Trim((CAozora.TrimTag(CAozora.TrimRubi(AozoraCard.Title))).Replace("―", ""))
                        AozoraCard.SubTitle = Trim((CAozora.TrimTag(CAozora.TrimRubi(AozoraCard.SubTitle))).Replace("―", ""))
                        AozoraCard.Author = Trim((CAozora.TrimTag(CAozora.TrimRubi(AozoraCard.Author))).Replace("―", ""))
                        TitleAndAuthor.Kana = AozoraCard.Kana
                        bln = True
                    End If
                Catch ex As Exception
                End Try
            End If
        End If

        'ファイルがRSS・HTMLでない時は、_Detail.datファイルがあるかどうか?
        If Not bXmlOrHtml And Ini.bAozoraTag And Not bln Then
            ' Fallback to a .dat file beside the text with the same base name, such as
            ' 000123_ruby.dat. It is tried only when no card page supplied a title.
            Dim DetailFile As String = YenMark(dir) & filename & ".dat"
            If File.Exists(DetailFile) Then
                If AozoraCard.LoadInfo(DetailFile) Then
                    If AozoraCard.Title <> "" Then
                        AozoraCard.Title = Trim((CAozora.TrimTag(CAozora.TrimRubi(AozoraCard.Title))).Replace("―", ""))
                        AozoraCard.SubTitle = Trim((CAozora.TrimTag(CAozora.TrimRubi(AozoraCard.SubTitle))).Replace("―", ""))
                        AozoraCard.Author = Trim((CAozora.TrimTag(CAozora.TrimRubi(AozoraCard.Author))).Replace("―", ""))
                        TitleAndAuthor.Kana = AozoraCard.Kana
                        bln = True
                    End If
                End If
            End If
        End If

        '名前の設定
        If Not bXmlOrHtml And Ini.bAozoraTag And (Ini.TitlePrio = 0) And bln And AozoraCard.Title <> "" Then
            '標題の設定
            TitleAndAuthor.Title = AozoraCard.Title
            ' Card route: the title is the card title plus the subtitle, so title X and subtitle Y
            ' give "X Y". The readings are joined the same way, with 「」 removed from the title
            ' reading. Romaji comes from the joined reading, with double quotes dropped.
            If AozoraCard.SubTitle <> "" Then
                TitleAndAuthor.Title &= " " & AozoraCard.SubTitle
            End If
            TitleAndAuthor.TitleYomi = AozoraCard.TitleReading.Replace("「", "").Replace("」", "")
            If AozoraCard.SubTitleReading <> "" Then
                TitleAndAuthor.TitleYomi &= " " & AozoraCard.SubTitleReading
            End If
            TitleAndAuthor.TitleRoma = CTextConv.Kata2Roma(TitleAndAuthor.TitleYomi).Replace("""", "")
        Else
            ' And binds tighter than Or, so this reads as (not RSS/HTML and tags off) or (not
            ' RSS/HTML, tags on and TitlePrio 2), which is the file-name route. Everything else
            ' that is not the card route takes Aozora's parsed title. That includes RSS/HTML,
            ' TitlePrio 1, and TitlePrio 0 when no card was found.
            If Not bXmlOrHtml And Not Ini.bAozoraTag Or (Not bXmlOrHtml And Ini.bAozoraTag And (Ini.TitlePrio = 2)) Then
                'XML・HTMLでない場合
                '(初期設定と書いてあるけど、青空設定がOFFの場合)
                '(初期設定と書いてあり、青空設定がONの場合)
                TitleAndAuthor.Title = CTextConv.TrimKakko(filename, Ini.bVolume)
                '((初期設定と書いてあり、青空設定がONの場合)
                If bSingle = False Then
                    ' When the archive held several texts, the chosen entry's name is appended
                    ' unless, after bracket trimming, it equals the archive's name. An archive
                    ' Stories with the entry Part1.txt gives "Stories Part1".
                    Dim SubTitle As String = CTextConv.TrimKakko(System.IO.Path.GetFileNameWithoutExtension(arcFile), Ini.bVolume)
                    If TitleAndAuthor.Title <> SubTitle Then
                        TitleAndAuthor.Title = TitleAndAuthor.Title & " " & SubTitle
                    End If
                End If
                ' The reading comes from the engine chosen in Ini.Parse, through Yomi. txtTitle is
                ' passed only for its window handle.
                TitleAndAuthor.TitleYomi = Yomi(TitleAndAuthor.Title.Replace("「", "").Replace("」", ""), _
                    txtTitle, Ini.Parse, Ini.bWakati)
                '(青空設定がONの場合、青空のカードのタイトルを取りに行かなかった場合)
                TitleAndAuthor.TitleRoma = CTextConv.Kata2Roma(TitleAndAuthor.TitleYomi).Replace("""", "")
            Else
                'bRSS=true or bXmlOrHtml=true
                TitleAndAuthor.Title = Aozora.Title
                If TitleAndAuthor.Title Is Nothing Then TitleAndAuthor.Title = ""
                TitleAndAuthor.TitleYomi = Yomi(TitleAndAuthor.Title.Replace("「", "").Replace("」", ""), _
                    txtTitle, Ini.Parse, Ini.bWakati)
                TitleAndAuthor.TitleRoma = CTextConv.Kata2Roma(TitleAndAuthor.TitleYomi).Replace("""", "")
            End If
        End If

        If Not bXmlOrHtml And Ini.bAozoraTag And (Ini.AuthorPrio = 0) And _
        bln And AozoraCard.Author <> "" Then
            '著者の設定
            TitleAndAuthor.Author = AozoraCard.Author
            TitleAndAuthor.AuthorYomi = AozoraCard.AuthorReading
            TitleAndAuthor.AuthorRoma = AozoraCard.AuthorRoma
        Else
            ' The file-name route, chosen like the title's but with AuthorPrio 2.
            If Not bXmlOrHtml And Not Ini.bAozoraTag Or (Not bXmlOrHtml And Ini.bAozoraTag And (Ini.AuthorPrio = 2)) Then
                'XML・HTMLでない場合
                '(初期設定と書いてあるけど、青空設定がOFFの場合)
                '(初期設定と書いてあり、青空設定がONの場合)
                TitleAndAuthor.Author = CTextConv.GetKakkoValue(filename, Ini.GetAuthorS, Ini.GetAuthorE)
                ' The author's reading and romaji are derived from the extracted name. No
                ' double-quote removal is applied here, unlike for the title.
                TitleAndAuthor.AuthorYomi = Yomi(TitleAndAuthor.Author, txtAuthor, Ini.Parse, Ini.bWakati)
                TitleAndAuthor.AuthorRoma = CTextConv.Kata2Roma(TitleAndAuthor.AuthorYomi)
                '(青空設定がONの場合、青空のカードのタイトルを取りに行かなかった場合)
            Else
                'bRSS=true or bXmlOrHtml=true
                TitleAndAuthor.Author = Aozora.Author
                TitleAndAuthor.AuthorYomi = Yomi(TitleAndAuthor.Author, txtAuthor, Ini.Parse, Ini.bWakati)
                TitleAndAuthor.AuthorRoma = CTextConv.Kata2Roma(TitleAndAuthor.AuthorYomi)
            End If
        End If
        'バックスラッシュとブレス、コロンを消す
        If TitleAndAuthor.Author Is Nothing Then TitleAndAuthor.Author = ""
        ' Removes \ / * ? " < > | and turns : into -, so both values can go straight into the
        ' proposed file name. Nothing is turned into an empty string first, so Replace always has
        ' a string to work on.
        TitleAndAuthor.Author = Trim(TitleAndAuthor.Author.Replace("\", "").Replace("/", "").Replace(":", "-") _
            .Replace("*", "").Replace("?", "").Replace("""", "").Replace("<", "").Replace(">", "") _
            .Replace("|", ""))
        If TitleAndAuthor.Title Is Nothing Then TitleAndAuthor.Title = ""
        TitleAndAuthor.Title = Trim(TitleAndAuthor.Title.Replace("\", "").Replace("/", "").Replace(":", "-") _
            .Replace("*", "").Replace("?", "").Replace("""", "").Replace("<", "").Replace(">", "") _
            .Replace("|", ""))

        ' An empty author falls back to the card author when card data was loaded. Otherwise it
        ' becomes 不明, with reading ふめい and romaji Fumei.
        If TitleAndAuthor.Author = "" Then
            If Ini.bAozoraTag And bln Then
                '著者の設定
                If AozoraCard.Author <> "" Then
                    TitleAndAuthor.Author = AozoraCard.Author
                    TitleAndAuthor.AuthorYomi = AozoraCard.AuthorReading
                    TitleAndAuthor.AuthorRoma = AozoraCard.AuthorRoma
                Else
                    TitleAndAuthor.Author = "不明"
                    TitleAndAuthor.AuthorYomi = "ふめい"
                    TitleAndAuthor.AuthorRoma = "Fumei"
                End If

            Else
                TitleAndAuthor.Author = "不明"
                TitleAndAuthor.AuthorYomi = "ふめい"
                TitleAndAuthor.AuthorRoma = "Fumei"
            End If
        End If

        ' An empty title falls back to the bare file name, together with its reading and romaji.
        If TitleAndAuthor.Title = "" Then
            TitleAndAuthor.Title = filename
            TitleAndAuthor.TitleYomi = Yomi(TitleAndAuthor.Title, txtTitle, Ini.Parse, Ini.bWakati)
            TitleAndAuthor.TitleRoma = CTextConv.Kata2Roma(TitleAndAuthor.TitleYomi)
        End If

        ' When the loaded card's kana-usage label contains 旧, a suffix is added to the title, the
        ' reading and the romaji, so those editions get distinct names.
        If Ini.bAozoraTag Then
            If bln Then
                'カードファイルを読んだときの処理
                If AozoraCard.Kana.Contains("旧") Then
                    TitleAndAuthor.Title &= " (旧字)"
                    TitleAndAuthor.TitleYomi &= " (きゅうじ)"
                    TitleAndAuthor.TitleRoma &= " (kyuuji)"
                End If
            End If
        End If
        Return TitleAndAuthor
    End Function

    ''' <summary>
    ''' Lists an archive and keeps only .txt and .text entries, in archive order. When
    ''' GetArchiveList returns a String instead of a list, the result is empty and the caller
    ''' reports that no text was found.
    ''' </summary>
    Function GetArcAozoraFile(ByVal arcMode As eArcMode, ByVal arcFile As String) As ArrayList
        Dim arr As New ArrayList
        Dim obj As Object
        obj = GetArchiveList(arcMode, Handle, arcFile)
        If obj.GetType.ToString <> "System.String" Then
            Dim ArcEntry As INDIVIDUALINFO
            For Each ArcEntry In CType(obj, ArrayList)
                Select Case LCase(Path.GetExtension(ArcEntry.szFileName))
                    Case ".txt", ".text"
                        arr.Add(ArcEntry)
                End Select
            Next
        End If
        Return arr
    End Function

    ''' <summary>
    ''' Fills the read-only preview from Aozora.Lines. Layout markers for indent, raised end,
    ''' bottom-aligned end, page break and illustration go on their own lines before each text line.
    ''' With Ini.PreviewLine above 0, output stops one line past that count and an omission marker
    ''' is appended, so PreviewLine 3 shows four lines and then the marker; 0 shows everything. Save
    ''' is enabled only when a title is present.
    ''' </summary>
    Private Sub ViewAozora()
        If Aozora Is Nothing Then
            txtText.Text = ""
            Exit Sub
        End If
        ' Copied again from Ini before WriteLine runs, so the current settings are on the object
        ' when the preview is built.
        Aozora.bAdSkip = Ini.bAdSkip
        Aozora.RssIndent = Ini.RssIndent
        Aozora.bRssFigure = Ini.bRssFigure
        Aozora.RssFigUnder = Ini.RssFigUnder
        Aozora.RubyMode = Ini.RubyMode
        Aozora.bRubyHan = Ini.bRubyHan
        Aozora.bAozoraTag = Ini.bAozoraTag
        Aozora.bZipKakko = Ini.bZipKakko

        Dim sb As New StringBuilder
        Dim Line As CAozora.cALine
        Dim prev As Int32 = 0
        For Each Line In Aozora.Lines
            If Line.Indent > 0 Then
                sb.AppendLine("*字下げ*=" & Line.Indent)
            End If
            If Line.bBottomUp Then
                sb.AppendLine("*地上げ*=" & Line.BottomSpace)
            End If
            If Line.bBottomFit Then
                sb.AppendLine("*地付き*=" & Line.BottomSpace)
            End If
            If Line.bPageBreak Then
                sb.AppendLine("*改ページ*")
            End If
            Dim hLine As CAozora.cALine
            For Each hLine In Line.Children
                If hLine.Picture <> "" Then
                    sb.AppendLine("*挿絵*=" & hLine.Picture)
                End If
            Next
            Call Line.WriteLine(sb, True)
            If Ini.PreviewLine > 0 Then
                prev += 1
                If prev > Ini.PreviewLine Then
                    sb.AppendLine()
                    sb.Append("--- 以下省略 ---")
                    Exit For
                End If
            End If
        Next
        txtText.Text = sb.ToString
        btnSave.Enabled = txtTitle.Text.Length > 0
    End Sub

    ''' <summary>
    ''' Stores the chosen format and checks the Zip library for ePub. It then proposes a name of the
    ''' form "[Author] Title (Kana).epub", so author A, title T and kana K give "[A] T (K).epub".
    ''' After the save dialog it removes any existing file and hands off to SaveEPubAndMobi.
    ''' Initials, when set, are prefixed to the title and author as I:Title, which EraseInitial can
    ''' strip again.
    ''' </summary>
    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles btnSave.Click
        Ini.bMobi = radMobi.Checked '出力フォーマットを記録
        If Not Ini.bMobi Then
            'ePub
            Try
                ' ZipGetVersion is only a probe. If it throws, the Zip library is unavailable and
                ' ePub output is refused before any dialog opens.
                Dim i As Short = ZipJ.ZipGetVersion
            Catch ex As Exception
                Dim msg As String = "Zip32j.dllとZip32.dllにアクセスできないため、Zip形式で保存できません。" & vbCrLf & _
                    "以下のサイトから入手して下さい。" & vbCrLf & _
                    "http://www.csdinc.co.jp/archiver/lib/zip32j.html"
                MsgBox(msg, MsgBoxStyle.Exclamation)
                Exit Sub
            End Try
        End If

        'ダイアログを表示
        Dim dlg As SaveFileDialog
        dlg = New SaveFileDialog
        If Ini.bMobi Then
            dlg.Filter = "Mobipocket file(*.mobi)|*.mobi"
        Else
            dlg.Filter = "ePub file(*.epub)|*.epub"
        End If
        Dim FileName As String
        If txtTitle.Text = "" Then
            If Ini.bMobi Then
                FileName = "untitled.mobi"
            Else
                FileName = "untitled.epub"
            End If
        Else
            FileName = txtTitle.Text
            If txtAuthor.Text <> "" Then
                FileName = "[" + txtAuthor.Text + "] " + FileName
            End If
            If txtKana.Text <> "" Then
                FileName = FileName & " (" + txtKana.Text + ")"
            End If
            If Ini.bMobi Then
                FileName = FileName & ".mobi"
            Else
                FileName = FileName & ".epub"
            End If
        End If
        'バックスラッシュとブレス、コロンを消す
        FileName = Trim(FileName.Replace("\", "").Replace("/", "").Replace(":", "-") _
            .Replace("*", "").Replace("?", "").Replace("""", "").Replace("<", "").Replace(">", "") _
            .Replace("|", ""))
        ' With Ini.InputPath set, the proposed name is placed in the last output folder; otherwise
        ' the dialog gets the bare name. OutputPath is then updated from the folder the user
        ' picks.
        If Ini.InputPath = "" Then
            dlg.FileName = FileName
        Else
            dlg.FileName = YenMark(Ini.OutputPath) & FileName
        End If

        If dlg.ShowDialog(Me) <> System.Windows.Forms.DialogResult.OK Then Exit Sub
        Ini.OutputPath = Path.GetDirectoryName(dlg.FileName)

        'EPubかMOBI作成
        Cursor.Current = Cursors.WaitCursor
        SetButton(False)
        Dim ArcFilename As String = dlg.FileName
        ' Any existing target is deleted first, so the zip step, which runs with -u, starts from
        ' an empty archive and no stale entries remain.
        If File.Exists(ArcFilename) Then File.Delete(ArcFilename)
        Dim title As String = txtTitle.Text
        ' Initial N and title T give the packaged title N:T. With no initial, the plain title is
        ' used.
        If txtITitle.Text <> "" Then title = txtITitle.Text & ":" & txtTitle.Text
        Dim author As String = txtAuthor.Text
        If txtIAuthor.Text <> "" Then author = txtIAuthor.Text & ":" & txtAuthor.Text
        SaveEPubAndMobi(ArcFilename, title, author, ProgressBar1, Nothing, Ini.bMobi)
        Cursor.Current = Cursors.Default

        SetButton(True)
    End Sub

    ''' <summary>
    ''' Builds the ePub tree under ePubTemp beside the program. It then either zips the tree to
    ''' ArcFilename or runs MOBIGEN on it and copies the result there, and finally empties and
    ''' removes the tree. Pages must be written first, because their list drives the manifest, spine
    ''' and table of contents. Conversion errors go to the console in batch mode, to log when one is
    ''' given, and otherwise to a message box.
    ''' </summary>
    Public Sub SaveEPubAndMobi(ByVal ArcFilename As String, ByVal title As String, ByVal author As String, _
    ByRef Prog As ProgressBar, ByRef log As StreamWriter, _
    ByVal bMobiSave As Boolean)
        ' When Mobipocket output is selected and MOBIGEN is not beside the program, the method
        ' returns before any file is written.
        If Ini.bMobi Then
            'mobi
            If Not File.Exists(YenMark(GetAppPath()) & MOBIGEN) Then
                Dim msg As String = MOBIGEN & "がないため、Mobipocketに変換できません。"
                If bBatch Then
                    Console.WriteLine(msg)
                Else
                    MsgBox(msg, MsgBoxStyle.Exclamation)
                End If
                Exit Sub
            End If
        End If
        Console.WriteLine("出力を行います。")
        ' A fresh GUID for each save is written both as the package identifier and as the NCX uid.
        Dim guid As String = System.Guid.NewGuid.ToString
        Dim tmpdir As String = YenMark(GetAppPath()) & "ePubTemp\"
        ' Each folder is created in its own Try, so one failure does not stop the rest. Such a
        ' failure shows up later, when a writer cannot open its file and returns an empty path.
        Try
            System.IO.Directory.CreateDirectory(tmpdir)
        Catch ex As Exception : End Try
        Try
            System.IO.Directory.CreateDirectory(tmpdir & "META-INF")
        Catch ex As Exception : End Try

        Try
            System.IO.Directory.CreateDirectory(tmpdir & "content")
        Catch ex As Exception : End Try
        Try
            System.IO.Directory.CreateDirectory(tmpdir & "content\resources")
        Catch ex As Exception : End Try

        'index_x.xhtmlファイルを作る
        'また、挿絵があった場合、挿絵ファイルを作る
        Dim IndexList As ArrayList = CreateIndexXhtmlFile(Aozora, title, tmpdir & "content\", Prog, log)

        'mimetypeファイルを作る
        Call CreateMimeTypeFile(tmpdir)

        'metadata.opfファイルを作る
        Call CreateMetaDataOpfFile(IndexList, guid, title, author, tmpdir)

        'toc.ncxファイルを作る
        Call CreateTocNcxFile(IndexList, guid, tmpdir)

        'container.xmlファイルを作る
        Call CreateContainerFile(tmpdir & "META-INF\")

        'index.cssファイルを作る
        Call CreateIndexCssFile(tmpdir & "content\resources\", Ini.MarTop, Ini.MarBottom, Ini.MarRight, Ini.LineWeight, Ini.FontFace, Ini.FontSize)

        ' The Mobipocket route hands the finished tree to MOBIGEN; the ePub route zips the same
        ' tree directly.
        If bMobiSave Then
            'mobigen.exeを起動して、MobiPocket形式へ変換する
            Console.WriteLine("Mobipocketに変換します。")
            If Not ExecMobigen(ArcFilename, tmpdir) Then
                Dim msg As String = "Mobipocket変換時にエラーが発生しました。"
                If bBatch Then
                    Console.WriteLine(msg)
                ElseIf log IsNot Nothing Then
                    log.WriteLine(msg)
                Else
                    MsgBox(msg, MsgBoxStyle.Exclamation)
                End If
            End If
        Else
            ' 再帰圧縮する
            Try
                Call WriteRecursionFile(ArcFilename, tmpdir)
            Catch ex As Exception
                Dim msg As String = "ePub変換時にエラーが発生しました。"
                If bBatch Then
                    Console.WriteLine(msg)
                ElseIf log IsNot Nothing Then
                    log.WriteLine(msg)
                Else
                    MsgBox(msg, MsgBoxStyle.Exclamation)
                End If
            End Try
        End If

        'ファイルの削除を行う
        Try : Kill(tmpdir & "META-INF\*.*") : Catch ex As Exception : End Try
        ' Files are killed before their folder, innermost folder first, because Directory.Delete
        ' without the recursive flag removes only empty folders.
        Directory.Delete(tmpdir & "META-INF")
        Try : Kill(tmpdir & "content\resources\*.*") : Catch ex As Exception : End Try
        Directory.Delete(tmpdir & "content\resources")
        Try : Kill(tmpdir & "content\*.*") : Catch ex As Exception : End Try
        Try : Directory.Delete(tmpdir & "content") : Catch ex As Exception : End Try
        Try : Kill(tmpdir & "*.*") : Catch ex As Exception : End Try
        Try : Directory.Delete(tmpdir) : Catch ex As Exception : End Try
        Console.WriteLine("出力が終了しました。")
    End Sub

    ''' <summary>
    ''' Writes the ePub mimetype file at the root of the tree and returns its path, or an empty
    ''' string when the file cannot be opened.
    ''' </summary>
    Private Function CreateMimeTypeFile(ByVal tmpdir As String) As String
        '======================================================================
        'TEXTファイルを作る
        '======================================================================
        Dim mimetypeFile As String = tmpdir & "mimetype"
        Dim sw As StreamWriter
        Try
            sw = New StreamWriter(mimetypeFile, False, New UTF8Encoding())
        Catch ex As Exception
            Return ""
        End Try
        sw.WriteLine("application/epub+zip")
        sw.Close() : sw.Dispose()
        Return mimetypeFile
    End Function

    ''' <summary>
    ''' Writes the OPF package: Dublin Core metadata, a manifest with one item per page and image in
    ''' IndexList order plus the stylesheet and NCX, and a spine that lists pages only. Item ids are
    ''' 1-based positions in IndexList. With [page0, img1, page1], the manifest has id1 page, id2
    ''' image, id3 page and id4 stylesheet, and the spine refers to id1 and id3. An empty title or
    ''' author becomes a placeholder.
    ''' </summary>
    Private Function CreateMetaDataOpfFile(ByRef IndexList As ArrayList, ByVal guid As String, ByVal title As String, ByVal auther As String, ByVal tmpdir As String) As String
        '======================================================================
        'metadata.opfファイルを作る
        '======================================================================
        If title = "" Then title = "unkown"
        If auther = "" Then auther = "unkown"
        ' "&", "<", ">" and quotes in the names are written as XML entities.
        title = System.Security.SecurityElement.Escape(title)
        auther = System.Security.SecurityElement.Escape(auther)
        Dim metadataFile As String = tmpdir & "metadata.opf"
        Dim sw As StreamWriter
        Try
            sw = New StreamWriter(metadataFile, False, New UTF8Encoding())
        Catch ex As Exception
            Return ""
        End Try
        With sw
            .WriteLine("<?xml version=""1.0""  encoding=""UTF-8""?>")
            .WriteLine("<package xmlns=""http://www.idpf.org/2007/opf"" version=""2.0"" unique-identifier=""Txt2ePub_id"">")
            .WriteLine("<metadata xmlns:dc=""http://purl.org/dc/elements/1.1/"" xmlns:opf=""http://www.idpf.org/2007/opf"" xmlns:Txt2ePub=""http://author-blog.example/blog/metadata"">")
            .WriteLine("<dc:title>" & title & "</dc:title>")
            ' The author is written both as the file-as key and as the displayed creator. Any I:
            ' initial prefix passed in therefore appears in both.
            .WriteLine("<dc:creator opf:role=""aut"" opf:file-as=""" & auther & """>" & auther & "</dc:creator>")
            .WriteLine("<dc:contributor opf:role=""bkp"" opf:file-as=""Txt2ePub"">Txt2ePub (" & Application.ProductVersion & ") [http://author-blog.example/blog/]</dc:contributor>")
            .WriteLine("<dc:identifier opf:scheme=""Txt2ePub"" id=""Txt2ePub_id"">" & guid & "</dc:identifier>")
            ' The date uses local clock time with a fixed +09:00 offset, whatever the machine's
            ' time zone.
            .WriteLine("<dc:date>" & Now.ToString("yyyy-MM-dd") & "T" & Now.ToString("HH:mm:ss") & "+09:00</dc:date>")
            ' The language code follows the target format: en for Mobipocket and ja for ePub.
            If Ini.bMobi Then
                .WriteLine("<dc:language>en</dc:language>")
            Else
                .WriteLine("<dc:language>ja</dc:language>")
            End If
            .WriteLine("<meta name=""Txt2ePub:series_index"" content=""1""/>")
            .WriteLine("<dc:identifier opf:scheme=""ISBN""></dc:identifier>")
            .WriteLine("</metadata>")
            .WriteLine("<manifest>")

            Dim vi As Integer = 0
            Dim str As String
            Dim i As Integer
            For i = 0 To IndexList.Count - 1
                str = CStr(IndexList.Item(i))
                If Path.GetExtension(str) = ".xhtml" Then
                    .WriteLine("<item id=""id" & (i + 1).ToString("0") & """ href=""content/" _
                    & Path.GetFileName(str) & """ media-type=""application/xhtml+xml""/>")
                Else
                    vi += 1
                    ' Anything not ending in .xhtml is listed as a JPEG under resources, matching
                    ' the img####.jpg names that CreateIndexXhtmlFile produces.
                    .WriteLine("<item id=""id" & (i + 1).ToString("0") & """ href=""content/resources/" _
                    & Path.GetFileName(str) & """ media-type=""image/jpeg""/>")
                End If
            Next
            .WriteLine("<item id=""id" & (IndexList.Count + 1).ToString("0") & """ href=""content/resources/index_0.css"" media-type=""text/css""/>")
            .WriteLine("<item id=""ncx"" href=""toc.ncx"" media-type=""application/x-dtbncx+xml""/>")
            .WriteLine("</manifest>")
            .WriteLine("<spine>")
            For i = 0 To IndexList.Count - 1
                str = CStr(IndexList.Item(i))
                If Path.GetExtension(str) = ".xhtml" Then
                    .WriteLine("<itemref idref=""id" & (i + 1).ToString("0") & """/>")
                End If
            Next
            .WriteLine("</spine>")
            .WriteLine("</package>")
            .Close() : .Dispose()
        End With
        Return metadataFile
    End Function

    ''' <summary>
    ''' Writes the NCX with one flat navPoint per page, in IndexList order, skipping images. The
    ''' labels are just the running numbers 1, 2, 3 and so on, playOrder matches the label, and each
    ''' navPoint gets a fresh random id.
    ''' </summary>
    Private Function CreateTocNcxFile(ByRef IndexList As ArrayList, ByVal guid As String, ByVal tmpdir As String) As String
        '======================================================================
        'toc.ncxファイルを作る
        '======================================================================
        Dim tocNcxFile As String = tmpdir & "toc.ncx"
        Dim sw As StreamWriter
        Try
            sw = New StreamWriter(tocNcxFile, False, New UTF8Encoding())
        Catch ex As Exception
            Return ""
        End Try
        With sw
            .WriteLine("<?xml version=""1.0"" encoding=""UTF-8""?>")
            .WriteLine("<!DOCTYPE ncx PUBLIC ""-//NISO//DTD ncx 2005-1//EN"" ""http://www.daisy.org/z3986/2005/ncx-2005-1.dtd"">")
            .WriteLine("<ncx xmlns=""http://www.daisy.org/z3986/2005/ncx/"" version=""2005-1"" xml:lang=""ja"">")
            .WriteLine("<head>")
            .WriteLine("<meta name=""dtb:uid"" content=""" & guid & """/>")
            .WriteLine("<meta name=""dtb:depth"" content=""1""/>")
            .WriteLine("<meta name=""dtb:generator"" content=""Txt2ePub""/>")
            .WriteLine("<meta name=""dtb:totalPageCount"" content=""0""/>")
            .WriteLine("<meta name=""dtb:maxPageNumber"" content=""0""/>")
            .WriteLine("</head>")
            .WriteLine("<docTitle><text>Table of Contents</text></docTitle>")
            .WriteLine("<navMap>")
            Dim i As Integer = 1
            Dim str As String
            For Each str In IndexList
                If Path.GetExtension(str) = ".xhtml" Then
                    .WriteLine("<navPoint id=""" & System.Guid.NewGuid.ToString & """ playOrder=""" & i.ToString("0") & """>")
                    .WriteLine("<navLabel>")
                    .WriteLine("<text>" & i.ToString("0") & "</text>")
                    .WriteLine("</navLabel>")
                    .WriteLine("<content src=""content/" & Path.GetFileName(str) & """/>")
                    .WriteLine("</navPoint>")
                    i += 1
                End If
            Next
            .WriteLine("</navMap>")
            .WriteLine("</ncx>")
            .Close() : .Dispose()
        End With
        Return tocNcxFile
    End Function

    ''' <summary>
    ''' Writes META-INF/container.xml, pointing readers to metadata.opf at the root of the tree,
    ''' which is where CreateMetaDataOpfFile puts it.
    ''' </summary>
    Private Function CreateContainerFile(ByVal tmpdir As String) As String
        '======================================================================
        'container.xmlファイルを作る
        '======================================================================
        Dim containerFile As String = tmpdir & "container.xml"
        Dim sw As StreamWriter
        Try
            sw = New StreamWriter(containerFile, False, New UTF8Encoding())
        Catch ex As Exception
            Return ""
        End Try
        With sw
            .WriteLine("<?xml version=""1.0""?>")
            .WriteLine("<container version=""1.0"" xmlns=""urn:oasis:names:tc:opendocument:xmlns:container"">")
            .WriteLine("<rootfiles>")
            .WriteLine("<rootfile full-path=""metadata.opf"" media-type=""application/oebps-package+xml""/>")
            .WriteLine("</rootfiles>")
            .WriteLine("</container>")
            .Close() : .Dispose()
        End With
        Return containerFile
    End Function

    ''' <summary>
    ''' Writes the stylesheet shared by all pages. Empty margin, line-height and font-face values
    ''' get defaults; FontSize is used as given. It also defines ten classes each for left indent
    ''' (left0 to left9), right-aligned ends (rightFit0 to rightFit9) and raised ends (rightUp0 to
    ''' rightUp9), from 0 to 9 em. CreateIndexXhtmlFile picks among them by a line's indent or
    ''' bottom space.
    ''' </summary>
    Private Function CreateIndexCssFile(ByVal tmpdir As String, ByVal marTop As String, ByVal marBottom As String, _
ByVal marRight As String, ByVal LineWeight As String, _
ByVal FontFace As String, ByVal FontSize As String) As String
        '======================================================================
        'index_0.cssファイルを作る
        '======================================================================
        Dim FileLimit As Int32 = 0

        If marTop = "" Then marTop = "0em"
        If marBottom = "" Then marBottom = "0em"
        If marRight = "" Then marRight = "0em"
        If LineWeight = "" Then LineWeight = "1.5"
        If FontFace = "" Then FontFace = "res:///Data/fonts/ipagp-mona.ttf"

        Dim cssFile As String = tmpdir & "index_0.css"
        Dim sw As StreamWriter
        Try
            sw = New StreamWriter(cssFile, False, New UTF8Encoding())
        Catch ex As Exception
            Return ""
        End Try
        With sw
            .WriteLine("body {")
            .WriteLine("  margin-top: 0;")
            .WriteLine("  margin-bottom: 0;")
            .WriteLine("  margin-left: 0;")
            .WriteLine("  margin-right: 0;")
            .WriteLine("}")
            .WriteLine("p {")
            .WriteLine("  line-height: " & LineWeight & ";")
            .WriteLine("  font-size: " & FontSize & ";")
            .WriteLine("  text-align: left;")
            .WriteLine("  text-indent: 0em;")
            .WriteLine("  margin-top: " & marTop & ";")
            .WriteLine("  margin-bottom: " & marBottom & ";")
            .WriteLine("  margin-left: 0em;")
            .WriteLine("  margin-right: " & marRight & ";")
            .WriteLine("}")
            .WriteLine("p.center {")
            .WriteLine("  text-align: center;")
            .WriteLine("  text-indent: 0em;")
            .WriteLine("  margin-top: 0;")
            .WriteLine("  margin-bottom: 0;")
            .WriteLine("  margin-left: 0;")
            .WriteLine("  margin-right: 0;")
            .WriteLine("}")
            Dim i As Int32
            For i = 0 To 9
                .WriteLine("p.left" & i.ToString("0") & " { text-indent: 0em; text-align: left; margin-left: " & i.ToString("0") & "em; margin-right: 0em; }")
            Next
            For i = 0 To 9
                .WriteLine("p.rightFit" & i.ToString("0") & " { text-indent: 0em; text-align: right; margin-left: 0em; margin-right: " & i.ToString("0") & "em; }")
            Next
            For i = 0 To 9
                .WriteLine("p.rightUp" & i.ToString("0") & " { text-indent: 0em; text-align: left; margin-left: 0em; margin-right:  " & i.ToString("0") & "em; }")
            Next
            .WriteLine("div {")
            .WriteLine("  line-height: " & LineWeight & ";")
            .WriteLine("  font-size: " & FontSize & ";")
            .WriteLine("  text-align: justify;")
            .WriteLine("  text-indent: 0em;")
            .WriteLine("}")
            .WriteLine("a {")
            .WriteLine("  color: inherit;")
            .WriteLine("  text-decoration: inherit;")
            .WriteLine("  cursor: default")
            .WriteLine("}")
            .WriteLine("a[href] {")
            .WriteLine("  color: blue;")
            .WriteLine("  text-decoration: underline;")
            .WriteLine("  cursor: pointer")
            .WriteLine("}")
            .WriteLine("@font-face {")
            .WriteLine("  font-family: ""myfont"";")
            .WriteLine("  src: url(" & FontFace & ")")
            .WriteLine("}")
            .WriteLine("body {")
            .WriteLine("  font-family: ""myfont""")
            .WriteLine("}")
            .Close() : .Dispose()
        End With
        Return cssFile
    End Function

    ''' <summary>
    ''' Turns Aozora.Lines into pages named index_0000.xhtml and onward and images named img0001.jpg
    ''' and onward. It returns all their paths in creation order, so the OPF and NCX can list them.
    ''' A new page starts after a page-break line, after an illustration loaded from the input when
    ''' Ini.bFigPageBreak is on, or once the file passes Ini.FileLimit bytes. bFirst holds the break
    ''' until something has been written, so no empty page appears. If a page cannot be created, the
    ''' list built so far is returned.
    ''' </summary>
    Private Function CreateIndexXhtmlFile(ByRef Aozora As CAozora, ByVal title As String, ByVal tmpdir As String, ByRef Prog As ProgressBar, ByRef log As StreamWriter) As ArrayList

        If title = "" Then title = "unkown"
        title = System.Security.SecurityElement.Escape(title)

        '======================================================================
        '以下挿絵はちゃんとファイル名をチェックして合っているか探すこと
        '======================================================================
        Dim cnt As Int32 = 0
        Dim bFirst As Boolean = True
        Dim bNewFile As Boolean = True
        Dim IndexList As New ArrayList

        Dim ur As IO.StringReader = Nothing
        Dim w As StreamWriter = Nothing
        Dim scnt As Int32 = 0
        ' An empty text produces no pages at all, and the returned list is empty.
        Dim bEoF As Boolean = (Aozora.Lines.Count = 0)
        If Not Prog Is Nothing Then
            Prog.Value = 0
            Prog.Maximum = Aozora.Lines.Count
            Prog.Visible = True
        End If
        While Not bEoF
            ' Both flags must be set: bNewFile asks for a new page, and bFirst says the current
            ' page has content or that none is open yet. Both start True, so the first pass always
            ' opens index_0000.xhtml.
            If bNewFile And bFirst Then
                '新しいindex_x.xhtmlファイルを作る
                Dim IndexFile As String = tmpdir & "index_" & IndexList.Count.ToString("0000") & ".xhtml"
                Try
                    Dim enc As Encoding
                    If bShiftJis Then
                        enc = Encoding.GetEncoding("Shift_JIS")
                    Else
                        enc = New UTF8Encoding()
                    End If
                    w = New StreamWriter(IndexFile, False, enc)
                Catch ex As Exception
                    Return IndexList
                End Try
                w.WriteLine("<html xmlns=""http://www.w3.org/1999/xhtml"" xmlns:xlink=""http://www.w3.org/1999/xlink"">")
                w.WriteLine("<head>")
                If bShiftJis Then
                    w.WriteLine("<meta http-equiv=""Content-Type"" content=""text/html; charset=Shift_JIS""/>")
                Else
                    w.WriteLine("<meta http-equiv=""Content-Type"" content=""text/html; charset=utf-8""/>")
                End If
                w.WriteLine("<title>" & title & "</title>")
                w.WriteLine("<link href=""resources/index_0.css"" type=""text/css"" charset=""UTF-8"" rel=""stylesheet""/>")
                w.WriteLine("</head>")
                w.WriteLine("<body>")
                w.WriteLine("<div>")
                IndexList.Add(IndexFile)
                bFirst = False
                bNewFile = False
            End If
            Dim Line As CAozora.cALine
            Line = CType(Aozora.Lines(scnt), CAozora.cALine)
            scnt += 1
            bEoF = (scnt >= Aozora.Lines.Count)
            ' This line's page-break flag decides whether the page closes after it. An
            ' illustration or the size limit may still set bNewFile later.
            bNewFile = Line.bPageBreak
            Dim Indent As Int32 = Line.Indent
            Dim Fit As Boolean = Indent > 0
            Dim bBottomFit As Boolean = Line.bBottomFit
            Dim bBottomUp As Boolean = Line.bBottomUp
            Dim BottomSpace As Int32 = Line.BottomSpace
            Dim bFigure As Boolean = False
            Dim hLine As CAozora.cALine
            For Each hLine In Line.Children
                If hLine.Picture <> "" Then
                    Dim fig As Bitmap = Nothing
                    Dim PictureFile As String = hLine.Picture
                    Dim arcFile As String = ""
                    Dim arcSize As Int64 = 0
                    ' An illustration without an embedded image is searched for in the input
                    ' archive by file name only, ignoring folders and case, and then loaded with
                    ' GetFigure. For plain-text input the archive search is skipped and GetFigure
                    ' gets the picture's own name, taken from the folder of the text.
                    If hLine.Figure Is Nothing Then
                        If m_FileMode <> eFileMode.Text Then
                            Dim obj As Object = GetArchiveList(Aozora.FileMode, 0, m_InputFile)
                            Dim ArcEntry As INDIVIDUALINFO
                            If obj.GetType.ToString <> "System.String" Then
                                For Each ArcEntry In CType(obj, ArrayList)
                                    Dim filename As String = ArcEntry.szFileName
                                    filename = filename.Replace("/", "\")
                                    If LCase(Path.GetFileName(filename)) = LCase(Path.GetFileName(PictureFile)) Then
                                        arcFile = ArcEntry.szFileName
                                        arcSize = ArcEntry.dwOriginalSize
                                        Exit For
                                    End If
                                Next
                            End If
                        Else
                            arcFile = PictureFile
                        End If
                        fig = CAozora.GetFigure(Me, Aozora.FileMode, m_InputFile, arcFile, arcSize, Ini.bZipKakko)
                    Else
                        ' An embedded image is cloned, so the Dispose calls below never touch the
                        ' bitmap held by the line.
                        fig = CType(hLine.Figure.Clone, Bitmap)
                    End If
                    ' A missing image leaves its file name as a plain paragraph and is reported to
                    ' the log, when one is given, and to the console.
                    If fig Is Nothing Then
                        w.WriteLine("<p>" & PictureFile & "</p>")
                        If Not log Is Nothing Then log.WriteLine(vbTab & "挿絵不明=" & PictureFile)
                        Console.WriteLine("　挿絵不明=" & PictureFile)
                    Else
                        Console.WriteLine("　挿絵=" & PictureFile)
                        bFigure = True
                        cnt += 1
                        Dim imageFn As String = tmpdir & "resources\img" & cnt.ToString("0000") & ".jpg"
                        Dim rectSrc As New Rectangle(0, 0, fig.Width, fig.Height)
                        Dim rectDst As New Rectangle(0, 0, fig.Width, fig.Height)
                        ' Ini.BoundSize scales only the comparison. An image is shrunk when it
                        ' exceeds LimitWidth × BoundSize/100, and then to exactly LimitWidth, with
                        ' the height scaled by the same factor. So 1200×900 with LimitWidth 600
                        ' and BoundSize 100 becomes 600×450, and the height check then runs on the
                        ' reduced size.
                        Dim boundRate As Double = Ini.BoundSize / 100.0  'フォームで100％にしているので、無視する…
                        '幅が広すぎる場合
                        If rectDst.Width > (Ini.LimitWidth * boundRate) Then
                            Dim f As Single = CSng(Ini.LimitWidth / rectDst.Width)
                            rectDst.Width = Ini.LimitWidth
                            rectDst.Height = CInt(rectDst.Height * f)
                        End If
                        '高さが高すぎる場合
                        If rectDst.Height > (Ini.LimitHeight * boundRate) Then
                            Dim f As Single = CSng(Ini.LimitHeight / rectDst.Height)
                            rectDst.Height = Ini.LimitHeight
                            rectDst.Width = CInt(rectDst.Width * f)
                        End If

                        ' Drawn onto a 24-bit RGB bitmap at the reduced size. The source bitmap is
                        ' disposed and fig then points at the copy, whose size goes into the img
                        ' tag.
                        Dim dst As New Bitmap(rectDst.Width, rectDst.Height, Imaging.PixelFormat.Format24bppRgb)
                        ' Grを作成
                        Dim gr As Graphics = Graphics.FromImage(dst)
                        ' 画像を縮小して描画
                        gr.DrawImage(fig, rectDst, rectSrc, GraphicsUnit.Pixel)
                        ' リソースを解放
                        gr.Dispose()
                        fig.Dispose()
                        fig = dst

                        CImageConv.SaveImage(imageFn, dst, CImageConv.eMime.JPEG, Ini.Quality, 8, CImageConv.eディザ.ディザなし, 3, Ini.Gamma, False)

                        w.Write("<p class=""center"">")
                        w.Write("<img src=""resources/" & System.IO.Path.GetFileName(imageFn) & """ width=""" & fig.Width.ToString("0") & """ height=""" & fig.Height.ToString("0") & """ />")
                        w.WriteLine("</p>")
                        IndexList.Add(imageFn)
                        fig.Dispose()
                        If hLine.Figure Is Nothing And Ini.bFigPageBreak Then
                            '青空のカードにある挿絵の場合は、改ページを行わない
                            bNewFile = True
                        End If
                    End If
                    ' Any illustration entry, found or not, marks the page as having content, so a
                    ' pending break can now take effect.
                    bFirst = True
                End If
            Next
            ' The CR LF that ends GetLine is dropped. A line that renders to nothing has no CR LF
            ' and is kept whole.
            Dim buf As String = Line.GetLine
            If buf.Length >= 2 Then
                buf = buf.Substring(0, buf.Length - 2)
            End If
            If Not Prog Is Nothing Then Prog.Value += 1
            ' DoEvents lets the window repaint and the progress bar move during long runs. It also
            ' lets clicks through, which is why the callers disable the controls first.
            Application.DoEvents()
            ' An empty line is dropped when it breaks the page or carries an illustration, so
            ' breaks and pictures leave no blank paragraph. Other empty lines become a white
            ' hyphen, so the paragraph still takes up a line.
            If buf = "" And bNewFile Or (buf = "" And bFigure = True) Then
                '改ページしたとき
            Else
                '改ページしないとき
                If Fit Then
                    ' Indent takes precedence over bottom alignment. The number in the class name
                    ' is the indent or the bottom space, matching the 0 to 9 classes in the
                    ' stylesheet.
                    w.Write("<p class=""left" & Indent.ToString("0") & """>")
                ElseIf bBottomFit Then
                    w.Write("<p class=""rightFit" & BottomSpace.ToString("0") & """>")
                ElseIf bBottomUp Then
                    w.Write("<p class=""rightUp" & BottomSpace.ToString("0") & """>")
                Else
                    w.Write("<p>")
                End If
                If buf = "" Then
                    '空行の場合
                    w.Write("<span style=""color: #ffffff"">-</span>")
                Else
                    '普通の行の場合
                    w.Write(buf)
                End If
                w.WriteLine("</p>")
                bFirst = True
            End If
            ' Flushing makes BaseStream.Position the true number of bytes written so far, which is
            ' compared with Ini.FileLimit. With a limit of 100000, the page closes after the first
            ' line that carries it past that size.
            w.Flush() 'バッファの内容をファイルに書き込む
            If w.BaseStream.Position > Ini.FileLimit Then
                bNewFile = True
            End If
            ' The page is closed when a break is due and it has content, or after the last line.
            ' The next pass through the loop opens the new file.
            If (bNewFile And bFirst) Or bEoF Then
                w.WriteLine("</div>")
                w.WriteLine("</body>")
                w.WriteLine("</html>")
                w.Close()
                w.Dispose()
            End If
        End While
        If Not Prog Is Nothing Then
            Prog.Value = 0
            Prog.Visible = False
        End If
        Return IndexList
    End Function

    ''' <summary>
    ''' Zips everything under src into ArcFilename with the Zip library. src is made the current
    ''' directory first, so entries are stored with paths relative to the root of the tree, where
    ''' container.xml expects them. The previous directory is restored afterwards, and True means
    ''' the command returned 0.
    ''' </summary>
    Private Function WriteRecursionFile(ByVal ArcFilename As String, ByVal src As String) As Boolean
        Dim strCurDir As String = Environment.CurrentDirectory
        Environment.CurrentDirectory = src
        Dim arg As String = "-u -q -D -" & Ini.ZIP_Comp & " -r """ & ArcFilename & """ ""*.*"""
        Dim lres As Integer = Arc.Compress(eArcMode.Zip, IntPtr.Zero, arg, Nothing, 0)
        Environment.CurrentDirectory = strCurDir
        Return lres = 0
    End Function

    ''' <summary>
    ''' Runs MOBIGEN on metadata.opf inside the temp tree and waits for it to exit. It then copies
    ''' the metadata.mobi left there to MobiFile, replacing any existing file. Success is judged
    ''' only by that file existing and copying; the exit code is not read. In batch mode the process
    ''' is started without the shell.
    ''' </summary>
    Private Function ExecMobigen(ByVal MobiFile As String, ByVal src As String) As Boolean
        Dim strCurDir As String = Environment.CurrentDirectory
        Environment.CurrentDirectory = src
        Dim startInfo As New System.Diagnostics.ProcessStartInfo
        startInfo.FileName = YenMark(GetAppPath()) & MOBIGEN
        startInfo.Arguments = "metadata.opf -c1 -unicode"
        startInfo.WindowStyle = ProcessWindowStyle.Minimized
        If bBatch Then
            startInfo.UseShellExecute = False
            startInfo.RedirectStandardOutput = False
        End If
        Dim p As Process
        p = System.Diagnostics.Process.Start(startInfo)
        p.WaitForExit()
        Environment.CurrentDirectory = strCurDir

        Dim Filename As String = YenMark(src) & "metadata.mobi"
        If File.Exists(Filename) Then
            Dim bln As Boolean
            Try
                If File.Exists(MobiFile) Then
                    File.Delete(MobiFile)
                End If
                File.Copy(Filename, MobiFile)
                bln = True
            Catch ex As Exception
                bln = False
            End Try
            Return bln
        End If
        Return False
    End Function

    Public Function Yomi(ByVal txt As String, ByRef txtbox As TextBox, _
        ByVal curParse As eParse, ByVal bWakati As Boolean) As String
        If txt = "" Then Return ""
        Select Case curParse
            Case eParse.MSIME
                txt = CTextConv.Kanji2Yomi(txtbox.Handle, txt, True)
            Case eParse.MeCab
                txt = CTextConv.TrimDoubleSpace((CMeCab.Kanji2Yomi(txtbox.Handle, txt, True, bWakati, False)).Replace(vbCrLf, ""))
            Case eParse.MeCab_MSIME
                txt = CTextConv.TrimDoubleSpace((CMeCab.Kanji2Yomi(txtbox.Handle, txt, True, bWakati, True)).Replace(vbCrLf, ""))
            Case eParse.YahooApi
                txt = AozoraCard.YahooYomi(txt, bWakati)
        End Select
        '記号を消す
        txt = Replace(txt, "　", " ")
        txt = Replace(txt, "「", " ")
        txt = Replace(txt, "」", " ")
        txt = Replace(txt, "『", " ")
        txt = Replace(txt, "』", " ")
        txt = Replace(txt, "「", " ")
        If txt <> "" Then
            Do While txt.Contains("  ")
                txt = Replace(txt, "  ", " ")
            Loop
        End If
        Return Trim(txt)
    End Function

    ''' <summary>
    ''' Same cleanup as Yomi, but applied before conversion, and the result is romaji. The IME route
    ''' converts straight to romaji; the others take a kana reading, pass it through Kata2Roma and
    ''' remove line breaks and doubled spaces.
    ''' </summary>
    Public Function Roma(ByVal txt As String, ByRef txtbox As TextBox, _
        ByVal curParse As eParse, ByVal bWakati As Boolean) As String
        If txt = "" Then Return ""
        '記号を消す
        txt = Replace(txt, "　", " ")
        txt = Replace(txt, "「", " ")
        txt = Replace(txt, "」", " ")
        txt = Replace(txt, "『", " ")
        txt = Replace(txt, "』", " ")
        txt = Replace(txt, "「", " ")
        If txt <> "" Then
            Do While txt.Contains("  ")
                txt = Replace(txt, "  ", " ")
            Loop
        End If
        Select Case curParse
            Case eParse.MSIME
                txt = CTextConv.Kanji2Roma(txtbox.Handle, txt)
            Case eParse.MeCab
                txt = CTextConv.TrimDoubleSpace((CTextConv.Kata2Roma(CMeCab.Kanji2Yomi(txtbox.Handle, txt, True, bWakati, False))).Replace(vbCrLf, ""))
            Case eParse.MeCab_MSIME
                txt = CTextConv.TrimDoubleSpace((CTextConv.Kata2Roma(CMeCab.Kanji2Yomi(txtbox.Handle, txt, True, bWakati, True))).Replace(vbCrLf, ""))
            Case eParse.YahooApi
                txt = CTextConv.TrimDoubleSpace((CTextConv.Kata2Roma(AozoraCard.YahooYomi(txt, bWakati))).Replace(vbCrLf, ""))
        End Select
        Return Trim(txt)
    End Function

    ''' <summary>
    ''' Strips an initial prefix of the form X: as added by btnSave_Click, so N:Title gives Title.
    ''' Only a colon in the second position counts. Strings shorter than three characters, and
    ''' Nothing, come back unchanged, so "N:" alone is kept.
    ''' </summary>
    Public Shared Function EraseInitial(ByVal txt As String) As String
        If txt Is Nothing OrElse txt.Length < 3 Then Return txt
        If txt.Substring(1, 1) = ":" Then Return txt.Substring(2)
        Return txt
    End Function

    ''' <summary>
    ''' The proxy settings are copied to AozoraCard only when ShowDlg returns True, because
    ''' AozoraCard keeps its own copy and does not read Ini again.
    ''' </summary>
    Private Sub btnSetting_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSetting.Click
        Dim dlg As New frmSetting
        If dlg.ShowDlg(Me) Then
            AozoraCard.bProxy = Ini.bProxy
            AozoraCard.ProxyUrl = Ini.ProxyUrl
            AozoraCard.ProxyPort = Ini.ProxyPort
            AozoraCard.ProxyID = Ini.ProxyId
            AozoraCard.ProxyPW = Ini.ProxyPw
            AozoraCard.YahooAPI = Ini.YahooApiUrl
        End If
        dlg.Dispose()
    End Sub

    ''' <summary>
    ''' The current format choice is stored before the RSS dialog opens and read back afterwards, so
    ''' that dialog and this window share Ini.bMobi.
    ''' </summary>
    Private Sub btnRss_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRss.Click
        If bBusy Then Exit Sub
        Ini.bMobi = radMobi.Checked
        Dim dlg As New frmRss
        dlg.ShowDlg(Me)
        dlg.Dispose()
        radePub.Checked = Not Ini.bMobi
        radMobi.Checked = Ini.bMobi
    End Sub

    ''' <summary>
    ''' The Aozora tag option and the output format are both handed over through Ini and read back
    ''' afterwards, so changes made in the batch dialog show up here.
    ''' </summary>
    Private Sub btnAozoraZen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAozoraZen.Click
        If bBusy Then Exit Sub
        Ini.bAozoraTag = chkAozoraTag.Checked
        Ini.bMobi = radMobi.Checked
        Dim dlg As New frmAozoraZen
        dlg.ShowDlg(Me)
        dlg.Dispose()
        chkAozoraTag.Checked = Ini.bAozoraTag
        radePub.Checked = Not Ini.bMobi
        radMobi.Checked = Ini.bMobi
    End Sub

    ''' <summary>
    ''' Loads the Aozora index only on first use. An empty list after Init is treated as an access
    ''' failure, and the dialog does not open. The list dialog gets this form and the shared
    ''' AozoraCard, and the output format is exchanged through Ini as with the other dialogs.
    ''' </summary>
    Private Sub btnDownload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDownload.Click
        If bBusy Then Exit Sub
        If AozoraCard.TopList.Count = 0 Then
            AozoraCard.Init()
            If AozoraCard.TopList.Count = 0 Then
                MsgBox("青空文庫サイトへのアクセスに失敗しました。", MsgBoxStyle.Exclamation)
                Exit Sub
            End If
        End If
        Ini.bMobi = radMobi.Checked
        Dim dlg As New frmAozoraList
        dlg.Init(Me, AozoraCard)
        dlg.ShowDialog(Me)
        dlg.Dispose()
        radePub.Checked = Not Ini.bMobi
        radMobi.Checked = Ini.bMobi
    End Sub

    ''' <summary>
    ''' Holding Ctrl while the pointer is over Open relabels it as URL. btnOpen_Click checks that
    ''' label to decide what to do, and leaving the button restores the normal label.
    ''' </summary>
    Private Sub btnOpen_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnOpen.MouseMove
        If (Control.ModifierKeys And Keys.Control) = Keys.Control Then
            btnOpen.Text = "&URL"
        Else
            btnOpen.Text = "開く(&O)"
        End If
    End Sub

    Private Sub btnOpen_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOpen.MouseLeave
        btnOpen.Text = "開く(&O)"
    End Sub

End Class
