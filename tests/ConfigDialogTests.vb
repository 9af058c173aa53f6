''' <summary>
''' Fills each numeric text box of frmConfig, checks the shadow radio button and sets a red default
''' colour, then raises the OK button's protected OnClick so the dialog's own click handler runs.
''' Checking rbKage changes the colour caption to 影の色 before OK is pressed. The results are read
''' back from clsCommon's shared fields: the typed seconds, frame rate and part count, DRAW_TYPE 1
''' for the shadow choice, and the label's background as the default colour.
''' </summary>
Public Class ConfigDialogTests

    ' The settings dialog, the part that runs without WPF: the shadow choice switches the
    ' captions, and OK stores every field in clsCommon.
    <Fact>
    Public Sub OkStoresTheTypedValuesInClsCommon()
        Using f As New frmConfig
            Dim values As New Dictionary(Of String, String) From {
                {"txtMsgShowTime", "4"}, {"txtFixCommentDisplayTime", "2.5"}, {"txtCommentRows", "10"},
                {"txtTopMargin", "1"}, {"txtBottomMargin", "2"}, {"txtCommentFuchi", "6"},
                {"txtCommentKageKyori", "3"}, {"txtFPS", "24"}, {"txtFontSizeRate", "80"},
                {"txtBigSmallFactor", "2"}, {"txtOpacity", "90"}, {"txtPartCommentCount", "600"}}
            For Each v In values
                Ctl(Of TextBox)(f, v.Key).Text = v.Value
            Next
            Ctl(Of RadioButton)(f, "rbKage").Checked = True
            Assert.Equal("影の色", Ctl(Of Label)(f, "lblColorCaption").Text)
            Ctl(Of Label)(f, "lblDefaultCommentColor").BackColor = Color.Red

            CallPrivate(Ctl(Of Button)(f, "btnOK"), "OnClick", EventArgs.Empty)

            Assert.Equal(DialogResult.OK, f.DialogResult)
            Assert.Equal(4.0, clsCommon.COMMENT_DISPLAY_TIME)
            Assert.Equal(2.5, clsCommon.FIX_COMMENT_DISPLAY_TIME)
            Assert.Equal(24, clsCommon.FPS)
            Assert.Equal(600, clsCommon.PART_COMMENT_COUNT)
            Assert.Equal(1, clsCommon.DRAW_TYPE)
            Assert.Equal(Color.Red.ToArgb, clsCommon.defaultColor.ToArgb)
        End Using
    End Sub
End Class
