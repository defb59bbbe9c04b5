<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAozoraZen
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
        Me.labInput = New System.Windows.Forms.TextBox
        Me.labOutput = New System.Windows.Forms.TextBox
        Me.btnInput = New System.Windows.Forms.Button
        Me.btnOutput = New System.Windows.Forms.Button
        Me.btnExec = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.txtLog = New System.Windows.Forms.TextBox
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar
        Me.radRubyZip = New System.Windows.Forms.RadioButton
        Me.radAllZip = New System.Windows.Forms.RadioButton
        Me.chkAozoraTag = New System.Windows.Forms.CheckBox
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.radMobi = New System.Windows.Forms.RadioButton
        Me.radePub = New System.Windows.Forms.RadioButton
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'labInput
        '
        Me.labInput.Location = New System.Drawing.Point(12, 15)
        Me.labInput.Multiline = True
        Me.labInput.Name = "labInput"
        Me.labInput.ReadOnly = True
        Me.labInput.Size = New System.Drawing.Size(341, 19)
        Me.labInput.TabIndex = 5
        '
        'labOutput
        '
        Me.labOutput.Location = New System.Drawing.Point(12, 41)
        Me.labOutput.Multiline = True
        Me.labOutput.Name = "labOutput"
        Me.labOutput.ReadOnly = True
        Me.labOutput.Size = New System.Drawing.Size(341, 19)
        Me.labOutput.TabIndex = 7
        '
        'btnInput
        '
        Me.btnInput.Location = New System.Drawing.Point(356, 13)
        Me.btnInput.Name = "btnInput"
        Me.btnInput.Size = New System.Drawing.Size(75, 23)
        Me.btnInput.TabIndex = 9
        Me.btnInput.Text = "入力(&I)"
        Me.btnInput.UseVisualStyleBackColor = True
        '
        'btnOutput
        '
        Me.btnOutput.Location = New System.Drawing.Point(356, 39)
        Me.btnOutput.Name = "btnOutput"
        Me.btnOutput.Size = New System.Drawing.Size(75, 23)
        Me.btnOutput.TabIndex = 10
        Me.btnOutput.Text = "出力(&O)"
        Me.btnOutput.UseVisualStyleBackColor = True
        '
        'btnExec
        '
        Me.btnExec.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnExec.Enabled = False
        Me.btnExec.Location = New System.Drawing.Point(356, 68)
        Me.btnExec.Name = "btnExec"
        Me.btnExec.Size = New System.Drawing.Size(75, 32)
        Me.btnExec.TabIndex = 11
        Me.btnExec.Text = "変換(&X)"
        Me.btnExec.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(356, 106)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 12
        Me.btnCancel.Text = "キャンセル"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'txtLog
        '
        Me.txtLog.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLog.Location = New System.Drawing.Point(12, 162)
        Me.txtLog.Multiline = True
        Me.txtLog.Name = "txtLog"
        Me.txtLog.ReadOnly = True
        Me.txtLog.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtLog.Size = New System.Drawing.Size(419, 110)
        Me.txtLog.TabIndex = 13
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ProgressBar1.Location = New System.Drawing.Point(356, 138)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(75, 14)
        Me.ProgressBar1.TabIndex = 14
        '
        'radRubyZip
        '
        Me.radRubyZip.AutoSize = True
        Me.radRubyZip.Checked = True
        Me.radRubyZip.Location = New System.Drawing.Point(15, 16)
        Me.radRubyZip.Name = "radRubyZip"
        Me.radRubyZip.Size = New System.Drawing.Size(121, 16)
        Me.radRubyZip.TabIndex = 15
        Me.radRubyZip.TabStop = True
        Me.radRubyZip.Text = "ルビあり(*_ruby*.zip)"
        Me.radRubyZip.UseVisualStyleBackColor = True
        '
        'radAllZip
        '
        Me.radAllZip.AutoSize = True
        Me.radAllZip.Location = New System.Drawing.Point(15, 37)
        Me.radAllZip.Name = "radAllZip"
        Me.radAllZip.Size = New System.Drawing.Size(109, 16)
        Me.radAllZip.TabIndex = 16
        Me.radAllZip.Text = "すべてのZIP(*.zip)"
        Me.radAllZip.UseVisualStyleBackColor = True
        '
        'chkAozoraTag
        '
        Me.chkAozoraTag.AutoSize = True
        Me.chkAozoraTag.Location = New System.Drawing.Point(15, 60)
        Me.chkAozoraTag.Name = "chkAozoraTag"
        Me.chkAozoraTag.Size = New System.Drawing.Size(65, 16)
        Me.chkAozoraTag.TabIndex = 17
        Me.chkAozoraTag.Text = "青空タグ"
        Me.chkAozoraTag.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.radMobi)
        Me.GroupBox1.Controls.Add(Me.radePub)
        Me.GroupBox1.Location = New System.Drawing.Point(200, 66)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(153, 59)
        Me.GroupBox1.TabIndex = 18
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "出力設定"
        '
        'radMobi
        '
        Me.radMobi.AutoSize = True
        Me.radMobi.Location = New System.Drawing.Point(77, 20)
        Me.radMobi.Name = "radMobi"
        Me.radMobi.Size = New System.Drawing.Size(47, 16)
        Me.radMobi.TabIndex = 36
        Me.radMobi.TabStop = True
        Me.radMobi.Text = "Mobi"
        Me.radMobi.UseVisualStyleBackColor = True
        '
        'radePub
        '
        Me.radePub.AutoSize = True
        Me.radePub.Location = New System.Drawing.Point(17, 20)
        Me.radePub.Name = "radePub"
        Me.radePub.Size = New System.Drawing.Size(48, 16)
        Me.radePub.TabIndex = 35
        Me.radePub.TabStop = True
        Me.radePub.Text = "ePub"
        Me.radePub.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.radRubyZip)
        Me.GroupBox2.Controls.Add(Me.radAllZip)
        Me.GroupBox2.Controls.Add(Me.chkAozoraTag)
        Me.GroupBox2.Location = New System.Drawing.Point(12, 66)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(182, 87)
        Me.GroupBox2.TabIndex = 19
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "入力設定"
        '
        'frmAozoraZen
        '
        Me.AcceptButton = Me.btnExec
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(444, 284)
        Me.ControlBox = False
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.txtLog)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnExec)
        Me.Controls.Add(Me.btnOutput)
        Me.Controls.Add(Me.btnInput)
        Me.Controls.Add(Me.labOutput)
        Me.Controls.Add(Me.labInput)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAozoraZen"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "青空・全"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents labInput As System.Windows.Forms.TextBox
    Friend WithEvents labOutput As System.Windows.Forms.TextBox
    Friend WithEvents btnInput As System.Windows.Forms.Button
    Friend WithEvents btnOutput As System.Windows.Forms.Button
    Friend WithEvents btnExec As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents txtLog As System.Windows.Forms.TextBox
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents radRubyZip As System.Windows.Forms.RadioButton
    Friend WithEvents radAllZip As System.Windows.Forms.RadioButton
    Friend WithEvents chkAozoraTag As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents radMobi As System.Windows.Forms.RadioButton
    Friend WithEvents radePub As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
End Class
