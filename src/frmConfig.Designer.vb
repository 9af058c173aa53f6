<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmConfig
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmConfig))
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.lblFPS = New System.Windows.Forms.Label()
        Me.txtFPS = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtCommentRows = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtMsgShowTime = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtCommentFuchi = New System.Windows.Forms.TextBox()
        Me.lblThickness = New System.Windows.Forms.Label()
        Me.cbItalic = New System.Windows.Forms.CheckBox()
        Me.cbFont = New System.Windows.Forms.ComboBox()
        Me.lblColorCaption = New System.Windows.Forms.Label()
        Me.lblOutlineColor = New System.Windows.Forms.Label()
        Me.btnOutlineColor = New System.Windows.Forms.Button()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.lblDefaultCommentColor = New System.Windows.Forms.Label()
        Me.btnDefaultColor = New System.Windows.Forms.Button()
        Me.cbBackPanel = New System.Windows.Forms.CheckBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.rbKage = New System.Windows.Forms.RadioButton()
        Me.txtOpacity = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.rbFuchidori = New System.Windows.Forms.RadioButton()
        Me.cbDefaultColorRandom = New System.Windows.Forms.CheckBox()
        Me.tcMain = New System.Windows.Forms.TabControl()
        Me.tpAll = New System.Windows.Forms.TabPage()
        Me.Label73 = New System.Windows.Forms.Label()
        Me.txtPartCommentCount = New System.Windows.Forms.TextBox()
        Me.Label74 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label59 = New System.Windows.Forms.Label()
        Me.txtBottomMargin = New System.Windows.Forms.TextBox()
        Me.Label60 = New System.Windows.Forms.Label()
        Me.Label46 = New System.Windows.Forms.Label()
        Me.txtTopMargin = New System.Windows.Forms.TextBox()
        Me.Label58 = New System.Windows.Forms.Label()
        Me.Label39 = New System.Windows.Forms.Label()
        Me.txtFixCommentDisplayTime = New System.Windows.Forms.TextBox()
        Me.Label40 = New System.Windows.Forms.Label()
        Me.tpFont = New System.Windows.Forms.TabPage()
        Me.cbCommentArtPriority = New System.Windows.Forms.CheckBox()
        Me.cbCustomEmoji = New System.Windows.Forms.CheckBox()
        Me.cbColorEmoji = New System.Windows.Forms.CheckBox()
        Me.cbEdgingStyle = New System.Windows.Forms.CheckBox()
        Me.cbCommentFuchiBokashi = New System.Windows.Forms.CheckBox()
        Me.cbUeShitaMSPGothic = New System.Windows.Forms.CheckBox()
        Me.Label61 = New System.Windows.Forms.Label()
        Me.txtCommentKageKyori = New System.Windows.Forms.TextBox()
        Me.Label52 = New System.Windows.Forms.Label()
        Me.cbAAFontWeights = New System.Windows.Forms.ComboBox()
        Me.cbAAItalic = New System.Windows.Forms.CheckBox()
        Me.Label36 = New System.Windows.Forms.Label()
        Me.txtBigSmallFactor = New System.Windows.Forms.TextBox()
        Me.Label37 = New System.Windows.Forms.Label()
        Me.cbApplyNicoDefaultColor = New System.Windows.Forms.CheckBox()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.cbFontWeights = New System.Windows.Forms.ComboBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.txtFontSizeRate = New System.Windows.Forms.TextBox()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.cbOpacityScreen = New System.Windows.Forms.CheckBox()
        Me.cbOpacityUp = New System.Windows.Forms.CheckBox()
        Me.cbAAFont = New System.Windows.Forms.ComboBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.tpOption = New System.Windows.Forms.TabPage()
        Me.cbDanmakuModeNoDisplay = New System.Windows.Forms.CheckBox()
        Me.cbBadgeImageDisplay = New System.Windows.Forms.CheckBox()
        Me.Label72 = New System.Windows.Forms.Label()
        Me.lblMemberNameColor = New System.Windows.Forms.Label()
        Me.btnMemberNameColor = New System.Windows.Forms.Button()
        Me.cbUserIconDisplay = New System.Windows.Forms.CheckBox()
        Me.cbApplyNicoReplace = New System.Windows.Forms.CheckBox()
        Me.Label71 = New System.Windows.Forms.Label()
        Me.lblUserNameColor = New System.Windows.Forms.Label()
        Me.btnUserNameColor = New System.Windows.Forms.Button()
        Me.cbUserNameDisplay = New System.Windows.Forms.CheckBox()
        Me.cbNiconicoOpacityCancel = New System.Windows.Forms.CheckBox()
        Me.tcMain.SuspendLayout()
        Me.tpAll.SuspendLayout()
        Me.tpFont.SuspendLayout()
        Me.tpOption.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(445, 447)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 13
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(530, 447)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 14
        Me.btnCancel.Text = "キャンセル"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'lblFPS
        '
        Me.lblFPS.AutoSize = True
        Me.lblFPS.Location = New System.Drawing.Point(168, 20)
        Me.lblFPS.Name = "lblFPS"
        Me.lblFPS.Size = New System.Drawing.Size(35, 12)
        Me.lblFPS.TabIndex = 25
        Me.lblFPS.Text = "回/秒"
        '
        'txtFPS
        '
        Me.txtFPS.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.txtFPS.Location = New System.Drawing.Point(112, 16)
        Me.txtFPS.Name = "txtFPS"
        Me.txtFPS.Size = New System.Drawing.Size(50, 19)
        Me.txtFPS.TabIndex = 0
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(168, 73)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(17, 12)
        Me.Label6.TabIndex = 23
        Me.Label6.Text = "行"
        '
        'txtCommentRows
        '
        Me.txtCommentRows.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.txtCommentRows.Location = New System.Drawing.Point(112, 70)
        Me.txtCommentRows.Name = "txtCommentRows"
        Me.txtCommentRows.Size = New System.Drawing.Size(50, 19)
        Me.txtCommentRows.TabIndex = 2
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(16, 73)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(86, 12)
        Me.Label5.TabIndex = 22
        Me.Label5.Text = "コメント表示行数"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(168, 48)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(17, 12)
        Me.Label4.TabIndex = 21
        Me.Label4.Text = "秒"
        '
        'txtMsgShowTime
        '
        Me.txtMsgShowTime.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.txtMsgShowTime.Location = New System.Drawing.Point(112, 45)
        Me.txtMsgShowTime.Name = "txtMsgShowTime"
        Me.txtMsgShowTime.Size = New System.Drawing.Size(50, 19)
        Me.txtMsgShowTime.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(16, 48)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(86, 12)
        Me.Label2.TabIndex = 16
        Me.Label2.Text = "コメント表示時間"
        '
        'txtCommentFuchi
        '
        Me.txtCommentFuchi.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.txtCommentFuchi.Location = New System.Drawing.Point(105, 232)
        Me.txtCommentFuchi.Name = "txtCommentFuchi"
        Me.txtCommentFuchi.Size = New System.Drawing.Size(50, 19)
        Me.txtCommentFuchi.TabIndex = 17
        '
        'lblThickness
        '
        Me.lblThickness.AutoSize = True
        Me.lblThickness.Location = New System.Drawing.Point(12, 235)
        Me.lblThickness.Name = "lblThickness"
        Me.lblThickness.Size = New System.Drawing.Size(67, 12)
        Me.lblThickness.TabIndex = 33
        Me.lblThickness.Text = "縁取りの太さ"
        '
        'cbItalic
        '
        Me.cbItalic.AutoSize = True
        Me.cbItalic.Location = New System.Drawing.Point(265, 44)
        Me.cbItalic.Name = "cbItalic"
        Me.cbItalic.Size = New System.Drawing.Size(48, 16)
        Me.cbItalic.TabIndex = 2
        Me.cbItalic.Text = "斜体"
        Me.cbItalic.UseVisualStyleBackColor = True
        '
        'cbFont
        '
        Me.cbFont.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbFont.FormattingEnabled = True
        Me.cbFont.Location = New System.Drawing.Point(106, 15)
        Me.cbFont.Name = "cbFont"
        Me.cbFont.Size = New System.Drawing.Size(212, 20)
        Me.cbFont.TabIndex = 0
        '
        'lblColorCaption
        '
        Me.lblColorCaption.AutoSize = True
        Me.lblColorCaption.Location = New System.Drawing.Point(12, 209)
        Me.lblColorCaption.Name = "lblColorCaption"
        Me.lblColorCaption.Size = New System.Drawing.Size(59, 12)
        Me.lblColorCaption.TabIndex = 43
        Me.lblColorCaption.Text = "縁取りの色"
        '
        'lblOutlineColor
        '
        Me.lblOutlineColor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblOutlineColor.Location = New System.Drawing.Point(105, 206)
        Me.lblOutlineColor.Name = "lblOutlineColor"
        Me.lblOutlineColor.Size = New System.Drawing.Size(51, 18)
        Me.lblOutlineColor.TabIndex = 42
        '
        'btnOutlineColor
        '
        Me.btnOutlineColor.Location = New System.Drawing.Point(162, 204)
        Me.btnOutlineColor.Name = "btnOutlineColor"
        Me.btnOutlineColor.Size = New System.Drawing.Size(26, 23)
        Me.btnOutlineColor.TabIndex = 15
        Me.btnOutlineColor.Text = "..."
        Me.btnOutlineColor.UseVisualStyleBackColor = True
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(13, 17)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(62, 12)
        Me.Label15.TabIndex = 40
        Me.Label15.Text = "通常コメント"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(12, 159)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(61, 12)
        Me.Label7.TabIndex = 39
        Me.Label7.Text = "デフォルト色"
        '
        'lblDefaultCommentColor
        '
        Me.lblDefaultCommentColor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblDefaultCommentColor.Location = New System.Drawing.Point(105, 156)
        Me.lblDefaultCommentColor.Name = "lblDefaultCommentColor"
        Me.lblDefaultCommentColor.Size = New System.Drawing.Size(51, 18)
        Me.lblDefaultCommentColor.TabIndex = 38
        '
        'btnDefaultColor
        '
        Me.btnDefaultColor.Location = New System.Drawing.Point(162, 154)
        Me.btnDefaultColor.Name = "btnDefaultColor"
        Me.btnDefaultColor.Size = New System.Drawing.Size(26, 23)
        Me.btnDefaultColor.TabIndex = 7
        Me.btnDefaultColor.Text = "..."
        Me.btnDefaultColor.UseVisualStyleBackColor = True
        '
        'cbBackPanel
        '
        Me.cbBackPanel.AutoSize = True
        Me.cbBackPanel.Location = New System.Drawing.Point(403, 159)
        Me.cbBackPanel.Name = "cbBackPanel"
        Me.cbBackPanel.Size = New System.Drawing.Size(78, 16)
        Me.cbBackPanel.TabIndex = 10
        Me.cbBackPanel.Text = "背景色あり"
        Me.cbBackPanel.UseVisualStyleBackColor = True
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(12, 186)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(45, 12)
        Me.Label11.TabIndex = 36
        Me.Label11.Text = "エフェクト"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(160, 261)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(11, 12)
        Me.Label13.TabIndex = 34
        Me.Label13.Text = "%"
        '
        'rbKage
        '
        Me.rbKage.AutoSize = True
        Me.rbKage.Location = New System.Drawing.Point(180, 184)
        Me.rbKage.Name = "rbKage"
        Me.rbKage.Size = New System.Drawing.Size(56, 16)
        Me.rbKage.TabIndex = 12
        Me.rbKage.TabStop = True
        Me.rbKage.Text = "影付き"
        Me.rbKage.UseVisualStyleBackColor = True
        '
        'txtOpacity
        '
        Me.txtOpacity.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.txtOpacity.Location = New System.Drawing.Point(105, 257)
        Me.txtOpacity.Name = "txtOpacity"
        Me.txtOpacity.Size = New System.Drawing.Size(50, 19)
        Me.txtOpacity.TabIndex = 20
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(12, 260)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(53, 12)
        Me.Label14.TabIndex = 33
        Me.Label14.Text = "不透明度"
        '
        'rbFuchidori
        '
        Me.rbFuchidori.AutoSize = True
        Me.rbFuchidori.Location = New System.Drawing.Point(105, 184)
        Me.rbFuchidori.Name = "rbFuchidori"
        Me.rbFuchidori.Size = New System.Drawing.Size(55, 16)
        Me.rbFuchidori.TabIndex = 11
        Me.rbFuchidori.TabStop = True
        Me.rbFuchidori.Text = "縁取り"
        Me.rbFuchidori.UseVisualStyleBackColor = True
        '
        'cbDefaultColorRandom
        '
        Me.cbDefaultColorRandom.AutoSize = True
        Me.cbDefaultColorRandom.Location = New System.Drawing.Point(202, 159)
        Me.cbDefaultColorRandom.Name = "cbDefaultColorRandom"
        Me.cbDefaultColorRandom.Size = New System.Drawing.Size(60, 16)
        Me.cbDefaultColorRandom.TabIndex = 8
        Me.cbDefaultColorRandom.Text = "ランダム"
        Me.cbDefaultColorRandom.UseVisualStyleBackColor = True
        '
        'tcMain
        '
        Me.tcMain.Controls.Add(Me.tpAll)
        Me.tcMain.Controls.Add(Me.tpFont)
        Me.tcMain.Controls.Add(Me.tpOption)
        Me.tcMain.Location = New System.Drawing.Point(5, 6)
        Me.tcMain.Name = "tcMain"
        Me.tcMain.SelectedIndex = 0
        Me.tcMain.Size = New System.Drawing.Size(609, 435)
        Me.tcMain.TabIndex = 0
        '
        'tpAll
        '
        Me.tpAll.Controls.Add(Me.Label73)
        Me.tpAll.Controls.Add(Me.txtPartCommentCount)
        Me.tpAll.Controls.Add(Me.Label74)
        Me.tpAll.Controls.Add(Me.Label1)
        Me.tpAll.Controls.Add(Me.txtFPS)
        Me.tpAll.Controls.Add(Me.lblFPS)
        Me.tpAll.Controls.Add(Me.Label59)
        Me.tpAll.Controls.Add(Me.txtBottomMargin)
        Me.tpAll.Controls.Add(Me.Label60)
        Me.tpAll.Controls.Add(Me.Label46)
        Me.tpAll.Controls.Add(Me.txtTopMargin)
        Me.tpAll.Controls.Add(Me.Label58)
        Me.tpAll.Controls.Add(Me.Label39)
        Me.tpAll.Controls.Add(Me.txtFixCommentDisplayTime)
        Me.tpAll.Controls.Add(Me.Label40)
        Me.tpAll.Controls.Add(Me.Label2)
        Me.tpAll.Controls.Add(Me.txtMsgShowTime)
        Me.tpAll.Controls.Add(Me.Label4)
        Me.tpAll.Controls.Add(Me.Label5)
        Me.tpAll.Controls.Add(Me.txtCommentRows)
        Me.tpAll.Controls.Add(Me.Label6)
        Me.tpAll.Location = New System.Drawing.Point(4, 22)
        Me.tpAll.Name = "tpAll"
        Me.tpAll.Padding = New System.Windows.Forms.Padding(3)
        Me.tpAll.Size = New System.Drawing.Size(601, 409)
        Me.tpAll.TabIndex = 0
        Me.tpAll.Text = "基本"
        Me.tpAll.UseVisualStyleBackColor = True
        '
        'Label73
        '
        Me.Label73.AutoSize = True
        Me.Label73.Location = New System.Drawing.Point(168, 98)
        Me.Label73.Name = "Label73"
        Me.Label73.Size = New System.Drawing.Size(131, 12)
        Me.Label73.TabIndex = 58
        Me.Label73.Text = "個/フレーム (0は制限なし)"
        '
        'txtPartCommentCount
        '
        Me.txtPartCommentCount.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.txtPartCommentCount.Location = New System.Drawing.Point(112, 95)
        Me.txtPartCommentCount.Name = "txtPartCommentCount"
        Me.txtPartCommentCount.Size = New System.Drawing.Size(50, 19)
        Me.txtPartCommentCount.TabIndex = 3
        '
        'Label74
        '
        Me.Label74.AutoSize = True
        Me.Label74.Location = New System.Drawing.Point(16, 98)
        Me.Label74.Name = "Label74"
        Me.Label74.Size = New System.Drawing.Size(74, 12)
        Me.Label74.TabIndex = 57
        Me.Label74.Text = "コメント処理数"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(16, 20)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(69, 12)
        Me.Label1.TabIndex = 53
        Me.Label1.Text = "フレームレート"
        '
        'Label59
        '
        Me.Label59.AutoSize = True
        Me.Label59.Location = New System.Drawing.Point(223, 191)
        Me.Label59.Name = "Label59"
        Me.Label59.Size = New System.Drawing.Size(17, 12)
        Me.Label59.TabIndex = 52
        Me.Label59.Text = "px"
        '
        'txtBottomMargin
        '
        Me.txtBottomMargin.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.txtBottomMargin.Location = New System.Drawing.Point(167, 187)
        Me.txtBottomMargin.Name = "txtBottomMargin"
        Me.txtBottomMargin.Size = New System.Drawing.Size(50, 19)
        Me.txtBottomMargin.TabIndex = 6
        '
        'Label60
        '
        Me.Label60.AutoSize = True
        Me.Label60.Location = New System.Drawing.Point(16, 191)
        Me.Label60.Name = "Label60"
        Me.Label60.Size = New System.Drawing.Size(122, 12)
        Me.Label60.TabIndex = 51
        Me.Label60.Text = "コメント表示領域下余白"
        '
        'Label46
        '
        Me.Label46.AutoSize = True
        Me.Label46.Location = New System.Drawing.Point(223, 166)
        Me.Label46.Name = "Label46"
        Me.Label46.Size = New System.Drawing.Size(17, 12)
        Me.Label46.TabIndex = 49
        Me.Label46.Text = "px"
        '
        'txtTopMargin
        '
        Me.txtTopMargin.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.txtTopMargin.Location = New System.Drawing.Point(167, 163)
        Me.txtTopMargin.Name = "txtTopMargin"
        Me.txtTopMargin.Size = New System.Drawing.Size(50, 19)
        Me.txtTopMargin.TabIndex = 5
        '
        'Label58
        '
        Me.Label58.AutoSize = True
        Me.Label58.Location = New System.Drawing.Point(16, 166)
        Me.Label58.Name = "Label58"
        Me.Label58.Size = New System.Drawing.Size(122, 12)
        Me.Label58.TabIndex = 48
        Me.Label58.Text = "コメント表示領域上余白"
        '
        'Label39
        '
        Me.Label39.AutoSize = True
        Me.Label39.Location = New System.Drawing.Point(16, 138)
        Me.Label39.Name = "Label39"
        Me.Label39.Size = New System.Drawing.Size(134, 12)
        Me.Label39.TabIndex = 42
        Me.Label39.Text = "位置固定コメント表示時間"
        '
        'txtFixCommentDisplayTime
        '
        Me.txtFixCommentDisplayTime.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.txtFixCommentDisplayTime.Location = New System.Drawing.Point(167, 135)
        Me.txtFixCommentDisplayTime.Name = "txtFixCommentDisplayTime"
        Me.txtFixCommentDisplayTime.Size = New System.Drawing.Size(50, 19)
        Me.txtFixCommentDisplayTime.TabIndex = 4
        '
        'Label40
        '
        Me.Label40.AutoSize = True
        Me.Label40.Location = New System.Drawing.Point(223, 138)
        Me.Label40.Name = "Label40"
        Me.Label40.Size = New System.Drawing.Size(17, 12)
        Me.Label40.TabIndex = 43
        Me.Label40.Text = "秒"
        '
        'tpFont
        '
        Me.tpFont.Controls.Add(Me.cbNiconicoOpacityCancel)
        Me.tpFont.Controls.Add(Me.cbCommentArtPriority)
        Me.tpFont.Controls.Add(Me.cbCustomEmoji)
        Me.tpFont.Controls.Add(Me.cbColorEmoji)
        Me.tpFont.Controls.Add(Me.cbEdgingStyle)
        Me.tpFont.Controls.Add(Me.cbCommentFuchiBokashi)
        Me.tpFont.Controls.Add(Me.cbUeShitaMSPGothic)
        Me.tpFont.Controls.Add(Me.Label61)
        Me.tpFont.Controls.Add(Me.txtCommentKageKyori)
        Me.tpFont.Controls.Add(Me.Label52)
        Me.tpFont.Controls.Add(Me.cbAAFontWeights)
        Me.tpFont.Controls.Add(Me.cbAAItalic)
        Me.tpFont.Controls.Add(Me.Label36)
        Me.tpFont.Controls.Add(Me.txtBigSmallFactor)
        Me.tpFont.Controls.Add(Me.Label37)
        Me.tpFont.Controls.Add(Me.cbApplyNicoDefaultColor)
        Me.tpFont.Controls.Add(Me.Label28)
        Me.tpFont.Controls.Add(Me.cbFontWeights)
        Me.tpFont.Controls.Add(Me.Label22)
        Me.tpFont.Controls.Add(Me.txtFontSizeRate)
        Me.tpFont.Controls.Add(Me.Label23)
        Me.tpFont.Controls.Add(Me.cbOpacityScreen)
        Me.tpFont.Controls.Add(Me.cbOpacityUp)
        Me.tpFont.Controls.Add(Me.cbAAFont)
        Me.tpFont.Controls.Add(Me.Label12)
        Me.tpFont.Controls.Add(Me.cbFont)
        Me.tpFont.Controls.Add(Me.cbItalic)
        Me.tpFont.Controls.Add(Me.lblThickness)
        Me.tpFont.Controls.Add(Me.txtCommentFuchi)
        Me.tpFont.Controls.Add(Me.cbDefaultColorRandom)
        Me.tpFont.Controls.Add(Me.lblColorCaption)
        Me.tpFont.Controls.Add(Me.rbFuchidori)
        Me.tpFont.Controls.Add(Me.lblOutlineColor)
        Me.tpFont.Controls.Add(Me.Label14)
        Me.tpFont.Controls.Add(Me.btnOutlineColor)
        Me.tpFont.Controls.Add(Me.txtOpacity)
        Me.tpFont.Controls.Add(Me.Label15)
        Me.tpFont.Controls.Add(Me.rbKage)
        Me.tpFont.Controls.Add(Me.Label7)
        Me.tpFont.Controls.Add(Me.Label13)
        Me.tpFont.Controls.Add(Me.lblDefaultCommentColor)
        Me.tpFont.Controls.Add(Me.Label11)
        Me.tpFont.Controls.Add(Me.btnDefaultColor)
        Me.tpFont.Controls.Add(Me.cbBackPanel)
        Me.tpFont.Location = New System.Drawing.Point(4, 22)
        Me.tpFont.Name = "tpFont"
        Me.tpFont.Padding = New System.Windows.Forms.Padding(3)
        Me.tpFont.Size = New System.Drawing.Size(601, 409)
        Me.tpFont.TabIndex = 1
        Me.tpFont.Text = "フォント"
        Me.tpFont.UseVisualStyleBackColor = True
        '
        'cbCommentArtPriority
        '
        Me.cbCommentArtPriority.AutoSize = True
        Me.cbCommentArtPriority.Location = New System.Drawing.Point(238, 356)
        Me.cbCommentArtPriority.Name = "cbCommentArtPriority"
        Me.cbCommentArtPriority.Size = New System.Drawing.Size(314, 16)
        Me.cbCommentArtPriority.TabIndex = 26
        Me.cbCommentArtPriority.Text = "上コメ/下コメのフォント・サイズをコメントアート再現優先に設定"
        Me.cbCommentArtPriority.UseVisualStyleBackColor = True
        '
        'cbCustomEmoji
        '
        Me.cbCustomEmoji.AutoSize = True
        Me.cbCustomEmoji.Location = New System.Drawing.Point(353, 185)
        Me.cbCustomEmoji.Name = "cbCustomEmoji"
        Me.cbCustomEmoji.Size = New System.Drawing.Size(140, 16)
        Me.cbCustomEmoji.TabIndex = 14
        Me.cbCustomEmoji.Text = "YouTubeカスタム絵文字"
        Me.cbCustomEmoji.UseVisualStyleBackColor = True
        '
        'cbColorEmoji
        '
        Me.cbColorEmoji.AutoSize = True
        Me.cbColorEmoji.Location = New System.Drawing.Point(251, 185)
        Me.cbColorEmoji.Name = "cbColorEmoji"
        Me.cbColorEmoji.Size = New System.Drawing.Size(87, 16)
        Me.cbColorEmoji.TabIndex = 13
        Me.cbColorEmoji.Text = "カラー絵文字"
        Me.cbColorEmoji.UseVisualStyleBackColor = True
        '
        'cbEdgingStyle
        '
        Me.cbEdgingStyle.AutoSize = True
        Me.cbEdgingStyle.Location = New System.Drawing.Point(251, 208)
        Me.cbEdgingStyle.Name = "cbEdgingStyle"
        Me.cbEdgingStyle.Size = New System.Drawing.Size(101, 16)
        Me.cbEdgingStyle.TabIndex = 16
        Me.cbEdgingStyle.Text = "縁取り風影付き"
        Me.cbEdgingStyle.UseVisualStyleBackColor = True
        '
        'cbCommentFuchiBokashi
        '
        Me.cbCommentFuchiBokashi.AutoSize = True
        Me.cbCommentFuchiBokashi.Location = New System.Drawing.Point(386, 234)
        Me.cbCommentFuchiBokashi.Name = "cbCommentFuchiBokashi"
        Me.cbCommentFuchiBokashi.Size = New System.Drawing.Size(95, 16)
        Me.cbCommentFuchiBokashi.TabIndex = 19
        Me.cbCommentFuchiBokashi.Text = "縁取りをぼかす"
        Me.cbCommentFuchiBokashi.UseVisualStyleBackColor = True
        '
        'cbUeShitaMSPGothic
        '
        Me.cbUeShitaMSPGothic.AutoSize = True
        Me.cbUeShitaMSPGothic.Location = New System.Drawing.Point(105, 132)
        Me.cbUeShitaMSPGothic.Name = "cbUeShitaMSPGothic"
        Me.cbUeShitaMSPGothic.Size = New System.Drawing.Size(157, 16)
        Me.cbUeShitaMSPGothic.TabIndex = 6
        Me.cbUeShitaMSPGothic.Text = "上コメ/下コメはMS Pゴシック"
        Me.cbUeShitaMSPGothic.UseVisualStyleBackColor = True
        Me.cbUeShitaMSPGothic.Visible = False
        '
        'Label61
        '
        Me.Label61.AutoSize = True
        Me.Label61.Location = New System.Drawing.Point(194, 235)
        Me.Label61.Name = "Label61"
        Me.Label61.Size = New System.Drawing.Size(51, 12)
        Me.Label61.TabIndex = 59
        Me.Label61.Text = "影の距離"
        '
        'txtCommentKageKyori
        '
        Me.txtCommentKageKyori.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.txtCommentKageKyori.Location = New System.Drawing.Point(287, 232)
        Me.txtCommentKageKyori.Name = "txtCommentKageKyori"
        Me.txtCommentKageKyori.Size = New System.Drawing.Size(50, 19)
        Me.txtCommentKageKyori.TabIndex = 18
        '
        'Label52
        '
        Me.Label52.AutoSize = True
        Me.Label52.Location = New System.Drawing.Point(109, 101)
        Me.Label52.Name = "Label52"
        Me.Label52.Size = New System.Drawing.Size(25, 12)
        Me.Label52.TabIndex = 57
        Me.Label52.Text = "太さ"
        '
        'cbAAFontWeights
        '
        Me.cbAAFontWeights.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbAAFontWeights.FormattingEnabled = True
        Me.cbAAFontWeights.Location = New System.Drawing.Point(140, 98)
        Me.cbAAFontWeights.Name = "cbAAFontWeights"
        Me.cbAAFontWeights.Size = New System.Drawing.Size(112, 20)
        Me.cbAAFontWeights.TabIndex = 4
        '
        'cbAAItalic
        '
        Me.cbAAItalic.AutoSize = True
        Me.cbAAItalic.Location = New System.Drawing.Point(265, 101)
        Me.cbAAItalic.Name = "cbAAItalic"
        Me.cbAAItalic.Size = New System.Drawing.Size(48, 16)
        Me.cbAAItalic.TabIndex = 5
        Me.cbAAItalic.Text = "斜体"
        Me.cbAAItalic.UseVisualStyleBackColor = True
        '
        'Label36
        '
        Me.Label36.AutoSize = True
        Me.Label36.Location = New System.Drawing.Point(13, 333)
        Me.Label36.Name = "Label36"
        Me.Label36.Size = New System.Drawing.Size(77, 12)
        Me.Label36.TabIndex = 53
        Me.Label36.Text = "big/small倍率"
        '
        'txtBigSmallFactor
        '
        Me.txtBigSmallFactor.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.txtBigSmallFactor.Location = New System.Drawing.Point(106, 330)
        Me.txtBigSmallFactor.Name = "txtBigSmallFactor"
        Me.txtBigSmallFactor.Size = New System.Drawing.Size(50, 19)
        Me.txtBigSmallFactor.TabIndex = 24
        '
        'Label37
        '
        Me.Label37.AutoSize = True
        Me.Label37.Location = New System.Drawing.Point(161, 334)
        Me.Label37.Name = "Label37"
        Me.Label37.Size = New System.Drawing.Size(17, 12)
        Me.Label37.TabIndex = 54
        Me.Label37.Text = "倍"
        '
        'cbApplyNicoDefaultColor
        '
        Me.cbApplyNicoDefaultColor.AutoSize = True
        Me.cbApplyNicoDefaultColor.Location = New System.Drawing.Point(274, 159)
        Me.cbApplyNicoDefaultColor.Name = "cbApplyNicoDefaultColor"
        Me.cbApplyNicoDefaultColor.Size = New System.Drawing.Size(109, 16)
        Me.cbApplyNicoDefaultColor.TabIndex = 9
        Me.cbApplyNicoDefaultColor.Text = "@デフォルトを反映"
        Me.cbApplyNicoDefaultColor.UseVisualStyleBackColor = True
        '
        'Label28
        '
        Me.Label28.AutoSize = True
        Me.Label28.Location = New System.Drawing.Point(109, 44)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(25, 12)
        Me.Label28.TabIndex = 51
        Me.Label28.Text = "太さ"
        '
        'cbFontWeights
        '
        Me.cbFontWeights.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbFontWeights.FormattingEnabled = True
        Me.cbFontWeights.Location = New System.Drawing.Point(140, 41)
        Me.cbFontWeights.Name = "cbFontWeights"
        Me.cbFontWeights.Size = New System.Drawing.Size(112, 20)
        Me.cbFontWeights.TabIndex = 1
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Location = New System.Drawing.Point(12, 308)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(34, 12)
        Me.Label22.TabIndex = 47
        Me.Label22.Text = "サイズ"
        '
        'txtFontSizeRate
        '
        Me.txtFontSizeRate.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.txtFontSizeRate.Location = New System.Drawing.Point(105, 305)
        Me.txtFontSizeRate.Name = "txtFontSizeRate"
        Me.txtFontSizeRate.Size = New System.Drawing.Size(50, 19)
        Me.txtFontSizeRate.TabIndex = 23
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Location = New System.Drawing.Point(160, 309)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(11, 12)
        Me.Label23.TabIndex = 48
        Me.Label23.Text = "%"
        '
        'cbOpacityScreen
        '
        Me.cbOpacityScreen.AutoSize = True
        Me.cbOpacityScreen.Location = New System.Drawing.Point(202, 282)
        Me.cbOpacityScreen.Name = "cbOpacityScreen"
        Me.cbOpacityScreen.Size = New System.Drawing.Size(191, 16)
        Me.cbOpacityScreen.TabIndex = 22
        Me.cbOpacityScreen.Text = "画面上のコメントが多いほど薄くする"
        Me.cbOpacityScreen.UseVisualStyleBackColor = True
        '
        'cbOpacityUp
        '
        Me.cbOpacityUp.AutoSize = True
        Me.cbOpacityUp.Location = New System.Drawing.Point(202, 260)
        Me.cbOpacityUp.Name = "cbOpacityUp"
        Me.cbOpacityUp.Size = New System.Drawing.Size(135, 16)
        Me.cbOpacityUp.TabIndex = 21
        Me.cbOpacityUp.Text = "長いコメントほど薄くする"
        Me.cbOpacityUp.UseVisualStyleBackColor = True
        '
        'cbAAFont
        '
        Me.cbAAFont.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbAAFont.FormattingEnabled = True
        Me.cbAAFont.Location = New System.Drawing.Point(105, 72)
        Me.cbAAFont.Name = "cbAAFont"
        Me.cbAAFont.Size = New System.Drawing.Size(212, 20)
        Me.cbAAFont.TabIndex = 3
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(12, 74)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(74, 12)
        Me.Label12.TabIndex = 45
        Me.Label12.Text = "複数行コメント"
        '
        'tpOption
        '
        Me.tpOption.Controls.Add(Me.cbDanmakuModeNoDisplay)
        Me.tpOption.Controls.Add(Me.cbBadgeImageDisplay)
        Me.tpOption.Controls.Add(Me.Label72)
        Me.tpOption.Controls.Add(Me.lblMemberNameColor)
        Me.tpOption.Controls.Add(Me.btnMemberNameColor)
        Me.tpOption.Controls.Add(Me.cbUserIconDisplay)
        Me.tpOption.Controls.Add(Me.cbApplyNicoReplace)
        Me.tpOption.Controls.Add(Me.Label71)
        Me.tpOption.Controls.Add(Me.lblUserNameColor)
        Me.tpOption.Controls.Add(Me.btnUserNameColor)
        Me.tpOption.Controls.Add(Me.cbUserNameDisplay)
        Me.tpOption.Location = New System.Drawing.Point(4, 22)
        Me.tpOption.Name = "tpOption"
        Me.tpOption.Size = New System.Drawing.Size(601, 409)
        Me.tpOption.TabIndex = 2
        Me.tpOption.Text = "オプション"
        Me.tpOption.UseVisualStyleBackColor = True
        '
        'cbDanmakuModeNoDisplay
        '
        Me.cbDanmakuModeNoDisplay.AutoSize = True
        Me.cbDanmakuModeNoDisplay.Location = New System.Drawing.Point(19, 101)
        Me.cbDanmakuModeNoDisplay.Name = "cbDanmakuModeNoDisplay"
        Me.cbDanmakuModeNoDisplay.Size = New System.Drawing.Size(200, 16)
        Me.cbDanmakuModeNoDisplay.TabIndex = 111
        Me.cbDanmakuModeNoDisplay.Text = "弾幕モードになるコメントは表示しない"
        Me.cbDanmakuModeNoDisplay.UseVisualStyleBackColor = True
        '
        'cbBadgeImageDisplay
        '
        Me.cbBadgeImageDisplay.AutoSize = True
        Me.cbBadgeImageDisplay.Location = New System.Drawing.Point(188, 68)
        Me.cbBadgeImageDisplay.Name = "cbBadgeImageDisplay"
        Me.cbBadgeImageDisplay.Size = New System.Drawing.Size(140, 16)
        Me.cbBadgeImageDisplay.TabIndex = 110
        Me.cbBadgeImageDisplay.Text = "メンバーバッジを表示する"
        Me.cbBadgeImageDisplay.UseVisualStyleBackColor = True
        '
        'Label72
        '
        Me.Label72.AutoSize = True
        Me.Label72.Location = New System.Drawing.Point(329, 27)
        Me.Label72.Name = "Label72"
        Me.Label72.Size = New System.Drawing.Size(98, 12)
        Me.Label72.TabIndex = 109
        Me.Label72.Text = "メンバーの文字の色"
        '
        'lblMemberNameColor
        '
        Me.lblMemberNameColor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblMemberNameColor.Location = New System.Drawing.Point(436, 24)
        Me.lblMemberNameColor.Name = "lblMemberNameColor"
        Me.lblMemberNameColor.Size = New System.Drawing.Size(51, 18)
        Me.lblMemberNameColor.TabIndex = 108
        '
        'btnMemberNameColor
        '
        Me.btnMemberNameColor.Location = New System.Drawing.Point(493, 22)
        Me.btnMemberNameColor.Name = "btnMemberNameColor"
        Me.btnMemberNameColor.Size = New System.Drawing.Size(26, 23)
        Me.btnMemberNameColor.TabIndex = 2
        Me.btnMemberNameColor.Text = "..."
        Me.btnMemberNameColor.UseVisualStyleBackColor = True
        '
        'cbUserIconDisplay
        '
        Me.cbUserIconDisplay.AutoSize = True
        Me.cbUserIconDisplay.Location = New System.Drawing.Point(19, 68)
        Me.cbUserIconDisplay.Name = "cbUserIconDisplay"
        Me.cbUserIconDisplay.Size = New System.Drawing.Size(151, 16)
        Me.cbUserIconDisplay.TabIndex = 106
        Me.cbUserIconDisplay.Text = "ユーザーアイコンを表示する"
        Me.cbUserIconDisplay.UseVisualStyleBackColor = True
        '
        'cbApplyNicoReplace
        '
        Me.cbApplyNicoReplace.AutoSize = True
        Me.cbApplyNicoReplace.Location = New System.Drawing.Point(19, 46)
        Me.cbApplyNicoReplace.Name = "cbApplyNicoReplace"
        Me.cbApplyNicoReplace.Size = New System.Drawing.Size(179, 16)
        Me.cbApplyNicoReplace.TabIndex = 105
        Me.cbApplyNicoReplace.Text = "コメントの@置換と@逆を反映する"
        Me.cbApplyNicoReplace.UseVisualStyleBackColor = True
        '
        'Label71
        '
        Me.Label71.AutoSize = True
        Me.Label71.Location = New System.Drawing.Point(153, 25)
        Me.Label71.Name = "Label71"
        Me.Label71.Size = New System.Drawing.Size(51, 12)
        Me.Label71.TabIndex = 104
        Me.Label71.Text = "文字の色"
        '
        'lblUserNameColor
        '
        Me.lblUserNameColor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblUserNameColor.Location = New System.Drawing.Point(215, 22)
        Me.lblUserNameColor.Name = "lblUserNameColor"
        Me.lblUserNameColor.Size = New System.Drawing.Size(51, 18)
        Me.lblUserNameColor.TabIndex = 103
        '
        'btnUserNameColor
        '
        Me.btnUserNameColor.Location = New System.Drawing.Point(272, 20)
        Me.btnUserNameColor.Name = "btnUserNameColor"
        Me.btnUserNameColor.Size = New System.Drawing.Size(26, 23)
        Me.btnUserNameColor.TabIndex = 1
        Me.btnUserNameColor.Text = "..."
        Me.btnUserNameColor.UseVisualStyleBackColor = True
        '
        'cbUserNameDisplay
        '
        Me.cbUserNameDisplay.AutoSize = True
        Me.cbUserNameDisplay.Location = New System.Drawing.Point(19, 24)
        Me.cbUserNameDisplay.Name = "cbUserNameDisplay"
        Me.cbUserNameDisplay.Size = New System.Drawing.Size(128, 16)
        Me.cbUserNameDisplay.TabIndex = 0
        Me.cbUserNameDisplay.Text = "ユーザー名を表示する"
        Me.cbUserNameDisplay.UseVisualStyleBackColor = True
        '
        'cbNiconicoOpacityCancel
        '
        Me.cbNiconicoOpacityCancel.AutoSize = True
        Me.cbNiconicoOpacityCancel.Location = New System.Drawing.Point(238, 333)
        Me.cbNiconicoOpacityCancel.Name = "cbNiconicoOpacityCancel"
        Me.cbNiconicoOpacityCancel.Size = New System.Drawing.Size(203, 16)
        Me.cbNiconicoOpacityCancel.TabIndex = 25
        Me.cbNiconicoOpacityCancel.Text = "ニコニコの薄くされるコメントを薄くしない"
        Me.cbNiconicoOpacityCancel.UseVisualStyleBackColor = True
        '
        'frmConfig
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(617, 476)
        Me.Controls.Add(Me.tcMain)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmConfig"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "設定"
        Me.tcMain.ResumeLayout(False)
        Me.tpAll.ResumeLayout(False)
        Me.tpAll.PerformLayout()
        Me.tpFont.ResumeLayout(False)
        Me.tpFont.PerformLayout()
        Me.tpOption.ResumeLayout(False)
        Me.tpOption.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents lblFPS As System.Windows.Forms.Label
    Friend WithEvents txtFPS As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtCommentRows As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtMsgShowTime As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtCommentFuchi As System.Windows.Forms.TextBox
    Friend WithEvents lblThickness As System.Windows.Forms.Label
    Friend WithEvents cbDefaultColorRandom As System.Windows.Forms.CheckBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents rbKage As System.Windows.Forms.RadioButton
    Friend WithEvents rbFuchidori As System.Windows.Forms.RadioButton
    Friend WithEvents cbBackPanel As System.Windows.Forms.CheckBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents txtOpacity As System.Windows.Forms.TextBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents tcMain As System.Windows.Forms.TabControl
    Friend WithEvents tpAll As System.Windows.Forms.TabPage
    Friend WithEvents tpFont As System.Windows.Forms.TabPage
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents lblDefaultCommentColor As System.Windows.Forms.Label
    Friend WithEvents btnDefaultColor As System.Windows.Forms.Button
    Friend WithEvents lblOutlineColor As System.Windows.Forms.Label
    Friend WithEvents btnOutlineColor As System.Windows.Forms.Button
    Friend WithEvents lblColorCaption As System.Windows.Forms.Label
    Friend WithEvents cbFont As System.Windows.Forms.ComboBox
    Friend WithEvents cbItalic As System.Windows.Forms.CheckBox
    Friend WithEvents cbAAFont As System.Windows.Forms.ComboBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents cbOpacityUp As System.Windows.Forms.CheckBox
    Friend WithEvents cbOpacityScreen As System.Windows.Forms.CheckBox
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents txtFontSizeRate As System.Windows.Forms.TextBox
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents cbFontWeights As System.Windows.Forms.ComboBox
    Friend WithEvents cbApplyNicoDefaultColor As System.Windows.Forms.CheckBox
    Friend WithEvents Label36 As System.Windows.Forms.Label
    Friend WithEvents txtBigSmallFactor As System.Windows.Forms.TextBox
    Friend WithEvents Label37 As System.Windows.Forms.Label
    Friend WithEvents Label39 As System.Windows.Forms.Label
    Friend WithEvents txtFixCommentDisplayTime As System.Windows.Forms.TextBox
    Friend WithEvents Label40 As System.Windows.Forms.Label
    Friend WithEvents Label52 As System.Windows.Forms.Label
    Friend WithEvents cbAAFontWeights As System.Windows.Forms.ComboBox
    Friend WithEvents cbAAItalic As System.Windows.Forms.CheckBox
    Friend WithEvents Label59 As System.Windows.Forms.Label
    Friend WithEvents txtBottomMargin As System.Windows.Forms.TextBox
    Friend WithEvents Label60 As System.Windows.Forms.Label
    Friend WithEvents Label46 As System.Windows.Forms.Label
    Friend WithEvents txtTopMargin As System.Windows.Forms.TextBox
    Friend WithEvents Label58 As System.Windows.Forms.Label
    Friend WithEvents Label61 As System.Windows.Forms.Label
    Friend WithEvents txtCommentKageKyori As System.Windows.Forms.TextBox
    Friend WithEvents cbUeShitaMSPGothic As System.Windows.Forms.CheckBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents tpOption As System.Windows.Forms.TabPage
    Friend WithEvents Label71 As System.Windows.Forms.Label
    Friend WithEvents lblUserNameColor As System.Windows.Forms.Label
    Friend WithEvents btnUserNameColor As System.Windows.Forms.Button
    Friend WithEvents cbUserNameDisplay As System.Windows.Forms.CheckBox
    Friend WithEvents cbApplyNicoReplace As System.Windows.Forms.CheckBox
    Friend WithEvents cbCommentFuchiBokashi As System.Windows.Forms.CheckBox
    Friend WithEvents cbUserIconDisplay As System.Windows.Forms.CheckBox
    Friend WithEvents cbEdgingStyle As System.Windows.Forms.CheckBox
    Friend WithEvents cbColorEmoji As System.Windows.Forms.CheckBox
    Friend WithEvents cbCustomEmoji As System.Windows.Forms.CheckBox
    Friend WithEvents Label72 As System.Windows.Forms.Label
    Friend WithEvents lblMemberNameColor As System.Windows.Forms.Label
    Friend WithEvents btnMemberNameColor As System.Windows.Forms.Button
    Friend WithEvents cbBadgeImageDisplay As System.Windows.Forms.CheckBox
    Friend WithEvents Label73 As System.Windows.Forms.Label
    Friend WithEvents txtPartCommentCount As System.Windows.Forms.TextBox
    Friend WithEvents Label74 As System.Windows.Forms.Label
    Friend WithEvents cbCommentArtPriority As System.Windows.Forms.CheckBox
    Friend WithEvents cbDanmakuModeNoDisplay As System.Windows.Forms.CheckBox
    Friend WithEvents cbNiconicoOpacityCancel As System.Windows.Forms.CheckBox
End Class
