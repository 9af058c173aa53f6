' Prepares a loaded comment list for playback and downloads image files for single comments.
' commentListSort must run after the comment list is filled. It orders comments by vpos and
' collects owner default-colour and BSP comments. It then rewrites text in place with /replace and
' /isWide scripts and the configured replace table, and cuts the list into parts with start
' positions. Each download routine builds a path under CONFIG_FOLDER, checks it with
' isPathInFolder, fetches with a WebClient and swallows failures. The other helpers convert images
' to and from Base64 JPEG and map font settings to a DirectWrite weight and style.
Option Explicit On
Option Strict On

Imports commein.C2dApplication
Imports SharpDX.Direct2D1
Imports SharpDX.DXGI
Imports Bitmap = SharpDX.Direct2D1.Bitmap
Imports FontWeight = SharpDX.DirectWrite.FontWeight
Imports FontStyle = SharpDX.DirectWrite.FontStyle
Imports AlphaMode = SharpDX.Direct2D1.AlphaMode
Imports System.Runtime.InteropServices
Imports SharpDX.Mathematics.Interop

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Rebuilds commentList and fills nicoDefaultColorList, bspCommentList and partCommentList from
    ''' it. The order of steps matters: the script pass walks comments in vpos order, so a /replace
    ''' or /isWide comment only affects comments after it, and parts are cut from the sorted,
    ''' already rewritten list. partCommentList is appended to here, never cleared.
    ''' </summary>
    Public Sub commentListSort()

        'まずvpos順にする
        Dim vposSorter As New clsVposSorter
        Dim commentArray = commentList.ToArray
        ' Array.Sort is not stable, so comments with equal vpos may end up in any relative order.
        ' Copying into a fresh List means commentList afterwards refers to a different object than
        ' before.
        Array.Sort(commentArray, vposSorter)
        Dim sortedList As New List(Of clsComment)
        For Each c In commentArray
            sortedList.Add(c)
        Next
        commentList = sortedList

        'ニコスクリプトの基本色
        Dim nicoDefaultColor As New List(Of clsComment)
        For Each comment In commentList
            ' Only owner comments (fork "1") whose whole text is the full-width or half-width
            ' ＠デフォルト command are collected, and getCommentColor is called with True on each before
            ' it is stored.
            If comment.fork = "1" Then
                If comment.comment = "＠デフォルト" OrElse comment.comment = "@デフォルト" Then
                    getCommentColor(comment, True)
                    nicoDefaultColor.Add(comment)
                End If
            End If
        Next
        nicoDefaultColorList = nicoDefaultColor

        '移動コメントを上に移動する
        bspCommentList.Clear()
        ' bspCommentList keeps the sorted order and holds the same comment objects, so text
        ' changes made further down are also visible through it.
        For Each comment In commentList
            If comment.isBSP Then
                bspCommentList.Add(comment)
            End If
        Next

        ' State for the script pass. Replace rules and target flags build up over every /replace
        ' comment and are never reset. isWide stays on for later comments until an /isWide=
        ' comment containing false turns it off.
        Dim replaceRyakukoFlag As Boolean = False
        Dim replaceTargetOwnerFlag As Boolean = False
        Dim replaceTargetUserFlag As Boolean = False
        Dim replaceBeforeCommentList As New List(Of String)
        Dim replaceAfterCommentList As New List(Of String)
        Dim isWide As Boolean = False
        For Each comment In commentList

            ' A /replace command is recognised in any comment, owner or user, but only at the very
            ' start of the text.
            If comment.comment.StartsWith("/replace") Then
                Dim srcCount As Integer = replaceBeforeCommentList.Count
                Dim destCount As Integer = replaceAfterCommentList.Count
                Try
                    ' Pieces are found with Contains rather than by position, so their order
                    ' inside the command does not matter. A value is the text between the first
                    ' and second colon of its piece.
                    For Each p1 In Split(comment.comment, ";")
                        For Each p2 In Split(p1.Trim, ",")
                            p2 = p2.Trim
                            If p2.Contains("target:") Then
                                If Split(p2, ":")(1).Contains("owner") Then
                                    replaceTargetOwnerFlag = True
                                End If
                                If Split(p2, ":")(1).Contains("user") Then
                                    replaceTargetUserFlag = True
                                End If
                            End If
                            If p2.Contains("src:") Then
                                ' Example: the piece src:"abc" gives the value "abc" with quotes,
                                ' length 5, and Substring(1, 3) keeps abc, dropping one character
                                ' at each end.
                                replaceBeforeCommentList.Add(Split(p2, ":")(1).Substring(1, Split(p2, ":")(1).Length - 2))
                            End If
                            If p2.Contains("dest:") Then
                                ' dest drops the first character and the last two: dest:"xyz")
                                ' gives "xyz") of length 6, and Substring(1, 3) yields xyz. A
                                ' value of fewer than three characters throws, which rolls back
                                ' this comment's entries.
                                replaceAfterCommentList.Add(Split(p2, ":")(1).Substring(1, Split(p2, ":")(1).Length - 3))
                                ' The two-character text \r becomes a real line feed, so a
                                ' replacement can split a comment into lines.
                                If replaceAfterCommentList(replaceAfterCommentList.Count - 1) = "\r" Then
                                    replaceAfterCommentList(replaceAfterCommentList.Count - 1) = vbLf
                                End If
                            End If
                        Next
                    Next
                    ' Entries are paired by index, so the i-th src goes with the i-th dest. If
                    ' parsing throws, this flag keeps its previous value, and the entries this
                    ' comment added before the error are removed.
                    replaceRyakukoFlag = True
                Catch ex As Exception
                    replaceBeforeCommentList.RemoveRange(srcCount, replaceBeforeCommentList.Count - srcCount)
                    replaceAfterCommentList.RemoveRange(destCount, replaceAfterCommentList.Count - destCount)
                End Try
                ' The /replace comment itself is neither rewritten nor tested for /isWide below.
                Continue For
            Else
                If replaceRyakukoFlag Then
                    ' Owner comments are those with fork "1"; every other fork value counts as a
                    ' user comment.
                    If (replaceTargetOwnerFlag AndAlso comment.fork = "1") OrElse (replaceTargetUserFlag AndAlso comment.fork <> "1") Then
                        ' A src without a dest is skipped, and an empty src replaces nothing.
                        For i As Integer = 0 To Math.Min(replaceBeforeCommentList.Count, replaceAfterCommentList.Count) - 1
                            If replaceBeforeCommentList(i).Length = 0 Then Continue For
                            ' Rules run in the order their src entries were collected, each on the
                            ' output of the one before, so a later src can match text produced by
                            ' an earlier dest. rows is recounted from line feeds after every rule.
                            comment.comment = comment.comment.Replace(replaceBeforeCommentList(i), replaceAfterCommentList(i))
                            comment.rows = Split(comment.comment, vbLf).Length
                        Next
                    End If
                End If
            End If

            ' This runs after replacement, so the rewritten text is what gets tested. Any /isWide=
            ' value not containing false, in any letter case, turns wide mode on.
            If comment.comment.StartsWith("/isWide=") Then
                If comment.comment.ToLower.Contains("false") Then
                    isWide = False
                Else
                    isWide = True
                End If
            End If
            ' Only owner comments are marked isFull, and the flag is only ever set here, never
            ' cleared.
            If isWide Then
                If comment.fork = "1" Then
                    comment.isFull = True
                End If
            End If

        Next

        'ニコたあにレプレイス
        If applyNicoReplace Then
            ' Every replace entry is tried on every comment, so a comment can be rewritten by
            ' several entries, and each later entry sees the result of the earlier ones.
            For Each comment In commentList
                For Each replaceData In replaceCommentList
                    ' The window opens at the source comment's vpos and lasts validTime units on
                    ' the vpos*10 scale. With srcComment.vpos 500 and validTime 3000 it spans 5000
                    ' to 8000, which takes comments whose vpos is 500 through 800.
                    If comment.vpos * 10 >= replaceData.srcComment.vpos * 10 AndAlso
                        comment.vpos * 10 <= (replaceData.srcComment.vpos * 10) + replaceData.srcComment.validTime Then

                        ' How the fork filter below resolves: 全 and 含む take every comment, and 投コメ
                        ' takes only fork "1". コメ, 含まない, an empty value or Nothing take comments
                        ' whose fork is Nothing or not "1". Any other value takes none.
                        Dim target As Boolean = False
                        If replaceData.forkComment = "全" Then
                            target = True
                        Else
                            If replaceData.forkComment = "コメ" Then
                                If comment.fork Is Nothing OrElse comment.fork <> "1" Then
                                    target = True
                                End If
                            End If

                            If replaceData.forkComment = "投コメ" AndAlso comment.fork = "1" Then
                                target = True
                            Else
                                If replaceData.forkComment = "含まない" Then
                                    If comment.fork Is Nothing OrElse comment.fork <> "1" Then
                                        target = True
                                    End If
                                End If

                                If replaceData.forkComment = "含む" Then
                                    target = True
                                Else
                                    If replaceData.forkComment Is Nothing OrElse replaceData.forkComment = "" Then
                                        If comment.fork Is Nothing OrElse comment.fork <> "1" Then
                                            target = True
                                        End If
                                    End If
                                End If
                            End If
                        End If

                        If target Then
                            ' 完全一致 needs the whole text to equal the keyword; any other condition
                            ' only needs the keyword somewhere in the text. When target is 全 the
                            ' whole text becomes replaceComment; otherwise each occurrence of the
                            ' keyword is replaced.
                            If replaceData.condition = "完全一致" Then
                                If comment.comment = replaceData.keyword Then
                                    If replaceData.target = "全" Then
                                        comment.comment = replaceData.replaceComment
                                        comment.rows = Split(comment.comment, vbLf).Length
                                    Else
                                        comment.comment = Replace(comment.comment, replaceData.keyword, replaceData.replaceComment)
                                        comment.rows = Split(comment.comment, vbLf).Length
                                    End If
                                End If
                            Else
                                If replaceData.keyword IsNot Nothing AndAlso comment.comment.Contains(replaceData.keyword) Then
                                    If replaceData.target = "全" Then
                                        comment.comment = replaceData.replaceComment
                                        comment.rows = Split(comment.comment, vbLf).Length
                                    Else
                                        comment.comment = Replace(comment.comment, replaceData.keyword, replaceData.replaceComment)
                                        comment.rows = Split(comment.comment, vbLf).Length
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        End If

        'インスタンスごそにコメントを格納＆開始時刻取得(1分毎)
        If PART_COMMENT_COUNT = 0 Then
            ' With PART_COMMENT_COUNT 0 a single part is made, and its list is the commentList
            ' object itself, not a copy.
            Dim tempPartCommentList As New clsPartCommentList
            tempPartCommentList.commentList = commentList
            partCommentList.Add(tempPartCommentList)
        Else
            ' Example: PART_COMMENT_COUNT 3000 gives 1000 comments per part, so 2500 comments make
            ' parts of 1000, 1000 and 500. CInt rounds the quotient to a whole number, so 1000
            ' gives 333.
            Dim commentCount As Integer = CInt(PART_COMMENT_COUNT / 3) '1分30秒間隔
            For i = 0 To commentList.Count - 1 Step commentCount
                Dim tempCommentPartList As New clsPartCommentList
                partCommentList.Add(tempCommentPartList)
                ' When fewer than commentCount comments remain from i, the last part takes the
                ' rest. When exactly commentCount remain, both branches take the same range.
                If commentList.Count > i + commentCount Then
                    partCommentList(partCommentList.Count - 1).commentList.
                        AddRange(commentList.GetRange(i, commentCount))
                Else
                    partCommentList(partCommentList.Count - 1).commentList.
                        AddRange(commentList.GetRange(i, commentList.Count - i))
                End If
            Next
        End If

        For Each part In partCommentList
            If part.commentList.Count > 0 Then
                ' startVpos is the vpos of the part's first comment in the sorted order. Empty
                ' parts keep whatever startVpos they were created with.
                part.startVpos = part.commentList(0).vpos
            End If
        Next
    End Sub

    'string->image
    Private Function Base64ToImage(ByVal base64 As String) As System.Windows.Media.Imaging.BitmapImage

        ' Convert throws FormatException on text that is not valid Base64. StreamSource must be
        ' set between BeginInit and EndInit, and the MemoryStream is left open for the image to
        ' read from.
        Dim byt As Byte() = System.Convert.FromBase64String(base64)
        Dim bi As New System.Windows.Media.Imaging.BitmapImage
        bi.BeginInit()
        bi.StreamSource = New System.IO.MemoryStream(byt)
        bi.EndInit()

        Return bi
    End Function

    'image->string
    Private Function ImageToBase64(ByVal image As System.Windows.Media.Imaging.BitmapImage) As String
        ' The output is always JPEG, whatever the source format, so a round trip through
        ' Base64ToImage is lossy and loses any transparency.
        Return System.Convert.ToBase64String(encode(image))
    End Function

    Private Function encode(ByVal bitmapImage As System.Windows.Media.Imaging.BitmapImage) As Byte()

        Dim bitmapEncoder As System.Windows.Media.Imaging.BitmapEncoder
        bitmapEncoder = New System.Windows.Media.Imaging.JpegBitmapEncoder
        bitmapEncoder.Frames.Add(System.Windows.Media.Imaging.BitmapFrame.Create(bitmapImage))

        Using ms As New System.IO.MemoryStream
            bitmapEncoder.Save(ms)
            ms.Seek(0, System.IO.SeekOrigin.Begin)
            ' ToArray returns the whole buffer whatever the stream position is, and Using disposes
            ' the stream after the bytes are copied.
            Return ms.ToArray
        End Using

    End Function

    Private Function isPathInFolder(folder As String, filePath As String) As Boolean
        ' GetFullPath normalises both paths, so .. segments are resolved before comparing. The
        ' added trailing backslash stops a sibling folder from matching: base C:\data\emoji
        ' becomes C:\data\emoji\, and C:\data\emoji2\x.png does not start with it. Exceptions from
        ' GetFullPath reach the caller.
        Dim baseFull As String = System.IO.Path.GetFullPath(folder).TrimEnd("\"c) & "\"
        Dim fileFull As String = System.IO.Path.GetFullPath(filePath)
        Return fileFull.StartsWith(baseFull, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Each get routine runs its download on the calling thread by calling the Object-typed worker
    ''' directly.
    ''' </summary>
    Private Sub getUserIconForYoutube(comment As clsComment)
        downloadUserIconForYoutube(comment)
    End Sub
    Private Sub downloadUserIconForYoutube(state As Object)

        ' The cast happens before the Try, so a state that is not a clsComment throws to the
        ' caller instead of being swallowed.
        Dim comment As clsComment = CType(state, clsComment)
        Dim client As System.Net.WebClient = Nothing

        Try
            '＊＊＊＊＊アプリフォルダ直下に保存する
            'ex. [アプリフォルダ]¥timeshift.xml_userIcon¥23.jpg


            Dim userIconUrl As String = comment.youtubeIconUrl
            ' The folder is created before the path check. The file is named by user id, so each
            ' user has one icon and a new download overwrites the old file.
            Dim YTIconFolder As String = CONFIG_FOLDER & "\" & appFileName & "_usericon_youtube"
            System.IO.Directory.CreateDirectory(YTIconFolder)

            Dim userIconPath As String = YTIconFolder & "\" & comment.userId & ".jpg"
            ' If the user id resolves to a path outside the folder, the method returns without
            ' downloading.
            If Not isPathInFolder(YTIconFolder, userIconPath) Then Exit Sub

            'ファイルダウンロード
            client = New System.Net.WebClient
            ' Any download or file error is caught and ignored, leaving no icon file. Finally
            ' disposes the client whenever one was created.
            client.DownloadFile(userIconUrl, userIconPath)

        Catch ex As Exception
        Finally
            Try
                If client IsNot Nothing Then client.Dispose()
            Catch ex As Exception
            End Try
        End Try
    End Sub
    Private Sub getBadgeImageForYoutube(comment As clsComment)
        downloadBadgeImageForYoutube(comment)
    End Sub
    Private Sub downloadBadgeImageForYoutube(state As Object)

        Dim comment As clsComment = CType(state, clsComment)
        Dim client As System.Net.WebClient = Nothing

        Try
            '＊＊＊＊＊アプリフォルダ直下に保存する
            'ex. [アプリフォルダ]¥timeshift.xml_badgeImage¥jp_flag.png

            Dim badgeImageUrl As String = comment.badgeImageUrl
            Dim YTIconFolder As String = CONFIG_FOLDER & "\" & appFileName & "_badge_image_youtube"
            System.IO.Directory.CreateDirectory(YTIconFolder)

            ' The file name is the last /-separated segment of the badge URL plus .png, so a URL
            ' ending in /b/flag is saved as flag.png. Badges that share a last segment share one
            ' file.
            Dim badgeImagePath As String = YTIconFolder & "\" & comment.badgeImageUrl.Split("/"c)(comment.badgeImageUrl.Split("/"c).Length - 1) & ".png"
            If Not isPathInFolder(YTIconFolder, badgeImagePath) Then Exit Sub

            'ファイルダウンロード
            client = New System.Net.WebClient
            client.DownloadFile(badgeImageUrl, badgeImagePath)

        Catch ex As Exception
        Finally
            Try
                If client IsNot Nothing Then client.Dispose()
            Catch ex As Exception
            End Try
        End Try
    End Sub
    Private Sub getEmojiForYoutube(runs As clsRuns)
        downloadEmojiForYoutube(runs)
    End Sub
    Private Sub downloadEmojiForYoutube(state As Object)

        Dim runs As clsRuns = CType(state, clsRuns)
        Dim client As System.Net.WebClient = Nothing

        Try
            '＊＊＊＊＊アプリフォルダ直下に保存する

            Dim emojiUrl As String = runs.emojiUrl
            Dim YTEmojiFolder As String = CONFIG_FOLDER & "\" & appFileName & "_emoji_youtube"
            System.IO.Directory.CreateDirectory(YTEmojiFolder)

            Dim path As String
            ' SVG emoji are kept as downloaded and also rendered to a PNG beside them; other URLs
            ' are saved directly under a .png name. Slashes in emojiId become underscores so each
            ' id stays one file name.
            If emojiUrl.EndsWith(".svg") Then
                'SVG
                Dim svgFilePath As String = YTEmojiFolder & "\" & runs.emojiId.Replace("/", "_") & ".svg"
                Dim pngFilePath As String = YTEmojiFolder & "\" & runs.emojiId.Replace("/", "_") & ".png"
                If Not isPathInFolder(YTEmojiFolder, svgFilePath) OrElse Not isPathInFolder(YTEmojiFolder, pngFilePath) Then Exit Sub

                'ファイルダウンロード
                client = New System.Net.WebClient
                client.DownloadFile(emojiUrl, svgFilePath)

                'pngに変換
                Dim svgOriginal As Svg.SvgDocument = Svg.SvgDocument.Open(svgFilePath)
                svgOriginal.ShapeRendering = Svg.SvgShapeRendering.Auto
                ' The SVG document is rasterised at 64 by 64 pixels.
                Dim pngBitmap As System.Drawing.Bitmap = svgOriginal.Draw(64, 64)
                pngBitmap.Save(pngFilePath)
                pngBitmap.Dispose()

            Else
                path = YTEmojiFolder & "\" & runs.emojiId.Replace("/", "_") & ".png"
                If Not isPathInFolder(YTEmojiFolder, path) Then Exit Sub

                'ファイルダウンロード
                client = New System.Net.WebClient
                client.DownloadFile(emojiUrl, path)
            End If

        Catch ex As Exception
        Finally
            Try
                If client IsNot Nothing Then client.Dispose()
            Catch ex As Exception
            End Try
        End Try
    End Sub

    Private Sub getStickerForYoutube(comment As clsComment)
        downloadStickerForYoutube(comment)
    End Sub
    Private Sub downloadStickerForYoutube(state As Object)

        Dim comment As clsComment = CType(state, clsComment)
        Dim client As System.Net.WebClient = Nothing

        Try
            '＊＊＊＊＊アプリフォルダ直下に保存する

            Dim stickerUrl As String = comment.youtubeStickerUrl
            Dim YTIconFolder As String = CONFIG_FOLDER & "\" & appFileName & "_sticker_youtube"
            System.IO.Directory.CreateDirectory(YTIconFolder)

            ' The whole sticker URL, with slashes turned into underscores and .webp added, becomes
            ' the file name: //a/b/c becomes __a_b_c.webp.
            Dim stickerPath As String = YTIconFolder & "\" & comment.youtubeStickerUrl.Replace("/", "_") & ".webp"
            If Not isPathInFolder(YTIconFolder, stickerPath) Then Exit Sub

            'ファイルダウンロード
            client = New System.Net.WebClient
            ' https: is prefixed because the stored URL is used as a scheme-relative address
            ' starting with //.
            client.DownloadFile("https:" & stickerUrl, stickerPath)

        Catch ex As Exception
        Finally
            Try
                If client IsNot Nothing Then client.Dispose()
            Catch ex As Exception
            End Try
        End Try
    End Sub

    Private Sub getUserIcon(comment As clsComment)
        downloadUserIcon(comment)
    End Sub
    Private Sub downloadUserIcon(state As Object)

        Dim comment As clsComment = CType(state, clsComment)
        Dim client As System.Net.WebClient = Nothing

        Try
            '＊＊＊＊＊アプリフォルダ直下に保存する
            'ex. usericon.nimg.jp/usericon/119/119.jpgなどを指定
            Dim userIconUrl As String = "http://usericon.nimg.jp/usericon"
            ' The server folder is the user id minus its last four characters: id 1234567 gives
            ' usericon/123/1234567.jpg. Ids of four characters or fewer use folder 0, so 119 gives
            ' usericon/0/119.jpg.
            If comment.userId.Length > 4 Then
                userIconUrl = userIconUrl & "/" &
                            comment.userId.Substring(0, comment.userId.Length - 4) & "/" &
                            comment.userId & ".jpg"

            Else
                userIconUrl = userIconUrl & "/0/" & comment.userId & ".jpg"
            End If
            ' Local icons are spread over subfolders named by the last character of the user id,
            ' so 1234567 is stored as _usericon\7\1234567.jpg. Unlike the YouTube routines, the
            ' path is checked before the folder is created.
            Dim commeinIconFolder As String = CONFIG_FOLDER & "\" & appFileName & "_usericon" & "\" & Strings.Right(comment.userId, 1)  'アプリフォルダに作成
            Dim userIconPath As String = commeinIconFolder & "\" & comment.userId & ".jpg"
            If Not isPathInFolder(commeinIconFolder, userIconPath) Then Exit Sub
            System.IO.Directory.CreateDirectory(commeinIconFolder)

            'ファイルダウンロード
            client = New System.Net.WebClient
            ' Any failure here, including a missing icon on the server, falls through to
            ' downloadDefaultUserIcon, which writes the blank image to the same local path.
            client.DownloadFile(userIconUrl, userIconPath)

        Catch ex As Exception
            'デフォルトのアイコン
            downloadDefaultUserIcon(comment)
        Finally
            Try
                If client IsNot Nothing Then client.Dispose()
            Catch ex As Exception
            End Try
        End Try
    End Sub
    Private Sub downloadDefaultUserIcon(comment As clsComment)

        Dim client As System.Net.WebClient = Nothing

        Try
            ' Uses the same folder and file naming as downloadUserIcon. Its own errors are
            ' swallowed, so when both downloads fail no file is written.
            Dim userIconUrl As String = "http://uni.res.nimg.jp/img/user/thumb/blank.jpg"
            Dim commeinIconFolder As String = CONFIG_FOLDER & "\" & appFileName & "_usericon" & "\" & Strings.Right(comment.userId, 1)  'アプリフォルダに作成
            Dim userIconPath As String = commeinIconFolder & "\" & comment.userId & ".jpg"
            If Not isPathInFolder(commeinIconFolder, userIconPath) Then Exit Sub
            System.IO.Directory.CreateDirectory(commeinIconFolder)

            'ファイルダウンロード
            client = New System.Net.WebClient
            client.DownloadFile(userIconUrl, userIconPath)

        Catch ex As Exception
        Finally
            Try
                If client IsNot Nothing Then client.Dispose()
            Catch ex As Exception
            End Try
        End Try
    End Sub


    'フォントの太さテキスト
    Private Function getDrawFontBoldDirect2D(ByRef comment As clsComment) As FontWeight
        ' Multi-line comments (rows above 1) use COMMENT_AA_FONT_WEIGHT and single-line ones use
        ' COMMENT_FONT_WEIGHT. The setting is compared with the ToString name of each WPF
        ' FontWeights value, such as Bold, and mapped to the DirectWrite weight of the same name.
        ' A setting that matches none of them gives Normal.
        Dim tempFontWeight As FontWeight

        'フォントの太さ＆金額コメントの太さ
        If comment.rows > 1 Then
            If System.Windows.FontWeights.Thin.ToString = COMMENT_AA_FONT_WEIGHT Then
                tempFontWeight = FontWeight.Thin
            ElseIf System.Windows.FontWeights.ExtraLight.ToString = COMMENT_AA_FONT_WEIGHT Then
                tempFontWeight = FontWeight.ExtraLight
            ElseIf System.Windows.FontWeights.Light.ToString = COMMENT_AA_FONT_WEIGHT Then
                tempFontWeight = FontWeight.Light
            ElseIf System.Windows.FontWeights.Normal.ToString = COMMENT_AA_FONT_WEIGHT Then
                tempFontWeight = FontWeight.Normal
            ElseIf System.Windows.FontWeights.Medium.ToString = COMMENT_AA_FONT_WEIGHT Then
                tempFontWeight = FontWeight.Medium
            ElseIf System.Windows.FontWeights.DemiBold.ToString = COMMENT_AA_FONT_WEIGHT Then
                tempFontWeight = FontWeight.DemiBold
            ElseIf System.Windows.FontWeights.Bold.ToString = COMMENT_AA_FONT_WEIGHT Then
                tempFontWeight = FontWeight.Bold
            ElseIf System.Windows.FontWeights.ExtraBold.ToString = COMMENT_AA_FONT_WEIGHT Then
                tempFontWeight = FontWeight.ExtraBold
            ElseIf System.Windows.FontWeights.Black.ToString = COMMENT_AA_FONT_WEIGHT Then
                tempFontWeight = FontWeight.Black
            ElseIf System.Windows.FontWeights.ExtraBlack.ToString = COMMENT_AA_FONT_WEIGHT Then
                tempFontWeight = FontWeight.ExtraBlack
            Else
                tempFontWeight = FontWeight.Normal
            End If
        Else
            If System.Windows.FontWeights.Thin.ToString = COMMENT_FONT_WEIGHT Then
                tempFontWeight = FontWeight.Thin
            ElseIf System.Windows.FontWeights.ExtraLight.ToString = COMMENT_FONT_WEIGHT Then
                tempFontWeight = FontWeight.ExtraLight
            ElseIf System.Windows.FontWeights.Light.ToString = COMMENT_FONT_WEIGHT Then
                tempFontWeight = FontWeight.Light
            ElseIf System.Windows.FontWeights.Normal.ToString = COMMENT_FONT_WEIGHT Then
                tempFontWeight = FontWeight.Normal
            ElseIf System.Windows.FontWeights.Medium.ToString = COMMENT_FONT_WEIGHT Then
                tempFontWeight = FontWeight.Medium
            ElseIf System.Windows.FontWeights.DemiBold.ToString = COMMENT_FONT_WEIGHT Then
                tempFontWeight = FontWeight.DemiBold
            ElseIf System.Windows.FontWeights.Bold.ToString = COMMENT_FONT_WEIGHT Then
                tempFontWeight = FontWeight.Bold
            ElseIf System.Windows.FontWeights.ExtraBold.ToString = COMMENT_FONT_WEIGHT Then
                tempFontWeight = FontWeight.ExtraBold
            ElseIf System.Windows.FontWeights.Black.ToString = COMMENT_FONT_WEIGHT Then
                tempFontWeight = FontWeight.Black
            ElseIf System.Windows.FontWeights.ExtraBlack.ToString = COMMENT_FONT_WEIGHT Then
                tempFontWeight = FontWeight.ExtraBlack
            Else
                tempFontWeight = FontWeight.Normal
            End If
        End If

        getDrawFontBoldDirect2D = tempFontWeight

    End Function

    'フォントの斜体テキスト
    Private Function getDrawFontStyleDirect2D(ByRef comment As clsComment) As FontStyle
        Dim tempFontStyle As FontStyle
        ' The gothic, mincho and comment-art font flags are checked first and force Normal, so the
        ' italic settings never apply to those comments. Otherwise multi-line comments follow
        ' COMMENT_AA_FONT_ITALIC and single-line ones follow COMMENT_FONT_ITALIC.
        If comment.isGothic Then
            tempFontStyle = FontStyle.Normal
        ElseIf comment.isMincho Then
            tempFontStyle = FontStyle.Normal
        ElseIf comment.isCommentArtFont Then
            tempFontStyle = FontStyle.Normal
        ElseIf comment.rows > 1 Then
            If COMMENT_AA_FONT_ITALIC Then
                tempFontStyle = FontStyle.Italic
            Else
                tempFontStyle = FontStyle.Normal
            End If
        Else
            If COMMENT_FONT_ITALIC Then
                tempFontStyle = FontStyle.Italic
            Else
                tempFontStyle = FontStyle.Normal
            End If
        End If
        getDrawFontStyleDirect2D = tempFontStyle

    End Function

End Class
