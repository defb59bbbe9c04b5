' 起動・テキストを開く・外字とアクセント・設定の保存
Public Class StartTests
    ''' <summary>
    ''' Writes a Shift_JIS file whose first two lines are title and author, then a blank line, then
    ''' the given body lines. It opens the file with SetInputFile into txtText and fails the test at
    ''' once if opening returns False. Each call gets a new window from NewMain and a new temp
    ''' folder.
    ''' </summary>
    Private Function OpenText(ByVal ParamArray body() As String) As frmMain
        Dim f As frmMain = NewMain()
        Dim lines As New List(Of String) From {"吾輩は猫である", "夏目漱石", ""}
        lines.AddRange(body)
        Assert.True(f.SetInputFile(WriteSJis(Path.Combine(NewDir(), "neko.txt"), lines.ToArray), f.txtText))
        Return f
    End Function

    <Fact>
    Public Sub OpenTextPreviewsMarkersAndTitle()
        Dim f As frmMain = OpenText("［＃３字下げ］見出し", "　吾輩《わがはい》は猫である。", "［＃改ページ］", "　次。")
        ' Three header lines plus four body lines, so the parsed text must hold at least six
        ' lines.
        Assert.True(f.Aozora.Lines.Count >= 6)
        Dim v As String = f.txtText.Text
        Assert.Contains("*字下げ*=3", v)
        Assert.Contains("*改ページ*", v)
        Assert.Contains("<ruby><rb>吾輩</rb><rp>(</rp><rt>わがはい</rt><rp>)</rp></ruby>は猫である。", v)
        ' Title and author are read back from the first two lines that OpenText wrote.
        f.ViewTitleAndAuthor(True)
        Assert.Equal("吾輩は猫である", f.txtTitle.Text)
        Assert.Equal("夏目漱石", f.txtAuthor.Text)
    End Sub

    <Fact>
    Public Sub GaijiAndAccentAreConverted()
        ' The third-level reference is in the gaiji table, so it becomes a real character. The
        ' fourth-level one is not, so only its description in brackets remains. Accent notation
        ' inside 〔〕 is replaced, and a bracket with no accent key keeps its brackets.
        Dim f As frmMain = OpenText("※［＃「土へん＋竒」、第3水準1-15-60］玉", "※［＃「未登録＋字」、第4水準2-1-1］", "〔Cafe'〕と〔aesthe`te〕と〔注〕")
        Dim v As String = f.txtText.Text
        Assert.Contains("埼玉", v)
        ' Both kinds of parentheses are turned into full-width ones before the check, so the
        ' assertion holds whichever width the conversion produces.
        Assert.Contains("※（「未登録＋字」）", v.Replace("(", "（").Replace(")", "）"))
        Assert.Contains("Caféとaesthèteと〔注〕", v)
    End Sub

    <Fact>
    Public Sub AccentTakesLongestKeyFirst()
        Dim a As New CAccent
        ' "a&" and "ae&" share a prefix. The expected "æon" shows that "ae&" wins over "a&"
        ' followed by a lone "e".
        a.Table("a&") = "å" : a.Table("ae&") = "æ" : a.Table("e'") = "é"
        Assert.Equal("æon å é", a.ChangeText("〔ae&on a& e'〕"))
        ' Text with no table key keeps its brackets, and Nothing gives an empty string rather than
        ' an exception.
        Assert.Equal("〔注〕〔abc〕", a.ChangeText("〔注〕〔abc〕"))
        Assert.Equal("", a.ChangeText(Nothing))
    End Sub

    <Fact>
    Public Sub SettingsDialogShowsAndSavesOnOK()
        Dim f As frmMain = NewMain()
        ' These are the values the dialog must show when it opens. "<" is set as the author start
        ' tag with the end tag left as loaded.
        g.Ini.Parse = 1 : g.Ini.FileLimit = 40000 : g.Ini.AuthorPrio = 2 : g.Ini.GetAuthorS = "<"
        Dim dlg As New frmSetting
        ' Shown fires inside ShowDlg's modal loop. The handler checks the loaded values, edits two
        ' controls, and closes the dialog with OK by setting DialogResult.
        AddHandler dlg.Shown, Sub()
                                  Assert.Equal("40000", dlg.txtFileLimit.Text)
                                  Assert.Equal(1, dlg.cmbParse.SelectedIndex)
                                  Assert.True(dlg.radAuthorName.Checked)
                                  dlg.txtFileLimit.Text = "777"
                                  dlg.radRubyText.Checked = True
                                  dlg.DialogResult = System.Windows.Forms.DialogResult.OK
                              End Sub
        Assert.True(dlg.ShowDlg(f))
        ' On OK the edited text and radio choice are written back. AuthorPrio stays 2 because
        ' radAuthorName was left checked.
        Assert.Equal(777, g.Ini.FileLimit)
        Assert.Equal(1, g.Ini.RubyMode)
        Assert.Equal(2, g.Ini.AuthorPrio)
        ' 著者タグの組が一覧に無ければ空のまま、元の組を残す
        Assert.Equal("<]", g.Ini.GetAuthorS & g.Ini.GetAuthorE)
    End Sub

    <Fact>
    Public Sub ClosingSavesSettingsAndNextStartReadsThem()
        ' Closing writes default.ini in the program folder and the next start reads it. Finally
        ' deletes the file so later tests start from defaults.
        Dim ini As String = Path.Combine(g.GetAppPath(), "default.ini")
        Try
            Dim f As frmMain = NewMain()
            f.Show()
            g.Ini.FileLimit = 12345
            f.Close()
            Assert.Contains("FileLimit=12345", IO.File.ReadAllText(ini))
            ' A new settings object before f2 starts means the 12345 checked afterwards can only
            ' have come from the file.
            g.Ini = New CIni
            Dim f2 As New frmMain
            f2.Show()
            Assert.Equal(12345, g.Ini.FileLimit)
            f2.Close()
        Finally
            IO.File.Delete(ini)
        End Try
    End Sub
End Class
