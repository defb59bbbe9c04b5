<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAozoraList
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
        Me.btnTop = New System.Windows.Forms.Button
        Me.lstTitle = New System.Windows.Forms.ListBox
        Me.btnCancel = New System.Windows.Forms.Button
        Me.lstAuthor = New System.Windows.Forms.ListBox
        Me.btnSelect = New System.Windows.Forms.Button
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.tabAuthor = New System.Windows.Forms.TabControl
        Me.lstSelect = New System.Windows.Forms.ListBox
        Me.btnDelete = New System.Windows.Forms.Button
        Me.btnExec = New System.Windows.Forms.Button
        Me.radePub = New System.Windows.Forms.RadioButton
        Me.radMobi = New System.Windows.Forms.RadioButton
        Me.btnOutput = New System.Windows.Forms.Button
        Me.labOutput = New System.Windows.Forms.TextBox
        Me.TabPage1.SuspendLayout()
        Me.tabAuthor.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnTop
        '
        Me.btnTop.Enabled = False
        Me.btnTop.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnTop.Location = New System.Drawing.Point(12, 258)
        Me.btnTop.Name = "btnTop"
        Me.btnTop.Size = New System.Drawing.Size(116, 27)
        Me.btnTop.TabIndex = 14
        Me.btnTop.Text = "作者リストに戻る(&A)"
        Me.btnTop.UseVisualStyleBackColor = True
        '
        'lstTitle
        '
        Me.lstTitle.FormattingEnabled = True
        Me.lstTitle.ItemHeight = 12
        Me.lstTitle.Location = New System.Drawing.Point(381, 257)
        Me.lstTitle.Name = "lstTitle"
        Me.lstTitle.ScrollAlwaysVisible = True
        Me.lstTitle.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.lstTitle.Size = New System.Drawing.Size(73, 28)
        Me.lstTitle.TabIndex = 13
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnCancel.Location = New System.Drawing.Point(402, 501)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(80, 27)
        Me.btnCancel.TabIndex = 12
        Me.btnCancel.Text = "キャンセル"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'lstAuthor
        '
        Me.lstAuthor.FormattingEnabled = True
        Me.lstAuthor.ItemHeight = 12
        Me.lstAuthor.Location = New System.Drawing.Point(18, 21)
        Me.lstAuthor.Name = "lstAuthor"
        Me.lstAuthor.ScrollAlwaysVisible = True
        Me.lstAuthor.Size = New System.Drawing.Size(431, 184)
        Me.lstAuthor.TabIndex = 0
        '
        'btnSelect
        '
        Me.btnSelect.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnSelect.Location = New System.Drawing.Point(191, 258)
        Me.btnSelect.Name = "btnSelect"
        Me.btnSelect.Size = New System.Drawing.Size(84, 27)
        Me.btnSelect.TabIndex = 11
        Me.btnSelect.Text = "↓選択(&S)"
        Me.btnSelect.UseVisualStyleBackColor = True
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.lstAuthor)
        Me.TabPage1.Location = New System.Drawing.Point(4, 21)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(484, 229)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "TabPage1"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'tabAuthor
        '
        Me.tabAuthor.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tabAuthor.Controls.Add(Me.TabPage1)
        Me.tabAuthor.Location = New System.Drawing.Point(1, 2)
        Me.tabAuthor.Name = "tabAuthor"
        Me.tabAuthor.SelectedIndex = 0
        Me.tabAuthor.Size = New System.Drawing.Size(492, 254)
        Me.tabAuthor.TabIndex = 10
        '
        'lstSelect
        '
        Me.lstSelect.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstSelect.FormattingEnabled = True
        Me.lstSelect.ItemHeight = 12
        Me.lstSelect.Location = New System.Drawing.Point(5, 290)
        Me.lstSelect.Name = "lstSelect"
        Me.lstSelect.ScrollAlwaysVisible = True
        Me.lstSelect.Size = New System.Drawing.Size(484, 172)
        Me.lstSelect.TabIndex = 15
        '
        'btnDelete
        '
        Me.btnDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnDelete.Enabled = False
        Me.btnDelete.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnDelete.Location = New System.Drawing.Point(12, 501)
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.Size = New System.Drawing.Size(80, 27)
        Me.btnDelete.TabIndex = 16
        Me.btnDelete.Text = "削除(&X)"
        Me.btnDelete.UseVisualStyleBackColor = True
        '
        'btnExec
        '
        Me.btnExec.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnExec.Enabled = False
        Me.btnExec.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnExec.Location = New System.Drawing.Point(312, 501)
        Me.btnExec.Name = "btnExec"
        Me.btnExec.Size = New System.Drawing.Size(80, 27)
        Me.btnExec.TabIndex = 17
        Me.btnExec.Text = "変換(&C)"
        Me.btnExec.UseVisualStyleBackColor = True
        '
        'radePub
        '
        Me.radePub.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.radePub.AutoSize = True
        Me.radePub.Checked = True
        Me.radePub.Location = New System.Drawing.Point(205, 506)
        Me.radePub.Name = "radePub"
        Me.radePub.Size = New System.Drawing.Size(48, 16)
        Me.radePub.TabIndex = 35
        Me.radePub.TabStop = True
        Me.radePub.Text = "ePub"
        Me.radePub.UseVisualStyleBackColor = True
        '
        'radMobi
        '
        Me.radMobi.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.radMobi.AutoSize = True
        Me.radMobi.Location = New System.Drawing.Point(259, 506)
        Me.radMobi.Name = "radMobi"
        Me.radMobi.Size = New System.Drawing.Size(47, 16)
        Me.radMobi.TabIndex = 36
        Me.radMobi.Text = "Mobi"
        Me.radMobi.UseVisualStyleBackColor = True
        '
        'btnOutput
        '
        Me.btnOutput.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOutput.Location = New System.Drawing.Point(417, 471)
        Me.btnOutput.Name = "btnOutput"
        Me.btnOutput.Size = New System.Drawing.Size(65, 23)
        Me.btnOutput.TabIndex = 38
        Me.btnOutput.Text = "出力(&O)"
        Me.btnOutput.UseVisualStyleBackColor = True
        '
        'labOutput
        '
        Me.labOutput.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.labOutput.Location = New System.Drawing.Point(5, 473)
        Me.labOutput.Multiline = True
        Me.labOutput.Name = "labOutput"
        Me.labOutput.ReadOnly = True
        Me.labOutput.Size = New System.Drawing.Size(409, 19)
        Me.labOutput.TabIndex = 37
        '
        'frmAozoraList
        '
        Me.AcceptButton = Me.btnExec
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(494, 536)
        Me.Controls.Add(Me.btnOutput)
        Me.Controls.Add(Me.labOutput)
        Me.Controls.Add(Me.radePub)
        Me.Controls.Add(Me.radMobi)
        Me.Controls.Add(Me.btnExec)
        Me.Controls.Add(Me.btnDelete)
        Me.Controls.Add(Me.lstSelect)
        Me.Controls.Add(Me.btnTop)
        Me.Controls.Add(Me.lstTitle)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnSelect)
        Me.Controls.Add(Me.tabAuthor)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAozoraList"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "青空ダウンローダー"
        Me.TabPage1.ResumeLayout(False)
        Me.tabAuthor.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnTop As System.Windows.Forms.Button
    Friend WithEvents lstTitle As System.Windows.Forms.ListBox
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents lstAuthor As System.Windows.Forms.ListBox
    Friend WithEvents btnSelect As System.Windows.Forms.Button
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents tabAuthor As System.Windows.Forms.TabControl
    Friend WithEvents lstSelect As System.Windows.Forms.ListBox
    Friend WithEvents btnDelete As System.Windows.Forms.Button
    Friend WithEvents btnExec As System.Windows.Forms.Button
    Friend WithEvents radePub As System.Windows.Forms.RadioButton
    Friend WithEvents radMobi As System.Windows.Forms.RadioButton
    Friend WithEvents btnOutput As System.Windows.Forms.Button
    Friend WithEvents labOutput As System.Windows.Forms.TextBox
End Class
