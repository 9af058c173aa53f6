' Helpers on the main form that turn one parsed comment into drawing settings: they split a
' command string into tokens, resolve its color, font size, font family, style and weight, and
' compute opacity, all from the shared settings in clsCommon. getCommentSize calls getDrawFont to
' measure text, and it may first set isCommentArtFont, which changes the font getDrawFont returns.
' So the size must be computed before the font is read for drawing. getCommentColor reads and may
' overwrite colorRGB, using the per-user color table, the owner default-color list and the form's
' rnd generator. The browse buttons only copy a chosen path into a text box, and the exit menu
' item closes the form.
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Text

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "フィールド"

    'シーン分割を跨がないコメントの数

    '作業フォルダ
    'FFMPEGパス
    '変換元動画パス

#End Region

#Region "補助メソッド"

    ''' <summary>
    ''' コメントをNicoScript配列に変換する
    ''' </summary>
    ''' <param name="comment"></param>
    ''' <returns></returns>
    Private Function getNicoscript(comment As String) As String()
        ' lst collects the finished tokens in order, and ns builds the token currently being read.
        Dim lst As New List(Of String)

        Dim ns As New StringBuilder

        ' quoteChar holds the quote that is open (a double quote, a single quote or 「), or Nothing
        ' outside quotes. beforeChar is the previous character, used to detect a backslash escape.
        ' specifiedSpace, when True, stops the current character from being appended.
        Dim quoteChar As String = Nothing
        Dim beforeChar As String = Nothing
        Dim specifiedSpace As Boolean = False

        ' Example: @置換 "a b" c gives three tokens, @置換, a b and c, because the space inside the
        ' double quotes is kept and the quote characters themselves are dropped.
        For commentIdx As Integer = 0 To comment.Length - 1
            Dim nowChar = comment.Substring(commentIdx, 1)

            If nowChar = """" OrElse nowChar = "'" OrElse nowChar = "「" Then
                ' A backslash only escapes the two ASCII quotes, so \「 still opens a quote. An
                ' escaped quote is not treated as a delimiter and falls through to be kept as
                ' text.
                If beforeChar = "\" AndAlso (nowChar = """" OrElse nowChar = "'") Then
                Else
                    'エスケープされておらず、引用符の場合
                    If quoteChar Is Nothing Then
                        'クオート文字の指定無し、初めての出現
                        quoteChar = nowChar
                        ' Only the first quote opens a quoted run, and the opening character is
                        ' dropped. A quote of a different kind inside an open run matches no
                        ' branch and is kept, so 'say "hi"' keeps its double quotes.
                        specifiedSpace = True
                    ElseIf nowChar = """" AndAlso quoteChar = """" Then
                        'クオート文字指定あり(「"」)
                        'クオート文字の「"」がエスケープされておらす出現
                        quoteChar = Nothing
                        specifiedSpace = True
                    ElseIf nowChar = "'" AndAlso quoteChar = "'" Then
                        'クオート文字指定あり(「'」)
                        'クオート文字の「'」がエスケープされておらす出現
                        quoteChar = Nothing
                        specifiedSpace = True
                    End If
                End If
            End If

            ' 「 is closed only by 」. A 」 seen while no 「 run is open is kept as ordinary text.
            If nowChar = "」" AndAlso quoteChar = "「" Then
                quoteChar = Nothing
                specifiedSpace = True
            End If

            'クオート内でなく、
            'エスケープ文字も「"」「\」でもない場合
            If quoteChar = """" OrElse quoteChar = "'" Then
                If nowChar = "\" Then
                    '「\」自体の前にエスケープ文字「\」がある場合以外は飛ばす
                    specifiedSpace = True
                End If

                'エスケープ文字「\」が出現で、クオート文字「"」「'」以外の出現の場合
                'エスケープ文字「\」を残す。
                If beforeChar = "\" AndAlso (nowChar <> """" AndAlso nowChar <> "'") Then
                    ns.Append("\")
                End If
            End If

            'クオート外でのスペース文字での分割
            If quoteChar Is Nothing Then
                ' Splitting happens only outside quotes, on a half-width or a full-width space.
                ' The separator is never stored, and consecutive spaces produce empty tokens, e.g.
                ' "a  b" gives a, an empty string, and b.
                If nowChar = " " OrElse nowChar = "　" Then
                    lst.Add(ns.ToString)
                    ns.Clear()

                    quoteChar = Nothing
                    ' beforeChar is cleared so that a backslash before the separator cannot act as
                    ' an escape for the first character of the next token.
                    beforeChar = Nothing
                    Continue For
                End If
            End If

            ' specifiedSpace is reset after every character, so a suppression affects only the
            ' character that set it.
            If specifiedSpace = False Then
                ns.Append(nowChar)
            End If

            beforeChar = nowChar
            specifiedSpace = False
        Next
        ' The last token is always added. An empty comment therefore yields one empty string, and
        ' an unclosed quote keeps everything after it in this final token.
        lst.Add(ns.ToString)

        Return lst.ToArray
    End Function

    ''' <summary>
    ''' コメントの色情報を取得する
    ''' </summary>
    ''' <param name="comment"></param>
    ''' <param name="bGetNicoDefaultColor">ニコニコデフォルトカラー指定を見ない場合はTrueを指定</param>
    Private Sub getCommentColor(ByRef comment As clsComment, bGetNicoDefaultColor As Boolean)
        ' The comment starts as default-colored. Commands are scanned in order, and the first one
        ' recognized as a color wins because of the Exit For below.
        comment.isDefaultColor = True

        For Each cmd As String In comment.cmds
            If cmd = "cyan" Then
                ' Each named command maps to a fixed opaque RGB value. Several second-tier names
                ' share the same value as their long alias, for example white2 and niconicowhite.
                comment.colorRGB = Color.FromArgb(255, 0, 255, 255)
                comment.isDefaultColor = False

            ElseIf cmd = "white" Then
                comment.colorRGB = Color.FromArgb(255, 255, 255, 255)
                comment.isDefaultColor = False

            ElseIf cmd = "green" Then
                comment.colorRGB = Color.FromArgb(255, 0, 255, 0)
                comment.isDefaultColor = False

            ElseIf cmd = "blue" Then
                comment.colorRGB = Color.FromArgb(255, 0, 0, 255)
                comment.isDefaultColor = False

            ElseIf cmd = "pink" Then
                comment.colorRGB = Color.FromArgb(255, 255, 128, 128)
                comment.isDefaultColor = False

            ElseIf cmd = "yellow" Then
                comment.colorRGB = Color.FromArgb(255, 255, 255, 0)
                comment.isDefaultColor = False

            ElseIf cmd = "red" Then
                comment.colorRGB = Color.FromArgb(255, 255, 0, 0)
                comment.isDefaultColor = False

            ElseIf cmd = "orange" Then
                comment.colorRGB = Color.FromArgb(255, 255, 192, 0)
                comment.isDefaultColor = False

            ElseIf cmd = "purple" Then
                comment.colorRGB = Color.FromArgb(255, 192, 0, 255)
                comment.isDefaultColor = False

            ElseIf cmd = "black" Then
                comment.colorRGB = Color.FromArgb(255, 0, 0, 0)
                comment.isDefaultColor = False

            ElseIf cmd = "white2" Then
                comment.colorRGB = Color.FromArgb(255, 204, 204, 153)
                comment.isDefaultColor = False

            ElseIf cmd = "niconicowhite" Then
                comment.colorRGB = Color.FromArgb(255, 204, 204, 153)
                comment.isDefaultColor = False

            ElseIf cmd = "red2" Then
                comment.colorRGB = Color.FromArgb(255, 204, 0, 51)
                comment.isDefaultColor = False

            ElseIf cmd = "truered" Then
                comment.colorRGB = Color.FromArgb(255, 204, 0, 51)
                comment.isDefaultColor = False

            ElseIf cmd = "pink2" Then
                comment.colorRGB = Color.FromArgb(255, 255, 51, 204)
                comment.isDefaultColor = False

            ElseIf cmd = "orange2" Then
                comment.colorRGB = Color.FromArgb(255, 255, 102, 0)
                comment.isDefaultColor = False

            ElseIf cmd = "passionorange" Then
                comment.colorRGB = Color.FromArgb(255, 255, 102, 0)
                comment.isDefaultColor = False

            ElseIf cmd = "yellow2" Then
                comment.colorRGB = Color.FromArgb(255, 153, 153, 0)
                comment.isDefaultColor = False

            ElseIf cmd = "madyellow" Then
                comment.colorRGB = Color.FromArgb(255, 153, 153, 0)
                comment.isDefaultColor = False

            ElseIf cmd = "green2" Then
                comment.colorRGB = Color.FromArgb(255, 0, 204, 102)
                comment.isDefaultColor = False

            ElseIf cmd = "elementalgreen" Then
                comment.colorRGB = Color.FromArgb(255, 0, 204, 102)
                comment.isDefaultColor = False

            ElseIf cmd = "cyan2" Then
                comment.colorRGB = Color.FromArgb(255, 0, 204, 204)
                comment.isDefaultColor = False

            ElseIf cmd = "blue2" Then
                comment.colorRGB = Color.FromArgb(255, 51, 153, 255)
                comment.isDefaultColor = False

            ElseIf cmd = "marineblue" Then
                comment.colorRGB = Color.FromArgb(255, 51, 153, 255)
                comment.isDefaultColor = False

            ElseIf cmd = "purple2" Then
                comment.colorRGB = Color.FromArgb(255, 102, 51, 204)
                comment.isDefaultColor = False

            ElseIf cmd = "nobleviolet" Then
                comment.colorRGB = Color.FromArgb(255, 102, 51, 204)
                comment.isDefaultColor = False

            ElseIf cmd = "black2" Then
                comment.colorRGB = Color.FromArgb(255, 102, 102, 102)
                comment.isDefaultColor = False

            ElseIf cmd.StartsWith("#") Then
                ' A # command is read as hex RGB. Example: #FF8000 is 16744448, so rr = 16744448 /
                ' 65536 = 255, gg = (16744448 - 16711680) / 256 = 128 and bb = 0. Text that fails
                ' to parse, or components outside 0 to 255, raise an exception that is swallowed,
                ' and scanning moves on to the next command.
                Try
                    Dim argb As Integer = CInt("&H" & cmd.Substring(1))
                    Dim rr As Integer = CInt(Math.Floor(argb / 256 / 256))
                    Dim gg As Integer = CInt(Math.Floor((argb - (rr * 256 * 256)) / 256))
                    Dim bb As Integer = CInt(argb Mod 256)

                    comment.colorRGB = Color.FromArgb(255, rr, gg, bb)
                    comment.isDefaultColor = False
                Catch ex As Exception

                End Try
            End If

            ' Unknown commands and failed hex values leave isDefaultColor True, so the loop keeps
            ' looking.
            If comment.isDefaultColor = False Then
                Exit For
            End If
        Next

        ' When the flag is True, everything below is skipped, and a comment with no color command
        ' keeps whatever colorRGB it already had.
        If bGetNicoDefaultColor = False Then
            If clsCommon.applyNicoDefaultColor AndAlso comment.fork = "1" Then
                ' An owner comment (fork "1") whose whole text is the full-width or half-width
                ' @デフォルト marker is flagged complete, but only while the owner default-color
                ' feature is on.
                If comment.comment = "＠デフォルト" OrElse comment.comment = "@デフォルト" Then
                    comment.complete = True
                End If
            End If

            If comment.isDefaultColor Then
                'デフォルト色なしで、かつニコデフォルトカラーが有効な場合
                If clsCommon.applyNicoDefaultColor AndAlso clsCommon.nicoDefaultColorList.Count > 0 Then
                    Try
                        ' The color starts at the configured default, and then every list entry
                        ' whose vpos is at or before this comment's vpos overwrites it. The last
                        ' qualifying entry in list order wins: with entries at vpos 0 and 500, a
                        ' comment at 300 takes the first entry's color.
                        comment.colorRGB = clsCommon.defaultColor

                        For Each dc As clsComment In clsCommon.nicoDefaultColorList
                            If dc.vpos <= comment.vpos Then
                                comment.colorRGB = dc.colorRGB
                            End If
                        Next
                    Catch ex As Exception

                    End Try
                ElseIf clsCommon.defaultColorRandom Then
                    ' A color already stored for this user is reused, so one user's comments stay
                    ' one color. A newly drawn random color is not stored here.
                    If clsCommon.userColorList.ContainsKey(comment.userId) Then
                        comment.colorRGB = clsCommon.userColorList(comment.userId)
                    Else
                        ' Up to six random colors are tried (i from 0 to 5). The first whose
                        ' channel sum is above 255 is kept, which rejects very dark colors.
                        Dim i As Integer = 0
                        Do While i <= 5
                            ' Random.Next excludes its upper bound, so each channel lies in 0 to
                            ' 254.
                            Dim r As Integer = rnd.Next(0, 255)
                            Dim g As Integer = rnd.Next(0, 255)
                            Dim b As Integer = rnd.Next(0, 255)
                            comment.colorRGB = Color.FromArgb(255, r, g, b)

                            Dim rgb As Integer = r + g + b
                            If rgb > 255 Then
                                Exit Do
                            End If

                            i += 1
                        Loop

                        ' i exceeds 5 only when all six attempts failed. In that case the last
                        ' dark candidate is replaced with white.
                        If i > 5 Then
                            comment.colorRGB = Color.White
                        End If
                    End If
                Else
                    ' Without the random option, a stored user color still takes priority over the
                    ' configured default.
                    If clsCommon.userColorList.ContainsKey(comment.userId) Then
                        comment.colorRGB = clsCommon.userColorList(comment.userId)
                    Else
                        comment.colorRGB = clsCommon.defaultColor
                    End If
                End If
            End If

            ' This runs last, so a deleted comment turns red even when it carried an explicit
            ' color command.
            If clsCommon.OWNER_DELETED_COMMENT_EFFECT Then
                If comment.isDeleted Then
                    comment.colorRGB = Color.FromArgb(255, 255, 0, 0)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' コメントの大きさを取得する
    ''' </summary>
    ''' <param name="comment"></param>
    Private Sub getCommentSize(ByRef comment As clsComment)
        ' The base size is one row of the draw area scaled by a percentage. Example: a draw height
        ' of 720, 12 rows and a rate of 100 give 720 / 12 * 1 = 60.
        Dim fontSize! = commentDrawHeight / clsCommon.COMMENT_ROWS * (clsCommon.COMMENT_FONT_SIZE_RATE / 100)

        ' Big multiplies by the factor and small divides by it, so with a factor of 1.5 the base
        ' of 60 becomes 90 or 40.
        If comment.isBig Then
            fontSize = fontSize * clsCommon.BIG_SMALL_FACTOR
        ElseIf comment.isSmall Then
            fontSize = fontSize / clsCommon.BIG_SMALL_FACTOR
        End If

        ' These comments keep the scaled base size and skip every width and row adjustment below.
        If comment.isBSP OrElse comment.isPerm Then
            'BSPコメ、ニコスクリプトの場所指定コメは、画面全体からはみ出てもいいので処理しない
        Else
            '上中下コメント、複数行コメントの場合、画面幅を取得可能で分けて大きさを変える。

            'アート優先設定の場合
            If clsCommon.COMMENT_ART_PRIORITY Then
                ' AndAlso binds tighter than OrElse, and the setting is already True inside this
                ' block, so the test passes for any multi-row comment or any top or bottom
                ' comment.
                If comment.rows > 1 OrElse (comment.isUe OrElse comment.isShita) AndAlso clsCommon.COMMENT_ART_PRIORITY Then
                    '10行を超える場合
                    'もしくは、上下コメント、かつ通常の行のコメントでない場合
                    '行数、行配置に関わらずサイズを60px固定に近づける

                    '上下かつ大行
                    If comment.isBig Then
                        ' These fixed sizes replace the scaled base. With a height of 720, big
                        ' gives about 84.7, medium about 55.4 and small about 34.3.
                        fontSize = commentDrawHeight / 8.5
                    End If
                    '上下かつ中行
                    If comment.isBig = False AndAlso comment.isSmall = False Then
                        fontSize = commentDrawHeight / 13
                    End If
                    '上下かつ小行
                    If comment.isSmall Then
                        fontSize = commentDrawHeight / 21
                    End If

                    ' Without the last-line flag, taller comments get the smaller sizes so that
                    ' more rows fit. With a height of 720, these are 45 for big, 28.8 for medium
                    ' and about 18.9 for small.
                    If comment.isEnder = False Then
                        '最終行フラグが立っていない場合は、貼れるだけ乗せる
                        '上下かつ大行かつ3行以上
                        If comment.isBig AndAlso comment.rows >= 3 Then
                            fontSize = commentDrawHeight / 16
                        End If
                        '上下かつ中行かつ5行以上
                        If comment.isBig = False AndAlso comment.isSmall = False AndAlso comment.rows >= 5 Then
                            fontSize = commentDrawHeight / 25
                        End If
                        '上下かつ小行かつ7行以上
                        If comment.isSmall AndAlso comment.rows >= 7 Then
                            fontSize = commentDrawHeight / 38
                        End If
                    End If

                    ' Comments with no explicit font become comment-art comments. getDrawFont then
                    ' returns the gothic font, and the measurements below already use that font.
                    If comment.isGothic = False AndAlso comment.isMincho = False AndAlso comment.isDefont = False Then
                        comment.isCommentArtFont = True
                    End If
                End If
            End If

            'パフォーマンス向上の為、上下コメントのみに（元々上下コメントの時のみ処理していた）
            If comment.isUe OrElse comment.isShita Then
                ' The width of one full-width space, measured in the same font and size, is the
                ' unit used to count the comment's width in characters.
                Dim frmText As New System.Windows.Media.FormattedText("　",
                                                 System.Globalization.CultureInfo.CurrentCulture,
                                                 System.Windows.FlowDirection.LeftToRight,
                                                 New System.Windows.Media.Typeface(New System.Windows.Media.FontFamily(getDrawFont(comment)), System.Windows.FontStyles.Normal, System.Windows.FontWeights.Normal, System.Windows.FontStretches.Normal),
                                                 fontSize,
                                                 System.Windows.Media.Brushes.White)

                ' Each pair of half-width spaces is replaced by one full-width space before
                ' measuring, so the measured width matches what is drawn.
                Dim frmStr As New System.Windows.Media.FormattedText(Replace(comment.comment, "  ", "　"),
                                                System.Globalization.CultureInfo.CurrentCulture,
                                                System.Windows.FlowDirection.LeftToRight,
                                                New System.Windows.Media.Typeface(New System.Windows.Media.FontFamily(getDrawFont(comment)), System.Windows.FontStyles.Normal, System.Windows.FontWeights.Normal, System.Windows.FontStretches.Normal),
                                                fontSize,
                                                System.Windows.Media.Brushes.White)
                ' blnCnt is the text width expressed in full-width characters, rounded by CInt. It
                ' is computed before the width shrink below, and because it is a ratio of two
                ' widths at one size, it does not depend on fontSize.
                Dim blnCnt As Integer = CInt(frmStr.WidthIncludingTrailingWhitespace / frmText.WidthIncludingTrailingWhitespace)

                ' Normal comments are capped at three quarters of the window width, and full
                ' comments at the whole width. Example: a window of 1280 gives a cap of 960, so a
                ' text 1200 wide scales fontSize by 960 / 1200 = 0.8.
                If comment.isFull = False Then
                    '最大横幅を超えたらサイズ変更
                    If comment.windowWidth / 4 * 3 < frmStr.WidthIncludingTrailingWhitespace Then
                        fontSize = fontSize * (comment.windowWidth / 4 * 3 / frmStr.WidthIncludingTrailingWhitespace)
                    End If
                Else
                    '最大横幅を超えたらサイズ変更
                    If comment.windowWidth < frmStr.WidthIncludingTrailingWhitespace Then
                        fontSize = fontSize * (comment.windowWidth / frmStr.WidthIncludingTrailingWhitespace)
                    End If
                End If

                '下コメントかつ画面の高さを超える場合
                If comment.isShita AndAlso comment.rows > 60 Then
                    Dim frmStrEnter As New System.Windows.Media.FormattedText(Replace(comment.comment, "  ", "　"), System.Globalization.CultureInfo.CurrentCulture, System.Windows.FlowDirection.LeftToRight, New System.Windows.Media.Typeface(New System.Windows.Media.FontFamily(getDrawFont(comment)), System.Windows.FontStyles.Normal, System.Windows.FontWeights.Normal, System.Windows.FontStretches.Normal), fontSize, System.Windows.Media.Brushes.White)

                    '改行行で高さを超える場合
                    If comment.windowHeight < frmStrEnter.Height Then
                        ' A bottom comment taller than the window is moved to the top, so it is
                        ' anchored from the top edge.
                        comment.isUe = True
                        comment.isShita = False
                    End If
                End If

                '上下の場合、横幅を規定文字数以内に収める
                '最終行フラグが立っている場合、規定行数で自動改行するのでダブルリサイズ計算は行わない
                If comment.isEnder = False Then
                    '上下かつ大行かつ3行以上
                    If comment.isBig AndAlso comment.rows >= 3 Then

                        ' When the text is wide, these thresholds overwrite any width-based size
                        ' computed above and set isDoubleResize. Full comments get a higher
                        ' threshold because they have the whole window width available.
                        If comment.isFull = False Then
                            If blnCnt >= 25 Then
                                If comment.rows >= 16 Then
                                    ' The height is divided by the row count, capped at 16. With a
                                    ' height of 720 and 20 rows, this gives 720 / 16 = 45.
                                    fontSize = commentDrawHeight / 16
                                Else
                                    fontSize = commentDrawHeight / comment.rows
                                End If
                                comment.isDoubleResize = True
                            End If
                        Else
                            If blnCnt >= 31 Then
                                If comment.rows >= 16 Then
                                    fontSize = commentDrawHeight / 16
                                Else
                                    fontSize = commentDrawHeight / comment.rows
                                End If
                                comment.isDoubleResize = True
                            End If
                        End If
                    End If

                    '上下かつ中行かつ5行以上
                    If comment.isBig = False AndAlso comment.isSmall = False AndAlso comment.rows >= 5 Then
                        If comment.isFull = False Then
                            ' Medium comments of 5 or more rows that are at least 40 characters
                            ' wide (50 when full) get one twenty-fifth of the draw height.
                            If blnCnt >= 40 Then
                                fontSize = commentDrawHeight / 25
                                comment.isDoubleResize = True
                            End If
                        Else
                            If blnCnt >= 50 Then
                                fontSize = commentDrawHeight / 25
                                comment.isDoubleResize = True
                            End If
                        End If
                    End If

                    '上下かつ小行かつ7行以上
                    If comment.isSmall AndAlso comment.rows >= 7 Then
                        If comment.isFull = False Then
                            ' For small comments that are not full, both checks can pass. The
                            ' second runs later, so text 130 or more characters wide ends at one
                            ' sixtieth of the height rather than one thirty-eighth.
                            If blnCnt >= 57 Then
                                fontSize = commentDrawHeight / 38
                                comment.isDoubleResize = True
                            End If
                            If blnCnt >= 130 Then
                                fontSize = commentDrawHeight / 60
                                comment.isDoubleResize = True
                            End If
                        Else
                            If blnCnt >= 71 Then
                                fontSize = commentDrawHeight / 38
                                comment.isDoubleResize = True
                            End If
                        End If
                    End If
                End If
            End If
        End If

        ' The size is clamped to at least 1, so a very small draw height or a strong shrink still
        ' yields a usable size.
        If fontSize < 1 Then
            fontSize = 1
        End If

        ' Only the final size is stored. The top and bottom flags and the art and double-resize
        ' flags may also have been changed above.
        comment.fontSize = fontSize
    End Sub

    ''' <summary>
    ''' 表示フォントを求める
    ''' </summary>
    ''' <param name="comment"></param>
    ''' <returns></returns>
    Private Function getDrawFont(ByRef comment As clsComment) As String
        ' An explicit font command wins, checked in the order gothic, mincho, defont. Comment-art
        ' comments come next, then multi-row text uses the ASCII-art font. Single-row text uses
        ' the normal comment font.
        Dim drawFontName As String

        If comment.isGothic Then
            '角ゴシック体に固定の場合
            drawFontName = clsCommon.GOTHIC_FONT_NAME
        ElseIf comment.isMincho Then
            '明朝体に固定の場合
            drawFontName = clsCommon.MINCHO_FONT_NAME
        ElseIf comment.isDefont Then
            'nico2の「丸ゴシック体」の場合
            drawFontName = clsCommon.DEFONT_FONT_NAME
        ElseIf comment.isCommentArtFont Then
            'コメントアートの場合は角ゴシック体
            drawFontName = clsCommon.GOTHIC_FONT_NAME
        ElseIf comment.rows > 1 Then
            'アスキーアート
            drawFontName = clsCommon.COMMENT_AA_FONT
        Else
            ' Every branch returns a configured font name, so the result is only as valid as the
            ' settings in clsCommon.
            drawFontName = clsCommon.COMMENT_FONT
        End If

        Return drawFontName
    End Function

    ''' <summary>
    ''' 表示フォントスタイルを求める
    ''' </summary>
    ''' <param name="comment"></param>
    ''' <returns></returns>
    Private Function getDrawFontStyle(ByRef comment As clsComment) As System.Windows.FontStyle
        ' Gothic, mincho and comment-art comments are never italic. Defont is not tested here, so
        ' a defont comment follows the row-based italic settings like any other comment.
        Dim style As System.Windows.FontStyle

        If comment.isGothic Then
            '角ゴシック体に固定の場合
            style = System.Windows.FontStyles.Normal
        ElseIf comment.isMincho Then
            '明朝体に固定の場合
            style = System.Windows.FontStyles.Normal
        ElseIf comment.isCommentArtFont Then
            'コメントアートの場合
            style = System.Windows.FontStyles.Normal
        ElseIf comment.rows > 1 Then
            'アスキーアート
            If clsCommon.COMMENT_AA_FONT_ITALIC Then
                ' Multi-row comments use the italic setting for the ASCII-art font.
                style = System.Windows.FontStyles.Italic
            Else
                style = System.Windows.FontStyles.Normal
            End If
        Else
            ' Single-row comments use the italic setting for the normal comment font.
            If clsCommon.COMMENT_FONT_ITALIC Then
                style = System.Windows.FontStyles.Italic
            Else
                style = System.Windows.FontStyles.Normal
            End If
        End If

        Return style
    End Function

    ''' <summary>
    ''' 表示フォント太字を求める
    ''' </summary>
    ''' <param name="comment"></param>
    ''' <returns></returns>
    Private Function getDrawFontBold(ByRef comment As clsComment) As System.Windows.FontWeight
        ' The configured weight is a string compared with each FontWeights name, and any unmatched
        ' value falls back to Normal. Only the row count chooses which setting is read; font flags
        ' play no part.
        Dim bold As System.Windows.FontWeight

        If comment.rows > 1 Then
            'アスキーアート
            If clsCommon.COMMENT_AA_FONT_WEIGHT = System.Windows.FontWeights.Thin.ToString Then
                bold = System.Windows.FontWeights.Thin
            ElseIf clsCommon.COMMENT_AA_FONT_WEIGHT = System.Windows.FontWeights.ExtraLight.ToString Then
                bold = System.Windows.FontWeights.ExtraLight
            ElseIf clsCommon.COMMENT_AA_FONT_WEIGHT = System.Windows.FontWeights.Light.ToString Then
                bold = System.Windows.FontWeights.Light
            ElseIf clsCommon.COMMENT_AA_FONT_WEIGHT = System.Windows.FontWeights.Normal.ToString Then
                bold = System.Windows.FontWeights.Normal
            ElseIf clsCommon.COMMENT_AA_FONT_WEIGHT = System.Windows.FontWeights.Medium.ToString Then
                bold = System.Windows.FontWeights.Medium
            ElseIf clsCommon.COMMENT_AA_FONT_WEIGHT = System.Windows.FontWeights.DemiBold.ToString Then
                bold = System.Windows.FontWeights.DemiBold
            ElseIf clsCommon.COMMENT_AA_FONT_WEIGHT = System.Windows.FontWeights.Bold.ToString Then
                bold = System.Windows.FontWeights.Bold
            ElseIf clsCommon.COMMENT_AA_FONT_WEIGHT = System.Windows.FontWeights.ExtraBold.ToString Then
                bold = System.Windows.FontWeights.ExtraBold
            ElseIf clsCommon.COMMENT_AA_FONT_WEIGHT = System.Windows.FontWeights.Black.ToString Then
                bold = System.Windows.FontWeights.Black
            ElseIf clsCommon.COMMENT_AA_FONT_WEIGHT = System.Windows.FontWeights.ExtraBlack.ToString Then
                bold = System.Windows.FontWeights.ExtraBlack
            Else
                bold = System.Windows.FontWeights.Normal
            End If
        Else
            If clsCommon.COMMENT_FONT_WEIGHT = System.Windows.FontWeights.Thin.ToString Then
                bold = System.Windows.FontWeights.Thin
            ElseIf clsCommon.COMMENT_FONT_WEIGHT = System.Windows.FontWeights.ExtraLight.ToString Then
                bold = System.Windows.FontWeights.ExtraLight
            ElseIf clsCommon.COMMENT_FONT_WEIGHT = System.Windows.FontWeights.Light.ToString Then
                bold = System.Windows.FontWeights.Light
            ElseIf clsCommon.COMMENT_FONT_WEIGHT = System.Windows.FontWeights.Normal.ToString Then
                bold = System.Windows.FontWeights.Normal
            ElseIf clsCommon.COMMENT_FONT_WEIGHT = System.Windows.FontWeights.Medium.ToString Then
                bold = System.Windows.FontWeights.Medium
            ElseIf clsCommon.COMMENT_FONT_WEIGHT = System.Windows.FontWeights.DemiBold.ToString Then
                bold = System.Windows.FontWeights.DemiBold
            ElseIf clsCommon.COMMENT_FONT_WEIGHT = System.Windows.FontWeights.Bold.ToString Then
                bold = System.Windows.FontWeights.Bold
            ElseIf clsCommon.COMMENT_FONT_WEIGHT = System.Windows.FontWeights.ExtraBold.ToString Then
                bold = System.Windows.FontWeights.ExtraBold
            ElseIf clsCommon.COMMENT_FONT_WEIGHT = System.Windows.FontWeights.Black.ToString Then
                bold = System.Windows.FontWeights.Black
            ElseIf clsCommon.COMMENT_FONT_WEIGHT = System.Windows.FontWeights.ExtraBlack.ToString Then
                bold = System.Windows.FontWeights.ExtraBlack
            Else
                bold = System.Windows.FontWeights.Normal
            End If
        End If

        Return bold
    End Function

    ''' <summary>
    ''' コメントの不透明度を取得する
    ''' </summary>
    ''' <param name="comment"></param>
    ''' <returns></returns>
    Private Function getCommentOpacity(comment As clsComment) As Integer
        ' Example: a base of 200, a 30-character single-row comment with the length option on, and
        ' a comment opacity of 0.5 give (200 - 30) * 0.5 = 85.
        Dim opacity As Integer = clsCommon.OPACITY

        ' Permanent, owner and YouTube caption comments keep the base value unchanged and skip the
        ' lower limit of 20 applied below.
        If comment.isPerm Then
            '白文字
        ElseIf comment.fork = "1" Then
            '投コメ
        ElseIf comment.isYoutubeCaption Then
            'YoutTubeの字幕コメントの場合
        Else
            '行数が短い場合
            If clsCommon.OPACITY_UP AndAlso comment.rows = 1 Then
                ' Longer single-row comments become more transparent, losing one unit per
                ' character.
                opacity = opacity - comment.comment.Length
            End If

            If clsCommon.NICONICO_OPACITY_CANCEL = False AndAlso comment.opacity < 1 Then
                ' The comment's own opacity is applied only when it is below 1, so values of 1 or
                ' more leave the result unchanged.
                opacity = CInt(opacity * comment.opacity)
            End If

            ' The result never drops below 20, however long the text or however low the comment's
            ' opacity.
            If opacity < 20 Then
                opacity = 20
            End If
        End If

        Return opacity
    End Function

    ''' <summary>
    ''' コメントの不透明度を取得する
    ''' </summary>
    ''' <returns></returns>
    Private Function getScreenOpacity() As Integer
        ' Opacity drops by half a unit per counted comment. Example: a base of 200 with 25
        ' comments gives 187.5, which CInt rounds to the even value 188. The lower limit is 20.
        Dim opacity As Integer = clsCommon.OPACITY
        'シーン分割を跨がないコメントによる不透明度
        opacity = CInt(opacity - screenCommentCnt / 2)

        If opacity < 20 Then
            opacity = 20
        End If

        Return opacity
    End Function

