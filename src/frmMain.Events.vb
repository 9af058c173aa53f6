Imports System.ComponentModel
Imports System.Windows

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every close. A running job can keep the window open, and DefaultButton2 makes Cancel
    ''' the default button. If the user cancels, nothing is saved and the job keeps going.
    ''' </summary>
    Private Sub frmMain_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        If isProcessing = True Then
            If MsgBox("処理中ですが終了してもよろしいですか？", MsgBoxStyle.Question Or MsgBoxStyle.OkCancel Or MsgBoxStyle.DefaultButton2) = MsgBoxResult.Cancel Then
                ' Setting e.Cancel keeps the window open. Exit Sub then skips the settings save
                ' and leaves bAbort as it is, so the saved settings stay as they were and a
                ' running job is not told to stop.
                e.Cancel = True
                Exit Sub
            End If
        End If

        '設定保存
        clsCommon.SOURCE_FILE_PATH = txtSourceFilePath.Text
        ' Together with the line above, this block copies the current control values into
        ' clsCommon first, so the config block below reads what the user sees now. Combo boxes and
        ' the CRF box are taken as their Text, so typed-in values pass through unchecked.
        clsCommon.WORK_FOLDER = txtWorkFolder.Text
        clsCommon.FFMPEG_PATH = txtFfmpegPath.Text
        clsCommon.DELETE_WORK_FILE = cbDeleteWorkFile.Checked
        clsCommon.COMMENT_IMAGE_MULTI_THREAD = cbCommentImageMultiThread.Checked
        clsCommon.VIDEO_RESOLUTION_CHANGE = cbVideoResolutionChange.Checked
        clsCommon.VIDEO_RESOLUTION = cbVideoResolution.Text
        clsCommon.ASPECT_RATE_KEEP = cbAspectRatioKeep.Checked
        clsCommon.VIDEO_RESOLUTION_CHANGE_EXEC_FFMPEG = cbVideoResolutionChangeExecFfmpeg.Checked
        clsCommon.VIDEO_BIT_RATE_CHANGE = cbVideoBitRateChange.Checked
        clsCommon.VIDEO_BIT_RATE = cbVideoBitRate.Text
        clsCommon.AUDIO_BIT_RATE_CHANGE = cbAudioBitRateChange.Checked
        clsCommon.AUDIO_BIT_RATE = cbAudioBitRate.Text
        clsCommon.CRF_CHANGE = cbCrfChange.Checked
        clsCommon.CRF = txtCrf.Text
        '設定保存

        With New clsConfig
            ' Every other value is passed from clsCommon to the config object as it is. Only the
            ' fields copied from the controls above reflect this form's current state.
            .speed = clsCommon.SPEED
            .OWNER_DELETED_COMMENT_EFFECT = clsCommon.OWNER_DELETED_COMMENT_EFFECT

            .big_small_factor = clsCommon.BIG_SMALL_FACTOR
            .fps = clsCommon.FPS
            .comme_display = clsCommon.COMME_DISPLAY
            .comment_rows = clsCommon.COMMENT_ROWS
            .comment_display_max = clsCommon.COMMENT_DISPLAY_MAX
            .comment_display_limit_per_min = clsCommon.COMMENT_DISPLAY_LIMIT_PER_MIN
            .part_comment_count = clsCommon.PART_COMMENT_COUNT
            .comment_display_time = clsCommon.COMMENT_DISPLAY_TIME
            .fix_comment_display_time = clsCommon.FIX_COMMENT_DISPLAY_TIME
            .top_margin = clsCommon.TOP_MARGIN
            .bottom_margin = clsCommon.BOTTOM_MARGIN
            .comment_font_name = clsCommon.COMMENT_FONT
            .comment_font_weight = clsCommon.COMMENT_FONT_WEIGHT
            .comment_font_italic = clsCommon.COMMENT_FONT_ITALIC
            .comment_aa_font_weight = clsCommon.COMMENT_AA_FONT_WEIGHT
            .comment_aa_font_italic = clsCommon.COMMENT_AA_FONT_ITALIC
            .comment_font_size_rate = clsCommon.COMMENT_FONT_SIZE_RATE
            .comment_aa_font_name = clsCommon.COMMENT_AA_FONT
            .comment_fuchi = clsCommon.COMMENT_FUCHI
            .comment_fuchi_bokashi = clsCommon.COMMENT_FUCHI_BOKASHI
            .draw_type_direct2d = clsCommon.DRAW_TYPE_DIRECT2D
            .draw_color_emoji = clsCommon.DRAW_COLOR_EMOJI
            .draw_custom_emoji = clsCommon.DRAW_CUSTOM_EMOJI
            .comment_edging_style = clsCommon.COMMENT_EDGING_STYLE
            .comment_kage_kyori = clsCommon.COMMENT_KAGE_KYORI
            ' Colours are stored as ARGB integers.
            .default_color = clsCommon.defaultColor.ToArgb
            .default_color_random = clsCommon.defaultColorRandom
            .ue_shita_mspgothic = clsCommon.ueShitaMSPGothic
            .comment_art_priority = clsCommon.COMMENT_ART_PRIORITY
            .apply_nico_default_color = clsCommon.applyNicoDefaultColor
            .apply_nico_replace = clsCommon.applyNicoReplace
            .ctrlv_streaming = clsCommon.ctrlVStreaming
            ' The outline, user name and member name colours go through the same ToArgb conversion
            ' as the default colour.
            .outline_color = clsCommon.outlineColor.ToArgb
            .user_name_color = clsCommon.userNameColor.ToArgb
            .member_name_color = clsCommon.memberNameColor.ToArgb
            .draw_type = clsCommon.DRAW_TYPE
            .user_name_display = clsCommon.USER_NAME_DISPLAY
            .badge_image_display = clsCommon.BADGE_IMAGE_DISPLAY
            .danmaku_mode_no_display = clsCommon.DANMAKU_MODE_NO_DISPLAY
            .back_panel = clsCommon.BACK_PANEL
            .opacity = clsCommon.OPACITY
            .opacity_up = clsCommon.OPACITY_UP
            .opacity_screen = clsCommon.OPACITY_SCREEN
            .niconico_opacity_cancel = clsCommon.NICONICO_OPACITY_CANCEL
            .perm_comment = clsCommon.PERM_COMMENT
            .user_icon_display = clsCommon.USER_ICON_DISPLAY
            ' The form's own fields come last, and they carry the values just copied from the
            ' controls.
            .SOURCE_FILE_PATH = clsCommon.SOURCE_FILE_PATH
            .WORK_FOLDER = clsCommon.WORK_FOLDER
            .FFMPEG_PATH = clsCommon.FFMPEG_PATH
            .DELETE_WORK_FILE = clsCommon.DELETE_WORK_FILE
            .COMMENT_IMAGE_MULTI_THREAD = clsCommon.COMMENT_IMAGE_MULTI_THREAD
            .VIDEO_RESOLUTION_CHANGE = clsCommon.VIDEO_RESOLUTION_CHANGE
            .VIDEO_RESOLUTION = clsCommon.VIDEO_RESOLUTION
            .ASPECT_RATE_KEEP = clsCommon.ASPECT_RATE_KEEP
            .VIDEO_RESOLUTION_CHANGE_EXEC_FFMPEG = clsCommon.VIDEO_RESOLUTION_CHANGE_EXEC_FFMPEG
            .VIDEO_BIT_RATE_CHANGE = clsCommon.VIDEO_BIT_RATE_CHANGE
            .VIDEO_BIT_RATE = clsCommon.VIDEO_BIT_RATE
            .AUDIO_BIT_RATE_CHANGE = clsCommon.AUDIO_BIT_RATE_CHANGE
            .AUDIO_BIT_RATE = clsCommon.AUDIO_BIT_RATE
            .CRF_CHANGE = clsCommon.CRF_CHANGE
            .CRF = clsCommon.CRF
        End With

        ' These are declared outside the Try so that the Finally can see them. mtOwned stays False
        ' if the constructor or the wait throws, and that skips the release.
        Dim mt As System.Threading.Mutex = Nothing
        Dim mtOwned As Boolean = False
        Try
            ' This named mutex lets config saves take turns with any other holder of the same
            ' name, including other processes. The wait below gives up after 10000 ms (10
            ' seconds); the save still runs, and the mutex is released only if it was taken.
            mt = New System.Threading.Mutex(False, "commein ixtara")
            ' WaitOne returns False on timeout. If an earlier owner ended without releasing, it
            ' throws AbandonedMutexException instead. The Catch then shows the message and the
            ' save is skipped.
            mtOwned = mt.WaitOne(10000)


            ' Any exception from the mutex or the save is shown in a message box. The close still
            ' goes ahead, because the Catch never sets e.Cancel.
            clsConfig.save()

        Catch ex As Exception
            MsgBox(ex.Message)

        Finally
            ' Calling ReleaseMutex without owning the mutex throws, so the release is guarded by
            ' the result of WaitOne.
            If mtOwned Then
                '解放
                mt.ReleaseMutex()
            End If
        End Try

        ' Set only after the save, so a job still running is told to stop as the window goes away.
        ' It is also set when no job is running.
        bAbort = True

    End Sub

    Private Sub tsmiConfig_Click(sender As Object, e As EventArgs) Handles tsmiConfig.Click


        ' Opened as a modal dialog, so the main window waits until it closes.
        Dim frm As New frmConfig

        frm.ShowDialog()

    End Sub
    ''' <summary>
    ''' This uses the same modal pattern as the settings dialog, so the main window waits until the
    ''' version window closes.
    ''' </summary>
    Private Sub tsmiVersionInfo_Click(sender As Object, e As EventArgs) Handles tsmiVersionInfo.Click
        Dim frm As New frmVersion
        frm.ShowDialog()
    End Sub

    Private Sub btnAbort_Click(sender As Object, e As EventArgs) Handles btnAbort.Click
        ' Cancel, which is also the default button, returns at once and leaves the flag untouched.
        If MsgBox("本当に中止してもよろしいですか？", MsgBoxStyle.Question Or MsgBoxStyle.OkCancel Or MsgBoxStyle.DefaultButton2) = MsgBoxResult.Cancel Then Exit Sub

        ' This only raises the flag. The running job must check it to stop.
        bAbort = True

    End Sub

    Private Sub frmMain_SizeChanged(sender As Object, e As EventArgs) Handles Me.SizeChanged
        ' The log box is resized on every size change, and its top-left corner stays where it is.
        sizeChange()
    End Sub
    Private Sub sizeChange()
        txtLog.Width = ClientSize.Width - 30
        ' This fills the space between the log's top edge and the status strip with a 10 px gap.
        ' At the designer size, 446 - 259 - 22 - 10 = 155 and the width is 502 - 30 = 472.
        txtLog.Height = ClientSize.Height - txtLog.Top - ssMain.Height - 10
    End Sub

    Private Sub frmMain_DragEnter(sender As Object, e As Forms.DragEventArgs) Handles Me.DragEnter

        ' Data without a FileDrop format never sets Effect, so text and other data cannot be
        ' dropped.
        If e.Data.GetDataPresent(Forms.DataFormats.FileDrop) Then

            Dim fileList = DirectCast(e.Data.GetData(Forms.DataFormats.FileDrop), String())

            'すべてのファイルをチェック
            For Each file In fileList
                ' One path that is not an existing file, such as a folder, leaves Effect at None.
                ' That refuses the whole drop.
                If System.IO.File.Exists(file) = False Then
                    'ファイル以外であればイベントハンドラを抜ける
                    Exit Sub
                End If
            Next

            'OKならドロップ効果を与える
            e.Effect = Forms.DragDropEffects.Copy
        End If

    End Sub

    Private Sub frmMain_DragDrop(sender As Object, e As Forms.DragEventArgs) Handles Me.DragDrop

        ' Only the first dropped file is used, and any others are ignored. DragEnter has already
        ' checked that every path is a file.
        Dim fileList = DirectCast(e.Data.GetData(Forms.DataFormats.FileDrop), String())

        ' The dropped path replaces the box's text. It reaches clsCommon only when the window
        ' closes.
        txtSourceFilePath.Text = fileList(0)
    End Sub

    Private Sub tMain_Tick(sender As Object, e As EventArgs) Handles tMain.Tick
        ' The designer sets tMain to Enabled with a 1000 ms interval, so this runs about once a
        ' second from startup. Between jobs the label keeps its last value.
        If isProcessing Then

            ' The hh:mm:ss format shows only the hours part of the span. For example, 3725000 ms
            ' shows as 01:02:05.
            tsslProcessTime.Text = "経過時間 " & New TimeSpan(0, 0, 0, 0, CInt(sw.ElapsedMilliseconds)).ToString("hh\:mm\:ss")
            ' Update repaints the status strip straight away instead of waiting for the next
            ' normal paint.
            ssMain.Update()
        End If

    End Sub

    Private Sub txtLog_KeyDown(sender As Object, e As Forms.KeyEventArgs) Handles txtLog.KeyDown
        ' KeyCode must be A while Control is held. Other key combinations pass through with no
        ' change.
        If e.KeyCode = Keys.A And e.Control Then
            txtLog.SelectAll()
            ' Stops the key from being processed further after the text is selected.
            e.SuppressKeyPress = True
        End If
    End Sub

    Private Sub tsmiOpenWorkFolder_Click(sender As Object, e As EventArgs) Handles tsmiOpenWorkFolder.Click
        Try
            ' Opens the folder through the shell. An empty or missing path throws, and the message
            ' is shown instead.
            System.Diagnostics.Process.Start(txtWorkFolder.Text)
        Catch ex As Exception
            ' The exception message is shown with a Critical icon. The window stays usable after
            ' the error.
            MsgBox(ex.Message, MsgBoxStyle.Critical, "エラー")
        End Try
    End Sub

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' components is the container that tMain was created with, so disposing it also
            ' disposes the timer. It is skipped when the call comes from a finalizer (disposing
            ' False).
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Because this is in a Finally, the base form is disposed even if disposing the
            ' components throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.msMain = New System.Windows.Forms.MenuStrip()
        Me.tsmiFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiOpenWorkFolder = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsmiExit = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiTool = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiConfig = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiHelp = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiVersionInfo = New System.Windows.Forms.ToolStripMenuItem()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtSourceFilePath = New System.Windows.Forms.TextBox()
        Me.btnSourceFileBrowse = New System.Windows.Forms.Button()
        Me.btnStart = New System.Windows.Forms.Button()
        Me.btnWorkFolderBrowse = New System.Windows.Forms.Button()
        Me.txtWorkFolder = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.btnFfmpegPathBrowse = New System.Windows.Forms.Button()
        Me.txtFfmpegPath = New System.Windows.Forms.TextBox()
        Me.lblFfmpegPath = New System.Windows.Forms.Label()
        Me.ssMain = New System.Windows.Forms.StatusStrip()
        Me.tsslMessage = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tsslProcessTime = New System.Windows.Forms.ToolStripStatusLabel()
        Me.btnAbort = New System.Windows.Forms.Button()
        Me.cbVideoResolutionChange = New System.Windows.Forms.CheckBox()
        Me.cbVideoResolution = New System.Windows.Forms.ComboBox()
        Me.txtLog = New System.Windows.Forms.TextBox()
        Me.cbAudioBitRate = New System.Windows.Forms.ComboBox()
        Me.cbAudioBitRateChange = New System.Windows.Forms.CheckBox()
        Me.cbVideoBitRateChange = New System.Windows.Forms.CheckBox()
        Me.cbVideoBitRate = New System.Windows.Forms.ComboBox()
        Me.cbAspectRatioKeep = New System.Windows.Forms.CheckBox()
        Me.tMain = New System.Windows.Forms.Timer(Me.components)
        Me.cbDeleteWorkFile = New System.Windows.Forms.CheckBox()
        Me.txtCrf = New System.Windows.Forms.TextBox()
        Me.cbCrfChange = New System.Windows.Forms.CheckBox()
        Me.cbVideoResolutionChangeExecFfmpeg = New System.Windows.Forms.CheckBox()
        Me.cbCommentImageMultiThread = New System.Windows.Forms.CheckBox()
        Me.msMain.SuspendLayout()
        Me.ssMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'msMain
        '
        Me.msMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiFile, Me.tsmiTool, Me.tsmiHelp})
        Me.msMain.Location = New System.Drawing.Point(0, 0)
        Me.msMain.Name = "msMain"
        Me.msMain.Size = New System.Drawing.Size(502, 24)
        Me.msMain.TabIndex = 0
        Me.msMain.Text = "メニュー"
        '
        'tsmiFile
        '
        Me.tsmiFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiOpenWorkFolder, Me.ToolStripSeparator1, Me.tsmiExit})
        Me.tsmiFile.Name = "tsmiFile"
        Me.tsmiFile.Size = New System.Drawing.Size(53, 20)
        Me.tsmiFile.Text = "ファイル"
        '
        'tsmiOpenWorkFolder
        '
        Me.tsmiOpenWorkFolder.Name = "tsmiOpenWorkFolder"
        Me.tsmiOpenWorkFolder.Size = New System.Drawing.Size(161, 22)
        Me.tsmiOpenWorkFolder.Text = "作業フォルダを開く"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(158, 6)
        '
        'tsmiExit
        '
        Me.tsmiExit.Name = "tsmiExit"
        Me.tsmiExit.Size = New System.Drawing.Size(161, 22)
        Me.tsmiExit.Text = "終了"
        '
        'tsmiTool
        '
        Me.tsmiTool.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiConfig})
        Me.tsmiTool.Name = "tsmiTool"
        Me.tsmiTool.Size = New System.Drawing.Size(46, 20)
        Me.tsmiTool.Text = "ツール"
        '
        'tsmiConfig
        '
        Me.tsmiConfig.Name = "tsmiConfig"
        Me.tsmiConfig.Size = New System.Drawing.Size(98, 22)
        Me.tsmiConfig.Text = "設定"
        '
        'tsmiHelp
        '
        Me.tsmiHelp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiVersionInfo})
        Me.tsmiHelp.Name = "tsmiHelp"
        Me.tsmiHelp.Size = New System.Drawing.Size(48, 20)
        Me.tsmiHelp.Text = "ヘルプ"
        '
        'tsmiVersionInfo
        '
        Me.tsmiVersionInfo.Name = "tsmiVersionInfo"
        Me.tsmiVersionInfo.Size = New System.Drawing.Size(142, 22)
        Me.tsmiVersionInfo.Text = "バージョン情報"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 47)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(63, 12)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "動画ファイル"
        '
        'txtSourceFilePath
        '
        Me.txtSourceFilePath.Location = New System.Drawing.Point(81, 44)
        Me.txtSourceFilePath.Name = "txtSourceFilePath"
        Me.txtSourceFilePath.Size = New System.Drawing.Size(322, 19)
        Me.txtSourceFilePath.TabIndex = 2
        '
        'btnSourceFileBrowse
        '
        Me.btnSourceFileBrowse.Location = New System.Drawing.Point(409, 42)
        Me.btnSourceFileBrowse.Name = "btnSourceFileBrowse"
        Me.btnSourceFileBrowse.Size = New System.Drawing.Size(75, 23)
        Me.btnSourceFileBrowse.TabIndex = 3
        Me.btnSourceFileBrowse.Text = "参照"
        Me.btnSourceFileBrowse.UseVisualStyleBackColor = True
        '
        'btnStart
        '
        Me.btnStart.Location = New System.Drawing.Point(326, 230)
        Me.btnStart.Name = "btnStart"
        Me.btnStart.Size = New System.Drawing.Size(75, 23)
        Me.btnStart.TabIndex = 23
        Me.btnStart.Text = "合成開始"
        Me.btnStart.UseVisualStyleBackColor = True
        '
        'btnWorkFolderBrowse
        '
        Me.btnWorkFolderBrowse.Location = New System.Drawing.Point(409, 67)
        Me.btnWorkFolderBrowse.Name = "btnWorkFolderBrowse"
        Me.btnWorkFolderBrowse.Size = New System.Drawing.Size(75, 23)
        Me.btnWorkFolderBrowse.TabIndex = 7
        Me.btnWorkFolderBrowse.Text = "参照"
        Me.btnWorkFolderBrowse.UseVisualStyleBackColor = True
        '
        'txtWorkFolder
        '
        Me.txtWorkFolder.Location = New System.Drawing.Point(81, 69)
        Me.txtWorkFolder.Name = "txtWorkFolder"
        Me.txtWorkFolder.Size = New System.Drawing.Size(322, 19)
        Me.txtWorkFolder.TabIndex = 6
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 72)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(64, 12)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "作業フォルダ"
        '
        'btnFfmpegPathBrowse
        '
        Me.btnFfmpegPathBrowse.Location = New System.Drawing.Point(409, 92)
        Me.btnFfmpegPathBrowse.Name = "btnFfmpegPathBrowse"
        Me.btnFfmpegPathBrowse.Size = New System.Drawing.Size(75, 23)
        Me.btnFfmpegPathBrowse.TabIndex = 10
        Me.btnFfmpegPathBrowse.Text = "参照"
        Me.btnFfmpegPathBrowse.UseVisualStyleBackColor = True
        '
        'txtFfmpegPath
        '
        Me.txtFfmpegPath.Location = New System.Drawing.Point(81, 94)
        Me.txtFfmpegPath.Name = "txtFfmpegPath"
        Me.txtFfmpegPath.Size = New System.Drawing.Size(322, 19)
        Me.txtFfmpegPath.TabIndex = 9
        '
        'lblFfmpegPath
        '
        Me.lblFfmpegPath.AutoSize = True
        Me.lblFfmpegPath.Location = New System.Drawing.Point(12, 97)
        Me.lblFfmpegPath.Name = "lblFfmpegPath"
        Me.lblFfmpegPath.Size = New System.Drawing.Size(40, 12)
        Me.lblFfmpegPath.TabIndex = 8
        Me.lblFfmpegPath.Text = "ffmepg"
        '
        'ssMain
        '
        Me.ssMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsslMessage, Me.tsslProcessTime})
        Me.ssMain.Location = New System.Drawing.Point(0, 424)
        Me.ssMain.Name = "ssMain"
        Me.ssMain.Size = New System.Drawing.Size(502, 22)
        Me.ssMain.TabIndex = 21
        Me.ssMain.Text = "StatusStrip1"
        '
        'tsslMessage
        '
        Me.tsslMessage.Name = "tsslMessage"
        Me.tsslMessage.Size = New System.Drawing.Size(0, 17)
        '
        'tsslProcessTime
        '
        Me.tsslProcessTime.Name = "tsslProcessTime"
        Me.tsslProcessTime.Size = New System.Drawing.Size(0, 17)
        '
        'btnAbort
        '
        Me.btnAbort.Location = New System.Drawing.Point(407, 230)
        Me.btnAbort.Name = "btnAbort"
        Me.btnAbort.Size = New System.Drawing.Size(75, 23)
        Me.btnAbort.TabIndex = 24
        Me.btnAbort.Text = "中止"
        Me.btnAbort.UseVisualStyleBackColor = True
        '
        'cbVideoResolutionChange
        '
        Me.cbVideoResolutionChange.AutoSize = True
        Me.cbVideoResolutionChange.Location = New System.Drawing.Point(14, 123)
        Me.cbVideoResolutionChange.Name = "cbVideoResolutionChange"
        Me.cbVideoResolutionChange.Size = New System.Drawing.Size(108, 16)
        Me.cbVideoResolutionChange.TabIndex = 11
        Me.cbVideoResolutionChange.Text = "映像解像度変更"
        Me.cbVideoResolutionChange.UseVisualStyleBackColor = True
        '
        'cbVideoResolution
        '
        Me.cbVideoResolution.FormattingEnabled = True
        Me.cbVideoResolution.Location = New System.Drawing.Point(142, 119)
        Me.cbVideoResolution.Name = "cbVideoResolution"
        Me.cbVideoResolution.Size = New System.Drawing.Size(121, 20)
        Me.cbVideoResolution.TabIndex = 12
        '
        'txtLog
        '
        Me.txtLog.Location = New System.Drawing.Point(12, 259)
        Me.txtLog.Multiline = True
        Me.txtLog.Name = "txtLog"
        Me.txtLog.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtLog.Size = New System.Drawing.Size(470, 154)
        Me.txtLog.TabIndex = 25
        '
        'cbAudioBitRate
        '
        Me.cbAudioBitRate.FormattingEnabled = True
        Me.cbAudioBitRate.Location = New System.Drawing.Point(142, 164)
        Me.cbAudioBitRate.Name = "cbAudioBitRate"
        Me.cbAudioBitRate.Size = New System.Drawing.Size(121, 20)
        Me.cbAudioBitRate.TabIndex = 18
        '
        'cbAudioBitRateChange
        '
        Me.cbAudioBitRateChange.AutoSize = True
        Me.cbAudioBitRateChange.Location = New System.Drawing.Point(14, 167)
        Me.cbAudioBitRateChange.Name = "cbAudioBitRateChange"
        Me.cbAudioBitRateChange.Size = New System.Drawing.Size(122, 16)
        Me.cbAudioBitRateChange.TabIndex = 17
        Me.cbAudioBitRateChange.Text = "音声ビットレート変更"
        Me.cbAudioBitRateChange.UseVisualStyleBackColor = True
        '
        'cbVideoBitRateChange
        '
        Me.cbVideoBitRateChange.AutoSize = True
        Me.cbVideoBitRateChange.Location = New System.Drawing.Point(14, 145)
        Me.cbVideoBitRateChange.Name = "cbVideoBitRateChange"
        Me.cbVideoBitRateChange.Size = New System.Drawing.Size(122, 16)
        Me.cbVideoBitRateChange.TabIndex = 15
        Me.cbVideoBitRateChange.Text = "映像ビットレート変更"
        Me.cbVideoBitRateChange.UseVisualStyleBackColor = True
        '
        'cbVideoBitRate
        '
        Me.cbVideoBitRate.FormattingEnabled = True
        Me.cbVideoBitRate.Location = New System.Drawing.Point(142, 141)
        Me.cbVideoBitRate.Name = "cbVideoBitRate"
        Me.cbVideoBitRate.Size = New System.Drawing.Size(121, 20)
        Me.cbVideoBitRate.TabIndex = 16
        '
        'cbAspectRatioKeep
        '
        Me.cbAspectRatioKeep.AutoSize = True
        Me.cbAspectRatioKeep.Location = New System.Drawing.Point(269, 123)
        Me.cbAspectRatioKeep.Name = "cbAspectRatioKeep"
        Me.cbAspectRatioKeep.Size = New System.Drawing.Size(104, 16)
        Me.cbAspectRatioKeep.TabIndex = 13
        Me.cbAspectRatioKeep.Text = "アスペクト比維持"
        Me.cbAspectRatioKeep.UseVisualStyleBackColor = True
        '
        'tMain
        '
        Me.tMain.Enabled = True
        Me.tMain.Interval = 1000
        '
        'cbDeleteWorkFile
        '
        Me.cbDeleteWorkFile.AutoSize = True
        Me.cbDeleteWorkFile.Location = New System.Drawing.Point(14, 215)
        Me.cbDeleteWorkFile.Name = "cbDeleteWorkFile"
        Me.cbDeleteWorkFile.Size = New System.Drawing.Size(234, 16)
        Me.cbDeleteWorkFile.TabIndex = 21
        Me.cbDeleteWorkFile.Text = "中間ファイルを削除（作業フォルダ容量節約）"
        Me.cbDeleteWorkFile.UseVisualStyleBackColor = True
        '
        'txtCrf
        '
        Me.txtCrf.Location = New System.Drawing.Point(142, 189)
        Me.txtCrf.Name = "txtCrf"
        Me.txtCrf.Size = New System.Drawing.Size(47, 19)
        Me.txtCrf.TabIndex = 20
        '
        'cbCrfChange
        '
        Me.cbCrfChange.AutoSize = True
        Me.cbCrfChange.Location = New System.Drawing.Point(14, 192)
        Me.cbCrfChange.Name = "cbCrfChange"
        Me.cbCrfChange.Size = New System.Drawing.Size(94, 16)
        Me.cbCrfChange.TabIndex = 19
        Me.cbCrfChange.Text = "品質(crf)変更"
        Me.cbCrfChange.UseVisualStyleBackColor = True
        '
        'cbVideoResolutionChangeExecFfmpeg
        '
        Me.cbVideoResolutionChangeExecFfmpeg.AutoSize = True
        Me.cbVideoResolutionChangeExecFfmpeg.Location = New System.Drawing.Point(379, 123)
        Me.cbVideoResolutionChangeExecFfmpeg.Name = "cbVideoResolutionChangeExecFfmpeg"
        Me.cbVideoResolutionChangeExecFfmpeg.Size = New System.Drawing.Size(88, 16)
        Me.cbVideoResolutionChangeExecFfmpeg.TabIndex = 14
        Me.cbVideoResolutionChangeExecFfmpeg.Text = "ffmpegで行う"
        Me.cbVideoResolutionChangeExecFfmpeg.UseVisualStyleBackColor = True
        '
        'cbCommentImageMultiThread
        '
        Me.cbCommentImageMultiThread.AutoSize = True
        Me.cbCommentImageMultiThread.Location = New System.Drawing.Point(14, 237)
        Me.cbCommentImageMultiThread.Name = "cbCommentImageMultiThread"
        Me.cbCommentImageMultiThread.Size = New System.Drawing.Size(186, 16)
        Me.cbCommentImageMultiThread.TabIndex = 22
        Me.cbCommentImageMultiThread.Text = "コメント画像をマルチスレッドで生成"
        Me.cbCommentImageMultiThread.UseVisualStyleBackColor = True
        '
        'frmMain
        '
        Me.AllowDrop = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(502, 446)
        Me.Controls.Add(Me.cbCommentImageMultiThread)
        Me.Controls.Add(Me.cbVideoResolutionChangeExecFfmpeg)
        Me.Controls.Add(Me.cbCrfChange)
        Me.Controls.Add(Me.txtCrf)
        Me.Controls.Add(Me.cbDeleteWorkFile)
        Me.Controls.Add(Me.cbAspectRatioKeep)
        Me.Controls.Add(Me.cbVideoBitRateChange)
        Me.Controls.Add(Me.cbVideoBitRate)
        Me.Controls.Add(Me.cbAudioBitRateChange)
        Me.Controls.Add(Me.cbAudioBitRate)
        Me.Controls.Add(Me.txtLog)
        Me.Controls.Add(Me.cbVideoResolution)
        Me.Controls.Add(Me.cbVideoResolutionChange)
        Me.Controls.Add(Me.btnAbort)
        Me.Controls.Add(Me.ssMain)
        Me.Controls.Add(Me.btnFfmpegPathBrowse)
        Me.Controls.Add(Me.txtFfmpegPath)
        Me.Controls.Add(Me.lblFfmpegPath)
        Me.Controls.Add(Me.btnWorkFolderBrowse)
        Me.Controls.Add(Me.txtWorkFolder)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.btnStart)
        Me.Controls.Add(Me.btnSourceFileBrowse)
        Me.Controls.Add(Me.txtSourceFilePath)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.msMain)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.msMain
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "commein"
        Me.msMain.ResumeLayout(False)
        Me.msMain.PerformLayout()
        Me.ssMain.ResumeLayout(False)
        Me.ssMain.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
