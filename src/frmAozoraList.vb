Option Explicit On 

Imports System.Windows.Forms
Imports System.IO

''' <summary>
''' Browses the library's new arrivals and authors, queues chosen works, then downloads each work's
''' archive and hands it to the owner form for conversion. Two views share one screen area: the tab
''' pages of authors and the title list of one author, switched by their Visible flags.
''' </summary>
Public Class frmAozoraList

    ''' <summary>
    ''' Owner form that loads each downloaded archive and writes the book; set in Init.
    ''' </summary>
    Dim objmMain As frmMain
    ''' <summary>
    ''' Supplies the top, new-arrival and title lists, and the card values read right after each
    ''' GetAozoraList call.
    ''' </summary>
    Dim AozoraCard As CAozoraCard
    Dim curAuthor As String = ""
    ''' <summary>
    ''' Full URL of the author page whose titles fill TitleList; for new arrivals it holds the
    ''' new-arrival page URL.
    ''' </summary>
    Dim linkAuthor As String = ""
    ''' <summary>
    ''' Items of lstTitle in the same order, so a list index picks the matching link.
    ''' </summary>
    Dim TitleList As New ArrayList
    ''' <summary>
    ''' Queued works, kept index-for-index with lstSelect; delete and convert rely on that pairing.
    ''' </summary>
    Dim SelectList As New ArrayList

    ''' <summary>
    ''' Copy of one work's card values taken at queue time, so each queued work keeps its own
    ''' values.
    ''' </summary>
    Private Structure sAozoraData
        Dim CurUrl As String
        Dim RubyZip As String
        Dim File As String
        Dim Author As String
        Dim AuthorRoma As String
        Dim AuthorReading As String
        Dim Title As String
        Dim TitleReading As String
        Dim SubTitle As String
        Dim SubTitleReading As String
        Dim Publisher As String
        Dim Kana As String
        Dim Num As String
        Dim Memo As String
        Dim CreationDate As String
        Dim Book As String
    End Structure

    ''' <summary>
    ''' Must run before the dialog is shown. lstTitle is laid exactly over tabAuthor, and the
    ''' new-arrival list is filled before ViewCat appends category tabs after it.
    ''' </summary>
    Public Sub Init(ByRef rOwner As frmMain, ByVal rCard As CAozoraCard)
        objmMain = rOwner
        AozoraCard = rCard
        lstTitle.Location = tabAuthor.Location
        lstTitle.Size = tabAuthor.Size
        lstTitle.Visible = False
        btnTop.Enabled = False

        radePub.Checked = Not g.Ini.bMobi
        radMobi.Checked = g.Ini.bMobi
        labOutput.Text = g.Ini.OutputZenPath

        Cursor.Current = Cursors.WaitCursor
        ViewWhatsNew()
        ViewCat()
        Cursor.Current = Cursors.Default

        SetBotton()
    End Sub

    ''' <summary>
    ''' Reuses the designer's first page and lstAuthor, so the tab text 新着 is what btnSelect tests.
    ''' Each line is category, a full-width space and name, so a list index matches a WhatsNewList
    ''' index.
    ''' </summary>
    Private Sub ViewWhatsNew()
        Dim tp As TabPage = tabAuthor.TabPages(0)
        tp.Text = "新着"
        Dim lst As ListBox = CType(tp.Controls(0), ListBox)
        lst.Tag = "新着"
        lst.Dock = DockStyle.Fill
        For Each data As CAozoraCard.sList In AozoraCard.WhatsNewList
            lst.Items.Add(data.Cat & "　" & data.Name)
        Next
    End Sub

    ''' <summary>
    ''' TopList must be grouped by Cat: a new tab opens each time Cat differs from the previous
    ''' entry. For example, cats A, A, B give tab A with two names and tab B with one.
    ''' </summary>
    Private Sub ViewCat()
        Dim str As String = ""
        For Each Data As CAozoraCard.sList In AozoraCard.TopList
            Dim i As Integer = tabAuthor.TabPages.Count - 1
            Dim tp As TabPage = tabAuthor.TabPages(i)
            Dim lst As ListBox = CType(tp.Controls(0), ListBox)
            If str <> Data.Cat Then
                tp = New TabPage(Data.Cat)
                tabAuthor.TabPages.Add(tp)
                Dim l As New ListBox
                tp.Controls.Add(l)
                l.Tag = Data.Cat
                l.Visible = True
                l.Dock = DockStyle.Fill
                l.ScrollAlwaysVisible = True

                ' These lists are created at run time, so their double-click is wired here rather
                ' than by Handles.
                AddHandler l.DoubleClick, AddressOf _DoubleClick
                str = Data.Cat
                lst = l
            End If
            lst.Items.Add(Data.Name)
        Next

    End Sub

    ''' <summary>
    ''' Replaces the title list with the works found at linkAuthor and shows it in place of the
    ''' tabs.
    ''' </summary>
    Private Sub ViewList()
        Dim Data As CAozoraCard.sList
        Me.Text = "青空ダウンローダー [" & curAuthor & "]"
        TitleList = AozoraCard.GetAozoraList(linkAuthor)
        lstTitle.Items.Clear()
        For Each Data In TitleList
            lstTitle.Items.Add(Data.Name)
        Next
        tabAuthor.Visible = False
        lstTitle.Visible = True
        btnTop.Enabled = True

        SetBotton()
    End Sub

    ''' <summary>
    ''' TitleList and lstTitle keep their contents; only the view switches back.
    ''' </summary>
    Private Sub btnTop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTop.Click
        btnTop.Enabled = False
        tabAuthor.Visible = True
        lstTitle.Visible = False
        Me.Text = "青空ダウンローダー"
        SetBotton()
    End Sub

    Private Sub _DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstTitle.DoubleClick, lstAuthor.DoubleClick
        btnSelect_Click(sender, e)
    End Sub
    Private Sub btnSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelect.Click
        ' On an author tab, a selection opens that author's titles; on the new-arrival tab or the
        ' title list, selected works are queued.
        If (tabAuthor.Visible And tabAuthor.SelectedTab.Text <> "新着") Then
            Dim lst As ListBox = CType(tabAuthor.SelectedTab.Controls(0), ListBox)
            If lst.SelectedIndex = -1 Then Exit Sub

            ' Name match against TopList; with duplicate names the first entry wins.
            Dim str As String = lst.Text, link As String = ""
            Dim Data As CAozoraCard.sList
            For Each Data In AozoraCard.TopList
                If Data.Name = str Then
                    link = Data.link
                    Exit For
                End If
            Next
            If link = "" Then Exit Sub

            ' The stored link is relative, so it is joined to the base of the top page URL.
            linkAuthor = CAozoraCard.GetNoneLinkUrl(AozoraCard.TopUrl) & link
            ' Cuts any half- or full-width bracketed suffix for the caption, e.g. "Name (extra)"
            ' becomes "Name".
            curAuthor = Trim(str)
            If curAuthor.Contains("(") Then curAuthor = curAuthor.Split("("c)(0)
            curAuthor = Trim(curAuthor)
            If curAuthor.Contains("（") Then curAuthor = curAuthor.Split("（"c)(0)
            curAuthor = Trim(curAuthor)

            Cursor.Current = Cursors.WaitCursor
            ViewList()
            Cursor.Current = Cursors.Default
        Else
            Dim lst As ListBox
            ' When the title list is showing, the selected tab is still the author tab it came
            ' from, so lstTitle is chosen.
            If tabAuthor.SelectedTab.Text = "新着" Then
                lst = CType(tabAuthor.SelectedTab.Controls(0), ListBox)
            Else
                lst = lstTitle
            End If
            Dim i As Integer
            ' Multi-selection is allowed, so every index is checked; i indexes WhatsNewList or
            ' TitleList directly.
            For i = 0 To lst.Items.Count - 1
                If lst.GetSelected(i) = True Then
                    Dim link As String
                    If tabAuthor.SelectedTab.Text = "新着" Then
                        linkAuthor = AozoraCard.WhatsNew
                        link = CStr(AozoraCard.WhatsNewList(i).link)
                    Else
                        link = CStr(TitleList(i).link)
                    End If
                    Cursor.Current = Cursors.WaitCursor
                    ' Fetches the work's card page; its links are searched below.
                    Dim CardLinks As ArrayList = AozoraCard.GetAozoraList(CAozoraCard.GetNoneLinkUrl(linkAuthor) & link)
                    Cursor.Current = Cursors.Default

                    ' Preference is a ruby zip, then a txt zip, then any .txt, first match in each
                    ' class. For links [a_txt.zip, a_ruby.zip], a_ruby.zip is taken despite coming
                    ' second.
                    Dim str As String = ""
                    Dim Data As CAozoraCard.sList
                    For Each Data In CardLinks
                        If (LCase(Data.link).Contains("_ruby") And LCase(Data.link).Contains(".zip")) Then
                            str = Data.link
                            Exit For
                        End If
                    Next
                    If str = "" Then
                        For Each Data In CardLinks
                            If (LCase(Data.link).Contains("_txt") And LCase(Data.link).Contains(".zip")) Then
                                str = Data.link
                                Exit For
                            End If
                        Next
                    End If
                    If str = "" Then
                        For Each Data In CardLinks
                            If LCase(Data.link).Contains(".txt") Then
                                str = Data.link
                                Exit For
                            End If
                        Next
                    End If
                    ' With no usable link the user is told and this selection is skipped.
                    If str = "" Then
                        MsgBox("選択したタイトル " & CStr(lst.Items(i)) & " にはzip形式の青空文庫ファイルがありませんでした。", MsgBoxStyle.Exclamation)
                        GoTo NetxFile
                    End If

                    Dim item As New sAozoraData
                    Dim File As String
                    Dim title, kanaAndNum As String
                    ' Trim drops the trailing space when SubTitle is empty. File becomes "[Author]
                    ' Title SubTitle (Kana、作品ID：Num)".
                    title = Trim(AozoraCard.Title & " " & AozoraCard.SubTitle)
                    kanaAndNum = AozoraCard.Kana & "、作品ID：" & AozoraCard.Num

                    File = "[" + AozoraCard.Author + "] " + title + " (" + kanaAndNum + ")"
                    ' Kept so a relative RubyZip can be resolved at conversion time.
                    item.CurUrl = AozoraCard.curUrl
                    item.RubyZip = str
                    item.File = File
                    item.Author = AozoraCard.Author
                    item.AuthorRoma = AozoraCard.AuthorRoma
                    item.AuthorReading = AozoraCard.AuthorReading
                    item.Title = AozoraCard.Title
                    item.TitleReading = AozoraCard.TitleReading
                    item.SubTitle = AozoraCard.SubTitle
                    item.SubTitleReading = AozoraCard.SubTitleReading
                    item.Publisher = AozoraCard.Publisher
                    item.Kana = AozoraCard.Kana
                    item.Num = AozoraCard.Num
                    item.Memo = AozoraCard.Memo
                    item.CreationDate = AozoraCard.CreationDate
                    item.Book = AozoraCard.Book
                    ' Both lists grow together to keep their indices paired.
                    SelectList.Add(item)
                    lstSelect.Items.Add(item.File)
