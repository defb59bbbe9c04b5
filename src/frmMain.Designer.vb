<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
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
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtTitle = New System.Windows.Forms.TextBox
        Me.txtAuthor = New System.Windows.Forms.TextBox
        Me.btnOpen = New System.Windows.Forms.Button
        Me.btnSave = New System.Windows.Forms.Button
        Me.txtText = New System.Windows.Forms.TextBox
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar
        Me.btnSetting = New System.Windows.Forms.Button
        Me.txtInput = New System.Windows.Forms.TextBox
        Me.btnAozoraZen = New System.Windows.Forms.Button
        Me.txtIAuthor = New System.Windows.Forms.TextBox
        Me.txtITitle = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.txtKana = New System.Windows.Forms.TextBox
        Me.chkAozoraTag = New System.Windows.Forms.CheckBox
        Me.btnRss = New System.Windows.Forms.Button
        Me.radePub = New System.Windows.Forms.RadioButton
        Me.radMobi = New System.Windows.Forms.RadioButton
        Me.btnDownload = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(15, 80)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(40, 12)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "タイトル"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(15, 102)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(29, 12)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "著者"
        '
        'txtTitle
        '
        Me.txtTitle.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtTitle.Location = New System.Drawing.Point(81, 76)
        Me.txtTitle.Name = "txtTitle"
        Me.txtTitle.Size = New System.Drawing.Size(231, 19)
        Me.txtTitle.TabIndex = 6
        '
        'txtAuthor
        '
        Me.txtAuthor.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtAuthor.Location = New System.Drawing.Point(81, 99)
        Me.txtAuthor.Name = "txtAuthor"
        Me.txtAuthor.Size = New System.Drawing.Size(231, 19)
        Me.txtAuthor.TabIndex = 9
        '
        'btnOpen
        '
        Me.btnOpen.AllowDrop = True
        Me.btnOpen.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOpen.Location = New System.Drawing.Point(387, 30)
        Me.btnOpen.Name = "btnOpen"
        Me.btnOpen.Size = New System.Drawing.Size(76, 41)
        Me.btnOpen.TabIndex = 0
        Me.btnOpen.Text = "開く(&O)"
        Me.btnOpen.UseVisualStyleBackColor = True
        '
        'btnSave
        '
        Me.btnSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSave.Enabled = False
        Me.btnSave.Location = New System.Drawing.Point(388, 74)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(75, 42)
        Me.btnSave.TabIndex = 3
        Me.btnSave.Text = "変換(&X)"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'txtText
        '
        Me.txtText.AllowDrop = True
        Me.txtText.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtText.Location = New System.Drawing.Point(12, 149)
        Me.txtText.Multiline = True
        Me.txtText.Name = "txtText"
        Me.txtText.ReadOnly = True
        Me.txtText.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtText.Size = New System.Drawing.Size(454, 125)
        Me.txtText.TabIndex = 14
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ProgressBar1.Location = New System.Drawing.Point(12, 56)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(369, 14)
        Me.ProgressBar1.TabIndex = 2
        '
        'btnSetting
        '
        Me.btnSetting.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSetting.Location = New System.Drawing.Point(388, 119)
        Me.btnSetting.Name = "btnSetting"
        Me.btnSetting.Size = New System.Drawing.Size(75, 23)
        Me.btnSetting.TabIndex = 13
        Me.btnSetting.Text = "設定(&S)"
        Me.btnSetting.UseVisualStyleBackColor = True
        '
        'txtInput
        '
        Me.txtInput.AllowDrop = True
        Me.txtInput.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtInput.Location = New System.Drawing.Point(12, 9)
        Me.txtInput.Multiline = True
        Me.txtInput.Name = "txtInput"
        Me.txtInput.ReadOnly = True
        Me.txtInput.Size = New System.Drawing.Size(369, 41)
        Me.txtInput.TabIndex = 1
        '
        'btnAozoraZen
        '
        Me.btnAozoraZen.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnAozoraZen.Location = New System.Drawing.Point(93, 280)
        Me.btnAozoraZen.Name = "btnAozoraZen"
        Me.btnAozoraZen.Size = New System.Drawing.Size(82, 29)
        Me.btnAozoraZen.TabIndex = 12
        Me.btnAozoraZen.Text = "青空・全(&A)"
        Me.btnAozoraZen.UseVisualStyleBackColor = True
        '
        'txtIAuthor
        '
        Me.txtIAuthor.Location = New System.Drawing.Point(61, 99)
        Me.txtIAuthor.Name = "txtIAuthor"
        Me.txtIAuthor.Size = New System.Drawing.Size(19, 19)
        Me.txtIAuthor.TabIndex = 8
        '
        'txtITitle
        '
        Me.txtITitle.Location = New System.Drawing.Point(61, 76)
        Me.txtITitle.Name = "txtITitle"
        Me.txtITitle.Size = New System.Drawing.Size(19, 19)
        Me.txtITitle.TabIndex = 5
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(15, 127)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(51, 12)
        Me.Label3.TabIndex = 10
        Me.Label3.Text = "仮名遣い"
        '
        'txtKana
        '
        Me.txtKana.Location = New System.Drawing.Point(70, 123)
        Me.txtKana.Name = "txtKana"
        Me.txtKana.ReadOnly = True
        Me.txtKana.Size = New System.Drawing.Size(89, 19)
        Me.txtKana.TabIndex = 11
        '
        'chkAozoraTag
        '
        Me.chkAozoraTag.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkAozoraTag.AutoSize = True
        Me.chkAozoraTag.Location = New System.Drawing.Point(392, 9)
        Me.chkAozoraTag.Name = "chkAozoraTag"
        Me.chkAozoraTag.Size = New System.Drawing.Size(65, 16)
        Me.chkAozoraTag.TabIndex = 15
        Me.chkAozoraTag.Text = "青空タグ"
        Me.chkAozoraTag.UseVisualStyleBackColor = True
        '
        'btnRss
        '
        Me.btnRss.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnRss.Location = New System.Drawing.Point(12, 280)
        Me.btnRss.Name = "btnRss"
        Me.btnRss.Size = New System.Drawing.Size(75, 29)
        Me.btnRss.TabIndex = 16
        Me.btnRss.Text = "&RSS巡回"
        Me.btnRss.UseVisualStyleBackColor = True
        '
        'radePub
        '
        Me.radePub.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.radePub.AutoSize = True
        Me.radePub.Location = New System.Drawing.Point(334, 78)
        Me.radePub.Name = "radePub"
        Me.radePub.Size = New System.Drawing.Size(48, 16)
        Me.radePub.TabIndex = 17
        Me.radePub.TabStop = True
        Me.radePub.Text = "ePub"
        Me.radePub.UseVisualStyleBackColor = True
        '
        'radMobi
        '
        Me.radMobi.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.radMobi.AutoSize = True
        Me.radMobi.Location = New System.Drawing.Point(334, 100)
        Me.radMobi.Name = "radMobi"
        Me.radMobi.Size = New System.Drawing.Size(47, 16)
        Me.radMobi.TabIndex = 18
        Me.radMobi.TabStop = True
        Me.radMobi.Text = "Mobi"
        Me.radMobi.UseVisualStyleBackColor = True
        '
        'btnDownload
        '
        Me.btnDownload.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnDownload.Location = New System.Drawing.Point(181, 280)
        Me.btnDownload.Name = "btnDownload"
        Me.btnDownload.Size = New System.Drawing.Size(131, 29)
        Me.btnDownload.TabIndex = 19
        Me.btnDownload.Text = "青空ダウンローダー(&D)"
        Me.btnDownload.UseVisualStyleBackColor = True
        '
        'frmMain
        '
        Me.AllowDrop = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(475, 315)
        Me.Controls.Add(Me.btnDownload)
        Me.Controls.Add(Me.radMobi)
        Me.Controls.Add(Me.radePub)
        Me.Controls.Add(Me.btnRss)
        Me.Controls.Add(Me.chkAozoraTag)
        Me.Controls.Add(Me.txtKana)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtIAuthor)
        Me.Controls.Add(Me.txtITitle)
        Me.Controls.Add(Me.btnAozoraZen)
        Me.Controls.Add(Me.txtInput)
        Me.Controls.Add(Me.btnSetting)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.txtText)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.btnOpen)
        Me.Controls.Add(Me.txtAuthor)
        Me.Controls.Add(Me.txtTitle)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(480, 320)
        Me.Name = "frmMain"
        Me.Text = "Text2ePub"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtTitle As System.Windows.Forms.TextBox
    Friend WithEvents txtAuthor As System.Windows.Forms.TextBox
    Friend WithEvents btnOpen As System.Windows.Forms.Button
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents txtText As System.Windows.Forms.TextBox
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents btnSetting As System.Windows.Forms.Button
    Friend WithEvents txtInput As System.Windows.Forms.TextBox
    Friend WithEvents btnAozoraZen As System.Windows.Forms.Button
    Friend WithEvents txtIAuthor As System.Windows.Forms.TextBox
    Friend WithEvents txtITitle As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtKana As System.Windows.Forms.TextBox
    Friend WithEvents chkAozoraTag As System.Windows.Forms.CheckBox
    Friend WithEvents btnRss As System.Windows.Forms.Button
    Friend WithEvents radePub As System.Windows.Forms.RadioButton
    Friend WithEvents radMobi As System.Windows.Forms.RadioButton
    Friend WithEvents btnDownload As System.Windows.Forms.Button

End Class
