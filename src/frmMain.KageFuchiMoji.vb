' Renders chat comments into frozen WPF bitmaps and later draws those cached bitmaps at a given
' position. Each ...DrawThread method first resolves color and size. It then builds FormattedText
' for the message, with an optional nickname prefix, and looks for an optional user icon. It
' composes the layers on DrawingVisuals and stores the resulting RenderTargetBitmap and its pixel
' size in comment.imgSrc, width and height, clearing comment.bDrawing on exit. kageMoji and
' fuchiMoji only blit that cached image, so they draw nothing until the matching thread method has
' stored one, and adjustCommentSize rescales a rendered image when the comment's flags call for a
' narrower size.
Imports System
Imports System.Threading
Imports System.IO
Imports System.Xml.Serialization
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Interop
Imports System.Windows.Threading
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Runtime.Serialization.Json

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Shrinks a rendered comment image. For isPerm or isBSP comments wider than windowWidth, it
    ''' scales both sides by windowWidth / width and keeps the aspect ratio: width 1000, height 50
    ''' and windowWidth 800 give 800 by 40. For isDoubleResize it divides only the width by 1.2 (600
    ''' becomes 500), squeezing the image horizontally. The comment's width and height are updated
    ''' as a side effect, and imgSrc is returned as is when no rule applied.
    ''' </summary>
    Private Function adjustCommentSize(comment As clsComment, imgSrc As RenderTargetBitmap) As RenderTargetBitmap

        Dim adjusted As Boolean = False

        If comment.isPerm OrElse comment.isBSP Then

            If comment.windowWidth < comment.width Then
                ' Height must be scaled before width is overwritten, because the ratio reads the
                ' original width.
                comment.height = comment.height * (comment.windowWidth / comment.width)
                comment.width = comment.windowWidth
                adjusted = True
            End If

        ElseIf comment.isDoubleResize Then

            comment.width = comment.width / 1.2
            adjusted = True

        End If

        ' Redraws the source into a new bitmap of the new size; DrawImage stretches it to fill the
        ' whole target rectangle, and Freeze lets the result be shared across threads.
        If adjusted Then

            Dim drawingVisual As New DrawingVisual()
            Dim drawingContext As DrawingContext = drawingVisual.RenderOpen()
            Dim rtb = New RenderTargetBitmap(comment.width, comment.height, 96.0, 96.0, PixelFormats.Pbgra32)
            drawingContext.DrawImage(imgSrc, New Rect(0, 0, rtb.Width, rtb.Height))
            drawingContext.Close()
            rtb.Render(drawingVisual)
            rtb.Freeze()

            Return rtb

        Else

            Return imgSrc

        End If

    End Function

    ''' <summary>
    ''' Blits the cached bitmap at (x, y) using the stored width and height, and returns quietly
    ''' while imgSrc is still Nothing.
    ''' </summary>
    Private Sub kageMoji(drawingContext As DrawingContext, x As Double, y As Double, ByRef comment As clsComment)

        If comment.imgSrc Is Nothing Then Return

        drawingContext.DrawImage(comment.imgSrc, New Rect(x, y, comment.width, comment.height))

    End Sub

    ''' <summary>
    ''' Builds the bitmap that kageMoji draws: a blurred copy of the text, offset right and down by
    ''' kageDistance, lies under a sharp foreground copy placed at the origin. The backgrounds and
    ''' the blurred copy go on drawingVisual, which carries the BlurEffect. The icon, the optional
    ''' edge copy, the foreground and the nickname go on a second visual with no effect, rendered on
    ''' top. Any exception leaves comment.imgSrc as it was, and bDrawing is reset in Finally on
    ''' every path.
    ''' </summary>
    Private Sub kageMojiDrawThread(comment As clsComment)

        Try

            ' These calls run before any FormattedText is built, since the brushes, font size and
            ' row count below all read fields of comment.
            getCommentColor(comment, False)

            getCommentSize(comment)

            Dim outLineColor As Color
            ' When the comment color and the shared outline color are both pure black, a light
            ' gray (192) is used instead, so the blurred copy is not black under black text.
            If comment.colorRGB.R = 0 And comment.colorRGB.G = 0 And comment.colorRGB.B = 0 And clsCommon.outlineColor.R = 0 And clsCommon.outlineColor.G = 0 And clsCommon.outlineColor.B = 0 Then
                outLineColor = Color.FromArgb(255, 192, 192, 192)
            Else
                outLineColor = Color.FromArgb(255, clsCommon.outlineColor.R, clsCommon.outlineColor.G, clsCommon.outlineColor.B)
            End If

            Dim strMessage As String = comment.comment

            Dim formattedTextNickName As FormattedText = Nothing

            ' The nickname is prepended to the message and also built as its own FormattedText in
            ' userNameColor; both are later drawn from the same origin, so the nickname overlays
            ' the first characters of the message. A missing entry or an empty name leaves the
            ' message unchanged.
            If clsCommon.USER_NAME_DISPLAY OrElse comment.isSuperChat OrElse comment.isNewSponsor OrElse comment.isModerator OrElse comment.isOwner OrElse comment.isVerified Then
                If clsCommon.nickNameList.ContainsKey(comment.userId) Then
                    Dim strName As String = clsCommon.nickNameList(comment.userId)
                    If strName IsNot Nothing AndAlso strName.Length > 0 Then

                        strMessage = strName + strMessage

                        formattedTextNickName = New FormattedText(
                            strName,
                            CultureInfo.CurrentCulture,
                            FlowDirection.LeftToRight,
                            New Typeface(New FontFamily(getDrawFont(comment)), getDrawFontStyle(comment), getDrawFontBold(comment), FontStretches.Normal),
                            comment.fontSize,
                            New SolidColorBrush(Color.FromArgb(clsCommon.userNameColor.A, clsCommon.userNameColor.R, clsCommon.userNameColor.G, clsCommon.userNameColor.B)))

                    End If
                End If
            End If

            Dim formattedText As FormattedText
            Dim formattedTextForeground As FormattedText
            ' Super chat and new sponsor comments use fixed black under white; all others use the
            ' outline color under the comment's own color, including its alpha.
            If comment.isSuperChat OrElse comment.isNewSponsor Then

                formattedText = New FormattedText(
                    strMessage,
                    CultureInfo.CurrentCulture,
                    FlowDirection.LeftToRight,
                    New Typeface(New FontFamily(getDrawFont(comment)), getDrawFontStyle(comment), getDrawFontBold(comment), FontStretches.Normal),
                    comment.fontSize,
                    New SolidColorBrush(Colors.Black))

                formattedTextForeground = New FormattedText(
                    strMessage,
                    CultureInfo.CurrentCulture,
                    FlowDirection.LeftToRight,
                    New Typeface(New FontFamily(getDrawFont(comment)), getDrawFontStyle(comment), getDrawFontBold(comment), FontStretches.Normal),
                    comment.fontSize,
                    New SolidColorBrush(Colors.White))

            Else

                formattedText = New FormattedText(
                    strMessage,
                    CultureInfo.CurrentCulture,
                    FlowDirection.LeftToRight,
                    New Typeface(New FontFamily(getDrawFont(comment)), getDrawFontStyle(comment), getDrawFontBold(comment), FontStretches.Normal),
                    comment.fontSize,
                    New SolidColorBrush(outLineColor))

                formattedTextForeground = New FormattedText(
                    strMessage,
                    CultureInfo.CurrentCulture,
                    FlowDirection.LeftToRight,
                    New Typeface(New FontFamily(getDrawFont(comment)), getDrawFontStyle(comment), getDrawFontBold(comment), FontStretches.Normal),
                    comment.fontSize,
                    New SolidColorBrush(Color.FromArgb(comment.colorRGB.A, comment.colorRGB.R, comment.colorRGB.G, comment.colorRGB.B)))

            End If

            ' Both distances scale linearly with commentDrawHeight against a 1080 base, e.g.
            ' COMMENT_KAGE_KYORI 4 at a draw height of 540 gives 2.
            Dim kageDistance As Double = clsCommon.COMMENT_KAGE_KYORI * commentDrawHeight / 1080.0R
            Dim fuchiDistance As Double = clsCommon.COMMENT_FUCHI * commentDrawHeight / 1080.0R

            Dim imgSize As Double = 0
            Dim bmpImage As BitmapImage = Nothing

            ' Icon sources are tried in order: Base64 data on the comment, then the per-user
            ' cached file, then the YouTube cached file, which runs afterwards and replaces
            ' bmpImage when it loads. imgSize is the icon's square side and also the horizontal
            ' shift of every text layer and panel; any load failure sets it back to 0 so no empty
            ' gap is reserved.
            If clsCommon.USER_ICON_DISPLAY Then

                If comment.userIconBase64 IsNot Nothing AndAlso comment.userIconBase64.Length > 0 Then

                    ' The icon is one text line tall plus the offset, e.g. text height 60 over 2
                    ' rows with kageDistance 2 gives 32.
                    imgSize = formattedTextForeground.Height / comment.rows + kageDistance

                    Try

                        bmpImage = Base64ToImage(comment.userIconBase64)

                    Catch ex As Exception

                        imgSize = 0
                        bmpImage = Nothing

                    End Try

                Else

                    If Not comment.is184 Then

                        ' Cached icons are split into subfolders named after the last character of
                        ' userId, e.g. user "abc7" maps to <appFileName>_usericon\7\abc7.jpg.
                        Dim strConfDir As String = clsCommon.CONFIG_FOLDER + "\" + clsCommon.appFileName + "_usericon"

                        strConfDir = strConfDir + "\" + Strings.Right(comment.userId, 1)

                        If IO.File.Exists(strConfDir + "\" + comment.userId + ".jpg") Then

                            imgSize = formattedTextForeground.Height / comment.rows + kageDistance

                            Try

                                bmpImage = New BitmapImage(New Uri(strConfDir + "\" + comment.userId + ".jpg", UriKind.Absolute))

                                Dim loopCnt As Integer = 0
                                ' Polls at most about 1000 times with 1 ms sleeps for the download
                                ' to finish, then continues with the image in whatever state it
                                ' has reached.
                                While bmpImage.IsDownloading

                                    Thread.Sleep(1)
                                    loopCnt += 1

                                    If loopCnt > 1000 Then Exit While
                                End While

                            Catch ex As Exception

                                imgSize = 0
                                bmpImage = Nothing

                            End Try

                        Else

                            ' When the file is not cached yet, getUserIcon is called, but this
                            ' branch loads nothing in the current pass.
                            getUserIcon(comment)

                        End If

                    End If

                    If comment.youtubeIconUrl IsNot Nothing AndAlso comment.youtubeIconUrl.Length > 0 Then

                        ' Unlike the first cache, this folder is not split by the last character
                        ' of userId.
                        Dim strConfDir As String = clsCommon.CONFIG_FOLDER + "\" + clsCommon.appFileName + "_usericon_youtube"

                        strConfDir = strConfDir
                        If IO.File.Exists(strConfDir + "\" + comment.userId + ".jpg") Then

                            imgSize = formattedTextForeground.Height / comment.rows + kageDistance

                            Try

                                bmpImage = New BitmapImage(New Uri(strConfDir + "\" + comment.userId + ".jpg", UriKind.Absolute))

                                Dim loopCnt As Integer = 0
                                While bmpImage.IsDownloading

                                    Thread.Sleep(1)
                                    loopCnt += 1

                                    If loopCnt > 1000 Then Exit While
                                End While

                            Catch ex As Exception

                                imgSize = 0
                                bmpImage = Nothing

                            End Try

                        Else

                            ' getUserIconForYoutube is followed by a second existence check, so a
                            ' file that is present once it returns is loaded in this same pass.
                            getUserIconForYoutube(comment)

                            If IO.File.Exists(strConfDir + "\" + comment.userId + ".jpg") Then

                                imgSize = formattedTextForeground.Height / comment.rows + kageDistance

                                Try

                                    bmpImage = New BitmapImage(New Uri(strConfDir + "\" + comment.userId + ".jpg", UriKind.Absolute))

                                    Dim loopCnt As Integer = 0
                                    While bmpImage.IsDownloading

                                        Thread.Sleep(1)
                                        loopCnt += 1

                                        If loopCnt > 1000 Then Exit While
                                    End While

                                Catch ex As Exception

                                    imgSize = 0
                                    bmpImage = Nothing

                                End Try

                            End If

                        End If

                    End If

                End If

            End If

            ' drawingVisual receives the BlurEffect below, so everything drawn on it is blurred;
            ' drawingVisualForNickName stays sharp and is rendered over it.
            Dim drawingVisual As New DrawingVisual()
            Dim drawingContext As DrawingContext = drawingVisual.RenderOpen()
            Dim drawingVisualForNickName As New DrawingVisual()
            Dim drawingContextForNickName As DrawingContext = drawingVisualForNickName.RenderOpen()

            ' Background panels span the text plus kageDistance and start at imgSize, so they
            ' never cover the icon.
            If comment.isYoutubeCaption Then

                drawingContext.DrawRectangle(New SolidColorBrush(Color.FromArgb(64, 0, 0, 0)), Nothing, New Rect(0 + imgSize, 0, formattedTextForeground.WidthIncludingTrailingWhitespace + kageDistance, formattedTextForeground.Height + kageDistance))

            Else
                If clsCommon.BACK_PANEL Then

                    drawingContext.DrawRoundedRectangle(New SolidColorBrush(Color.FromArgb(128, comment.colorRGB.R / 2, comment.colorRGB.G / 2, comment.colorRGB.B / 2)), Nothing, New Rect(0 + imgSize, 0, formattedTextForeground.WidthIncludingTrailingWhitespace + kageDistance, formattedTextForeground.Height + kageDistance), 5, 5)

                End If

            End If

            ' Deleted comments get a vertical gradient from transparent at the top to half-opaque
            ' comment color at the bottom.
            If clsCommon.OWNER_DELETED_COMMENT_EFFECT AndAlso comment.isDeleted Then

                drawingContext.DrawRoundedRectangle(New LinearGradientBrush(Color.FromArgb(0, comment.colorRGB.R, comment.colorRGB.G, comment.colorRGB.B), Color.FromArgb(128, comment.colorRGB.R, comment.colorRGB.G, comment.colorRGB.B), 90), Nothing, New Rect(0 + imgSize, 0, formattedTextForeground.WidthIncludingTrailingWhitespace + kageDistance, formattedTextForeground.Height + kageDistance), 5, 5)

            End If

            ' Opacity is a percentage. A value under 100 pushes the same factor onto both contexts
            ' (50 becomes 0.5), and each push is matched by a Pop before its context closes.
            Dim commentOpacity = getCommentOpacity(comment)
            If commentOpacity < 100 Then
                drawingContext.PushOpacity(commentOpacity / 100)
                drawingContextForNickName.PushOpacity(commentOpacity / 100)
            End If

            ' These panels are drawn after the opacity push, so unlike the back panel above they
            ' fade with the comment.
            If comment.isBSP Then

                If comment.isSuperChat OrElse comment.isNewSponsor Then

                    drawingContext.DrawRectangle(New SolidColorBrush(Color.FromArgb(64, comment.colorRGB.R, comment.colorRGB.G, comment.colorRGB.B)), Nothing, New Rect(0 + imgSize, 0, formattedTextForeground.WidthIncludingTrailingWhitespace + kageDistance, formattedTextForeground.Height + kageDistance))
                    drawingContext.DrawRectangle(Nothing, New Pen(New SolidColorBrush(Color.FromArgb(64, comment.colorRGB.R / 2, comment.colorRGB.G / 2, comment.colorRGB.B / 2)), 1), New Rect(0 + imgSize, 0, formattedTextForeground.WidthIncludingTrailingWhitespace + kageDistance, formattedTextForeground.Height + kageDistance))

                Else

                    drawingContext.DrawRectangle(New SolidColorBrush(Color.FromArgb(192, 255, 255, 255)), Nothing, New Rect(0 + imgSize, 0, formattedTextForeground.WidthIncludingTrailingWhitespace + kageDistance, formattedTextForeground.Height + kageDistance))
                    drawingContext.DrawRectangle(Nothing, New Pen(New SolidColorBrush(Colors.DarkGray), 1), New Rect(0 + imgSize, 0, formattedTextForeground.WidthIncludingTrailingWhitespace + kageDistance, formattedTextForeground.Height + kageDistance))

                End If

            End If

            If comment.isVoteStart Then
                drawingContext.DrawRectangle(New SolidColorBrush(Color.FromArgb(32, 0, 0, 255)), Nothing, New Rect(0 + imgSize, 0, formattedTextForeground.WidthIncludingTrailingWhitespace + kageDistance, formattedTextForeground.Height + kageDistance))
                drawingContext.DrawRectangle(Nothing, New Pen(New SolidColorBrush(Colors.DarkGray), 1), New Rect(0 + imgSize, 0, formattedTextForeground.WidthIncludingTrailingWhitespace + kageDistance, formattedTextForeground.Height + kageDistance))
            End If

            ' The blur radius equals fuchiDistance, so the blur also scales with the draw height;
            ' a radius of 0 gives an unblurred offset copy.
            Dim myBlurEffect = New Effects.BlurEffect()
            myBlurEffect.Radius = fuchiDistance
            drawingVisual.Effect = myBlurEffect

            ' Drawn in formattedText's brush, black or the outline color, at the offset position;
            ' this is the only text on the blurred visual.
            drawingContext.DrawText(formattedText, New Point(kageDistance + imgSize, kageDistance))

            If commentOpacity < 100 Then
                drawingContext.Pop()
            End If

            ' The content of a DrawingContext is committed to its visual only when the context is
            ' closed, so this must happen before rendering.
            drawingContext.Close()
            drawingContext = Nothing

            If bmpImage IsNot Nothing Then
                ' The icon sits at the top-left corner of the sharp visual and inside the opacity
                ' push, so it fades together with the text.
                drawingContextForNickName.DrawImage(bmpImage, New Rect(0, 0, imgSize, imgSize))
            End If

            ' The edging copy is the back-colored text drawn one pixel up and left of the
            ' foreground on the sharp layer, giving a hard edge on that side.
            If clsCommon.COMMENT_EDGING_STYLE Then

                drawingContextForNickName.DrawText(formattedText, New Point(0 + imgSize - 1, -1))

            End If

            ' The foreground lands at (imgSize, 0), so the blurred layer at (imgSize +
            ' kageDistance, kageDistance) shows only below and to the right of it.
            drawingContextForNickName.DrawText(formattedTextForeground, New Point(0 + imgSize, 0))

            If formattedTextNickName IsNot Nothing Then

                drawingContextForNickName.DrawText(formattedTextNickName, New Point(0 + imgSize, 0))

            End If

            If commentOpacity < 100 Then
                drawingContextForNickName.Pop()
            End If

            drawingContextForNickName.Close()
            drawingContextForNickName = Nothing

            ' The size is the text width including trailing spaces plus kageDistance plus the icon
            ' width, by the text height plus kageDistance; e.g. 200 + 2 + 32 by 60 + 2 gives 234
            ' by 62. The blurred layer is rendered first and the sharp layer over it, and Freeze
            ' makes the bitmap usable from other threads.
            Dim rtb = New RenderTargetBitmap(formattedTextForeground.WidthIncludingTrailingWhitespace + kageDistance + imgSize, formattedTextForeground.Height + kageDistance, 96.0, 96.0, PixelFormats.Pbgra32)
            rtb.Render(drawingVisual)
            rtb.Render(drawingVisualForNickName)
            rtb.Freeze()
            comment.imgSrc = rtb
            ' Width and height come from the bitmap, so kageMoji and adjustCommentSize work in the
            ' rendered size.
            comment.width = rtb.Width
            comment.height = rtb.Height

            comment.imgSrc = rtb

        Catch ex As Exception

        Finally

            ' Runs after success and after any swallowed exception alike, so the flag is always
            ' cleared when this method exits.
            comment.bDrawing = False

        End Try

    End Sub

    ''' <summary>
    ''' Same blit as kageMoji, applied to bitmaps built by fuchiMojiDrawThread.
    ''' </summary>
    Private Sub fuchiMoji(drawingContext As DrawingContext, x As Double, y As Double, ByRef comment As clsComment)

        If comment.imgSrc Is Nothing Then Return

        drawingContext.DrawImage(comment.imgSrc, New Rect(x, y, comment.width, comment.height))

    End Sub

    ''' <summary>
    ''' Builds the bitmap that fuchiMoji draws: the text filled in its color over a stroke of the
    ''' outline color fuchiDistance thick, optionally over a blurred copy in the outline color. All
    ''' sharp parts go on drawingVisual, while the blurred copy goes on drawingVisualForFuchi, which
    ''' is rendered first. A single FormattedText serves for both the stroke geometry and the fill.
    ''' Any exception leaves imgSrc as it was, and bDrawing is reset in Finally.
    ''' </summary>
    Private Sub fuchiMojiDrawThread(comment As clsComment)

        Try

            getCommentColor(comment, False)

            getCommentSize(comment)

            Dim strMessage As String = comment.comment

            Dim formattedTextNickName As FormattedText = Nothing

            ' As in kageMojiDrawThread, the nickname is prepended to the message and also drawn
            ' separately from the same origin, overlaying the start of the message in
            ' userNameColor.
            If clsCommon.USER_NAME_DISPLAY OrElse comment.isSuperChat OrElse comment.isNewSponsor OrElse comment.isModerator OrElse comment.isOwner OrElse comment.isVerified Then
                If clsCommon.nickNameList.ContainsKey(comment.userId) Then
                    Dim strName As String = clsCommon.nickNameList(comment.userId)
                    If strName IsNot Nothing AndAlso strName.Length > 0 Then

                        strMessage = strName + strMessage

                        formattedTextNickName = New FormattedText(
                            strName,
                            CultureInfo.CurrentCulture,
                            FlowDirection.LeftToRight,
                            New Typeface(New FontFamily(getDrawFont(comment)), getDrawFontStyle(comment), getDrawFontBold(comment), FontStretches.Normal),
                            comment.fontSize,
                            New SolidColorBrush(Color.FromArgb(clsCommon.userNameColor.A, clsCommon.userNameColor.R, clsCommon.userNameColor.G, clsCommon.userNameColor.B)))

                    End If
                End If
            End If

            Dim formattedText As FormattedText
            ' Super chat and new sponsor text is always white; other text uses the comment color
            ' with its alpha.
            If comment.isSuperChat OrElse comment.isNewSponsor Then

                formattedText = New FormattedText(
                    strMessage,
                    CultureInfo.CurrentCulture,
                    FlowDirection.LeftToRight,
                    New Typeface(New FontFamily(getDrawFont(comment)), getDrawFontStyle(comment), getDrawFontBold(comment), FontStretches.Normal),
                    comment.fontSize,
                    New SolidColorBrush(Colors.White))

            Else

                formattedText = New FormattedText(
                    strMessage,
                    CultureInfo.CurrentCulture,
                    FlowDirection.LeftToRight,
                    New Typeface(New FontFamily(getDrawFont(comment)), getDrawFontStyle(comment), getDrawFontBold(comment), FontStretches.Normal),
                    comment.fontSize,
                    New SolidColorBrush(Color.FromArgb(comment.colorRGB.A, comment.colorRGB.R, comment.colorRGB.G, comment.colorRGB.B)))

            End If

            ' fuchiDistance is both the stroke thickness and the padding added to the bitmap,
            ' scaled from a 1080 base, e.g. COMMENT_FUCHI 6 at draw height 720 gives 4.
            Dim fuchiDistance As Double = clsCommon.COMMENT_FUCHI * commentDrawHeight / 1080.0R

            Dim imgSize As Double = 0
            Dim bmpImage As BitmapImage = Nothing

            ' Uses the same icon lookup order as kageMojiDrawThread, but pads the icon size with
            ' fuchiDistance instead of the offset distance.
            If clsCommon.USER_ICON_DISPLAY Then

                If comment.userIconBase64 IsNot Nothing AndAlso comment.userIconBase64.Length > 0 Then

                    ' e.g. text height 48 with 1 row and fuchiDistance 4 gives an icon side of 52.
                    imgSize = formattedText.Height / comment.rows + fuchiDistance

                    Try

                        bmpImage = Base64ToImage(comment.userIconBase64)

                    Catch ex As Exception

                        imgSize = 0
                        bmpImage = Nothing

                    End Try

                Else

                    If Not comment.is184 Then

                        Dim strConfDir As String = clsCommon.CONFIG_FOLDER + "\" + clsCommon.appFileName + "_usericon"

                        strConfDir = strConfDir + "\" + Strings.Right(comment.userId, 1)

                        If IO.File.Exists(strConfDir + "\" + comment.userId + ".jpg") Then

                            imgSize = formattedText.Height / comment.rows + fuchiDistance

                            Try

                                bmpImage = New BitmapImage(New Uri(strConfDir + "\" + comment.userId + ".jpg", UriKind.Absolute))

                                Dim loopCnt As Integer = 0
                                ' Same bounded wait of about 1000 one-millisecond polls as in
                                ' kageMojiDrawThread.
                                While bmpImage.IsDownloading

                                    Thread.Sleep(1)
                                    loopCnt += 1

                                    If loopCnt > 1000 Then Exit While
                                End While

                            Catch ex As Exception

                                imgSize = 0
                                bmpImage = Nothing

                            End Try

                        Else

                            ' This branch fetches the icon but draws none of it in this pass.
                            getUserIcon(comment)

                        End If

                    End If

                    If comment.youtubeIconUrl IsNot Nothing AndAlso comment.youtubeIconUrl.Length > 0 Then

                        Dim strConfDir As String = clsCommon.CONFIG_FOLDER + "\" + clsCommon.appFileName + "_usericon_youtube"

                        strConfDir = strConfDir
                        If IO.File.Exists(strConfDir + "\" + comment.userId + ".jpg") Then

                            imgSize = formattedText.Height / comment.rows + fuchiDistance

                            Try

                                bmpImage = New BitmapImage(New Uri(strConfDir + "\" + comment.userId + ".jpg", UriKind.Absolute))

                                Dim loopCnt As Integer = 0
                                While bmpImage.IsDownloading

                                    Thread.Sleep(1)
                                    loopCnt += 1

                                    If loopCnt > 1000 Then Exit While
                                End While

                            Catch ex As Exception

                                imgSize = 0
                                bmpImage = Nothing

                            End Try

                        Else

                            getUserIconForYoutube(comment)

                            ' The file is re-checked after fetching, so a freshly saved icon is
                            ' used at once.
                            If IO.File.Exists(strConfDir + "\" + comment.userId + ".jpg") Then

                                imgSize = formattedText.Height / comment.rows + fuchiDistance

                                Try

                                    bmpImage = New BitmapImage(New Uri(strConfDir + "\" + comment.userId + ".jpg", UriKind.Absolute))

                                    Dim loopCnt As Integer = 0
                                    While bmpImage.IsDownloading

                                        Thread.Sleep(1)
                                        loopCnt += 1

                                        If loopCnt > 1000 Then Exit While
                                    End While

                                Catch ex As Exception

                                    imgSize = 0
                                    bmpImage = Nothing

                                End Try

                            End If

                        End If

                    End If

                End If

            End If

            Dim drawingVisual As New DrawingVisual()
            Dim drawingContext As DrawingContext = drawingVisual.RenderOpen()

            ' This second visual holds only the optional blurred copy; when that option is off it
            ' is closed empty and still rendered, adding nothing.
            Dim drawingVisualForFuchi As New DrawingVisual()
            Dim drawingContextForFuchi As DrawingContext = drawingVisualForFuchi.RenderOpen()

            If comment.isYoutubeCaption Then

                drawingContext.DrawRectangle(New SolidColorBrush(Color.FromArgb(64, 0, 0, 0)), Nothing, New Rect(0 + imgSize, 0, formattedText.WidthIncludingTrailingWhitespace + fuchiDistance, formattedText.Height + fuchiDistance))

            Else
                If clsCommon.BACK_PANEL Then

                    drawingContext.DrawRoundedRectangle(New SolidColorBrush(Color.FromArgb(128, comment.colorRGB.R / 2, comment.colorRGB.G / 2, comment.colorRGB.B / 2)), Nothing, New Rect(0 + imgSize, 0, formattedText.WidthIncludingTrailingWhitespace + fuchiDistance, formattedText.Height + fuchiDistance), 5, 5)

                End If

            End If

            If clsCommon.OWNER_DELETED_COMMENT_EFFECT AndAlso comment.isDeleted Then

                drawingContext.DrawRoundedRectangle(New LinearGradientBrush(Color.FromArgb(0, comment.colorRGB.R, comment.colorRGB.G, comment.colorRGB.B), Color.FromArgb(128, comment.colorRGB.R, comment.colorRGB.G, comment.colorRGB.B), 90), Nothing, New Rect(0 + imgSize, 0, formattedText.WidthIncludingTrailingWhitespace + fuchiDistance, formattedText.Height + fuchiDistance), 5, 5)

            End If

            Dim commentOpacity = getCommentOpacity(comment)
            ' Only the main context gets the opacity here; the blurred layer pushes its own
            ' further down.
            If commentOpacity < 100 Then
                drawingContext.PushOpacity(commentOpacity / 100)
            End If

            ' These panels use a fixed padding of 2 rather than fuchiDistance, so with a larger
            ' fuchiDistance they are smaller than the back panel above.
            If comment.isBSP Then

                If comment.isSuperChat OrElse comment.isNewSponsor Then
                    drawingContext.DrawRectangle(New SolidColorBrush(Color.FromArgb(64, comment.colorRGB.R, comment.colorRGB.G, comment.colorRGB.B)), Nothing, New Rect(0 + imgSize, 0, formattedText.WidthIncludingTrailingWhitespace + 2, formattedText.Height + 2))
                    drawingContext.DrawRectangle(Nothing, New Pen(New SolidColorBrush(Color.FromArgb(64, comment.colorRGB.R / 2, comment.colorRGB.G / 2, comment.colorRGB.B / 2)), 1), New Rect(0 + imgSize, 0, formattedText.WidthIncludingTrailingWhitespace + 2, formattedText.Height + 2))
                Else
                    drawingContext.DrawRectangle(New SolidColorBrush(Color.FromArgb(192, 255, 255, 255)), Nothing, New Rect(0 + imgSize, 0, formattedText.WidthIncludingTrailingWhitespace + 2, formattedText.Height + 2))
                    drawingContext.DrawRectangle(Nothing, New Pen(New SolidColorBrush(Colors.DarkGray), 1), New Rect(0 + imgSize, 0, formattedText.WidthIncludingTrailingWhitespace + 2, formattedText.Height + 2))
                End If

            End If

            If comment.isVoteStart Then
                drawingContext.DrawRectangle(New SolidColorBrush(Color.FromArgb(32, 0, 0, 255)), Nothing, New Rect(0 + imgSize, 0, formattedText.WidthIncludingTrailingWhitespace + 2, formattedText.Height + 2))
                drawingContext.DrawRectangle(Nothing, New Pen(New SolidColorBrush(Colors.DarkGray), 1), New Rect(0 + imgSize, 0, formattedText.WidthIncludingTrailingWhitespace + 2, formattedText.Height + 2))
            End If

            ' Here the icon goes on the main visual, below the outline and text and inside the
            ' opacity push.
            If bmpImage IsNot Nothing Then
                drawingContext.DrawImage(bmpImage, New Rect(0, 0, imgSize, imgSize))
            End If

            Dim outLineColor As Color
            ' Same black-on-black fallback as kageMojiDrawThread, but with a darker gray (128
            ' instead of 192).
            If comment.colorRGB.R = 0 And comment.colorRGB.G = 0 And comment.colorRGB.B = 0 And clsCommon.outlineColor.R = 0 And clsCommon.outlineColor.G = 0 And clsCommon.outlineColor.B = 0 Then
                outLineColor = Color.FromArgb(255, 128, 128, 128)
            Else
                outLineColor = Color.FromArgb(255, clsCommon.outlineColor.R, clsCommon.outlineColor.G, clsCommon.outlineColor.B)
            End If

            If clsCommon.COMMENT_FUCHI_BOKASHI Then
                If commentOpacity < 100 Then
                    drawingContextForFuchi.PushOpacity(commentOpacity / 100)
                End If

                Dim formattedTextForBokashi = New FormattedText(
                        strMessage,
                        CultureInfo.CurrentCulture,
                        FlowDirection.LeftToRight,
                        New Typeface(New FontFamily(getDrawFont(comment)), getDrawFontStyle(comment), getDrawFontBold(comment), FontStretches.Normal),
                        comment.fontSize,
                        New SolidColorBrush(outLineColor))

                Dim myBlurEffect = New Effects.BlurEffect()
                ' The blur extends past the stroke by a further 5 units scaled to draw height,
                ' e.g. fuchiDistance 4 at height 1080 gives a radius of 9.
                myBlurEffect.Radius = fuchiDistance + 5 * commentDrawHeight / 1080.0R
                drawingVisualForFuchi.Effect = myBlurEffect

                ' Offset by half the stroke thickness, like the stroke and fill below, so all
                ' three layers line up.
                drawingContextForFuchi.DrawText(formattedTextForBokashi, New Point(fuchiDistance / 2 + imgSize, fuchiDistance / 2))

                If commentOpacity < 100 Then
                    drawingContextForFuchi.Pop()
                End If

                drawingContextForFuchi.Close()
                drawingContextForFuchi = Nothing

            Else
                drawingContextForFuchi.Close()
            End If

            ' A pen is centered on the glyph outline, so half its thickness falls outside it.
            ' Shifting the origin by fuchiDistance / 2 keeps that outer half inside the bitmap,
            ' which is why fuchiDistance is added to both dimensions.
            Dim geometry As Geometry = formattedText.BuildGeometry(New Point(fuchiDistance / 2 + imgSize, fuchiDistance / 2))
            drawingContext.DrawGeometry(Nothing, New Pen(New SolidColorBrush(outLineColor), fuchiDistance), geometry)

            ' The fill is drawn after the stroke, covering its inner half, so only the outer half
            ' shows as the outline.
            drawingContext.DrawText(formattedText, New Point(fuchiDistance / 2 + imgSize, fuchiDistance / 2))

            If formattedTextNickName IsNot Nothing Then
                drawingContext.DrawText(formattedTextNickName, New Point(fuchiDistance / 2 + imgSize, fuchiDistance / 2))
            End If

            If commentOpacity < 100 Then
                drawingContext.Pop()
            End If

            drawingContext.Close()
            drawingContext = Nothing

            ' e.g. text 300 by 48 with fuchiDistance 4 and icon 52 gives 356 by 52. The blurred
            ' layer is rendered first so the stroke and fill sit over it.
            Dim rtb = New RenderTargetBitmap(formattedText.WidthIncludingTrailingWhitespace + fuchiDistance + imgSize, formattedText.Height + fuchiDistance, 96.0, 96.0, PixelFormats.Pbgra32)
            rtb.Render(drawingVisualForFuchi)
            rtb.Render(drawingVisual)
            rtb.Freeze()
            comment.imgSrc = rtb
            comment.width = rtb.Width
            comment.height = rtb.Height

            comment.imgSrc = rtb

        Catch ex As Exception

        Finally

            ' Cleared on every exit, including after a swallowed exception, just as in
            ' kageMojiDrawThread.
            comment.bDrawing = False

        End Try

    End Sub

End Class
