<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRss
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.lstRss = New System.Windows.Forms.ListBox()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuOpen = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSave = New System.Windows.Forms.ToolStripMenuItem()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnExec = New System.Windows.Forms.Button()
        Me.txtUrl = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.btnAppend = New System.Windows.Forms.Button()
        Me.btnUpdate = New System.Windows.Forms.Button()
        Me.btnDelete = New System.Windows.Forms.Button()
        Me.btnOutput = New System.Windows.Forms.Button()
        Me.labOutput = New System.Windows.Forms.TextBox()
        Me.txtLog = New System.Windows.Forms.TextBox()
        Me.chkRssLink = New System.Windows.Forms.CheckBox()
        Me.txtStart = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtEnd = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.grpRssFeed = New System.Windows.Forms.GroupBox()
        Me.chkRssFigure = New System.Windows.Forms.CheckBox()
        Me.chkRssPageBreak = New System.Windows.Forms.CheckBox()
        Me.txtTitle = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.radMobi = New System.Windows.Forms.RadioButton()
        Me.radePub = New System.Windows.Forms.RadioButton()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.grpRssFeed.SuspendLayout()
        Me.SuspendLayout()
        '
        'lstRss
        '
        Me.lstRss.ContextMenuStrip = Me.ContextMenuStrip1
        Me.lstRss.FormattingEnabled = True
        Me.lstRss.ItemHeight = 12
        Me.lstRss.Location = New System.Drawing.Point(12, 41)
        Me.lstRss.Name = "lstRss"
        Me.lstRss.Size = New System.Drawing.Size(342, 100)
        Me.lstRss.TabIndex = 0
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuOpen, Me.mnuSave})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(110, 48)
        '
        'mnuOpen
        '
        Me.mnuOpen.Name = "mnuOpen"
        Me.mnuOpen.Size = New System.Drawing.Size(109, 22)
        Me.mnuOpen.Text = "開く(&O)"
        '
        'mnuSave
        '
        Me.mnuSave.Name = "mnuSave"
        Me.mnuSave.Size = New System.Drawing.Size(109, 22)
        Me.mnuSave.Text = "保存(&S)"
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ProgressBar1.Location = New System.Drawing.Point(357, 127)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(75, 14)
        Me.ProgressBar1.TabIndex = 17
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(357, 99)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 16
        Me.btnCancel.Text = "キャンセル"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnExec
        '
        Me.btnExec.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnExec.Enabled = False
        Me.btnExec.Location = New System.Drawing.Point(357, 59)
        Me.btnExec.Name = "btnExec"
        Me.btnExec.Size = New System.Drawing.Size(75, 35)
        Me.btnExec.TabIndex = 15
        Me.btnExec.Text = "変換(&X)"
        Me.btnExec.UseVisualStyleBackColor = True
        '
        'txtUrl
        '
        Me.txtUrl.Location = New System.Drawing.Point(34, 42)
        Me.txtUrl.Name = "txtUrl"
        Me.txtUrl.Size = New System.Drawing.Size(319, 19)
        Me.txtUrl.TabIndex = 19
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(10, 45)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(18, 12)
        Me.Label6.TabIndex = 18
        Me.Label6.Text = "url"
        '
        'btnAppend
        '
        Me.btnAppend.Location = New System.Drawing.Point(380, 200)
        Me.btnAppend.Name = "btnAppend"
        Me.btnAppend.Size = New System.Drawing.Size(48, 23)
        Me.btnAppend.TabIndex = 20
        Me.btnAppend.Text = "追加"
        Me.btnAppend.UseVisualStyleBackColor = True
        '
        'btnUpdate
        '
        Me.btnUpdate.Enabled = False
        Me.btnUpdate.Location = New System.Drawing.Point(380, 229)
        Me.btnUpdate.Name = "btnUpdate"
        Me.btnUpdate.Size = New System.Drawing.Size(48, 23)
        Me.btnUpdate.TabIndex = 21
        Me.btnUpdate.Text = "更新"
        Me.btnUpdate.UseVisualStyleBackColor = True
        '
        'btnDelete
        '
        Me.btnDelete.Enabled = False
        Me.btnDelete.Location = New System.Drawing.Point(380, 266)
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.Size = New System.Drawing.Size(48, 23)
        Me.btnDelete.TabIndex = 22
        Me.btnDelete.Text = "削除"
        Me.btnDelete.UseVisualStyleBackColor = True
        '
        'btnOutput
        '
        Me.btnOutput.Location = New System.Drawing.Point(357, 12)
        Me.btnOutput.Name = "btnOutput"
        Me.btnOutput.Size = New System.Drawing.Size(75, 23)
        Me.btnOutput.TabIndex = 24
        Me.btnOutput.Text = "出力(&O)"
        Me.btnOutput.UseVisualStyleBackColor = True
        '
        'labOutput
        '
        Me.labOutput.Location = New System.Drawing.Point(13, 14)
        Me.labOutput.Multiline = True
        Me.labOutput.Name = "labOutput"
        Me.labOutput.ReadOnly = True
        Me.labOutput.Size = New System.Drawing.Size(341, 19)
        Me.labOutput.TabIndex = 23
        '
        'txtLog
        '
        Me.txtLog.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLog.Location = New System.Drawing.Point(12, 308)
        Me.txtLog.Multiline = True
        Me.txtLog.Name = "txtLog"
        Me.txtLog.ReadOnly = True
        Me.txtLog.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtLog.Size = New System.Drawing.Size(419, 96)
        Me.txtLog.TabIndex = 25
        '
        'chkRssLink
        '
        Me.chkRssLink.AutoSize = True
        Me.chkRssLink.Location = New System.Drawing.Point(19, 69)
        Me.chkRssLink.Name = "chkRssLink"
        Me.chkRssLink.Size = New System.Drawing.Size(144, 16)
        Me.chkRssLink.TabIndex = 26
        Me.chkRssLink.Text = "RSSのリンク先も確認する"
        Me.chkRssLink.UseVisualStyleBackColor = True
        '
        'txtStart
        '
        Me.txtStart.Location = New System.Drawing.Point(77, 90)
        Me.txtStart.Name = "txtStart"
        Me.txtStart.Size = New System.Drawing.Size(226, 19)
        Me.txtStart.TabIndex = 29
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(17, 94)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(53, 12)
        Me.Label1.TabIndex = 28
        Me.Label1.Text = "記事開始"
        '
        'txtEnd
        '
        Me.txtEnd.Location = New System.Drawing.Point(77, 115)
        Me.txtEnd.Name = "txtEnd"
        Me.txtEnd.Size = New System.Drawing.Size(226, 19)
        Me.txtEnd.TabIndex = 31
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(17, 119)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(53, 12)
        Me.Label2.TabIndex = 30
        Me.Label2.Text = "記事終了"
        '
        'grpRssFeed
        '
        Me.grpRssFeed.Controls.Add(Me.chkRssFigure)
        Me.grpRssFeed.Controls.Add(Me.chkRssPageBreak)
        Me.grpRssFeed.Controls.Add(Me.txtTitle)
        Me.grpRssFeed.Controls.Add(Me.Label3)
        Me.grpRssFeed.Controls.Add(Me.txtStart)
        Me.grpRssFeed.Controls.Add(Me.txtUrl)
        Me.grpRssFeed.Controls.Add(Me.txtEnd)
        Me.grpRssFeed.Controls.Add(Me.Label6)
        Me.grpRssFeed.Controls.Add(Me.Label2)
        Me.grpRssFeed.Controls.Add(Me.chkRssLink)
        Me.grpRssFeed.Controls.Add(Me.Label1)
        Me.grpRssFeed.Location = New System.Drawing.Point(13, 152)
        Me.grpRssFeed.Name = "grpRssFeed"
        Me.grpRssFeed.Size = New System.Drawing.Size(361, 143)
        Me.grpRssFeed.TabIndex = 32
        Me.grpRssFeed.TabStop = False
        Me.grpRssFeed.Text = "RSSフィード"
        '
        'chkRssFigure
        '
        Me.chkRssFigure.AutoSize = True
        Me.chkRssFigure.Location = New System.Drawing.Point(183, 69)
        Me.chkRssFigure.Name = "chkRssFigure"
        Me.chkRssFigure.Size = New System.Drawing.Size(94, 16)
        Me.chkRssFigure.TabIndex = 33
        Me.chkRssFigure.Text = "画像読み込み"
        Me.chkRssFigure.UseVisualStyleBackColor = True
        '
        'chkRssPageBreak
        '
        Me.chkRssPageBreak.AutoSize = True
        Me.chkRssPageBreak.Location = New System.Drawing.Point(287, 69)
        Me.chkRssPageBreak.Name = "chkRssPageBreak"
        Me.chkRssPageBreak.Size = New System.Drawing.Size(66, 16)
        Me.chkRssPageBreak.TabIndex = 32
        Me.chkRssPageBreak.Text = "改ページ"
        Me.chkRssPageBreak.UseVisualStyleBackColor = True
        '
        'txtTitle
        '
        Me.txtTitle.Location = New System.Drawing.Point(53, 18)
        Me.txtTitle.Name = "txtTitle"
        Me.txtTitle.Size = New System.Drawing.Size(300, 19)
        Me.txtTitle.TabIndex = 21
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(9, 22)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(40, 12)
        Me.Label3.TabIndex = 20
        Me.Label3.Text = "タイトル"
        '
        'radMobi
        '
        Me.radMobi.AutoSize = True
        Me.radMobi.Location = New System.Drawing.Point(382, 172)
        Me.radMobi.Name = "radMobi"
        Me.radMobi.Size = New System.Drawing.Size(47, 16)
        Me.radMobi.TabIndex = 34
        Me.radMobi.TabStop = True
        Me.radMobi.Text = "Mobi"
        Me.radMobi.UseVisualStyleBackColor = True
        '
        'radePub
        '
        Me.radePub.AutoSize = True
        Me.radePub.Location = New System.Drawing.Point(382, 150)
        Me.radePub.Name = "radePub"
        Me.radePub.Size = New System.Drawing.Size(48, 16)
        Me.radePub.TabIndex = 33
        Me.radePub.TabStop = True
        Me.radePub.Text = "ePub"
        Me.radePub.UseVisualStyleBackColor = True
        '
        'frmRss
        '
        Me.AcceptButton = Me.btnExec
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(444, 417)
        Me.Controls.Add(Me.radMobi)
        Me.Controls.Add(Me.radePub)
        Me.Controls.Add(Me.grpRssFeed)
        Me.Controls.Add(Me.txtLog)
        Me.Controls.Add(Me.btnOutput)
        Me.Controls.Add(Me.labOutput)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnExec)
        Me.Controls.Add(Me.lstRss)
        Me.Controls.Add(Me.btnDelete)
        Me.Controls.Add(Me.btnUpdate)
        Me.Controls.Add(Me.btnAppend)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmRss"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "RSS巡回"
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.grpRssFeed.ResumeLayout(False)
        Me.grpRssFeed.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lstRss As System.Windows.Forms.ListBox
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnExec As System.Windows.Forms.Button
    Friend WithEvents txtUrl As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents btnAppend As System.Windows.Forms.Button
    Friend WithEvents btnDelete As System.Windows.Forms.Button
    Friend WithEvents btnUpdate As System.Windows.Forms.Button
    Friend WithEvents btnOutput As System.Windows.Forms.Button
    Friend WithEvents labOutput As System.Windows.Forms.TextBox
    Friend WithEvents txtLog As System.Windows.Forms.TextBox
    Friend WithEvents chkRssLink As System.Windows.Forms.CheckBox
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuOpen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents txtStart As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtEnd As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents mnuSave As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents grpRssFeed As System.Windows.Forms.GroupBox
    Friend WithEvents txtTitle As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents chkRssPageBreak As System.Windows.Forms.CheckBox
    Friend WithEvents chkRssFigure As System.Windows.Forms.CheckBox
    Friend WithEvents radMobi As System.Windows.Forms.RadioButton
    Friend WithEvents radePub As System.Windows.Forms.RadioButton
End Class