#End Region

#Region "Control_EventHandler"

    ''' <summary>
    ''' The chosen path is written to txtSourceFilePath only when the dialog returns OK. Cancelling
    ''' leaves the text box unchanged.
    ''' </summary>
    Private Sub btnSourceFileBrowse_Click(sender As Object, e As EventArgs) Handles btnSourceFileBrowse.Click
        'OpenFileDialogクラスのインスタンスを作成
        Dim ofd As New OpenFileDialog()

        'すべてのファイルを表示する
        ofd.Filter = "すべてのファイル(*.*)|*.*"
        'フィルタを設定する
        'すべてのファイルを最初に選択されるようにする
        ofd.FilterIndex = 2
        'タイトルを設定する
        ofd.Title = "開くファイルを選択してください"
        'ダイアログボックスを閉じる前に現在のディレクトリを復元するようにする
        ofd.RestoreDirectory = True
        '存在しないファイルの名前が指定されたとき警告を表示する
        '既定値はTrue
        ofd.CheckFileExists = True
        '存在しないパスが指定されたとき警告を表示する
        '既定値はTrue
        ofd.CheckPathExists = True

        'ダイアログを表示する
        If ofd.ShowDialog() = DialogResult.OK Then
            'OKボタンがクリックされたとき、選択されたファイル名を表示する
            txtSourceFilePath.Text = ofd.FileName
        End If
    End Sub

    ''' <summary>
    ''' The chosen folder is written to txtWorkFolder only on OK. The dialog is owned by this form.
    ''' </summary>
    Private Sub btnWorkFolderBrowse_Click(sender As Object, e As EventArgs) Handles btnWorkFolderBrowse.Click
        'FolderBrowserDialogクラスのインスタンスを作成
        Dim fbd As New FolderBrowserDialog()

        '上部に表示する説明テキストを指定する
        fbd.Description = "作業フォルダを指定してください。"
        'ルートフォルダを指定する
        'デフォルトでDesktop
        fbd.RootFolder = Environment.SpecialFolder.Desktop
        '新しいフォルダを作成するボタンを表示する
        '既定値はTrue
        fbd.ShowNewFolderButton = True

        'ダイアログを表示する
        If fbd.ShowDialog(Me) = DialogResult.OK Then
            '選択されたフォルダを表示する
            txtWorkFolder.Text = fbd.SelectedPath
        End If
    End Sub

    ''' <summary>
    ''' The chosen executable is written to txtFfmpegPath only on OK.
    ''' </summary>
    Private Sub btnFfmpegPathBrowse_Click(sender As Object, e As EventArgs) Handles btnFfmpegPathBrowse.Click
        'OpenFileDialogクラスのインスタンスを作成
        Dim ofd As New OpenFileDialog()

        ' The only filter offered lists files ending in .exe.
        ofd.Filter = "ffmepgの実行ファイル(*.exe)|*.exe"
        'フィルタを設定する
        ofd.FilterIndex = 2
        'タイトルを設定する
        ofd.Title = "ffmpeg.exeを選択してください"
        'ダイアログボックスを閉じる前に現在のディレクトリを復元するようにする
        ofd.RestoreDirectory = True
        '存在しないファイルの名前が指定されたとき警告を表示する
        '既定値はTrue
        ofd.CheckFileExists = True
        '存在しないパスが指定されたとき警告を表示する
        '既定値はTrue
        ofd.CheckPathExists = True

        'ダイアログを表示する
        If ofd.ShowDialog() = DialogResult.OK Then
            'OKボタンがクリックされたとき、選択されたファイル名を表示する
            txtFfmpegPath.Text = ofd.FileName
        End If
    End Sub

#End Region

    ''' <summary>
    ''' The menu item closes the form through the normal Close path, so the form's closing events
    ''' still run.
    ''' </summary>
    Private Sub tsmiExit_Click(sender As Object, e As EventArgs) Handles tsmiExit.Click
        Me.Close()
    End Sub

End Class
