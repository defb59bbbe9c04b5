''' <summary>
''' Walks an input folder tree and converts every matching ZIP archive into an ebook, placing it in
''' a per-author folder under the output root. ShowDlg must run first: it stores the owning frmMain,
''' which supplies archive reading, text loading, title/author parsing and saving. btnExec_Click
''' opens the log and locks the UI, then calls ExecAozoraZen, which recurses over the folders. That
''' whole run happens on the UI thread, so Application.DoEvents calls let the cancel button set
''' bCancel. Every loop checks bCancel and returns, so a cancel ends the run through every level of
''' the recursion.
''' </summary>
Public Class frmAozoraZen
#Region "変数定義"
    ''' <summary>
    ''' Set only by ShowDlg; ExecAozoraZen calls its archive, parse and save methods, so it must not
    ''' be Nothing when a run starts.
    ''' </summary>
    Private mOwner As frmMain

    ''' <summary>
    ''' True only while ExecAozoraZen runs, so the cancel button knows whether to request a stop or
    ''' close the dialog.
    ''' </summary>
    Private bExec As Boolean = False
    Private bCancel As Boolean = False

#End Region

#Region "全変換画面表示"
    ''' <summary>
    ''' Returns True only when the dialog closes with OK, which btnExec_Click sets after a run that
    ''' was not cancelled.
    ''' </summary>
    Public Function ShowDlg(ByRef rOwner As frmMain) As Boolean
        mOwner = rOwner
        chkAozoraTag.Checked = g.Ini.bAozoraTag
        radMobi.Checked = g.Ini.bMobi
        ShowFolder()
        Return Me.ShowDialog(mOwner) = Windows.Forms.DialogResult.OK
    End Function
#End Region

    Private Sub ShowFolder()
        labInput.Text = g.Ini.InputZenPath
        labOutput.Text = g.Ini.OutputZenPath

        ' Both folders must be chosen before a run can start; an empty path keeps the button
        ' disabled.
        btnExec.Enabled = (labInput.Text <> "") And (labOutput.Text <> "")
    End Sub


    Private Sub btnInput_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnInput.Click
        Dim dlg As New FolderBrowserDialog

        dlg.SelectedPath = g.Ini.InputZenPath
        dlg.ShowNewFolderButton = False
        If dlg.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            g.Ini.InputZenPath = dlg.SelectedPath
            ShowFolder()
        End If
        dlg.Dispose()
    End Sub

    Private Sub btnOutput_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOutput.Click
        Dim dlg As New FolderBrowserDialog

        dlg.SelectedPath = g.Ini.OutputZenPath
        dlg.ShowNewFolderButton = True
        If dlg.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            g.Ini.OutputZenPath = dlg.SelectedPath
            ShowFolder()
        End If
        dlg.Dispose()
    End Sub

    ''' <summary>
    ''' During a run, clicks arrive through the DoEvents calls in ExecAozoraZen, so setting bCancel
    ''' here is how the run learns to stop.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        '実行中の場合はキャンセルのみ発信、非実行中ならダイアログクローズ
        If bExec = True Then
            bCancel = True

        Else
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        End If
    End Sub

    Private Sub btnExec_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExec.Click
        'ログを開く
        Dim log As System.IO.StreamWriter
        Try
            ' Overwrites log.txt in the output root as Shift-JIS; if it cannot be opened, the
            ' method returns before any setting or control is changed.
            log = New System.IO.StreamWriter(g.YenMark(g.Ini.OutputZenPath) & "log.txt", False, System.Text.Encoding.GetEncoding("SHIFT-JIS"))
        Catch ex As Exception
            MsgBox(g.Ini.OutputZenPath & "に書き込みできません。", MsgBoxStyle.Exclamation)
            Exit Sub
        End Try


        '初期処理
        g.Ini.bAozoraTag = chkAozoraTag.Checked
        ' The options are saved to g.Ini before the run, so they persist even if it is cancelled.
        g.Ini.bMobi = radMobi.Checked
        btnInput.Enabled = False
        btnOutput.Enabled = False
        btnExec.Enabled = False
        chkAozoraTag.Enabled = False
        radRubyZip.Enabled = False
        radAllZip.Enabled = False
        txtLog.Clear()

        '再帰的に全てのファイルを処理する
        bExec = True
        ' Runs synchronously and returns either after every folder is done or as soon as bCancel
        ' is seen. A folder or archive that cannot be read ends the run like a cancel, after its
        ' message.
        Try
            ExecAozoraZen(log, g.Ini.InputZenPath, radRubyZip.Checked)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation)
            bCancel = True
        End Try
        bExec = False

        'UIを元に戻す
        btnInput.Enabled = True
        btnOutput.Enabled = True
        btnExec.Enabled = True
        chkAozoraTag.Enabled = True
        radRubyZip.Enabled = True
        radAllZip.Enabled = True

        ' bCancel is reset so the next run starts clean; either branch sets DialogResult, which
        ' closes the dialog.
        If bCancel = True Then
            bCancel = False
            MsgBox("変換を途中でキャンセルしました。", MsgBoxStyle.Exclamation)
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Else
            'POP音を鳴らす
            mOwner.PlayWave()

            txtLog.Text = "変換が終了しました。"
            MsgBox("変換が終了しました。", MsgBoxStyle.Information)
            Me.DialogResult = Windows.Forms.DialogResult.OK
        End If

        'log終了
        log.Close()
        log.Dispose()

    End Sub

    ''' <summary>
    ''' Depth first: all subfolders are handled before this folder's own files, and a cancel in a
    ''' child returns here and stops the rest.
    ''' </summary>
    Public Sub ExecAozoraZen(ByRef log As System.IO.StreamWriter, ByVal path As String, ByVal bRubyZip As Boolean)
        '全サブディレクトリを再帰的に処理
        For Each subPath As String In System.IO.Directory.GetDirectories(path)
            ExecAozoraZen(log, subPath, bRubyZip)
            Application.DoEvents()
            If bCancel = True Then Exit Sub
        Next

        '全ファイルを処理
        Dim file As String
        Dim ext As String
        Dim outPath As String
        Dim outFileName As String
        For Each file In System.IO.Directory.GetFiles(path)
            Application.DoEvents()
            If bCancel = True Then Exit Sub

            '拡張子
            ext = System.IO.Path.GetExtension(file)
            ' The extension is lowercased, so ".ZIP" also matches.
            If LCase(ext) = ".zip" Then
                'フォルダ名
                outPath = System.IO.Path.GetDirectoryName(file)
                outFileName = System.IO.Path.GetFileNameWithoutExtension(file)

                'ルビ付きだけ
                If bRubyZip = True Then
                    ' The test ignores case, so "Abc_Ruby_01.zip" gives "abc_ruby_01", which
                    ' contains "_ruby" and is kept.
                    If Not LCase(outFileName).Contains("_ruby") Then Continue For
                End If

                'ZIPファイル内のデータを読み取る
                Dim aozoraList As ArrayList = mOwner.GetArcAozoraFile(Arc.eArcMode.Zip, file)
                ' Passed to SetInputFile and GetTitleAndAuthor, so a single-entry archive is
                ' treated differently from one with several entries.
                Dim bOnly1File As Boolean = (aozoraList.Count = 1)
                For Each item As Arc.INDIVIDUALINFO In aozoraList  'アーカイブ内の1ファイル情報data
                    Application.DoEvents()
                    If bCancel = True Then Exit Sub

                    Dim zipFileName As String = item.szFileName    'アーカイブ内部ファイル名
                    Dim filesize As UInt32 = item.dwOriginalSize    'ファイルサイズ

                    log.WriteLine("*入力ファイル=" & file & "  選択圧縮ファイル=" & zipFileName)

                    '入力ファイルを設定(だいぶ時間かかる。。)
                    If mOwner.SetInputFile(file, zipFileName, filesize, bOnly1File, ProgressBar1, log, Nothing) = True Then

                        'ファイル名から特殊名称除去
                        Dim tt As frmMain.stuTitleAndAuthor = mOwner.GetTitleAndAuthor(file, zipFileName, bOnly1File)
                        Dim Title As String = tt.Title
                        Dim Author As String = tt.Author

                        '作成ePubファイル名
                        Dim i As Integer = 1
                        Dim outEPubFileName As String
                        Dim outEPubDir As String
                        ' The author subfolder is named from the parsed author before any romaji
                        ' change.
                        outEPubDir = g.YenMark(g.Ini.OutputZenPath) & Author
                        If System.IO.Directory.Exists(outEPubDir) = False Then
                            System.IO.Directory.CreateDirectory(outEPubDir)
                        End If
                        ' Tries "[A] T.ePub", then "(2)" up to "(9)"; if "[A] T.ePub" and "[A] T
                        ' (2).ePub" exist, i ends at 3. If all nine exist, i reaches 10 and the
                        ' entry is skipped. With Mobi output the name ends in .mobi instead.
                        Do
                            outEPubFileName = "[" & Author & "] " & Title
                            If i > 1 Then outEPubFileName &= " (" & i & ")"
                            outEPubFileName &= IIf(g.Ini.bMobi, ".mobi", ".ePub")
                            If System.IO.File.Exists(g.YenMark(outEPubDir) & outEPubFileName) = False Then Exit Do
                            i += 1
                        Loop While (i <= 9)
                        If i >= 10 Then
                            '試行錯誤最大回数到達
                            Continue For
                        End If

                        'ローマ字に変換
                        If g.Ini.bAutoRoma Then
                            Title = tt.TitleRoma
                            Author = tt.AuthorRoma

                        Else
                            If g.Ini.bInitial Then
                                '頭文字が有効の場合
                                If tt.TitleRoma <> "" Then Title = UCase(tt.TitleRoma.Substring(0, 1)) & ":" & Title
                                If tt.AuthorRoma <> "" Then Author = UCase(tt.AuthorRoma.Substring(0, 1)) & ":" & Author
                            End If

                        End If


                        'ePubに変換＆ＭＯＢＩに変換
                        mOwner.SaveEPubAndMobi(g.YenMark(outEPubDir) & outEPubFileName, Title, Author, ProgressBar1, log, g.Ini.bMobi)

                        '状況反映
                        txtLog.Clear()
                        txtLog.AppendText("著者:" & Author)
                        txtLog.AppendText(vbCrLf)
                        txtLog.AppendText("タイトル:" & Title)
                        txtLog.AppendText(vbCrLf)
                        txtLog.AppendText("出力ファイル:" & outEPubFileName)

                        log.WriteLine("  著者:" & Author & "  タイトル:" & Title)
                        log.WriteLine("  出力ファイル:" & outEPubFileName)


                    End If

                Next
            End If

            ' Runs after every file in the folder, ZIP or not, except a ZIP that the _ruby test
            ' skips, and is followed by a cancel check.
            GC.Collect()
            Application.DoEvents()
            If bCancel = True Then Exit Sub
        Next

    End Sub

End Class