NetxFile:
                End If
            Next
            ' Clears the selection so the same works are not queued twice by a second click.
            lst.SelectedIndex = -1
        End If

        SetBotton()
    End Sub

    Private Sub lstSelect_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstSelect.SelectedIndexChanged
        SetBotton()
    End Sub
    Private Sub SetBotton()
        ' btnSelect is off on the tab pages, so those lists act only by double-click. Conversion
        ' needs a non-empty queue and an output folder.
        btnSelect.Enabled = lstTitle.Visible And lstTitle.SelectedIndex > -1
        btnDelete.Enabled = lstSelect.SelectedIndex > -1
        btnExec.Enabled = lstSelect.Items.Count > 0 And g.Ini.OutputZenPath <> ""
    End Sub

    Private Sub btnOutput_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOutput.Click
        Dim fbd As New FolderBrowserDialog
        fbd.SelectedPath = g.Ini.OutputZenPath
        fbd.ShowNewFolderButton = True
        If fbd.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            labOutput.Text = fbd.SelectedPath
            ' Stored straight into the settings that SetBotton and btnExec read.
            g.Ini.OutputZenPath = fbd.SelectedPath
        End If
        fbd.Dispose()
        SetBotton()
    End Sub

    Private Sub lstTitle_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstTitle.SelectedIndexChanged
        SetBotton()
    End Sub

    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        If lstSelect.SelectedIndex = -1 Then Exit Sub
        ' SelectList goes first; removing the lstSelect item first would change SelectedIndex
        ' before the second removal.
        SelectList.RemoveAt(lstSelect.SelectedIndex)
        lstSelect.Items.RemoveAt(lstSelect.SelectedIndex)
        SetBotton()
    End Sub

    ''' <summary>
    ''' Each queued work is downloaded to tmp.zip in the application folder and loaded into the
    ''' owner form. Title and author are then read back from that form, and the book is saved in a
    ''' folder named after the author.
    ''' </summary>
    Private Sub btnExec_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExec.Click
        Dim i As Integer, Author As String, Title As String, File As String, sZipUrl As String, InputFile As String, Dir As String
        Cursor.Current = Cursors.WaitCursor

        ' The chosen format is saved to settings before the loop and decides every file's
        ' extension.
        g.Ini.bMobi = radMobi.Checked
        For i = 0 To SelectList.Count - 1
            With CType(SelectList(i), sAozoraData)
                InputFile = g.YenMark(g.GetAppPath) & "tmp.zip"
                sZipUrl = .RubyZip
                ' A link that does not start with "http" is relative and resolved against the card
                ' page URL stored at queue time.
                If (sZipUrl.Length < 5) OrElse (sZipUrl.Substring(0, 4) <> "http") Then
                    sZipUrl = CAozoraCard.GetNoneLinkUrl(.CurUrl) & sZipUrl
                End If
                If AozoraCard.GetRubyZip(sZipUrl, InputFile, False) Then
                    If objmMain.SetInputFile(InputFile, objmMain.txtText, False, False) Then
                        objmMain.ViewTitleAndAuthor(True)
                        Title = objmMain.txtTitle.Text
                        ' A non-empty ITitle is prefixed with a colon, e.g. ITitle "X" and Title
                        ' "Y" give "X:Y"; the author is built the same way.
                        If objmMain.txtITitle.Text <> "" Then Title = objmMain.txtITitle.Text & ":" & Title
                        Author = objmMain.txtAuthor.Text
                        If objmMain.txtIAuthor.Text <> "" Then Author = objmMain.txtIAuthor.Text & ":" & Author

                        Dir = g.YenMark(g.Ini.OutputZenPath) & ToFileName(.Author)
                        If Not System.IO.Directory.Exists(Dir) Then
                            System.IO.Directory.CreateDirectory(Dir)
                        End If
                        File = ToFileName(.File)
                        If g.Ini.bMobi Then
                            File = File & ".mobi"
                        Else
                            File = File & ".epub"
                        End If
                        objmMain.SaveEPubAndMobi(g.YenMark(Dir) & File, Title, Author, objmMain.ProgressBar1, Nothing, g.Ini.bMobi)
                    End If
                    ' tmp.zip is removed after every download so the next one starts from a fresh
                    ' file.
                    Kill(InputFile)
                End If
            End With
            ' The top display line is removed per item so the queue shrinks as work finishes;
            ' SelectList is cleared only after the loop.
            lstSelect.Items.RemoveAt(0)
            Application.DoEvents()
        Next
        SelectList.Clear()
        Cursor.Current = Cursors.Default
        SetBotton()
    End Sub

    ''' <summary>
    ''' Replaces every character invalid in file names with an underscore. A name of only spaces and
    ''' dots has its dots replaced, so "..." becomes "___". Nothing is returned unchanged.
    ''' </summary>
    Private Function ToFileName(ByVal name As String) As String
        If name Is Nothing Then Return name
        For Each c As Char In Path.GetInvalidFileNameChars()
            name = name.Replace(c, "_"c)
        Next
        If name.Trim(" "c, "."c) = "" Then name = name.Replace("."c, "_"c)
        Return name
    End Function

End Class
