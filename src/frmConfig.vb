''' <summary>
''' Edits the shared comment-display settings held as fields of clsCommon. Load copies each field
''' into a control, and btnOK_Click copies the controls back, converting text box contents as it
''' goes. Colours live in the BackColor of preview labels, which the colour buttons change through a
''' ColorDialog and btnOK_Click reads back. Font and weight combo boxes are filled in Load and
''' preselected by exact string match, so a stored name absent from the list leaves the box
''' unselected and the stored value untouched on OK. The caller learns the outcome from
''' DialogResult, and the open tab is kept between openings in clsCommon.configTabIndex.
''' </summary>
Public Class frmConfig

    ''' <summary>
    ''' Writes every control back into clsCommon in a fixed order inside one Try, so the first
    ''' assignment that throws stops the rest; fields written before it keep their new values,
    ''' nothing is restored, and the form stays open.
    ''' </summary>
    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Try
            '入力チェック
            clsCommon.COMMENT_DISPLAY_TIME = Me.txtMsgShowTime.Text
            clsCommon.FIX_COMMENT_DISPLAY_TIME = Me.txtFixCommentDisplayTime.Text
            clsCommon.COMMENT_ROWS = Me.txtCommentRows.Text
            clsCommon.TOP_MARGIN = Me.txtTopMargin.Text
            clsCommon.BOTTOM_MARGIN = Me.txtBottomMargin.Text
            clsCommon.COMMENT_FUCHI = Me.txtCommentFuchi.Text
            clsCommon.COMMENT_FUCHI_BOKASHI = Me.cbCommentFuchiBokashi.Checked
            clsCommon.COMMENT_EDGING_STYLE = cbEdgingStyle.Checked
            clsCommon.COMMENT_KAGE_KYORI = Me.txtCommentKageKyori.Text
            clsCommon.FPS = Me.txtFPS.Text
            'デフォルトは使うフォントをちゃんと選択させる
            If Me.cbFont.SelectedIndex >= 0 Then
                ' SelectedIndex is -1 when nothing matched in Load and the user picked nothing,
                ' and in that case the stored font name is left as it was.
                clsCommon.COMMENT_FONT = Me.cbFont.Items(Me.cbFont.SelectedIndex).ToString
            End If
            'AAフォント
            If Me.cbAAFont.SelectedIndex >= 0 Then
                clsCommon.COMMENT_AA_FONT = Me.cbAAFont.Items(Me.cbAAFont.SelectedIndex).ToString
            End If
            'デフォルトは使うフォントの太さをちゃんと選択させる
            If Me.cbFontWeights.SelectedIndex >= 0 Then
                clsCommon.COMMENT_FONT_WEIGHT = Me.cbFontWeights.Items(Me.cbFontWeights.SelectedIndex).ToString
            End If
            'AAフォントの太さ
            If Me.cbAAFontWeights.SelectedIndex >= 0 Then
                clsCommon.COMMENT_AA_FONT_WEIGHT = Me.cbAAFontWeights.Items(Me.cbAAFontWeights.SelectedIndex).ToString
            End If
            clsCommon.COMMENT_FONT_ITALIC = Me.cbItalic.Checked
            clsCommon.COMMENT_AA_FONT_ITALIC = Me.cbAAItalic.Checked
            clsCommon.COMMENT_FONT_SIZE_RATE = Me.txtFontSizeRate.Text
            clsCommon.BIG_SMALL_FACTOR = Me.txtBigSmallFactor.Text
            ' The label's BackColor is the only place the chosen colour is kept while the dialog
            ' is open, so this reads whatever the colour button last set.
            clsCommon.defaultColor = Me.lblDefaultCommentColor.BackColor
            clsCommon.defaultColorRandom = Me.cbDefaultColorRandom.Checked
            clsCommon.ueShitaMSPGothic = Me.cbUeShitaMSPGothic.Checked
            clsCommon.COMMENT_ART_PRIORITY = cbCommentArtPriority.Checked
            clsCommon.applyNicoDefaultColor = Me.cbApplyNicoDefaultColor.Checked
            clsCommon.outlineColor = Me.lblOutlineColor.BackColor
            ' 0 means outline and 1 means shadow; if neither radio button is checked, DRAW_TYPE
            ' keeps its earlier value.
            If Me.rbFuchidori.Checked = True Then
                clsCommon.DRAW_TYPE = 0
            ElseIf Me.rbKage.Checked = True Then
                clsCommon.DRAW_TYPE = 1
            End If
            clsCommon.DRAW_COLOR_EMOJI = cbColorEmoji.Checked
            clsCommon.DRAW_CUSTOM_EMOJI = cbCustomEmoji.Checked
            clsCommon.BACK_PANEL = Me.cbBackPanel.Checked
            clsCommon.OPACITY = Me.txtOpacity.Text
            clsCommon.OPACITY_UP = Me.cbOpacityUp.Checked
            clsCommon.OPACITY_SCREEN = Me.cbOpacityScreen.Checked
            clsCommon.NICONICO_OPACITY_CANCEL = Me.cbNiconicoOpacityCancel.Checked
            clsCommon.userNameColor = Me.lblUserNameColor.BackColor
            clsCommon.memberNameColor = Me.lblMemberNameColor.BackColor
            clsCommon.USER_NAME_DISPLAY = Me.cbUserNameDisplay.Checked
            clsCommon.BADGE_IMAGE_DISPLAY = Me.cbBadgeImageDisplay.Checked
            clsCommon.applyNicoReplace = Me.cbApplyNicoReplace.Checked
            clsCommon.USER_ICON_DISPLAY = Me.cbUserIconDisplay.Checked
            clsCommon.PART_COMMENT_COUNT = Me.txtPartCommentCount.Text
            clsCommon.DANMAKU_MODE_NO_DISPLAY = Me.cbDanmakuModeNoDisplay.Checked
            ' Setting OK before Close lets the caller of ShowDialog tell a saved edit from Cancel;
            ' this line is reached only when no assignment above threw.
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        Catch ex As Exception
            ' Any exception from the assignments ends here with one generic message, without
            ' naming the field that failed.
            MsgBox("入力値に誤りがあります。", MsgBoxStyle.Critical, "エラー")
        End Try

    End Sub

    ''' <summary>
    ''' Nothing is written to clsCommon, but FormClosing still runs and saves the selected tab.
    ''' </summary>
    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Runs on every close, whether OK, Cancel or the window's close box, so the tab is remembered
    ''' in all three cases.
    ''' </summary>
    Private Sub frmConfig_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        '設定中のタブを保持しておく
        clsCommon.configTabIndex = Me.tcMain.SelectedIndex
    End Sub

    ''' <summary>
    ''' Fills the lists and copies each clsCommon field into its control; the font and weight lists
    ''' must be filled before the matching loops, since those loops search the items.
    ''' </summary>
    Private Sub frmConfig_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        '設定中のタブを復元する
        Me.tcMain.SelectedIndex = clsCommon.configTabIndex
        ' Starts from None so that only btnOK_Click or btnCancel_Click sets a definite result.
        Me.DialogResult = Windows.Forms.DialogResult.None
        'フォントの準備
        For Each ff As System.Windows.Media.FontFamily In System.Windows.Media.Fonts.SystemFontFamilies
            ' Each family adds one entry per language name it carries, so a family with both a
            ' Japanese and an English name appears twice, and both combo boxes get the same list.
            For Each font As System.Collections.Generic.KeyValuePair(Of System.Windows.Markup.XmlLanguage, String) In ff.FamilyNames
                Me.cbFont.Items.Add(font.Value)
                Me.cbAAFont.Items.Add(font.Value)
            Next
        Next
        '保存されているフォント名と一致するものをコンボボックスで選択する
        Dim vCount As Integer = Me.cbFont.Items.Count
        ' The loop does not stop at the first hit, so with duplicate names the last matching index
        ' wins; for items Arial, X, Arial and a stored "Arial", SelectedIndex ends at 2. With no
        ' match it stays -1.
        For i As Integer = 1 To vCount
            If Me.cbFont.Items(i - 1).ToString = clsCommon.COMMENT_FONT Then
                Me.cbFont.SelectedIndex = i - 1
            End If
        Next
        vCount = Me.cbAAFont.Items.Count
        For i As Integer = 1 To vCount
            If Me.cbAAFont.Items(i - 1).ToString = clsCommon.COMMENT_AA_FONT Then
                Me.cbAAFont.SelectedIndex = i - 1
            End If
        Next

        'フォントの太さは文字列で持つ
        Me.cbFontWeights.Items.Add(System.Windows.FontWeights.Thin.ToString)
        ' The ten named weights are stored as their ToString text, so COMMENT_FONT_WEIGHT must
        ' hold that same text to be found by the loop below.
        Me.cbFontWeights.Items.Add(System.Windows.FontWeights.ExtraLight.ToString)
        Me.cbFontWeights.Items.Add(System.Windows.FontWeights.Light.ToString)
        Me.cbFontWeights.Items.Add(System.Windows.FontWeights.Normal.ToString)
        Me.cbFontWeights.Items.Add(System.Windows.FontWeights.Medium.ToString)
        Me.cbFontWeights.Items.Add(System.Windows.FontWeights.DemiBold.ToString)
        Me.cbFontWeights.Items.Add(System.Windows.FontWeights.Bold.ToString)
        Me.cbFontWeights.Items.Add(System.Windows.FontWeights.ExtraBold.ToString)
        Me.cbFontWeights.Items.Add(System.Windows.FontWeights.Black.ToString)
        Me.cbFontWeights.Items.Add(System.Windows.FontWeights.ExtraBlack.ToString)
        '保存されているフォントの太さと一致するものをコンボボックスで選択する
        vCount = Me.cbFontWeights.Items.Count
        ' Same exact, case-sensitive string match as for fonts; a stored weight that is not one of
        ' these ten names leaves the box unselected.
        For i As Integer = 1 To vCount
            If Me.cbFontWeights.Items(i - 1).ToString = clsCommon.COMMENT_FONT_WEIGHT Then
                Me.cbFontWeights.SelectedIndex = i - 1
            End If
        Next
        'AAフォント
        Me.cbAAFontWeights.Items.Add(System.Windows.FontWeights.Thin.ToString)
        ' The AA weight list repeats the same ten names in the same order, so both boxes offer
        ' identical choices.
        Me.cbAAFontWeights.Items.Add(System.Windows.FontWeights.ExtraLight.ToString)
        Me.cbAAFontWeights.Items.Add(System.Windows.FontWeights.Light.ToString)
        Me.cbAAFontWeights.Items.Add(System.Windows.FontWeights.Normal.ToString)
        Me.cbAAFontWeights.Items.Add(System.Windows.FontWeights.Medium.ToString)
        Me.cbAAFontWeights.Items.Add(System.Windows.FontWeights.DemiBold.ToString)
        Me.cbAAFontWeights.Items.Add(System.Windows.FontWeights.Bold.ToString)
        Me.cbAAFontWeights.Items.Add(System.Windows.FontWeights.ExtraBold.ToString)
        Me.cbAAFontWeights.Items.Add(System.Windows.FontWeights.Black.ToString)
        Me.cbAAFontWeights.Items.Add(System.Windows.FontWeights.ExtraBlack.ToString)
        vCount = Me.cbAAFontWeights.Items.Count
        For i As Integer = 1 To vCount
            If Me.cbAAFontWeights.Items(i - 1).ToString = clsCommon.COMMENT_AA_FONT_WEIGHT Then
                Me.cbAAFontWeights.SelectedIndex = i - 1
            End If
        Next
        Me.cbItalic.Checked = clsCommon.COMMENT_FONT_ITALIC
        Me.cbAAItalic.Checked = clsCommon.COMMENT_AA_FONT_ITALIC
        Me.txtFontSizeRate.Text = clsCommon.COMMENT_FONT_SIZE_RATE
        Me.txtBigSmallFactor.Text = clsCommon.BIG_SMALL_FACTOR
        Me.txtMsgShowTime.Text = clsCommon.COMMENT_DISPLAY_TIME
        Me.txtFixCommentDisplayTime.Text = clsCommon.FIX_COMMENT_DISPLAY_TIME
        Me.txtCommentRows.Text = clsCommon.COMMENT_ROWS
        Me.txtTopMargin.Text = clsCommon.TOP_MARGIN
        Me.txtBottomMargin.Text = clsCommon.BOTTOM_MARGIN
        Me.txtCommentFuchi.Text = clsCommon.COMMENT_FUCHI
        Me.cbCommentFuchiBokashi.Checked = clsCommon.COMMENT_FUCHI_BOKASHI
        Me.cbEdgingStyle.Checked = clsCommon.COMMENT_EDGING_STYLE
        Me.txtCommentKageKyori.Text = clsCommon.COMMENT_KAGE_KYORI
        Me.txtFPS.Text = clsCommon.FPS
        Me.lblDefaultCommentColor.BackColor = clsCommon.defaultColor
        Me.cbDefaultColorRandom.Checked = clsCommon.defaultColorRandom
        Me.cbUeShitaMSPGothic.Checked = clsCommon.ueShitaMSPGothic
        Me.cbCommentArtPriority.Checked = clsCommon.COMMENT_ART_PRIORITY
        Me.cbApplyNicoDefaultColor.Checked = clsCommon.applyNicoDefaultColor
        Me.lblOutlineColor.BackColor = clsCommon.outlineColor
        ' A DRAW_TYPE other than 0 or 1 checks neither button, and then btnOK_Click leaves
        ' DRAW_TYPE unchanged.
        If clsCommon.DRAW_TYPE = 0 Then
            Me.rbFuchidori.Checked = True
        ElseIf clsCommon.DRAW_TYPE = 1 Then
            Me.rbKage.Checked = True
        End If
        Me.cbColorEmoji.Checked = clsCommon.DRAW_COLOR_EMOJI
        Me.cbCustomEmoji.Checked = clsCommon.DRAW_CUSTOM_EMOJI
        Me.cbBackPanel.Checked = clsCommon.BACK_PANEL
        Me.txtOpacity.Text = clsCommon.OPACITY
        Me.cbOpacityUp.Checked = clsCommon.OPACITY_UP
        Me.cbOpacityScreen.Checked = clsCommon.OPACITY_SCREEN
        Me.cbNiconicoOpacityCancel.Checked = clsCommon.NICONICO_OPACITY_CANCEL
        Me.lblUserNameColor.BackColor = clsCommon.userNameColor
        Me.lblMemberNameColor.BackColor = clsCommon.memberNameColor
        Me.cbUserNameDisplay.Checked = clsCommon.USER_NAME_DISPLAY
        Me.cbBadgeImageDisplay.Checked = clsCommon.BADGE_IMAGE_DISPLAY
        Me.cbApplyNicoReplace.Checked = clsCommon.applyNicoReplace
        Me.cbUserIconDisplay.Checked = clsCommon.USER_ICON_DISPLAY
        Me.txtPartCommentCount.Text = clsCommon.PART_COMMENT_COUNT
        Me.cbDanmakuModeNoDisplay.Checked = clsCommon.DANMAKU_MODE_NO_DISPLAY
    End Sub

    ''' <summary>
    ''' The dialog opens on the label's current colour; Cancel leaves the label, and so the colour
    ''' saved on OK, unchanged.
    ''' </summary>
    Private Sub btnDefaultCommentColor_Click(sender As Object, e As EventArgs) Handles btnDefaultColor.Click
        Dim colorDialog As New System.Windows.Forms.ColorDialog()
        colorDialog.Color = Me.lblDefaultCommentColor.BackColor
        If colorDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            Me.lblDefaultCommentColor.BackColor = colorDialog.Color
        End If
    End Sub

    Private Sub btnOutlineColor_Click(sender As Object, e As EventArgs) Handles btnOutlineColor.Click
        Dim colorDialog As New System.Windows.Forms.ColorDialog()
        colorDialog.Color = Me.lblOutlineColor.BackColor
        If colorDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            Me.lblOutlineColor.BackColor = colorDialog.Color
        End If
    End Sub

    ''' <summary>
    ''' Only acts when this button becomes checked, because CheckedChanged also fires when it is
    ''' unchecked; Load checking the button can run this and relabel the shared colour and thickness
    ''' captions.
    ''' </summary>
    Private Sub rbFuchidori_CheckedChanged(sender As Object, e As EventArgs) Handles rbFuchidori.CheckedChanged
        If Me.rbFuchidori.Checked = True Then
            Me.lblColorCaption.Text = "縁取りの色"
            Me.lblThickness.Text = "縁取りの太さ"
        End If
    End Sub

    ''' <summary>
    ''' Reuses the outline controls for the shadow, so the same colour and thickness fields are only
    ''' relabelled here.
    ''' </summary>
    Private Sub rbKage_CheckedChanged(sender As Object, e As EventArgs) Handles rbKage.CheckedChanged
        '影付きを選択した時
        If Me.rbKage.Checked = True Then
            Me.lblColorCaption.Text = "影の色"
            Me.lblThickness.Text = "影のぼかし度"
        End If
    End Sub

    ''' <summary>
    ''' Same pattern as the other colour buttons: the label keeps the colour until btnOK_Click
    ''' stores it in userNameColor.
    ''' </summary>
    Private Sub btnUserNameColor_Click(sender As Object, e As EventArgs) Handles btnUserNameColor.Click
        Dim colorDialog As New System.Windows.Forms.ColorDialog()
        colorDialog.Color = Me.lblUserNameColor.BackColor
        If colorDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            Me.lblUserNameColor.BackColor = colorDialog.Color
        End If
    End Sub

    ''' <summary>
    ''' The chosen colour is held on lblMemberNameColor and reaches clsCommon.memberNameColor only
    ''' when OK succeeds.
    ''' </summary>
    Private Sub btnMemberNameColor_Click(sender As Object, e As EventArgs) Handles btnMemberNameColor.Click
        Dim colorDialog As New System.Windows.Forms.ColorDialog()
        colorDialog.Color = Me.lblMemberNameColor.BackColor
        If colorDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            Me.lblMemberNameColor.BackColor = colorDialog.Color
        End If
    End Sub
End Class
