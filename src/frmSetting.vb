Public Class frmSetting

    ''' <summary>
    ''' Fills every control from g.Ini, shows the form modally over rOwner, and writes the controls
    ''' back into g.Ini only when the dialog ends with OK. It returns True after saving and False
    ''' otherwise, so a cancel leaves g.Ini untouched.
    ''' </summary>
    Public Function ShowDlg(ByRef rOwner As frmMain) As Boolean
        Me.txtMarTop.Text = g.Ini.MarTop
        Me.txtMarBottom.Text = g.Ini.MarBottom
        Me.txtMarRight.Text = g.Ini.MarRight
        Me.txtFontFace.Text = g.Ini.FontFace
        Me.txtLineWeight.Text = g.Ini.LineWeight
        ' RubyMode 0, 1 and 2 map to tag, text and remove. Any other value leaves all three radios
        ' unchecked, and the save chain below then leaves RubyMode as it was.
        Me.radRubyTag.Checked = (g.Ini.RubyMode = 0)
        Me.radRubyText.Checked = (g.Ini.RubyMode = 1)
        Me.radRubyNone.Checked = (g.Ini.RubyMode = 2)
        Me.chkRubyHan.Checked = g.Ini.bRubyHan
        Me.txtFontSize.Text = g.Ini.FontSize
        Me.chkZipKakko.Checked = g.Ini.bZipKakko
        Me.cmbZIP_Comp.Text = g.Ini.ZIP_Comp
        Me.txtFileLimit.Text = g.Ini.FileLimit
        ' Assigning a value outside a NumericUpDown's Minimum–Maximum raises
        ' ArgumentOutOfRangeException, so stored values must fit the designer ranges, for example
        ' Gamma 0.1–5 and LimitWidth 10–9999.
        Me.numQuality.Value = g.Ini.Quality
        Me.numGamma.Value = g.Ini.Gamma
        Me.numLimitWidth.Value = g.Ini.LimitWidth
        Me.numLimitHeight.Value = g.Ini.LimitHeight
        Me.chkFigPageBreak.Checked = g.Ini.bFigPageBreak
        Me.numBoundSize.Value = g.Ini.BoundSize
        Me.numPreviewLine.Value = g.Ini.PreviewLine
        Me.chkProxy.Checked = g.Ini.bProxy
        ' Setting Checked raises CheckedChanged only when the value actually changes, so the
        ' group's enabled state is set here as well.
        Me.grpProxy.Enabled = g.Ini.bProxy
        Me.txtProxyUrl.Text = g.Ini.ProxyUrl
        Me.txtProxyPort.Text = g.Ini.ProxyPort
        Me.txtProxyId.Text = g.Ini.ProxyId
        Me.txtProxyPw.Text = g.Ini.ProxyPw
        Me.chkAutoRoma.Checked = g.Ini.bAutoRoma
        Me.chkInitial.Checked = g.Ini.bInitial
        ' Parse must be between -1 and 3 (the four listed engines), or the assignment throws.
        Me.cmbParse.SelectedIndex = g.Ini.Parse
        Me.chkWakati.Checked = g.Ini.bWakati
        Me.txtYahooApi.Text = g.Ini.YahooApiUrl

        Me.radTitleCard.Checked = (g.Ini.TitlePrio = 0)
        Me.radTitleFile.Checked = (g.Ini.TitlePrio = 1)
        Me.radTitleName.Checked = (g.Ini.TitlePrio = 2)
        Me.radAuthorCard.Checked = (g.Ini.AuthorPrio = 0)
        Me.radAuthorFile.Checked = (g.Ini.AuthorPrio = 1)
        Me.radAuthorName.Checked = (g.Ini.AuthorPrio = 2)
        ' The two stored bracket characters are joined to match a dropdown item, so "(" and ")"
        ' select "()".
        Me.cmbGetAuthor.Text = g.Ini.GetAuthorS & g.Ini.GetAuthorE
        Me.chkVolume.Checked = g.Ini.bVolume

        Me.chkAdSkip.Checked = g.Ini.bAdSkip
        Me.numRssFigUnder.Value = g.Ini.RssFigUnder
        Me.chkRssFolder.Checked = g.Ini.bRssFolder
        Me.chkRssDate.Checked = g.Ini.bRssDate
        Me.numRssIndent.Value = g.Ini.RssIndent
        ' btnApply carries DialogResult.OK and is the AcceptButton; btnCancel, Esc or closing the
        ' window give Cancel.
        If Me.ShowDialog(rOwner) = Windows.Forms.DialogResult.OK Then
            g.Ini.MarTop = Me.txtMarTop.Text
            g.Ini.MarBottom = Me.txtMarBottom.Text
            g.Ini.MarRight = Me.txtMarRight.Text
            g.Ini.FontFace = Me.txtFontFace.Text
            g.Ini.LineWeight = Me.txtLineWeight.Text
            If Me.radRubyTag.Checked Then
                g.Ini.RubyMode = 0
            ElseIf Me.radRubyText.Checked Then
                g.Ini.RubyMode = 1
            ElseIf Me.radRubyNone.Checked Then
                g.Ini.RubyMode = 2
            End If
            g.Ini.bRubyHan = Me.chkRubyHan.Checked
            g.Ini.FontSize = Me.txtFontSize.Text
            g.Ini.bZipKakko = Me.chkZipKakko.Checked
            g.Ini.ZIP_Comp = Me.cmbZIP_Comp.Text
            ' Non-numeric text such as "abc" is dropped and the previous FileLimit is kept.
            If IsNumeric(Me.txtFileLimit.Text) Then
                g.Ini.FileLimit = Me.txtFileLimit.Text
            End If
            g.Ini.Quality = Me.numQuality.Value
            g.Ini.Gamma = Me.numGamma.Value
            g.Ini.LimitWidth = Me.numLimitWidth.Value
            g.Ini.LimitHeight = Me.numLimitHeight.Value
            g.Ini.bFigPageBreak = Me.chkFigPageBreak.Checked
            g.Ini.BoundSize = Me.numBoundSize.Value
            g.Ini.PreviewLine = Me.numPreviewLine.Value
            g.Ini.bProxy = Me.chkProxy.Checked
            ' The proxy fields are saved whether or not chkProxy is checked, so turning the proxy
            ' off keeps the address and credentials.
            g.Ini.ProxyUrl = Me.txtProxyUrl.Text
            g.Ini.ProxyPort = Me.txtProxyPort.Text
            g.Ini.ProxyId = Me.txtProxyId.Text
            g.Ini.ProxyPw = Me.txtProxyPw.Text
            g.Ini.bAutoRoma = Me.chkAutoRoma.Checked
            g.Ini.bInitial = Me.chkInitial.Checked
            g.Ini.Parse = Me.cmbParse.SelectedIndex
            g.Ini.bWakati = Me.chkWakati.Checked
            g.Ini.YahooApiUrl = Me.txtYahooApi.Text

            If Me.radTitleCard.Checked Then
                g.Ini.TitlePrio = 0
            ElseIf Me.radTitleFile.Checked Then
                g.Ini.TitlePrio = 1
            ElseIf Me.radTitleName.Checked Then
                g.Ini.TitlePrio = 2
            End If
            If Me.radAuthorCard.Checked Then
                g.Ini.AuthorPrio = 0
            ElseIf Me.radAuthorFile.Checked Then
                g.Ini.AuthorPrio = 1
            ElseIf Me.radAuthorName.Checked Then
                g.Ini.AuthorPrio = 2
            End If
            ' Splits the selected two-character item into start and end characters, "[]" giving
            ' "[" and "]". Every item is exactly two characters long; with no item selected the
            ' previous pair is kept.
            If Me.cmbGetAuthor.Text.Length = 2 Then
                g.Ini.GetAuthorS = Me.cmbGetAuthor.Text.Substring(0, 1)
                g.Ini.GetAuthorE = Me.cmbGetAuthor.Text.Substring(1, 1)
            End If
            g.Ini.bVolume = Me.chkVolume.Checked

            g.Ini.bAdSkip = Me.chkAdSkip.Checked
            g.Ini.RssFigUnder = Me.numRssFigUnder.Value
            g.Ini.bRssFolder = Me.chkRssFolder.Checked
            g.Ini.bRssDate = Me.chkRssDate.Checked
            g.Ini.RssIndent = Me.numRssIndent.Value
            Return True
        End If
        Return False
    End Function

    Private Sub chkProxy_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkProxy.CheckedChanged
        ' Keeps the proxy address, port, ID and password editable only while the proxy box is
        ' checked.
        Me.grpProxy.Enabled = Me.chkProxy.Checked
    End Sub
End Class
