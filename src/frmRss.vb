Imports System.IO

''' <summary>
''' Keeps an editable list of feeds, saved to a file beside the application, and turns the selected
''' feed or every feed into an e-book through the owner form. RssFeedList and lstRss.Items are
''' parallel: the same index holds a feed record and its display title, so every add, update and
''' delete changes both at that index.
''' </summary>
Public Class frmRss

    ''' <summary>
    ''' File name that ShowDlg joins to the application folder, both to load the list on open and to
    ''' save it on close.
    ''' </summary>
    Private Const RSS_INI As String = "RSS.ini"

    ''' <summary>
    ''' One feed record; the seven fields follow the column order of a saved line. As a Structure, a
    ''' value read from RssFeedList is a copy, so edits take effect only by storing a whole new
    ''' value back, as btnUpdate does.
    ''' </summary>
    Public Structure sRssFeed
        Public Title As String
        Public url As String
        Public bRssFigure As Boolean
        Public bRssPageBreak As Boolean
        Public bRssLink As Boolean
        Public HtmlActiveStart As String
        Public HtmlActiveEnd As String
    End Structure

    Private mOwner As frmMain
    ''' <summary>
    ''' True while a conversion runs; btnCancel uses it to decide between stopping the work and
    ''' closing the dialog.
    ''' </summary>
    Private bExec As Boolean = False
    ''' <summary>
    ''' Set by btnCancel and checked by ExecRss before each feed; btnExec, mnuOpen and mnuSave
    ''' clear it once their work has ended.
    ''' </summary>
    Private bCancel As Boolean = False
    ''' <summary>
    ''' Starts True so the edit handlers ignore changes made while the dialog is being filled; it
    ''' also shields them while a selection loads its fields.
    ''' </summary>
    Private bBusy As Boolean = True
    ''' <summary>
    ''' Holds boxed sRssFeed values in the same order as lstRss.Items.
    ''' </summary>
    Private RssFeedList As New ArrayList

    ''' <summary>
    ''' Returns True only when the dialog closes with OK, which btnExec sets after a full run and
    ''' mnuOpen sets after a successful load.
    ''' </summary>
    Public Function ShowDlg(ByRef rOwner As frmMain) As Boolean
        mOwner = rOwner

        ' The ePub button is checked exactly when the stored setting is not Mobi, so one of the
        ' two is always checked.
        radePub.Checked = g.Ini.bMobi = False
        radMobi.Checked = g.Ini.bMobi

        Me.LoadRssList(Me.lstRss, g.YenMark(g.GetAppPath) & RSS_INI)
        Me.labOutput.Text = g.Ini.OutputRssPath
        Me.SetButton(True)
        bBusy = False
        ' ShowDialog blocks here until the form closes.
        ShowDlg = Me.ShowDialog(rOwner) = DialogResult.OK
        ' The list is saved whatever the result, so adds, edits and deletes are kept even when the
        ' dialog is cancelled. A list that cannot be written is reported.
        If Not Me.SaveRssList(Me.lstRss, g.YenMark(g.GetAppPath) & RSS_INI) Then
            MsgBox(g.YenMark(g.GetAppPath) & RSS_INI & "に書き込みできません。", MsgBoxStyle.Exclamation)
        End If

        '後始末
        g.Ini.bRssFigure = True
        ' WriterFile copies each feed's options into the shared settings, so they are reset here
        ' and do not carry over to later conversions.
        g.Ini.bRssPageBreak = False
        g.Ini.bRssLink = False
        g.Ini.HtmlActiveStart = ""
        g.Ini.HtmlActiveEnd = ""
    End Function

    Private Sub SetButton(ByVal enb As Boolean)
        lstRss.Enabled = enb
        txtTitle.Enabled = enb
        txtUrl.Enabled = enb
        chkRssPageBreak.Enabled = enb
        chkRssFigure.Enabled = enb
        chkRssLink.Enabled = enb
        txtStart.Enabled = enb
        txtEnd.Enabled = enb

        ' Append needs a non-blank title and url; Update also needs a selected row; Convert and
        ' Save need at least one feed and an output folder.
        btnAppend.Enabled = enb And Trim(txtTitle.Text) <> "" And Trim(txtUrl.Text) <> ""
        btnUpdate.Enabled = enb And Trim(txtTitle.Text) <> "" And Trim(txtUrl.Text) <> "" And lstRss.SelectedIndex <> -1
        btnDelete.Enabled = enb And lstRss.SelectedIndex > -1
        btnExec.Enabled = enb And lstRss.Items.Count > 0 And g.Ini.OutputRssPath <> ""
        mnuOpen.Enabled = enb And lstRss.Items.Count > 0
        mnuSave.Enabled = enb And lstRss.Items.Count > 0 And g.Ini.OutputRssPath <> ""
        btnOutput.Enabled = enb
    End Sub

    ''' <summary>
    ''' Reads one feed per non-blank line. A line with commas is split into fields, and a line
    ''' without commas is an older format that uses the whole line as both title and url. A line
    ''' with fewer than seven fields, or a flag that cannot convert to Boolean, ends loading with
    ''' False and keeps the feeds read so far.
    ''' </summary>
    Private Function LoadRssList(ByRef rList As ListBox, ByVal file As String) As Boolean
        Dim Item As sRssFeed
        Me.RssFeedList.Clear()
        rList.Items.Clear()
        Dim sr As StreamReader = Nothing
        Try
            sr = New StreamReader(file)
            While sr.EndOfStream <> True
                Dim lin As String = Trim(sr.ReadLine())
                If lin = "" Then Continue While
                Item = New sRssFeed
                If lin.Contains(",") Then
                    Dim vals() As String = g.SplitEX(lin, ","c)
                    Item.Title = vals(0)
                    Item.url = vals(1)
                    ' The string is converted to Boolean implicitly, so "True" or "False" works
                    ' and any other text throws.
                    Item.bRssFigure = vals(2)
                    Item.bRssPageBreak = vals(3)
                    Item.bRssLink = vals(4)
                    Item.HtmlActiveStart = vals(5)
                    Item.HtmlActiveEnd = vals(6)
                Else    '旧タイプ（Titleとurlを二つでセット）
                    Item.Title = lin
                    Item.url = lin
                    Item.bRssPageBreak = False
                    Item.bRssLink = False
                    Item.HtmlActiveStart = ""
                    Item.HtmlActiveEnd = ""
                End If
                RssFeedList.Add(Item)
                rList.Items.Add(Item.Title)
            End While
            sr.Dispose()
            sr.Close()
        Catch ex As Exception
            If sr IsNot Nothing Then sr.Close()
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Writes every feed as sixteen quoted, comma-separated fields, seven with data and nine empty.
    ''' For example, a feed titled A with url u and all flags off starts
    ''' "A","u","False","False","False".
    ''' </summary>
    Private Function SaveRssList(ByRef rList As ListBox, ByVal file As String) As Boolean
        Try
            Dim sw As StreamWriter = New StreamWriter(file, False)
            For Each obj As Object In RssFeedList
                Dim pObj As sRssFeed = obj
                Dim lin As String = "" _
                    & """" & pObj.Title & """" _
                    & ",""" & pObj.url & """" _
                    & ",""" & pObj.bRssFigure.ToString & """" _
                    & ",""" & pObj.bRssPageBreak.ToString & """" _
                    & ",""" & pObj.bRssLink.ToString & """" _
                    & ",""" & pObj.HtmlActiveStart & """" _
                    & ",""" & pObj.HtmlActiveEnd & """" _
                    & ",""" & "" & """" _
                    & ",""" & "" & """" _
                    & ",""" & "" & """" _
                    & ",""" & "" & """" _
                    & ",""" & "" & """" _
                    & ",""" & "" & """" _
                    & ",""" & "" & """" _
                    & ",""" & "" & """" _
                    & ",""" & "" & """"
                sw.WriteLine(lin)
            Next
            sw.Dispose()
            sw.Close()
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' The dialog opens at the current output folder; a chosen folder is stored in the shared
    ''' settings at once, and SetButton runs again because Convert and Save depend on it.
    ''' </summary>
    Private Sub btnOutput_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOutput.Click
        Dim dlg As New FolderBrowserDialog
        dlg.SelectedPath = g.Ini.OutputRssPath
        dlg.ShowNewFolderButton = True
        If dlg.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            g.Ini.OutputRssPath = dlg.SelectedPath
            Me.labOutput.Text = g.Ini.OutputRssPath
            Me.SetButton(True)
        End If
        dlg.Dispose()
    End Sub

    ''' <summary>
    ''' Fills the editor from the selected feed. bBusy stops these assignments from marking the
    ''' group as edited.
    ''' </summary>
    Private Sub lstRss_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstRss.SelectedIndexChanged
        bBusy = True
        Dim pObj As sRssFeed
        If lstRss.SelectedIndex = -1 Then
            btnUpdate.Enabled = False
            btnDelete.Enabled = False
        Else
            pObj = RssFeedList(lstRss.SelectedIndex)
            txtTitle.Text = pObj.Title
            txtUrl.Text = pObj.url
            chkRssFigure.Checked = pObj.bRssFigure
            chkRssPageBreak.Checked = pObj.bRssPageBreak
            chkRssLink.Checked = pObj.bRssLink
            txtStart.Text = pObj.HtmlActiveStart
            txtEnd.Text = pObj.HtmlActiveEnd
            btnDelete.Enabled = True
        End If
        ' A regular font on the group means the fields match the stored feed.
        grpRssFeed.Font = New System.Drawing.Font(grpRssFeed.Font, FontStyle.Regular)
        bBusy = False
        Me.SetButton(True)
    End Sub


    Private Sub _TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTitle.TextChanged, txtUrl.TextChanged, txtStart.TextChanged, txtEnd.TextChanged
        If bBusy Then Exit Sub
        Me.SetButton(True)
        ' A bold group font marks unsaved edits in the fields.
        grpRssFeed.Font = New System.Drawing.Font(grpRssFeed.Font, FontStyle.Bold)
    End Sub

    Private Sub _CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkRssLink.CheckedChanged, chkRssPageBreak.CheckedChanged, chkRssFigure.CheckedChanged
        If bBusy Then Exit Sub
        Me.SetButton(True)
        grpRssFeed.Font = New System.Drawing.Font(grpRssFeed.Font, FontStyle.Bold)
    End Sub

    ''' <summary>
    ''' Stored text has its double quotes removed because SaveRssList wraps each field in quotes. In
    ''' the markers, the ideographic space becomes an ordinary space before trimming.
    ''' </summary>
    Private Sub btnAppend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAppend.Click
        If Trim(txtTitle.Text) = "" Then Exit Sub
        If Trim(txtUrl.Text) = "" Then Exit Sub

        Dim Item As sRssFeed
        Item = New sRssFeed
        Item.Title = Trim(txtTitle.Text.Replace("""", ""))
        Item.url = Trim(txtUrl.Text.Replace("""", ""))
        Item.bRssFigure = chkRssFigure.Checked
        Item.bRssPageBreak = chkRssPageBreak.Checked
        Item.bRssLink = chkRssLink.Checked
        Item.HtmlActiveStart = Trim(txtStart.Text.Replace("　", " ").Replace("""", ""))
        Item.HtmlActiveEnd = Trim(txtEnd.Text.Replace("　", " ").Replace("""", ""))
        RssFeedList.Add(Item)
        lstRss.Items.Add(Item.Title)
        Me.txtTitle.Text = ""
        Me.txtUrl.Text = ""
        ' Clearing the selection raises SelectedIndexChanged, which disables Update and Delete.
        lstRss.SelectedIndex = -1
        Me.SetButton(True)
    End Sub

    Private Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdate.Click
        If lstRss.SelectedIndex = -1 Then Exit Sub
        If Trim(txtTitle.Text) = "" Then Exit Sub
        If Trim(txtUrl.Text) = "" Then Exit Sub

        Dim Item As sRssFeed
        Item = New sRssFeed
        Item.Title = Trim(txtTitle.Text.Replace("""", ""))
        Item.url = Trim(txtUrl.Text.Replace("""", ""))
        Item.bRssFigure = chkRssFigure.Checked
        Item.bRssPageBreak = chkRssPageBreak.Checked
        Item.bRssLink = chkRssLink.Checked
        Item.HtmlActiveStart = Trim(txtStart.Text.Replace("　", " ").Replace("""", ""))
        Item.HtmlActiveEnd = Trim(txtEnd.Text.Replace("　", " ").Replace("""", ""))
        ' Both lists are written at the same index to keep them parallel.
        RssFeedList(lstRss.SelectedIndex) = Item
        lstRss.Items(lstRss.SelectedIndex) = Item.Title
        Me.SetButton(True)
    End Sub

    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        If lstRss.SelectedIndex = -1 Then Exit Sub
        ' The index is read again for the list box after the feed is removed, and it still points
        ' to the same row.
        RssFeedList.RemoveAt(lstRss.SelectedIndex)
        lstRss.Items.RemoveAt(lstRss.SelectedIndex)
        Me.txtUrl.Text = ""
        Me.txtStart.Text = ""
        Me.txtEnd.Text = ""
        Me.SetButton(True)
    End Sub

    ''' <summary>
    ''' Controls are disabled during the run so the list cannot change while ExecRss walks it.
    ''' Setting DialogResult afterwards closes the modal dialog.
    ''' </summary>
    Private Sub btnExec_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExec.Click
        Me.SetButton(False)
        bExec = True
        ExecRss()
        bExec = False

        If bCancel Then
            bCancel = False
            MsgBox("変換を途中でキャンセルしました。", MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly)
            DialogResult = Windows.Forms.DialogResult.Cancel
        Else
            mOwner.PlayWave()
            MsgBox("変換が終了しました。", MsgBoxStyle.Information Or MsgBoxStyle.OkOnly)
            DialogResult = Windows.Forms.DialogResult.OK    ' 「＝True」を渡す
        End If
        Me.SetButton(True) ' btnExecを利用可能にする
    End Sub

    ''' <summary>
    ''' Loads the selected feed into the main form without saving a book (bSave False). On success
    ''' the main form shows the title and author, and the dialog closes with OK.
    ''' </summary>
    Private Sub mnuOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOpen.Click
        If lstRss.SelectedIndex = -1 Then Exit Sub
        Me.txtLog.Text = ""
        Me.SetButton(False)
        bExec = True
        Dim pObj As sRssFeed = RssFeedList(lstRss.SelectedIndex)
        If WriterFile(pObj, False) = True Then
            mOwner.ViewTitleAndAuthor(True)
            mOwner.SetButton(True)
            DialogResult = Windows.Forms.DialogResult.OK    ' 「＝True」を渡す
        End If
        bExec = False
        bCancel = False
        Me.SetButton(True) ' btnExecを利用可能にする
    End Sub

    ''' <summary>
    ''' Converts only the selected feed and writes its book, leaving the dialog open.
    ''' </summary>
    Private Sub mnuSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSave.Click
        If lstRss.SelectedIndex = -1 Then Exit Sub
        Me.txtLog.Text = ""
        Me.SetButton(False)
        bExec = True
        Dim pObj As sRssFeed = RssFeedList(lstRss.SelectedIndex)
        WriterFile(pObj, True)
        bExec = False
        bCancel = False
        Me.SetButton(True) ' btnExecを利用可能にする
    End Sub

    Private Sub chkRssLink_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkRssLink.CheckedChanged
        Me.SetButton(True)
    End Sub

    ''' <summary>
    ''' Converts feeds one at a time in list order. DoEvents lets a Cancel click be handled between
    ''' feeds, and a failed feed does not stop the loop because the result of WriterFile is not
    ''' checked.
    ''' </summary>
    Public Sub ExecRss()
        Me.txtLog.Clear()
        For Each obj As Object In RssFeedList
            Dim pObj As sRssFeed = obj
            System.GC.Collect()
            Application.DoEvents() ' イベント処理
            If bCancel Then Exit Sub
            ' 後は普通に処理を記述するだけ
            WriterFile(pObj, True)
        Next
    End Sub

    ''' <summary>
    ''' Copies the feed's options and the chosen format into the shared settings before calling the
    ''' owner form, then reads the feed url as input. Returns False only when that input fails; with
    ''' bSave it also builds a title, a folder and a file name, and writes the book.
    ''' </summary>
    Private Function WriterFile(ByVal item As sRssFeed, ByVal bSave As Boolean) As Boolean
        g.Ini.bMobi = Me.radMobi.Checked
        g.Ini.bRssFigure = item.bRssFigure
        g.Ini.bRssPageBreak = item.bRssPageBreak
        g.Ini.bRssLink = item.bRssLink
        g.Ini.HtmlActiveStart = item.HtmlActiveStart
        g.Ini.HtmlActiveEnd = item.HtmlActiveEnd

        txtLog.AppendText(vbCrLf)
        Me.txtLog.AppendText("*入力ファイル=" & item.url)

        If mOwner.SetInputFile(item.url, txtLog, False, True) = False Then Return False
        If bSave Then
            mOwner.Aozora.Title = item.Title
            If mOwner.Aozora.FileMode = frmMain.eFileMode.XML Then
                ' In XML mode the book title gets the feed's publication date; in other modes it
                ' gets the current time.
                mOwner.Aozora.Title &= " " & mOwner.Aozora.RssPubDate
            Else
                mOwner.Aozora.Title &= " " & Now.ToString
            End If
            mOwner.Aozora.Author = item.Title
            Dim sata As frmMain.stuTitleAndAuthor = mOwner.GetTitleAndAuthor(mOwner.m_InputFile, "", False)
            Dim title As String = sata.Title
            Dim author As String = sata.Author
            '出力ファイルを生成
            Dim outfile As String
            Dim n As Integer = 1
            Dim dir As String = g.YenMark(g.Ini.OutputRssPath)
            ' With per-feed folders on, the author name becomes a subfolder, which is created when
            ' it does not exist.
            If g.Ini.bRssFolder Then dir &= author
            If Directory.Exists(dir) = False Then Directory.CreateDirectory(dir)

            outfile = ""
            ' For example, an XML feed with author News, date naming off and ePub output gives
            ' "[RSS] News.ePub".
            If mOwner.Aozora.FileMode = frmMain.eFileMode.XML Then
                outfile &= "[RSS] "
            Else
                outfile &= "[HTML] "
            End If
            If g.Ini.bRssDate Then
                outfile &= title
            Else
                outfile &= author
            End If
            If n > 1 Then outfile &= " (" & n & ")"
            If g.Ini.bMobi Then
                outfile &= ".mobi"
            Else
                outfile &= ".ePub"
            End If

            '作者名＆タイトルは（ソート用に）ローマ字にする
            If (g.Ini.bAutoRoma) Then
                title = sata.TitleRoma
                author = sata.AuthorRoma
            ElseIf (g.Ini.bInitial) Then
                If (sata.TitleRoma <> "") Then title = UCase(sata.TitleRoma.Substring(0, 1)) & ":" & title
                If (sata.AuthorRoma <> "") Then author = UCase(sata.AuthorRoma.Substring(0, 1)) & ":" & author
            End If

            txtLog.AppendText(vbCrLf)
            Me.txtLog.AppendText("  出力ファイル:" & outfile)
            mOwner.SaveEPubAndMobi(g.YenMark(dir) & outfile, title, author, Me.ProgressBar1, Nothing, g.Ini.bMobi)
        End If
        Return True
    End Function

    ''' <summary>
    ''' During a run, the flag is set both here and on the owner's converter so the conversion in
    ''' progress can stop as well as the loop. When idle, the dialog just closes.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        If bExec Then
            bCancel = True
            mOwner.Aozora.bCancel = True
        Else
            DialogResult = Windows.Forms.DialogResult.Cancel
        End If
    End Sub
End Class
