<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSetting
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
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtFileLimit = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.txtMarBottom = New System.Windows.Forms.TextBox
        Me.txtFontFace = New System.Windows.Forms.TextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.txtMarTop = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.txtLineWeight = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.chkRubyHan = New System.Windows.Forms.CheckBox
        Me.radRubyNone = New System.Windows.Forms.RadioButton
        Me.radRubyText = New System.Windows.Forms.RadioButton
        Me.radRubyTag = New System.Windows.Forms.RadioButton
        Me.GroupBox7 = New System.Windows.Forms.GroupBox
        Me.chkZipKakko = New System.Windows.Forms.CheckBox
        Me.cmbZIP_Comp = New System.Windows.Forms.ComboBox
        Me.Label25 = New System.Windows.Forms.Label
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnApply = New System.Windows.Forms.Button
        Me.GroupBox5 = New System.Windows.Forms.GroupBox
        Me.Label21 = New System.Windows.Forms.Label
        Me.Label13 = New System.Windows.Forms.Label
        Me.numBoundSize = New System.Windows.Forms.NumericUpDown
        Me.chkFigPageBreak = New System.Windows.Forms.CheckBox
        Me.numLimitWidth = New System.Windows.Forms.NumericUpDown
        Me.numLimitHeight = New System.Windows.Forms.NumericUpDown
        Me.Label10 = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.numGamma = New System.Windows.Forms.NumericUpDown
        Me.numQuality = New System.Windows.Forms.NumericUpDown
        Me.Label8 = New System.Windows.Forms.Label
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.Label15 = New System.Windows.Forms.Label
        Me.numPreviewLine = New System.Windows.Forms.NumericUpDown
        Me.Label14 = New System.Windows.Forms.Label
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.GroupBox8 = New System.Windows.Forms.GroupBox
        Me.chkVolume = New System.Windows.Forms.CheckBox
        Me.cmbGetAuthor = New System.Windows.Forms.ComboBox
        Me.Label12 = New System.Windows.Forms.Label
        Me.GroupBox6 = New System.Windows.Forms.GroupBox
        Me.radAuthorName = New System.Windows.Forms.RadioButton
        Me.radAuthorFile = New System.Windows.Forms.RadioButton
        Me.radAuthorCard = New System.Windows.Forms.RadioButton
        Me.GroupBox4 = New System.Windows.Forms.GroupBox
        Me.radTitleName = New System.Windows.Forms.RadioButton
        Me.radTitleFile = New System.Windows.Forms.RadioButton
        Me.radTitleCard = New System.Windows.Forms.RadioButton
        Me.GroupBox10 = New System.Windows.Forms.GroupBox
        Me.Label16 = New System.Windows.Forms.Label
        Me.cmbParse = New System.Windows.Forms.ComboBox
        Me.chkWakati = New System.Windows.Forms.CheckBox
        Me.chkAutoRoma = New System.Windows.Forms.CheckBox
        Me.chkInitial = New System.Windows.Forms.CheckBox
        Me.TabPage3 = New System.Windows.Forms.TabPage
        Me.GroupBox17 = New System.Windows.Forms.GroupBox
        Me.txtYahooApi = New System.Windows.Forms.TextBox
        Me.Label72 = New System.Windows.Forms.Label
        Me.GroupBox9 = New System.Windows.Forms.GroupBox
        Me.Label19 = New System.Windows.Forms.Label
        Me.numRssIndent = New System.Windows.Forms.NumericUpDown
        Me.Label20 = New System.Windows.Forms.Label
        Me.Label18 = New System.Windows.Forms.Label
        Me.numRssFigUnder = New System.Windows.Forms.NumericUpDown
        Me.Label17 = New System.Windows.Forms.Label
        Me.chkRssDate = New System.Windows.Forms.CheckBox
        Me.chkRssFolder = New System.Windows.Forms.CheckBox
        Me.chkAdSkip = New System.Windows.Forms.CheckBox
        Me.chkProxy = New System.Windows.Forms.CheckBox
        Me.grpProxy = New System.Windows.Forms.GroupBox
        Me.txtProxyPw = New System.Windows.Forms.TextBox
        Me.Label70 = New System.Windows.Forms.Label
        Me.txtProxyId = New System.Windows.Forms.TextBox
        Me.Label71 = New System.Windows.Forms.Label
        Me.txtProxyPort = New System.Windows.Forms.TextBox
        Me.Label69 = New System.Windows.Forms.Label
        Me.txtProxyUrl = New System.Windows.Forms.TextBox
        Me.Label68 = New System.Windows.Forms.Label
        Me.txtFontSize = New System.Windows.Forms.ComboBox
        Me.Label22 = New System.Windows.Forms.Label
        Me.txtMarRight = New System.Windows.Forms.TextBox
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox7.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        CType(Me.numBoundSize, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numLimitWidth, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numLimitHeight, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numGamma, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numQuality, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        CType(Me.numPreviewLine, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage2.SuspendLayout()
        Me.GroupBox8.SuspendLayout()
        Me.GroupBox6.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox10.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.GroupBox17.SuspendLayout()
        Me.GroupBox9.SuspendLayout()
        CType(Me.numRssIndent, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numRssFigUnder, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpProxy.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.Label22)
        Me.GroupBox3.Controls.Add(Me.txtMarRight)
        Me.GroupBox3.Controls.Add(Me.Label2)
        Me.GroupBox3.Controls.Add(Me.txtFileLimit)
        Me.GroupBox3.Controls.Add(Me.Label1)
        Me.GroupBox3.Controls.Add(Me.Label5)
        Me.GroupBox3.Controls.Add(Me.txtMarBottom)
        Me.GroupBox3.Controls.Add(Me.txtFontFace)
        Me.GroupBox3.Controls.Add(Me.Label6)
        Me.GroupBox3.Controls.Add(Me.txtMarTop)
        Me.GroupBox3.Controls.Add(Me.Label4)
        Me.GroupBox3.Location = New System.Drawing.Point(6, 7)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(257, 132)
        Me.GroupBox3.TabIndex = 9
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "ドキュメント設定"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(144, 101)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(27, 12)
        Me.Label2.TabIndex = 23
        Me.Label2.Text = "byte"
        '
        'txtFileLimit
        '
        Me.txtFileLimit.Location = New System.Drawing.Point(71, 99)
        Me.txtFileLimit.Name = "txtFileLimit"
        Me.txtFileLimit.Size = New System.Drawing.Size(70, 19)
        Me.txtFileLimit.TabIndex = 22
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 102)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(59, 12)
        Me.Label1.TabIndex = 21
        Me.Label1.Text = "ページ分割"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(121, 21)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(82, 12)
        Me.Label5.TabIndex = 20
        Me.Label5.Text = "margin-bottom:"
        '
        'txtMarBottom
        '
        Me.txtMarBottom.Location = New System.Drawing.Point(207, 18)
        Me.txtMarBottom.Name = "txtMarBottom"
        Me.txtMarBottom.Size = New System.Drawing.Size(38, 19)
        Me.txtMarBottom.TabIndex = 15
        '
        'txtFontFace
        '
        Me.txtFontFace.Location = New System.Drawing.Point(37, 72)
        Me.txtFontFace.Name = "txtFontFace"
        Me.txtFontFace.Size = New System.Drawing.Size(214, 19)
        Me.txtFontFace.TabIndex = 14
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(6, 75)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(25, 12)
        Me.Label6.TabIndex = 13
        Me.Label6.Text = "font"
        '
        'txtMarTop
        '
        Me.txtMarTop.Location = New System.Drawing.Point(73, 18)
        Me.txtMarTop.Name = "txtMarTop"
        Me.txtMarTop.Size = New System.Drawing.Size(38, 19)
        Me.txtMarTop.TabIndex = 10
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(6, 21)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(63, 12)
        Me.Label4.TabIndex = 9
        Me.Label4.Text = "margin-top:"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.txtFontSize)
        Me.GroupBox1.Controls.Add(Me.Label7)
        Me.GroupBox1.Controls.Add(Me.txtLineWeight)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Location = New System.Drawing.Point(6, 145)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(257, 47)
        Me.GroupBox1.TabIndex = 10
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "文字設定"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(13, 22)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(58, 12)
        Me.Label7.TabIndex = 9
        Me.Label7.Text = "文字サイズ"
        '
        'txtLineWeight
        '
        Me.txtLineWeight.Location = New System.Drawing.Point(186, 18)
        Me.txtLineWeight.Name = "txtLineWeight"
        Me.txtLineWeight.Size = New System.Drawing.Size(55, 19)
        Me.txtLineWeight.TabIndex = 8
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(153, 22)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(29, 12)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "行間"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.chkRubyHan)
        Me.GroupBox2.Controls.Add(Me.radRubyNone)
        Me.GroupBox2.Controls.Add(Me.radRubyText)
        Me.GroupBox2.Controls.Add(Me.radRubyTag)
        Me.GroupBox2.Location = New System.Drawing.Point(6, 198)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(257, 50)
        Me.GroupBox2.TabIndex = 11
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "ルビ設定"
        '
        'chkRubyHan
        '
        Me.chkRubyHan.AutoSize = True
        Me.chkRubyHan.Location = New System.Drawing.Point(8, 22)
        Me.chkRubyHan.Name = "chkRubyHan"
        Me.chkRubyHan.Size = New System.Drawing.Size(72, 16)
        Me.chkRubyHan.TabIndex = 10
        Me.chkRubyHan.Text = "半角括弧"
        Me.chkRubyHan.UseVisualStyleBackColor = True
        '
        'radRubyNone
        '
        Me.radRubyNone.AutoSize = True
        Me.radRubyNone.Location = New System.Drawing.Point(201, 21)
        Me.radRubyNone.Name = "radRubyNone"
        Me.radRubyNone.Size = New System.Drawing.Size(47, 16)
        Me.radRubyNone.TabIndex = 9
        Me.radRubyNone.TabStop = True
        Me.radRubyNone.Text = "削除"
        Me.radRubyNone.UseVisualStyleBackColor = True
        '
        'radRubyText
        '
        Me.radRubyText.AutoSize = True
        Me.radRubyText.Location = New System.Drawing.Point(148, 21)
        Me.radRubyText.Name = "radRubyText"
        Me.radRubyText.Size = New System.Drawing.Size(47, 16)
        Me.radRubyText.TabIndex = 8
        Me.radRubyText.TabStop = True
        Me.radRubyText.Text = "文字"
        Me.radRubyText.UseVisualStyleBackColor = True
        '
        'radRubyTag
        '
        Me.radRubyTag.AutoSize = True
        Me.radRubyTag.Location = New System.Drawing.Point(84, 21)
        Me.radRubyTag.Name = "radRubyTag"
        Me.radRubyTag.Size = New System.Drawing.Size(57, 16)
        Me.radRubyTag.TabIndex = 7
        Me.radRubyTag.TabStop = True
        Me.radRubyTag.Text = "<ruby>"
        Me.radRubyTag.UseVisualStyleBackColor = True
        '
        'GroupBox7
        '
        Me.GroupBox7.Controls.Add(Me.chkZipKakko)
        Me.GroupBox7.Controls.Add(Me.cmbZIP_Comp)
        Me.GroupBox7.Controls.Add(Me.Label25)
        Me.GroupBox7.Location = New System.Drawing.Point(273, 145)
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox7.Size = New System.Drawing.Size(257, 68)
        Me.GroupBox7.TabIndex = 97
        Me.GroupBox7.TabStop = False
        Me.GroupBox7.Text = "アーカイブ設定"
        '
        'chkZipKakko
        '
        Me.chkZipKakko.AutoSize = True
        Me.chkZipKakko.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkZipKakko.Location = New System.Drawing.Point(15, 21)
        Me.chkZipKakko.Name = "chkZipKakko"
        Me.chkZipKakko.Size = New System.Drawing.Size(139, 16)
        Me.chkZipKakko.TabIndex = 36
        Me.chkZipKakko.Text = "unzip32.dllのダメ字対策"
        Me.chkZipKakko.UseVisualStyleBackColor = True
        '
        'cmbZIP_Comp
        '
        Me.cmbZIP_Comp.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbZIP_Comp.FormattingEnabled = True
        Me.cmbZIP_Comp.Items.AddRange(New Object() {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9"})
        Me.cmbZIP_Comp.Location = New System.Drawing.Point(170, 38)
        Me.cmbZIP_Comp.Name = "cmbZIP_Comp"
        Me.cmbZIP_Comp.Size = New System.Drawing.Size(71, 20)
        Me.cmbZIP_Comp.TabIndex = 9
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label25.Location = New System.Drawing.Point(109, 43)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(57, 12)
        Me.Label25.TabIndex = 8
        Me.Label25.Text = "Zip圧縮率"
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnCancel.Location = New System.Drawing.Point(461, 292)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 99
        Me.btnCancel.Text = "キャンセル"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnApply
        '
        Me.btnApply.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnApply.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnApply.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnApply.Location = New System.Drawing.Point(380, 292)
        Me.btnApply.Name = "btnApply"
        Me.btnApply.Size = New System.Drawing.Size(75, 23)
        Me.btnApply.TabIndex = 98
        Me.btnApply.Text = "設定(&S)"
        Me.btnApply.UseVisualStyleBackColor = True
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.Label21)
        Me.GroupBox5.Controls.Add(Me.Label13)
        Me.GroupBox5.Controls.Add(Me.numBoundSize)
        Me.GroupBox5.Controls.Add(Me.chkFigPageBreak)
        Me.GroupBox5.Controls.Add(Me.numLimitWidth)
        Me.GroupBox5.Controls.Add(Me.numLimitHeight)
        Me.GroupBox5.Controls.Add(Me.Label10)
        Me.GroupBox5.Controls.Add(Me.Label11)
        Me.GroupBox5.Controls.Add(Me.Label9)
        Me.GroupBox5.Controls.Add(Me.numGamma)
        Me.GroupBox5.Controls.Add(Me.numQuality)
        Me.GroupBox5.Controls.Add(Me.Label8)
        Me.GroupBox5.Location = New System.Drawing.Point(270, 7)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(256, 132)
        Me.GroupBox5.TabIndex = 100
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "挿絵設定"
        '
        'Label21
        '
        Me.Label21.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label21.Location = New System.Drawing.Point(150, 81)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(16, 12)
        Me.Label21.TabIndex = 91
        Me.Label21.Text = "%"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label13.Location = New System.Drawing.Point(16, 82)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(65, 12)
        Me.Label13.TabIndex = 90
        Me.Label13.Text = "リサイズ緩衝"
        '
        'numBoundSize
        '
        Me.numBoundSize.Location = New System.Drawing.Point(96, 78)
        Me.numBoundSize.Minimum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.numBoundSize.Name = "numBoundSize"
        Me.numBoundSize.Size = New System.Drawing.Size(47, 19)
        Me.numBoundSize.TabIndex = 89
        Me.numBoundSize.Value = New Decimal(New Integer() {100, 0, 0, 0})
        '
        'chkFigPageBreak
        '
        Me.chkFigPageBreak.AutoSize = True
        Me.chkFigPageBreak.Location = New System.Drawing.Point(139, 106)
        Me.chkFigPageBreak.Name = "chkFigPageBreak"
        Me.chkFigPageBreak.Size = New System.Drawing.Size(111, 16)
        Me.chkFigPageBreak.TabIndex = 88
        Me.chkFigPageBreak.Text = "挿絵後に改ページ"
        Me.chkFigPageBreak.UseVisualStyleBackColor = True
        '
        'numLimitWidth
        '
        Me.numLimitWidth.Location = New System.Drawing.Point(96, 50)
        Me.numLimitWidth.Maximum = New Decimal(New Integer() {9999, 0, 0, 0})
        Me.numLimitWidth.Minimum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.numLimitWidth.Name = "numLimitWidth"
        Me.numLimitWidth.Size = New System.Drawing.Size(47, 19)
        Me.numLimitWidth.TabIndex = 85
        Me.numLimitWidth.Value = New Decimal(New Integer() {584, 0, 0, 0})
        '
        'numLimitHeight
        '
        Me.numLimitHeight.Location = New System.Drawing.Point(193, 50)
        Me.numLimitHeight.Maximum = New Decimal(New Integer() {9999, 0, 0, 0})
        Me.numLimitHeight.Minimum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.numLimitHeight.Name = "numLimitHeight"
        Me.numLimitHeight.Size = New System.Drawing.Size(47, 19)
        Me.numLimitHeight.TabIndex = 87
        Me.numLimitHeight.Value = New Decimal(New Integer() {754, 0, 0, 0})
        '
        'Label10
        '
        Me.Label10.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label10.Location = New System.Drawing.Point(5, 53)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(83, 12)
        Me.Label10.TabIndex = 84
        Me.Label10.Text = "サイズ制限 幅"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label11
        '
        Me.Label11.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label11.Location = New System.Drawing.Point(154, 53)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(36, 12)
        Me.Label11.TabIndex = 86
        Me.Label11.Text = "高さ"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label9.Location = New System.Drawing.Point(131, 23)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(57, 12)
        Me.Label9.TabIndex = 83
        Me.Label9.Text = "ガンマ補正"
        '
        'numGamma
        '
        Me.numGamma.DecimalPlaces = 1
        Me.numGamma.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.numGamma.Location = New System.Drawing.Point(193, 21)
        Me.numGamma.Maximum = New Decimal(New Integer() {5, 0, 0, 0})
        Me.numGamma.Minimum = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.numGamma.Name = "numGamma"
        Me.numGamma.Size = New System.Drawing.Size(48, 19)
        Me.numGamma.TabIndex = 81
        Me.numGamma.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.numGamma.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'numQuality
        '
        Me.numQuality.Location = New System.Drawing.Point(66, 20)
        Me.numQuality.Name = "numQuality"
        Me.numQuality.Size = New System.Drawing.Size(52, 19)
        Me.numQuality.TabIndex = 5
        Me.numQuality.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.numQuality.Value = New Decimal(New Integer() {80, 0, 0, 0})
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label8.Location = New System.Drawing.Point(12, 23)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(45, 12)
        Me.Label8.TabIndex = 4
        Me.Label8.Text = "クオリティ"
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Location = New System.Drawing.Point(3, 4)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(541, 281)
        Me.TabControl1.TabIndex = 101
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.Label15)
        Me.TabPage1.Controls.Add(Me.numPreviewLine)
        Me.TabPage1.Controls.Add(Me.Label14)
        Me.TabPage1.Controls.Add(Me.GroupBox3)
        Me.TabPage1.Controls.Add(Me.GroupBox5)
        Me.TabPage1.Controls.Add(Me.GroupBox1)
        Me.TabPage1.Controls.Add(Me.GroupBox2)
        Me.TabPage1.Controls.Add(Me.GroupBox7)
        Me.TabPage1.Location = New System.Drawing.Point(4, 21)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(533, 256)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "一般"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label15.Location = New System.Drawing.Point(500, 229)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(17, 12)
        Me.Label15.TabIndex = 103
        Me.Label15.Text = "行"
        '
        'numPreviewLine
        '
        Me.numPreviewLine.Location = New System.Drawing.Point(438, 225)
        Me.numPreviewLine.Maximum = New Decimal(New Integer() {9999, 0, 0, 0})
        Me.numPreviewLine.Name = "numPreviewLine"
        Me.numPreviewLine.Size = New System.Drawing.Size(58, 19)
        Me.numPreviewLine.TabIndex = 102
        Me.numPreviewLine.Value = New Decimal(New Integer() {500, 0, 0, 0})
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label14.Location = New System.Drawing.Point(356, 228)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(73, 12)
        Me.Label14.TabIndex = 101
        Me.Label14.Text = "プレビュー制限"
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.GroupBox8)
        Me.TabPage2.Controls.Add(Me.GroupBox6)
        Me.TabPage2.Controls.Add(Me.GroupBox4)
        Me.TabPage2.Controls.Add(Me.GroupBox10)
        Me.TabPage2.Location = New System.Drawing.Point(4, 21)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(533, 256)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "タイトルと著者"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'GroupBox8
        '
        Me.GroupBox8.Controls.Add(Me.chkVolume)
        Me.GroupBox8.Controls.Add(Me.cmbGetAuthor)
        Me.GroupBox8.Controls.Add(Me.Label12)
        Me.GroupBox8.Location = New System.Drawing.Point(7, 103)
        Me.GroupBox8.Name = "GroupBox8"
        Me.GroupBox8.Size = New System.Drawing.Size(257, 49)
        Me.GroupBox8.TabIndex = 107
        Me.GroupBox8.TabStop = False
        Me.GroupBox8.Text = "ファイル名"
        '
        'chkVolume
        '
        Me.chkVolume.AutoSize = True
        Me.chkVolume.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkVolume.Location = New System.Drawing.Point(164, 21)
        Me.chkVolume.Name = "chkVolume"
        Me.chkVolume.Size = New System.Drawing.Size(72, 16)
        Me.chkVolume.TabIndex = 106
        Me.chkVolume.Text = "巻数保護"
        Me.chkVolume.UseVisualStyleBackColor = True
        '
        'cmbGetAuthor
        '
        Me.cmbGetAuthor.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbGetAuthor.FormattingEnabled = True
        Me.cmbGetAuthor.Items.AddRange(New Object() {"()", "[]", "{}"})
        Me.cmbGetAuthor.Location = New System.Drawing.Point(78, 18)
        Me.cmbGetAuthor.Name = "cmbGetAuthor"
        Me.cmbGetAuthor.Size = New System.Drawing.Size(63, 20)
        Me.cmbGetAuthor.TabIndex = 104
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label12.Location = New System.Drawing.Point(18, 21)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(53, 12)
        Me.Label12.TabIndex = 105
        Me.Label12.Text = "著者抽出"
        '
        'GroupBox6
        '
        Me.GroupBox6.Controls.Add(Me.radAuthorName)
        Me.GroupBox6.Controls.Add(Me.radAuthorFile)
        Me.GroupBox6.Controls.Add(Me.radAuthorCard)
        Me.GroupBox6.Location = New System.Drawing.Point(270, 54)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(257, 41)
        Me.GroupBox6.TabIndex = 103
        Me.GroupBox6.TabStop = False
        Me.GroupBox6.Text = "著者優先"
        '
        'radAuthorName
        '
        Me.radAuthorName.AutoSize = True
        Me.radAuthorName.Location = New System.Drawing.Point(178, 17)
        Me.radAuthorName.Name = "radAuthorName"
        Me.radAuthorName.Size = New System.Drawing.Size(69, 16)
        Me.radAuthorName.TabIndex = 4
        Me.radAuthorName.TabStop = True
        Me.radAuthorName.Text = "ファイル名"
        Me.radAuthorName.UseVisualStyleBackColor = True
        '
        'radAuthorFile
        '
        Me.radAuthorFile.AutoSize = True
        Me.radAuthorFile.Location = New System.Drawing.Point(99, 17)
        Me.radAuthorFile.Name = "radAuthorFile"
        Me.radAuthorFile.Size = New System.Drawing.Size(69, 16)
        Me.radAuthorFile.TabIndex = 3
        Me.radAuthorFile.TabStop = True
        Me.radAuthorFile.Text = "ファイル内"
        Me.radAuthorFile.UseVisualStyleBackColor = True
        '
        'radAuthorCard
        '
        Me.radAuthorCard.AutoSize = True
        Me.radAuthorCard.Location = New System.Drawing.Point(17, 17)
        Me.radAuthorCard.Name = "radAuthorCard"
        Me.radAuthorCard.Size = New System.Drawing.Size(75, 16)
        Me.radAuthorCard.TabIndex = 2
        Me.radAuthorCard.TabStop = True
        Me.radAuthorCard.Text = "図書カード"
        Me.radAuthorCard.UseVisualStyleBackColor = True
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.radTitleName)
        Me.GroupBox4.Controls.Add(Me.radTitleFile)
        Me.GroupBox4.Controls.Add(Me.radTitleCard)
        Me.GroupBox4.Location = New System.Drawing.Point(270, 7)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(257, 41)
        Me.GroupBox4.TabIndex = 102
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "タイトル優先"
        '
        'radTitleName
        '
        Me.radTitleName.AutoSize = True
        Me.radTitleName.Location = New System.Drawing.Point(178, 18)
        Me.radTitleName.Name = "radTitleName"
        Me.radTitleName.Size = New System.Drawing.Size(69, 16)
        Me.radTitleName.TabIndex = 2
        Me.radTitleName.TabStop = True
        Me.radTitleName.Text = "ファイル名"
        Me.radTitleName.UseVisualStyleBackColor = True
        '
        'radTitleFile
        '
        Me.radTitleFile.AutoSize = True
        Me.radTitleFile.Location = New System.Drawing.Point(99, 18)
        Me.radTitleFile.Name = "radTitleFile"
        Me.radTitleFile.Size = New System.Drawing.Size(69, 16)
        Me.radTitleFile.TabIndex = 1
        Me.radTitleFile.TabStop = True
        Me.radTitleFile.Text = "ファイル内"
        Me.radTitleFile.UseVisualStyleBackColor = True
        '
        'radTitleCard
        '
        Me.radTitleCard.AutoSize = True
        Me.radTitleCard.Location = New System.Drawing.Point(17, 18)
        Me.radTitleCard.Name = "radTitleCard"
        Me.radTitleCard.Size = New System.Drawing.Size(75, 16)
        Me.radTitleCard.TabIndex = 0
        Me.radTitleCard.TabStop = True
        Me.radTitleCard.Text = "図書カード"
        Me.radTitleCard.UseVisualStyleBackColor = True
        '
        'GroupBox10
        '
        Me.GroupBox10.Controls.Add(Me.Label16)
        Me.GroupBox10.Controls.Add(Me.cmbParse)
        Me.GroupBox10.Controls.Add(Me.chkWakati)
        Me.GroupBox10.Controls.Add(Me.chkAutoRoma)
        Me.GroupBox10.Controls.Add(Me.chkInitial)
        Me.GroupBox10.Location = New System.Drawing.Point(7, 7)
        Me.GroupBox10.Name = "GroupBox10"
        Me.GroupBox10.Size = New System.Drawing.Size(257, 88)
        Me.GroupBox10.TabIndex = 101
        Me.GroupBox10.TabStop = False
        Me.GroupBox10.Text = "読み変換"
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label16.Location = New System.Drawing.Point(15, 43)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(23, 12)
        Me.Label16.TabIndex = 106
        Me.Label16.Text = "API"
        '
        'cmbParse
        '
        Me.cmbParse.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbParse.FormattingEnabled = True
        Me.cmbParse.Items.AddRange(New Object() {"MS-IME", "MeCabのみ", "MeCabにMS-IMEを併用", "Yahoo!日本語形態素解析"})
        Me.cmbParse.Location = New System.Drawing.Point(45, 38)
        Me.cmbParse.Name = "cmbParse"
        Me.cmbParse.Size = New System.Drawing.Size(197, 20)
        Me.cmbParse.TabIndex = 51
        '
        'chkWakati
        '
        Me.chkWakati.AutoSize = True
        Me.chkWakati.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkWakati.Location = New System.Drawing.Point(48, 65)
        Me.chkWakati.Name = "chkWakati"
        Me.chkWakati.Size = New System.Drawing.Size(76, 16)
        Me.chkWakati.TabIndex = 50
        Me.chkWakati.Text = "分かち書き"
        Me.chkWakati.UseVisualStyleBackColor = True
        '
        'chkAutoRoma
        '
        Me.chkAutoRoma.AutoSize = True
        Me.chkAutoRoma.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkAutoRoma.Location = New System.Drawing.Point(116, 17)
        Me.chkAutoRoma.Name = "chkAutoRoma"
        Me.chkAutoRoma.Size = New System.Drawing.Size(88, 16)
        Me.chkAutoRoma.TabIndex = 69
        Me.chkAutoRoma.Text = "ローマ字変換"
        Me.chkAutoRoma.UseVisualStyleBackColor = True
        '
        'chkInitial
        '
        Me.chkInitial.AutoSize = True
        Me.chkInitial.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkInitial.Location = New System.Drawing.Point(12, 17)
        Me.chkInitial.Name = "chkInitial"
        Me.chkInitial.Size = New System.Drawing.Size(94, 16)
        Me.chkInitial.TabIndex = 70
        Me.chkInitial.Text = "イニシャル付加"
        Me.chkInitial.UseVisualStyleBackColor = True
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.GroupBox17)
        Me.TabPage3.Controls.Add(Me.GroupBox9)
        Me.TabPage3.Controls.Add(Me.chkProxy)
        Me.TabPage3.Controls.Add(Me.grpProxy)
        Me.TabPage3.Location = New System.Drawing.Point(4, 21)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage3.Size = New System.Drawing.Size(533, 256)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "外部アクセス"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'GroupBox17
        '
        Me.GroupBox17.Controls.Add(Me.txtYahooApi)
        Me.GroupBox17.Controls.Add(Me.Label72)
        Me.GroupBox17.Location = New System.Drawing.Point(6, 205)
        Me.GroupBox17.Name = "GroupBox17"
        Me.GroupBox17.Size = New System.Drawing.Size(521, 45)
        Me.GroupBox17.TabIndex = 53
        Me.GroupBox17.TabStop = False
        Me.GroupBox17.Text = "Yahoo!日本語形態素解析(読み変換)"
        '
        'txtYahooApi
        '
        Me.txtYahooApi.Location = New System.Drawing.Point(97, 18)
        Me.txtYahooApi.MaxLength = 0
        Me.txtYahooApi.Name = "txtYahooApi"
        Me.txtYahooApi.Size = New System.Drawing.Size(418, 19)
        Me.txtYahooApi.TabIndex = 18
        Me.txtYahooApi.Text = "http://jlp.yahooapis.jp/MAService/V1/parse"
        '
        'Label72
        '
        Me.Label72.AutoSize = True
        Me.Label72.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label72.Location = New System.Drawing.Point(14, 22)
        Me.Label72.Name = "Label72"
        Me.Label72.Size = New System.Drawing.Size(54, 12)
        Me.Label72.TabIndex = 19
        Me.Label72.Text = "YahooAPI"
        '
        'GroupBox9
        '
        Me.GroupBox9.Controls.Add(Me.Label19)
        Me.GroupBox9.Controls.Add(Me.numRssIndent)
        Me.GroupBox9.Controls.Add(Me.Label20)
        Me.GroupBox9.Controls.Add(Me.Label18)
        Me.GroupBox9.Controls.Add(Me.numRssFigUnder)
        Me.GroupBox9.Controls.Add(Me.Label17)
        Me.GroupBox9.Controls.Add(Me.chkRssDate)
        Me.GroupBox9.Controls.Add(Me.chkRssFolder)
        Me.GroupBox9.Controls.Add(Me.chkAdSkip)
        Me.GroupBox9.Location = New System.Drawing.Point(6, 6)
        Me.GroupBox9.Name = "GroupBox9"
        Me.GroupBox9.Size = New System.Drawing.Size(255, 139)
        Me.GroupBox9.TabIndex = 49
        Me.GroupBox9.TabStop = False
        Me.GroupBox9.Text = "RSS設定"
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label19.Location = New System.Drawing.Point(160, 23)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(29, 12)
        Me.Label19.TabIndex = 108
        Me.Label19.Text = "文字"
        '
        'numRssIndent
        '
        Me.numRssIndent.Location = New System.Drawing.Point(99, 19)
        Me.numRssIndent.Maximum = New Decimal(New Integer() {9, 0, 0, 0})
        Me.numRssIndent.Name = "numRssIndent"
        Me.numRssIndent.Size = New System.Drawing.Size(58, 19)
        Me.numRssIndent.TabIndex = 107
        Me.numRssIndent.Value = New Decimal(New Integer() {9, 0, 0, 0})
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label20.Location = New System.Drawing.Point(14, 23)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(63, 12)
        Me.Label20.TabIndex = 106
        Me.Label20.Text = "本文字下げ"
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label18.Location = New System.Drawing.Point(160, 48)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(30, 12)
        Me.Label18.TabIndex = 105
        Me.Label18.Text = "Pixel"
        '
        'numRssFigUnder
        '
        Me.numRssFigUnder.Location = New System.Drawing.Point(99, 44)
        Me.numRssFigUnder.Maximum = New Decimal(New Integer() {9999, 0, 0, 0})
        Me.numRssFigUnder.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numRssFigUnder.Name = "numRssFigUnder"
        Me.numRssFigUnder.Size = New System.Drawing.Size(58, 19)
        Me.numRssFigUnder.TabIndex = 104
        Me.numRssFigUnder.Value = New Decimal(New Integer() {500, 0, 0, 0})
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label17.Location = New System.Drawing.Point(14, 48)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(82, 12)
        Me.Label17.TabIndex = 103
        Me.Label17.Text = "画像サイズ下限"
        '
        'chkRssDate
        '
        Me.chkRssDate.AutoSize = True
        Me.chkRssDate.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkRssDate.Location = New System.Drawing.Point(16, 113)
        Me.chkRssDate.Name = "chkRssDate"
        Me.chkRssDate.Size = New System.Drawing.Size(136, 16)
        Me.chkRssDate.TabIndex = 51
        Me.chkRssDate.Text = "ファイル名に日付を付加"
        Me.chkRssDate.UseVisualStyleBackColor = False
        '
        'chkRssFolder
        '
        Me.chkRssFolder.AutoSize = True
        Me.chkRssFolder.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkRssFolder.Location = New System.Drawing.Point(16, 91)
        Me.chkRssFolder.Name = "chkRssFolder"
        Me.chkRssFolder.Size = New System.Drawing.Size(147, 16)
        Me.chkRssFolder.TabIndex = 50
        Me.chkRssFolder.Text = "サイトをフォルダ毎に分ける"
        Me.chkRssFolder.UseVisualStyleBackColor = False
        '
        'chkAdSkip
        '
        Me.chkAdSkip.AutoSize = True
        Me.chkAdSkip.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkAdSkip.Location = New System.Drawing.Point(16, 69)
        Me.chkAdSkip.Name = "chkAdSkip"
        Me.chkAdSkip.Size = New System.Drawing.Size(170, 16)
        Me.chkAdSkip.TabIndex = 49
        Me.chkAdSkip.Text = "広告除去 ( AD: , PR: , [PR] )"
        Me.chkAdSkip.UseVisualStyleBackColor = False
        '
        'chkProxy
        '
        Me.chkProxy.AutoSize = True
        Me.chkProxy.BackColor = System.Drawing.SystemColors.Window
        Me.chkProxy.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.chkProxy.Location = New System.Drawing.Point(279, 6)
        Me.chkProxy.Name = "chkProxy"
        Me.chkProxy.Size = New System.Drawing.Size(86, 16)
        Me.chkProxy.TabIndex = 48
        Me.chkProxy.Text = "プロキシ設定"
        Me.chkProxy.UseVisualStyleBackColor = False
        '
        'grpProxy
        '
        Me.grpProxy.Controls.Add(Me.txtProxyPw)
        Me.grpProxy.Controls.Add(Me.Label70)
        Me.grpProxy.Controls.Add(Me.txtProxyId)
        Me.grpProxy.Controls.Add(Me.Label71)
        Me.grpProxy.Controls.Add(Me.txtProxyPort)
        Me.grpProxy.Controls.Add(Me.Label69)
        Me.grpProxy.Controls.Add(Me.txtProxyUrl)
        Me.grpProxy.Controls.Add(Me.Label68)
        Me.grpProxy.Location = New System.Drawing.Point(270, 7)
        Me.grpProxy.Name = "grpProxy"
        Me.grpProxy.Size = New System.Drawing.Size(257, 127)
        Me.grpProxy.TabIndex = 19
        Me.grpProxy.TabStop = False
        '
        'txtProxyPw
        '
        Me.txtProxyPw.Location = New System.Drawing.Point(80, 98)
        Me.txtProxyPw.MaxLength = 0
        Me.txtProxyPw.Name = "txtProxyPw"
        Me.txtProxyPw.Size = New System.Drawing.Size(164, 19)
        Me.txtProxyPw.TabIndex = 56
        '
        'Label70
        '
        Me.Label70.AutoSize = True
        Me.Label70.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label70.Location = New System.Drawing.Point(11, 101)
        Me.Label70.Name = "Label70"
        Me.Label70.Size = New System.Drawing.Size(52, 12)
        Me.Label70.TabIndex = 55
        Me.Label70.Text = "パスワード"
        '
        'txtProxyId
        '
        Me.txtProxyId.Location = New System.Drawing.Point(80, 73)
        Me.txtProxyId.MaxLength = 0
        Me.txtProxyId.Name = "txtProxyId"
        Me.txtProxyId.Size = New System.Drawing.Size(164, 19)
        Me.txtProxyId.TabIndex = 53
        '
        'Label71
        '
        Me.Label71.AutoSize = True
        Me.Label71.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label71.Location = New System.Drawing.Point(11, 76)
        Me.Label71.Name = "Label71"
        Me.Label71.Size = New System.Drawing.Size(40, 12)
        Me.Label71.TabIndex = 54
        Me.Label71.Text = "認証ID"
        '
        'txtProxyPort
        '
        Me.txtProxyPort.Location = New System.Drawing.Point(80, 48)
        Me.txtProxyPort.MaxLength = 0
        Me.txtProxyPort.Name = "txtProxyPort"
        Me.txtProxyPort.Size = New System.Drawing.Size(65, 19)
        Me.txtProxyPort.TabIndex = 52
        '
        'Label69
        '
        Me.Label69.AutoSize = True
        Me.Label69.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label69.Location = New System.Drawing.Point(11, 51)
        Me.Label69.Name = "Label69"
        Me.Label69.Size = New System.Drawing.Size(33, 12)
        Me.Label69.TabIndex = 51
        Me.Label69.Text = "ポート"
        '
        'txtProxyUrl
        '
        Me.txtProxyUrl.Location = New System.Drawing.Point(80, 23)
        Me.txtProxyUrl.MaxLength = 0
        Me.txtProxyUrl.Name = "txtProxyUrl"
        Me.txtProxyUrl.Size = New System.Drawing.Size(164, 19)
        Me.txtProxyUrl.TabIndex = 49
        '
        'Label68
        '
        Me.Label68.AutoSize = True
        Me.Label68.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label68.Location = New System.Drawing.Point(11, 26)
        Me.Label68.Name = "Label68"
        Me.Label68.Size = New System.Drawing.Size(63, 12)
        Me.Label68.TabIndex = 50
        Me.Label68.Text = "httpプロキシ"
        '
        'txtFontSize
        '
        Me.txtFontSize.FormattingEnabled = True
        Me.txtFontSize.Items.AddRange(New Object() {"xx-large", "x-large", "large", "medium", "small", "x-small", "xx-small"})
        Me.txtFontSize.Location = New System.Drawing.Point(71, 17)
        Me.txtFontSize.Name = "txtFontSize"
        Me.txtFontSize.Size = New System.Drawing.Size(76, 20)
        Me.txtFontSize.TabIndex = 11
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Location = New System.Drawing.Point(121, 48)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(70, 12)
        Me.Label22.TabIndex = 25
        Me.Label22.Text = "margin-right:"
        '
        'txtMarRight
        '
        Me.txtMarRight.Location = New System.Drawing.Point(207, 45)
        Me.txtMarRight.Name = "txtMarRight"
        Me.txtMarRight.Size = New System.Drawing.Size(38, 19)
        Me.txtMarRight.TabIndex = 24
        '
        'frmSetting
        '
        Me.AcceptButton = Me.btnApply
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(548, 327)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnApply)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSetting"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "設定"
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox7.ResumeLayout(False)
        Me.GroupBox7.PerformLayout()
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        CType(Me.numBoundSize, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numLimitWidth, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numLimitHeight, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numGamma, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numQuality, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        CType(Me.numPreviewLine, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage2.ResumeLayout(False)
        Me.GroupBox8.ResumeLayout(False)
        Me.GroupBox8.PerformLayout()
        Me.GroupBox6.ResumeLayout(False)
        Me.GroupBox6.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.GroupBox10.ResumeLayout(False)
        Me.GroupBox10.PerformLayout()
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage3.PerformLayout()
        Me.GroupBox17.ResumeLayout(False)
        Me.GroupBox17.PerformLayout()
        Me.GroupBox9.ResumeLayout(False)
        Me.GroupBox9.PerformLayout()
        CType(Me.numRssIndent, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numRssFigUnder, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpProxy.ResumeLayout(False)
        Me.grpProxy.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtMarBottom As System.Windows.Forms.TextBox
    Friend WithEvents txtFontFace As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtMarTop As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtLineWeight As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents chkRubyHan As System.Windows.Forms.CheckBox
    Friend WithEvents radRubyNone As System.Windows.Forms.RadioButton
    Friend WithEvents radRubyText As System.Windows.Forms.RadioButton
    Friend WithEvents radRubyTag As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox7 As System.Windows.Forms.GroupBox
    Friend WithEvents chkZipKakko As System.Windows.Forms.CheckBox
    Friend WithEvents cmbZIP_Comp As System.Windows.Forms.ComboBox
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnApply As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtFileLimit As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents numQuality As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents numGamma As System.Windows.Forms.NumericUpDown
    Friend WithEvents numLimitWidth As System.Windows.Forms.NumericUpDown
    Friend WithEvents numLimitHeight As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents grpProxy As System.Windows.Forms.GroupBox
    Friend WithEvents txtProxyPw As System.Windows.Forms.TextBox
    Friend WithEvents Label70 As System.Windows.Forms.Label
    Friend WithEvents txtProxyId As System.Windows.Forms.TextBox
    Friend WithEvents Label71 As System.Windows.Forms.Label
    Friend WithEvents txtProxyPort As System.Windows.Forms.TextBox
    Friend WithEvents Label69 As System.Windows.Forms.Label
    Friend WithEvents txtProxyUrl As System.Windows.Forms.TextBox
    Friend WithEvents Label68 As System.Windows.Forms.Label
    Friend WithEvents chkProxy As System.Windows.Forms.CheckBox
    Friend WithEvents chkInitial As System.Windows.Forms.CheckBox
    Friend WithEvents chkAutoRoma As System.Windows.Forms.CheckBox
    Friend WithEvents cmbParse As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox10 As System.Windows.Forms.GroupBox
    Friend WithEvents chkWakati As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox6 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents radAuthorFile As System.Windows.Forms.RadioButton
    Friend WithEvents radAuthorCard As System.Windows.Forms.RadioButton
    Friend WithEvents radTitleFile As System.Windows.Forms.RadioButton
    Friend WithEvents radTitleCard As System.Windows.Forms.RadioButton
    Friend WithEvents radAuthorName As System.Windows.Forms.RadioButton
    Friend WithEvents radTitleName As System.Windows.Forms.RadioButton
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents cmbGetAuthor As System.Windows.Forms.ComboBox
    Friend WithEvents chkVolume As System.Windows.Forms.CheckBox
    Friend WithEvents chkFigPageBreak As System.Windows.Forms.CheckBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents numBoundSize As System.Windows.Forms.NumericUpDown
    Friend WithEvents numPreviewLine As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox8 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox9 As System.Windows.Forms.GroupBox
    Friend WithEvents chkAdSkip As System.Windows.Forms.CheckBox
    Friend WithEvents chkRssFolder As System.Windows.Forms.CheckBox
    Friend WithEvents chkRssDate As System.Windows.Forms.CheckBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents numRssFigUnder As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents numRssIndent As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents GroupBox17 As System.Windows.Forms.GroupBox
    Friend WithEvents txtYahooApi As System.Windows.Forms.TextBox
    Friend WithEvents Label72 As System.Windows.Forms.Label
    Friend WithEvents txtFontSize As System.Windows.Forms.ComboBox
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents txtMarRight As System.Windows.Forms.TextBox
End Class
