' Renders one chat comment into a frozen WPF bitmap and stores it on the comment. Text pieces come
' from createDirect2DMoji and are combined with an optional nickname, YouTube emoji and sticker
' images, a user icon and a badge. Those images are loaded from cache folders under CONFIG_FOLDER,
' and the getEmojiForYoutube, getStickerForYoutube, getUserIcon, getUserIconForYoutube and
' getBadgeImageForYoutube helpers are called when a file is missing. Cache checks and downloads
' are serialised on clsCommon.syncYoutubeImageDownload, and PNG copies on
' clsCommon.syncJpegPngSave. The pieces are laid out left to right (icon, name, badge, text) on up
' to three DrawingVisual layers, rendered into one RenderTargetBitmap and passed through
' adjustCommentSize, with a Finally block that always leaves an image in imgSrc and clears
' bDrawing.
Imports System.IO
Imports System.Threading
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Media.Effects
Imports System.Windows.Media.Imaging

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Builds comment.imgSrc, comment.width and comment.height for one comment. Every exception is
    ''' swallowed by the empty Catch, so a failure at any step simply leads to the 1x1 fallback in
    ''' Finally.
    ''' </summary>
    Private Sub direct2DMojiDrawThread(comment As clsComment)
        Try
            ' These run before any colour or font size of the comment is read below, so every
            ' later step sees the values they leave on the comment.
            Me.getCommentColor(comment, False)
            Me.getCommentSize(comment)

            Dim forName As Boolean = False

            ' DRAW_TYPE 0 selects a mode with no offset drop shadow: cKage becomes 0 and no shadow
            ' images are built. Instead, an optional blurred halo layer is drawn when
            ' COMMENT_FUCHI_BOKASHI is set.
            If clsCommon.DRAW_TYPE = 0 Then
                forName = True
            End If

            Dim scolor As System.Drawing.Color
            ' When both the text colour and the outline colour are pure black, a shadow in that
            ' colour would not show against black text, so a light grey (192) is used instead.
            ' Otherwise the outline RGB is used with its alpha forced to 255.
            If comment.colorRGB.R = 0 And comment.colorRGB.G = 0 And comment.colorRGB.B = 0 And clsCommon.outlineColor.R = 0 And clsCommon.outlineColor.G = 0 And clsCommon.outlineColor.B = 0 Then
                scolor = System.Drawing.Color.FromArgb(255, 192, 192, 192)
            Else
                scolor = System.Drawing.Color.FromArgb(255, clsCommon.outlineColor.R, clsCommon.outlineColor.G, clsCommon.outlineColor.B)
            End If
            Dim stScolor As System.Drawing.Color
            ' Same rule as scolor, but the all-black fallback is a darker grey (128). This value
            ' is passed to every createDirect2DMoji call as the stroke colour.
            If comment.colorRGB.R = 0 And comment.colorRGB.G = 0 And comment.colorRGB.B = 0 And clsCommon.outlineColor.R = 0 And clsCommon.outlineColor.G = 0 And clsCommon.outlineColor.B = 0 Then
                stScolor = System.Drawing.Color.FromArgb(255, 128, 128, 128)
            Else
                stScolor = System.Drawing.Color.FromArgb(255, clsCommon.outlineColor.R, clsCommon.outlineColor.G, clsCommon.outlineColor.B)
            End If

            ' Shadow offset and edge width are given for a 1080-pixel draw height and scaled
            ' linearly. For example, COMMENT_KAGE_KYORI 4 at commentDrawHeight 540 gives cKage 2.
            Dim cKage As Double = clsCommon.COMMENT_KAGE_KYORI * Me.commentDrawHeight / 1080
            Dim cFuchi As Single = CSng(clsCommon.COMMENT_FUCHI * Me.commentDrawHeight / 1080)

            If forName = True Then
                cKage = 0
            End If

            Dim userName As String = Nothing
            Dim commentNameImage As BitmapSource = Nothing
            Dim commentNameKageImage As BitmapSource = Nothing
            Dim commentNameWidth As Double = 0

            ' The name is shown either when the global setting is on or when the comment has any
            ' special role or event flag. Even then, it is drawn only when a non-empty nickname is
            ' registered for the user.
            If clsCommon.USER_NAME_DISPLAY OrElse comment.isSuperChat OrElse comment.isNewSponsor OrElse comment.isModerator OrElse comment.isOwner OrElse comment.isVerified OrElse comment.isGiftSend OrElse comment.isGiftRecv Then

                If clsCommon.nickNameList.ContainsKey(comment.userId) Then

                    userName = clsCommon.nickNameList(comment.userId)
                    If IsNothing(userName) = False Then
                        If userName.Length > 0 Then

                            If forName = False Then

                                ' The name shadow uses the shadow colour and exists only outside
                                ' the DRAW_TYPE 0 mode; later drawing checks it for Nothing.
                                commentNameKageImage = Me.createDirect2DMoji(comment, userName, scolor, forName, stScolor, cFuchi)

                            End If

                            ' Sponsors get memberNameColor and all other users get userNameColor.
                            If comment.isSponsor = True Then
                                commentNameImage = Me.createDirect2DMoji(comment, userName, clsCommon.memberNameColor, forName, stScolor, cFuchi)
                            Else

                                commentNameImage = Me.createDirect2DMoji(comment, userName, clsCommon.userNameColor, forName, stScolor, cFuchi)

                            End If
                            ' The name width reserves horizontal space before the badge and
                            ' comment. The shadow offset is added to it further down, only when a
                            ' name shadow exists.
                            commentNameWidth = commentNameImage.Width

                        End If
                    End If

                End If
            End If

            ' The composed emoji layout is used only when at least one emoji or sticker loaded and
            ' none failed. A single failure sends the whole comment down the plain-text path,
            ' drawn from comment.comment.
            Dim youtubeEmojiError As Boolean = False
            Dim youtubeEmojiDl As Boolean = False

            ' Ordered list of pieces, each either an emoji image or a text image with its shadow.
            ' List order is the left-to-right drawing order.
            Dim youtubeEmojiImageList As List(Of clsYoutubeEmojiImage) = New List(Of clsYoutubeEmojiImage)

            If clsCommon.DRAW_CUSTOM_EMOJI = True Then

                ' A run can carry both an emoji and text; the emoji is added first, so it appears
                ' before that run's text.
                For Each Run As clsRuns In comment.runs
                    If Run.emojiId IsNot Nothing AndAlso Run.emojiId.Length > 0 Then

                        ' File names are the emoji id with "/" replaced by "_", so an id
                        ' containing slashes maps to a single file in this folder.
                        Dim folder As String = clsCommon.CONFIG_FOLDER & "\" & clsCommon.appFileName & "_emoji_youtube"

                        ' The existence check and the download happen under one lock, so two
                        ' threads holding the same lock cannot both find the file missing and
                        ' fetch it together.
                        SyncLock clsCommon.syncYoutubeImageDownload

                            ' Whether a file exists is checked against a .svg or a .png name,
                            ' chosen by the extension of emojiUrl.
                            If Run.emojiUrl.EndsWith(".svg") Then
                                If File.Exists(folder & "\" & Run.emojiId.Replace("/", "_") & ".svg") = False Then
                                    Me.getEmojiForYoutube(Run)
                                End If

                            Else

                                If File.Exists(folder & "\" & Run.emojiId.Replace("/", "_") & ".png") = False Then
                                    Me.getEmojiForYoutube(Run)
                                End If
                            End If

                        End SyncLock

                        Try

                            ' The image is loaded from the .png name in the cache folder. An
                            ' exception here, such as a missing or unreadable file, sets
                            ' youtubeEmojiError.
                            Dim emojiBitMapImage As BitmapImage = New BitmapImage(New System.Uri(folder & "\" & Run.emojiId.Replace("/", "_") & ".png", System.UriKind.Absolute))
                            Dim z As Integer = 0

                            ' Waits while the BitmapImage reports it is still downloading,
                            ' sleeping 1 ms per pass. It gives up after 1000 passes, so the wait
                            ' lasts at least about one second and then continues with whatever
                            ' state the image is in.
                            While emojiBitMapImage.IsDownloading = True
                                Thread.Sleep(1)
                                z += 1
                                If z > 1000 Then
                                    Exit While
                                End If
                            End While

                            Dim yeimg As clsYoutubeEmojiImage = New clsYoutubeEmojiImage()
                            yeimg.isEmoji = True
                            yeimg.emojiImage = emojiBitMapImage
                            youtubeEmojiImageList.Add(yeimg)
                            youtubeEmojiDl = True
                        Catch ex As Exception

                            ' One failed emoji forces the plain-text fallback for the whole
                            ' comment (see the flags above).
                            youtubeEmojiError = True

                        End Try

                    End If

                    If Run.text IsNot Nothing AndAlso Run.text.Length > 0 Then

                        Dim commentImg As BitmapSource

                        ' Superchat, new-sponsor and gift messages always get white text with a
                        ' black shadow. Other comments use their own colour for the text and
                        ' scolor for the shadow.
                        If comment.isSuperChat = True OrElse comment.isNewSponsor = True OrElse comment.isGiftSend = True OrElse comment.isGiftRecv = True Then
                            commentImg = Me.createDirect2DMoji(comment, Run.text, System.Drawing.Color.White, forName, stScolor, cFuchi)
                        Else
                            commentImg = Me.createDirect2DMoji(comment, Run.text, comment.colorRGB, forName, stScolor, cFuchi)

                        End If


                        Dim yinfo As clsYoutubeEmojiImage = New clsYoutubeEmojiImage()
                        yinfo.isEmoji = False
                        yinfo.commentImage = commentImg

                        ' Text shadows are built only outside the DRAW_TYPE 0 mode, matching the
                        ' shadow strip below, which is also built only in that case.
                        If forName = False Then

                            Dim commentKageImg As BitmapSource

                            If comment.isSuperChat = True OrElse comment.isNewSponsor = True OrElse comment.isGiftSend = True OrElse comment.isGiftRecv = True Then
                                commentKageImg = Me.createDirect2DMoji(comment, Run.text, System.Drawing.Color.Black, forName, stScolor, cFuchi)
                            Else
                                commentKageImg = Me.createDirect2DMoji(comment, Run.text, scolor, forName, stScolor, cFuchi)

                            End If
                            yinfo.commentKageImage = commentKageImg

                        End If

                        youtubeEmojiImageList.Add(yinfo)


                    End If
                Next

                ' For a sticker, the amount text (if any) is added as a text piece first, and the
                ' sticker image is appended after it, so the sticker is drawn to the right of the
                ' amount.
                If comment.youtubeStickerUrl IsNot Nothing AndAlso comment.youtubeStickerUrl.Length > 0 Then

                    If comment.amountText IsNot Nothing AndAlso comment.amountText.Length > 0 Then

                        Dim commentImg As BitmapSource

                        If comment.isSuperChat = True OrElse comment.isNewSponsor = True OrElse comment.isGiftSend = True OrElse comment.isGiftRecv = True Then
                            commentImg = Me.createDirect2DMoji(comment, comment.amountText, System.Drawing.Color.White, forName, stScolor, cFuchi)
                        Else
                            commentImg = Me.createDirect2DMoji(comment, comment.amountText, comment.colorRGB, forName, stScolor, cFuchi)

                        End If


                        Dim yinfo As clsYoutubeEmojiImage = New clsYoutubeEmojiImage()
                        yinfo.isEmoji = False
                        yinfo.commentImage = commentImg

                        If forName = False Then

                            Dim commentKageImg As BitmapSource

                            If comment.isSuperChat = True OrElse comment.isNewSponsor = True OrElse comment.isGiftSend = True OrElse comment.isGiftRecv = True Then
                                commentKageImg = Me.createDirect2DMoji(comment, comment.amountText, System.Drawing.Color.Black, forName, stScolor, cFuchi)
                            Else
                                commentKageImg = Me.createDirect2DMoji(comment, comment.amountText, scolor, forName, stScolor, cFuchi)

                            End If
                            yinfo.commentKageImage = commentKageImg

                        End If

                        youtubeEmojiImageList.Add(yinfo)

                    End If


                    ' Sticker cache files are named from the whole sticker URL, with "/" replaced
                    ' by "_", and the .webp extension.
                    Dim folder As String = clsCommon.CONFIG_FOLDER & "\" & clsCommon.appFileName & "_sticker_youtube"

                    SyncLock clsCommon.syncYoutubeImageDownload

                        If File.Exists(folder & "\" & comment.youtubeStickerUrl.Replace("/", "_") & ".webp") = False Then
                            Me.getStickerForYoutube(comment)
                        End If

                    End SyncLock

                    Try

                        ' The .webp file is loaded through a local absolute file URI and then
                        ' polled up to 1000 times, as for emoji.
                        Dim emojiBitMapImage As BitmapImage = New BitmapImage(New System.Uri(folder & "\" & comment.youtubeStickerUrl.Replace("/", "_") & ".webp", System.UriKind.Absolute))
                        Dim z As Integer = 0

                        While emojiBitMapImage.IsDownloading = True
                            Thread.Sleep(1)
                            z += 1
                            If z > 1000 Then
                                Exit While
                            End If
                        End While

                        ' Writes a .png copy of the decoded sticker next to the .webp, only if one
                        ' does not exist yet. The save lock keeps two threads from creating the
                        ' same file at once, and FileMode.Create would overwrite any partial file.
                        SyncLock clsCommon.syncJpegPngSave

                            If File.Exists(folder & "\" & comment.youtubeStickerUrl.Replace("/", "_") & ".png") = False Then

                                Using stream As New FileStream(folder & "\" & comment.youtubeStickerUrl.Replace("/", "_") & ".png", FileMode.Create)
                                    Dim encoder As PngBitmapEncoder = New PngBitmapEncoder()
                                    encoder.Frames.Add(BitmapFrame.Create(emojiBitMapImage))
                                    encoder.Save(stream)
                                End Using

                            End If

                        End SyncLock

                        Dim yeimg As clsYoutubeEmojiImage = New clsYoutubeEmojiImage()
                        yeimg.isEmoji = True
                        yeimg.emojiImage = emojiBitMapImage
                        youtubeEmojiImageList.Add(yeimg)
                        youtubeEmojiDl = True
                    Catch ex As Exception
                        youtubeEmojiError = True
                    End Try
                End If

            End If

            Dim kageImage As BitmapSource = Nothing
            Dim image As BitmapSource = Nothing

            ' Composite path: two horizontal strips are built from the piece list, one for shadows
            ' and one for visible content.
            If youtubeEmojiDl = True AndAlso youtubeEmojiError = False Then

                If forName = False Then

                    ' The shadow strip skips drawing emoji but still advances by their scaled
                    ' width. This keeps each text shadow at the same x position as its text in the
                    ' main strip.
                    Dim scvision As DrawingVisual = New DrawingVisual()
                    Dim scontext As DrawingContext = scvision.RenderOpen()

                    Dim stx As Double = 0
                    Dim maxh As Double = 0

                    For Each yeimg As clsYoutubeEmojiImage In youtubeEmojiImageList

                        If yeimg.isEmoji = True Then
                            ' The scale factor makes each emoji exactly fontSize tall. For
                            ' example, a 72x72 emoji with fontSize 36 gives w = 0.5, and the emoji
                            ' takes 36 units of width.
                            Dim w As Double = comment.fontSize / yeimg.emojiImage.Height

                            stx += yeimg.emojiImage.Width * w

                            If maxh < yeimg.emojiImage.Height * w Then
                                maxh = yeimg.emojiImage.Height * w
                            End If
                        Else

                            scontext.DrawImage(yeimg.commentKageImage, New Rect(stx, 0, yeimg.commentKageImage.Width, yeimg.commentKageImage.Height))

                            stx += yeimg.commentKageImage.Width

                            If maxh < yeimg.commentKageImage.Height Then
                                maxh = yeimg.commentKageImage.Height
                            End If

                        End If

                    Next

                    scontext.Close()
                    scontext = Nothing

                    ' At 96 DPI one device-independent unit is one pixel, so the strip's
                    ' accumulated width and tallest height become its pixel size, rounded by CInt.
                    Dim bitmap As RenderTargetBitmap = New RenderTargetBitmap(CInt(stx), CInt(maxh), 96, 96, PixelFormats.Pbgra32)
                    bitmap.Render(scvision)
                    bitmap.Freeze()

                    kageImage = bitmap

                End If

                ' The main strip draws emoji (scaled) and text images side by side, all
                ' top-aligned at y = 0. Its height is the tallest piece.
                Dim cvision As DrawingVisual = New DrawingVisual()
                Dim ccontext As DrawingContext = cvision.RenderOpen()

                Dim tx As Double = 0
                Dim maxh2 As Double = 0

                For Each yeimg As clsYoutubeEmojiImage In youtubeEmojiImageList

                    If yeimg.isEmoji = True Then
                        Dim w As Double = comment.fontSize / yeimg.emojiImage.Height

                        ccontext.DrawImage(yeimg.emojiImage, New Rect(tx, 0, yeimg.emojiImage.Width * w, yeimg.emojiImage.Height * w))
                        tx += yeimg.emojiImage.Width * w

                        If maxh2 < yeimg.emojiImage.Height * w Then
                            maxh2 = yeimg.emojiImage.Height * w
                        End If
                    Else

                        ccontext.DrawImage(yeimg.commentImage, New Rect(tx, 0, yeimg.commentImage.Width, yeimg.commentImage.Height))
                        tx += yeimg.commentImage.Width
                        If maxh2 < yeimg.commentImage.Height Then
                            maxh2 = yeimg.commentImage.Height
                        End If

                    End If

                Next

                ccontext.Close()
                ccontext = Nothing

                Dim bitmap2 As RenderTargetBitmap = New RenderTargetBitmap(CInt(tx), CInt(maxh2), 96, 96, PixelFormats.Pbgra32)
                bitmap2.Render(cvision)
                bitmap2.Freeze()

                image = bitmap2


            Else

                ' Plain-text path: the whole comment.comment string is drawn as one image, with
                ' the same colour rules as for individual runs.
                If comment.isSuperChat = True OrElse comment.isNewSponsor = True OrElse comment.isGiftSend = True OrElse comment.isGiftRecv = True Then

                    If forName = False Then
                        kageImage = Me.createDirect2DMoji(comment, comment.comment, System.Drawing.Color.Black, forName, stScolor, cFuchi)
                    End If
                    image = Me.createDirect2DMoji(comment, comment.comment, System.Drawing.Color.White, forName, stScolor, cFuchi)

                Else

                    If forName = False Then
                        kageImage = Me.createDirect2DMoji(comment, comment.comment, scolor, forName, stScolor, cFuchi)
                    End If
                    image = Me.createDirect2DMoji(comment, comment.comment, comment.colorRGB, forName, stScolor, cFuchi)

                End If

            End If

            ' hh is the full content height. The name is centred against one text row
            ' (image.Height / rows) and not the whole image. For example, image 100 tall with 2
            ' rows and a name 30 tall gives ofy1 = (50 - 30) / 2 = 10. An image 40 tall with 1 row
            ' and a name 60 tall gives hh = 60 and ofy2 = 10.
            Dim hh As Double = image.Height
            Dim ofy1 As Double = 0
            Dim ofy2 As Double = 0

            If commentNameImage IsNot Nothing Then
                If commentNameImage.Height > hh Then
                    hh = commentNameImage.Height
                    ofy2 = (commentNameImage.Height - image.Height / comment.rows) / 2.0
                Else
                    ofy1 = (image.Height / comment.rows - commentNameImage.Height) / 2.0
                End If
            End If

            If commentNameKageImage IsNot Nothing Then
                ' Adding the shadow offset to the name width keeps the offset name shadow from
                ' running into the badge or comment.
                commentNameWidth += cKage
            End If

            Dim iconWidth As Double = 0
            Dim userIconImage As BitmapImage = Nothing

            If clsCommon.USER_ICON_DISPLAY = True Then

                If comment.userIconBase64 IsNot Nothing AndAlso comment.userIconBase64.Length > 0 Then

                    ' The icon is a square one text row high plus the shadow offset. For example,
                    ' hh 100, 2 rows and cKage 2 give 52.
                    iconWidth = hh / comment.rows + cKage

                    Try
                        ' A Base64 icon carried by the comment takes priority over every cached
                        ' icon file. If decoding throws, the icon is dropped and takes no space.
                        userIconImage = Me.Base64ToImage(comment.userIconBase64)

                    Catch ex As Exception
                        iconWidth = 0
                        userIconImage = Nothing
                    End Try

                Else

                    ' Comments flagged is184 get no cached user icon. Other users' icons are
                    ' stored in a subfolder named after the last character of the user id.
                    If comment.is184 = False Then

                        Dim folder As String = clsCommon.CONFIG_FOLDER & "\" & clsCommon.appFileName & "_usericon"
                        folder = folder & "\" & Strings.Right(comment.userId, 1)


                        ' The .jpg acts as the marker that an icon was downloaded. A .png copy,
                        ' when present, is loaded in preference to it.
                        If File.Exists(folder & "\" & comment.userId & ".jpg") = True Then

                            iconWidth = hh / comment.rows + cKage

                            Try

                                If File.Exists(folder & "\" & comment.userId & ".png") Then
                                    userIconImage = New BitmapImage(New System.Uri(folder & "\" & comment.userId & ".png", System.UriKind.Absolute))

                                Else
                                    userIconImage = New BitmapImage(New System.Uri(folder & "\" & comment.userId & ".jpg", System.UriKind.Absolute))

                                End If

                                Dim wcnt As Integer = 0

                                While userIconImage.IsDownloading = True
                                    Thread.Sleep(1)
                                    wcnt += 1
                                    If wcnt > 1000 Then
                                        Exit While
                                    End If
                                End While

                                ' Creates the .png copy once, under the shared save lock, the same
                                ' way as for stickers.
                                SyncLock clsCommon.syncJpegPngSave
                                    If File.Exists(folder & "\" & comment.userId & ".png") = False Then
                                        Using stream As New FileStream(folder & "\" & comment.userId & ".png", FileMode.Create)
                                            Dim encoder As PngBitmapEncoder = New PngBitmapEncoder()
                                            encoder.Frames.Add(BitmapFrame.Create(userIconImage))
                                            encoder.Save(stream)
                                        End Using
                                    End If
                                End SyncLock

                            Catch ex As Exception
                                iconWidth = 0
                                userIconImage = Nothing
                            End Try

                        Else
                            ' When no cached icon exists, a fetch is requested and this draw goes
                            ' without an icon, leaving iconWidth at 0.
                            Me.getUserIcon(comment)
                        End If
                    End If

                    ' This runs after the block above, so when both apply, the YouTube icon
                    ' replaces any icon loaded from the other cache. iconWidth is set before
                    ' loading, and a load failure resets it to 0.
                    If comment.youtubeIconUrl IsNot Nothing AndAlso comment.youtubeIconUrl.Length > 0 Then

                        Dim folder As String = clsCommon.CONFIG_FOLDER & "\" & clsCommon.appFileName & "_usericon_youtube"

                        SyncLock clsCommon.syncYoutubeImageDownload

                            If File.Exists(folder & "\" & comment.userId & ".jpg") = False Then
                                Me.getUserIconForYoutube(comment)
                            End If

                        End SyncLock

                        iconWidth = hh / comment.rows + cKage

                        Try

                            If File.Exists(folder & "\" & comment.userId & ".png") Then
                                userIconImage = New BitmapImage(New System.Uri(folder & "\" & comment.userId & ".png", System.UriKind.Absolute))

                            Else
                                userIconImage = New BitmapImage(New System.Uri(folder & "\" & comment.userId & ".jpg", System.UriKind.Absolute))

                            End If

                            Dim wcnt As Integer = 0

                            While userIconImage.IsDownloading = True
                                Thread.Sleep(1)
                                wcnt += 1
                                If wcnt > 1000 Then
                                    Exit While
                                End If
                            End While

                            SyncLock clsCommon.syncJpegPngSave

                                If File.Exists(folder & "\" & comment.userId & ".png") = False Then

                                    Using stream As New FileStream(folder & "\" & comment.userId & ".png", FileMode.Create)
                                        Dim encoder As PngBitmapEncoder = New PngBitmapEncoder()
                                        encoder.Frames.Add(BitmapFrame.Create(userIconImage))
                                        encoder.Save(stream)
                                    End Using

                                End If

                            End SyncLock

                        Catch ex As Exception
                            iconWidth = 0
                            userIconImage = Nothing
                        End Try
                    End If

                End If

            End If


            Dim badgeWidth As Double = 0
            Dim badgeImage As BitmapImage = Nothing

            If clsCommon.BADGE_IMAGE_DISPLAY = True Then

                If comment.badgeImageUrl IsNot Nothing AndAlso comment.badgeImageUrl.Length > 0 Then

                    Dim folder As String = clsCommon.CONFIG_FOLDER & "\" & clsCommon.appFileName & "_badge_image_youtube"

                    SyncLock clsCommon.syncYoutubeImageDownload

                        ' Badge files are named from the last path segment of the badge URL, with
                        ' .png appended.
                        If File.Exists(folder & "\" & comment.badgeImageUrl.Split("/"c)(comment.badgeImageUrl.Split("/"c).Length - 1) & ".png") = False Then
                            Me.getBadgeImageForYoutube(comment)
                        End If


                    End SyncLock

                    ' The badge is sized like the icon (one row plus the shadow offset), but never
                    ' wider than the badge image's own width.
                    badgeWidth = hh / comment.rows + cKage

                    Try

                        badgeImage = New BitmapImage(New System.Uri(folder & "\" & comment.badgeImageUrl.Split("/"c)(comment.badgeImageUrl.Split("/"c).Length - 1) & ".png", System.UriKind.Absolute))

                        Dim wcnt As Integer = 0

                        While badgeImage.IsDownloading = True
                            Thread.Sleep(1)
                            wcnt += 1
                            If wcnt > 1000 Then
                                Exit While
                            End If
                        End While

                        If badgeWidth > badgeImage.Width Then
                            badgeWidth = badgeImage.Width

                        End If

                    Catch ex As Exception
                        badgeWidth = 0
                        badgeImage = Nothing
                    End Try

                End If

            End If

            ' vision holds backgrounds and shadows and is blurred outside the DRAW_TYPE 0 mode.
            ' vision2 holds icon, name, badge and text and is never blurred. kageVision is the
            ' optional halo. They are rendered later in the order halo, vision, vision2, so the
            ' sharp content ends up on top.
            Dim vision As DrawingVisual = New DrawingVisual()
            Dim context As DrawingContext = vision.RenderOpen()

            Dim vision2 As DrawingVisual = New DrawingVisual()
            Dim context2 As DrawingContext = vision2.RenderOpen()

            Dim kageVision As DrawingVisual = Nothing
            Dim kageContext As DrawingContext = Nothing

            ' Only one background panel is drawn, chosen in this order: caption, per-user colour,
            ' then the global back panel. Each panel starts after the icon and covers name, badge
            ' and comment plus the shadow offset.
            If comment.isYoutubeCaption = True Then

                context.DrawRectangle(New SolidColorBrush(System.Windows.Media.Color.FromArgb(64, 0, 0, 0)), Nothing, New Rect(0 + iconWidth, 0, commentNameWidth + badgeWidth + image.Width + cKage, hh + cKage))

            ElseIf clsCommon.userColorList.ContainsKey(comment.userId) Then

                ' The panel uses the user's assigned colour at half brightness and half alpha. For
                ' example, (200, 100, 50) becomes (100, 50, 25) at alpha 128.
                context.DrawRoundedRectangle(New SolidColorBrush(System.Windows.Media.Color.FromArgb(128, CByte(clsCommon.userColorList(comment.userId).R / 2), CByte(clsCommon.userColorList(comment.userId).G / 2), CByte(clsCommon.userColorList(comment.userId).B / 2))), Nothing, New Rect(0 + iconWidth, 0, commentNameWidth + badgeWidth + image.Width + cKage, hh + cKage), 5, 5)

            ElseIf clsCommon.BACK_PANEL = True Then

                context.DrawRoundedRectangle(New SolidColorBrush(System.Windows.Media.Color.FromArgb(128, CByte(comment.colorRGB.R / 2), CByte(comment.colorRGB.G / 2), CByte(comment.colorRGB.B / 2))), Nothing, New Rect(0 + iconWidth, 0, commentNameWidth + badgeWidth + image.Width + cKage, hh + cKage), 5, 5)

            End If


            If clsCommon.OWNER_DELETED_COMMENT_EFFECT = True Then
                If comment.isDeleted = True Then

                    ' A 90-degree gradient fades vertically from a transparent to a half-alpha
                    ' version of the comment's colour over the same panel area.
                    context.DrawRoundedRectangle(New LinearGradientBrush(System.Windows.Media.Color.FromArgb(0, comment.colorRGB.R, comment.colorRGB.G, comment.colorRGB.B), System.Windows.Media.Color.FromArgb(128, comment.colorRGB.R, comment.colorRGB.G, comment.colorRGB.B), 90.0), Nothing, New Rect(0 + iconWidth, 0, commentNameWidth + badgeWidth + image.Width + cKage, hh + cKage), 5, 5)

                End If
            End If

            ' The opacity percentage is pushed onto both contexts when below 100. Every Push must
            ' be matched by the Pop calls below before each context is closed.
            Dim commentOpacity As Integer = Me.getCommentOpacity(comment)

            If commentOpacity < 100 Then
                context.PushOpacity(commentOpacity / 100.0)
                context2.PushOpacity(commentOpacity / 100.0)
            End If

            ' BSP comments get a filled box and a 1-pixel border, whose colours depend on whether
            ' the comment is a special message, an info message or a plain comment.
            If comment.isBSP = True Then

                If comment.isSuperChat = True OrElse comment.isNewSponsor = True OrElse comment.isGiftSend = True OrElse comment.isGiftRecv = True Then
                    context.DrawRectangle(New SolidColorBrush(System.Windows.Media.Color.FromArgb(64, comment.colorRGB.R, comment.colorRGB.G, comment.colorRGB.B)), Nothing, New Rect(0 + iconWidth, 0, commentNameWidth + badgeWidth + image.Width + cKage, hh + cKage))
                    context.DrawRectangle(Nothing, New System.Windows.Media.Pen(New SolidColorBrush(System.Windows.Media.Color.FromArgb(64, CByte(comment.colorRGB.R / 2), CByte(comment.colorRGB.G / 2), CByte(comment.colorRGB.B / 2))), 1), New Rect(0 + iconWidth, 0, commentNameWidth + badgeWidth + image.Width + cKage, hh + cKage))

                ElseIf comment.isNiconamaInfo = True Then

                    context.DrawRectangle(New SolidColorBrush(System.Windows.Media.Color.FromArgb(64, 0, 0, 0)), Nothing, New Rect(0 + iconWidth, 0, commentNameWidth + badgeWidth + image.Width + cKage, hh + cKage))
                    context.DrawRectangle(Nothing, New System.Windows.Media.Pen(New SolidColorBrush(System.Windows.Media.Color.FromArgb(64, 0, 0, 0)), 1), New Rect(0 + iconWidth, 0, commentNameWidth + badgeWidth + image.Width + cKage, hh + cKage))

                Else

                    context.DrawRectangle(New SolidColorBrush(System.Windows.Media.Color.FromArgb(192, 255, 255, 255)), Nothing, New Rect(0 + iconWidth, 0, commentNameWidth + badgeWidth + image.Width + cKage, hh + cKage))
                    context.DrawRectangle(Nothing, New System.Windows.Media.Pen(New SolidColorBrush(System.Windows.Media.Colors.DarkGray), 1), New Rect(0 + iconWidth, 0, commentNameWidth + badgeWidth + image.Width + cKage, hh + cKage))

                End If

            End If

            ' A vote start gets a faint blue box with a dark grey border.
            If comment.isVoteStart = True Then

                context.DrawRectangle(New SolidColorBrush(System.Windows.Media.Color.FromArgb(32, 0, 0, 255)), Nothing, New Rect(0 + iconWidth, 0, commentNameWidth + badgeWidth + image.Width + cKage, hh + cKage))
                context.DrawRectangle(Nothing, New System.Windows.Media.Pen(New SolidColorBrush(System.Windows.Media.Colors.DarkGray), 1), New Rect(0 + iconWidth, 0, commentNameWidth + badgeWidth + image.Width + cKage, hh + cKage))

            End If


            ' アイコンと名前とコメント

            If userIconImage IsNot Nothing Then
                ' The icon goes on the unblurred layer at the far left as an iconWidth square, so
                ' it sits outside the background panel, which starts at x = iconWidth.
                context2.DrawImage(userIconImage, New Rect(0, 0, iconWidth, iconWidth))
            End If

            If forName = False Then

                ' The blur applies to everything on this layer, background panels included, with a
                ' radius equal to the scaled edge width.
                Dim blur As BlurEffect = New BlurEffect()
                blur.Radius = cFuchi
                vision.Effect = blur

                If commentNameKageImage IsNot Nothing Then
                    ' The name shadow is shifted right and down by cKage and sized to the visible
                    ' name image.
                    context.DrawImage(commentNameKageImage, New Rect(cKage + iconWidth, cKage + ofy1, commentNameImage.Width, commentNameImage.Height))
                End If

                ' In this mode kageImage is always set by one of the two paths above, so it can be
                ' drawn without a Nothing check.
                context.DrawImage(kageImage, New Rect(cKage + iconWidth + commentNameWidth + badgeWidth, cKage + ofy2, kageImage.Width, kageImage.Height))

                ' The edging style adds a second shadow copy one pixel up and left of the text
                ' origin, sized to the visible image. Together with the offset shadow this gives
                ' an edge on both sides.
                If clsCommon.COMMENT_EDGING_STYLE = True Then

                    If commentNameKageImage IsNot Nothing Then
                        context.DrawImage(commentNameKageImage, New Rect(0 + iconWidth - 1, 0 + ofy1 - 1, commentNameImage.Width, commentNameImage.Height))
                    End If

                    context.DrawImage(kageImage, New Rect(0 + iconWidth + commentNameWidth + badgeWidth - 1, 0 + ofy2 - 1, image.Width, image.Height))

                End If
            End If

            ' Pops the opacity pushed earlier on this context before it is closed.
            If commentOpacity < 100 Then
                context.Pop()
            End If


            context.Close()
            context = Nothing

            ' Halo layer for the DRAW_TYPE 0 mode: the name and comment are redrawn on a separate
            ' visual with a stronger blur. For example, at commentDrawHeight 1080 with cFuchi 3
            ' the radius is 8.
            If forName = True AndAlso clsCommon.COMMENT_FUCHI_BOKASHI = True Then

                kageVision = New DrawingVisual()
                kageContext = kageVision.RenderOpen()

                If commentOpacity < 100 Then
                    kageContext.PushOpacity(commentOpacity / 100.0)
                End If

                Dim blur As BlurEffect = New BlurEffect()
                blur.Radius = cFuchi + 5 * Me.commentDrawHeight / 1080
                kageVision.Effect = blur

                If commentNameImage IsNot Nothing Then
                    Dim commentNameKImage As BitmapSource = Me.createDirect2DMoji(comment, userName, scolor, forName, stScolor, cFuchi)
                    kageContext.DrawImage(commentNameKImage, New Rect(0 + iconWidth, 0 + ofy1, commentNameImage.Width, commentNameImage.Height))
                End If
                ' The halo always redraws comment.comment as plain text, even when the visible
                ' layer used the emoji composite.
                Dim commentImageKage As BitmapSource = Me.createDirect2DMoji(comment, comment.comment, comment.colorRGB, forName, stScolor, cFuchi)
                kageContext.DrawImage(commentImageKage, New Rect(0 + iconWidth + commentNameWidth + badgeWidth, 0 + ofy2, commentImageKage.Width, commentImageKage.Height))

                If commentOpacity < 100 Then
                    kageContext.Pop()
                End If

                kageContext.Close()
                kageContext = Nothing

            End If


            ' The name, badge and comment are placed on the unblurred layer with the same x
            ' positions and vertical offsets as their shadows, minus the cKage shift.
            If commentNameImage IsNot Nothing Then
                context2.DrawImage(commentNameImage, New Rect(0 + iconWidth, 0 + ofy1, commentNameImage.Width, commentNameImage.Height))
            End If

            If badgeImage IsNot Nothing Then
                ' The badge sits right after the name and is centred vertically on the comment
                ' image, then shifted by the name offset. For example, image height 50 and
                ' badgeWidth 30 give y = 10 + ofy1.
                context2.DrawImage(badgeImage, New Rect(0 + iconWidth + commentNameWidth, ((image.Height - badgeWidth) / 2.0) + ofy1, badgeWidth, badgeWidth))
            End If

            context2.DrawImage(image, New Rect(0 + iconWidth + commentNameWidth + badgeWidth, 0 + ofy2, image.Width, image.Height))

            If commentOpacity < 100 Then
                context2.Pop()
            End If


            context2.Close()
            context2 = Nothing

            ' The final size adds the shadow offset to both dimensions so the shifted shadows fit.
            ' For example, image 300, cKage 2, icon 52, name 80 and badge 30 give a width of 464.
            Dim commentImagesize As New RenderTargetBitmap(CInt(image.Width + cKage + iconWidth + commentNameWidth + badgeWidth), CInt(hh + cKage), 96.0, 96.0, System.Windows.Media.PixelFormats.Pbgra32)
            If kageVision IsNot Nothing Then
                commentImagesize.Render(kageVision)
            End If
            commentImagesize.Render(vision)
            commentImagesize.Render(vision2)
            commentImagesize.Freeze()

            ' width and height record the composed bitmap's size before adjustCommentSize runs;
            ' imgSrc holds the adjusted result.
            comment.width = commentImagesize.Width
            comment.height = commentImagesize.Height
            comment.imgSrc = Me.adjustCommentSize(comment, commentImagesize)

        Catch ex As Exception

        Finally
            ' Any failure above leaves imgSrc unset, so a transparent 1x1 bitmap is stored instead
            ' and consumers always find an image. An image already present in imgSrc is kept.
            If IsNothing(comment.imgSrc) = True Then
                Dim commentImagesize As New RenderTargetBitmap(1, 1, 96.0, 96.0, System.Windows.Media.PixelFormats.Pbgra32)
                commentImagesize.Freeze()
                comment.width = commentImagesize.Width
                comment.height = commentImagesize.Height
                comment.imgSrc = commentImagesize

            End If

            ' bDrawing is cleared on every path, success or failure, so the end of drawing is
            ' signalled even when rendering threw.
            comment.bDrawing = False

        End Try

    End Sub

End Class
