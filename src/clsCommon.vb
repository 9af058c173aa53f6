''' <summary>
''' Holds process-wide settings and state as shared fields: display timing, fonts, colors, rendering
''' options, comment lists and encoding options, plus lock objects. Two shared methods turn a
''' comment's space-separated mail string into flags, position and display time.
''' analyseCommentCommand must run before setCommentDisplayTime, since the latter reads the cmds
''' list and the ue/shita/fixed-position flags the former fills. Which commands take effect depends
''' on commandRemoveList and NG_ALL_CANCEL at call time. removeControlMoji strips control characters
''' from text.
''' </summary>
Public Class clsCommon

    ''' <summary>
    ''' Evaluated once, at type initialization, from the executing assembly's file path, with the
    ''' directory and extension removed.
    ''' </summary>
    Public Shared appFileName As String = System.IO.Path.GetFileNameWithoutExtension(System.Reflection.Assembly.GetExecutingAssembly.Location)

    Public Shared commentHash() As clsComment

    Public Shared CONFIG_FOLDER As String = ""

    Public Shared Sub openWebBrowser(url As String)

        ' Passes the string straight to Process.Start with no checking, so whatever handler the
        ' system associates with it is launched.
        Process.Start(url)

    End Sub

    Public Shared SPEED As Double = 1.0
    Public Shared SPEED_RESET As Boolean = False
    Public Shared COMMENT_SPEED_1X As Boolean = False
    Public Shared FPS_DISPLAY As Boolean = False
    Public Shared COMME_DISPLAY As Boolean = False

    ''' <summary>
    ''' Seconds, converted to milliseconds in setCommentDisplayTime; used for comments that are not
    ''' ue, shita, BSP or fixed-position.
    ''' </summary>
    Public Shared COMMENT_DISPLAY_TIME As Double = 5.0
    ''' <summary>
    ''' Seconds applied instead of COMMENT_DISPLAY_TIME when a comment is ue, shita, BSP or has a
    ''' fixed position.
    ''' </summary>
    Public Shared FIX_COMMENT_DISPLAY_TIME As Double = 3.0
    Public Shared COMMENT_FONT As String = "ＭＳ Ｐゴシック"
    Public Shared COMMENT_AA_FONT As String = "ＭＳ Ｐゴシック"
    Public Shared GOTHIC_FONT_NAME As String = "MS UI Gothic"
    Public Shared MINCHO_FONT_NAME As String = "MS UI Mincho"
    Public Shared DEFONT_FONT_NAME As String = "ＭＳ Ｐゴシック"

    Public Shared COMMENT_AA_FONT_WEIGHT As String = "Normal"
    Public Shared COMMENT_AA_FONT_ITALIC As Boolean = False
    Public Shared COMMENT_FONT_WEIGHT As String = "Normal"
    Public Shared COMMENT_FONT_ITALIC As Boolean = False
    Public Shared COMMENT_FONT_SIZE_RATE As Integer = 70
    Public Shared BIG_SMALL_FACTOR As Double = 1.5

    Public Shared COMMENT_DISPLAY_MAX As Integer = 0
    Public Shared COMMENT_DISPLAY_LIMIT_PER_MIN As Integer = 0
    Public Shared PART_COMMENT_COUNT As Integer = 5000

    Public Shared COMMENT_PLAYER_INIT_DISPLAY As Boolean = False
    Public Shared CHANNEL_LIST_INIT_DISPLAY As Boolean = False


    Public Shared COMMENT_FUCHI As Double = 7.0

    Public Shared COMMENT_FUCHI_BOKASHI As Boolean = False
    Public Shared COMMENT_EDGING_STYLE As Boolean = False

    Public Shared COMMENT_KAGE_KYORI As Double = 1.0
    Public Shared COMMENT_ROWS As Integer = 12
    Public Shared FPS As Integer = 60
    Public Shared VSYNC As Boolean = True
    Public Shared DRAW_TYPE As Integer = 1
    Public Shared DRAW_TYPE_DIRECT2D As Boolean = False

    Public Shared DRAW_COLOR_EMOJI As Boolean = False
    Public Shared DRAW_CUSTOM_EMOJI As Boolean = False

    Public Shared TOP_MARGIN As Double = 5
    Public Shared BOTTOM_MARGIN As Double = 5
    Public Shared BACK_PANEL As Boolean = False
    Public Shared OPACITY As Integer = 100
    Public Shared OPACITY_UP As Boolean = False
    Public Shared OPACITY_SCREEN As Boolean = False

    Public Shared NICONICO_OPACITY_CANCEL As Boolean = False


    Public Shared PERM_COMMENT As Boolean = True

    Public Shared USER_ICON_DISPLAY As Boolean = False
    Public Shared BADGE_IMAGE_DISPLAY As Boolean = False
    Public Shared USER_NAME_DISPLAY As Boolean = False


    Public Shared defaultColor As Color = Color.White
    Public Shared nicoDefaultColorList As New List(Of clsComment)
    Public Shared applyNicoDefaultColor As Boolean = True
    Public Shared applyNicoReplace As Boolean = True
    Public Shared ctrlVStreaming As Boolean = False

    Public Shared defaultColorRandom As Boolean = False

    Public Shared outlineColor As Color = Color.Black
    Public Shared userNameColor As Color = Color.Gray
    Public Shared memberNameColor As Color = Color.Gray

    Public Shared ueShitaMSPGothic As Boolean = True
    Public Shared COMMENT_ART_PRIORITY As Boolean = True

    Public Shared COMMENT_LIST_BACK_COLOR As Color = System.Drawing.SystemColors.Window
    Public Shared COMMENT_LIST_FORE_COLOR As Color = System.Drawing.SystemColors.WindowText

    Public Shared COMMENT_LIST_OPACITY As Integer = 100

    Public Shared nickNameAutoRegist As Boolean = False
    Public Shared nickNameList As New Dictionary(Of String, String)

    Public Shared userColorList As New Dictionary(Of String, Color)

    Public Shared permCommentList As New List(Of clsComment)

    Public Shared configTabIndex As Integer = 0

    Public Shared OWNER_DELETED_COMMENT_EFFECT As Boolean = True
    Public Shared DANMAKU_MODE_NO_DISPLAY As Boolean = False

    ''' <summary>
    ''' Clears every flag and the cmds list first and rebuilds them from comment.mail, so calling it
    ''' again after mail or commandRemoveList changes gives a fresh result.
    ''' </summary>
    Public Shared Sub analyseCommentCommand(comment As clsComment)

        Dim removeCmdAll As Boolean = False

        Dim removeCmdColor As Boolean = False

        ' Two entries are special: "all" suppresses every command, and "color" suppresses any
        ' command starting with "#"; other entries remove only an exact, case-sensitive match.
        For Each removeItem As String In commandRemoveList

            If removeItem = "all" Then
                removeCmdAll = True
            End If

            If removeItem = "color" Then
                removeCmdColor = True
            End If

        Next

        comment.cmds.Clear()
        comment.isUe = False
        comment.isShita = False
        comment.isBig = False
        comment.isSmall = False
        comment.isMedium = False
        comment.isInvisible = False
        comment.isFull = False
        comment.isLeft = False
        comment.isRight = False
        comment.fixPosX = 0
        comment.fixPosY = 0
        comment.isFixPos = False
        comment.isEnder = False
        comment.isCommentArtFont = False
        comment.isGothic = False
        comment.isMincho = False
        comment.isDefont = False
        comment.isNaka = False
        ' Non-breaking spaces are normalized first, so they also separate commands. Consecutive
        ' spaces yield empty tokens, which are added to cmds but match no case.
        For Each cmd As String In comment.mail.Replace(ChrW(160), " ").Split(" "c)
            ' NG_ALL_CANCEL or fork "1" keeps every command regardless of the remove list.
            ' Example: with {"color"} and mail "big #FF0000", "big" is kept and "#FF0000" is
            ' dropped.
            If NG_ALL_CANCEL OrElse comment.fork = "1" OrElse ((removeCmdAll = False) AndAlso ((removeCmdColor = False) OrElse (cmd.StartsWith("#") = False)) AndAlso (commandRemoveList.Contains(cmd) = False)) Then
                comment.cmds.Add(cmd)

                ' Matching here is case-insensitive while the remove check above is not, so "BIG"
                ' survives a "big" entry and still sets isBig. Flags are only ever set true, so
                ' "ue shita" leaves both set.
                Select Case cmd.ToLower
                    Case "ue", "top"
                        comment.isUe = True
                    Case "shita", "bottom"
                        comment.isShita = True
                    Case "big"
                        comment.isBig = True
                    Case "small"
                        comment.isSmall = True
                    Case "medium"
                        comment.isMedium = True
                    Case "invisible"
                        comment.isInvisible = True
                    Case "full"
                        comment.isFull = True
                    Case "left"
                        comment.isLeft = True
                    Case "right"
                        comment.isRight = True
                    Case "ender"
                        comment.isEnder = True
                    Case "gothic"
                        comment.isGothic = True
                    Case "mincho"
                        comment.isMincho = True
                    Case "defont"
                        comment.isDefont = True
                    Case "naka"
                        comment.isNaka = True
                    Case Else
                        ' A token such as "(10,20)" gives fixPosX 10, fixPosY 20 and isFixPos
                        ' True; CDbl parses with the current culture.
                        If cmd.StartsWith("(") AndAlso cmd.EndsWith(")") Then
                            Try
                                Dim str As String = cmd.Substring(1)
                                ' Length is cmd.Length minus the two parentheses, which drops the
                                ' closing one.
                                str = str.Substring(0, cmd.Length - 1 - 1)
                                comment.fixPosX = CDbl(str.Split(","c)(0).Trim)
                                comment.fixPosY = CDbl(str.Split(","c)(1).Trim)
                                ' Reached only if both coordinates parse. For "(10)" the second
                                ' index throws, so isFixPos stays False even though fixPosX was
                                ' already set to 10.
                                comment.isFixPos = True
                            Catch ex As Exception
                            End Try
                        End If

                End Select
            End If
        Next
    End Sub

    ''' <summary>
    ''' Produces comment.displayTime in milliseconds, starting from the configured default and
    ''' letting duration commands in cmds override it.
    ''' </summary>
    Public Shared Sub setCommentDisplayTime(comment As clsComment)

        If comment.isUe OrElse comment.isShita OrElse comment.isBSP OrElse comment.isFixPos Then
            comment.displayTime = CInt(FIX_COMMENT_DISPLAY_TIME * 1000)
        Else
            comment.displayTime = CInt(COMMENT_DISPLAY_TIME * 1000)
        End If

        ' Commands are applied in order, so the last duration command wins. "Nsec" matches are
        ' exact and case-sensitive, unlike the flag matching in analyseCommentCommand.
        For Each cmd As String In comment.cmds
            Select Case cmd
                Case "0sec"
                    comment.displayTime = 0
                Case "1sec"
                    comment.displayTime = 1000
                Case "2sec"
                    comment.displayTime = 2000
                Case "3sec"
                    comment.displayTime = 3000
                Case "4sec"
                    comment.displayTime = 4000
                Case "5sec"
                    comment.displayTime = 5000
                Case "6sec"
                    comment.displayTime = 6000
                Case "7sec"
                    comment.displayTime = 7000
                Case "8sec"
                    comment.displayTime = 8000
                Case "9sec"
                    comment.displayTime = 9000
                Case Else
                    ' Only the first "@number" run in the token counts, and only this path sets
                    ' validTime. Example: "@2.5" gives 2500 for both fields.
                    If cmd.StartsWith("@") Then
                        Try
                            ' A run like "@1.2.3" matches the pattern but fails CDbl; the
                            ' exception is swallowed and the earlier value stays.
                            Dim mc As System.Text.RegularExpressions.MatchCollection = System.Text.RegularExpressions.Regex.Matches(cmd, "@[0-9\.]+")
                            For Each m As System.Text.RegularExpressions.Match In mc
                                comment.displayTime = CInt(CDbl(m.Value.Substring(1)) * 1000)
                                comment.validTime = comment.displayTime
                                Exit For
                            Next
                        Catch ex As Exception

                        End Try

                    End If
            End Select
        Next
        ' A zero or negative result, e.g. from "0sec" or "@0", becomes 1 ms; validTime keeps
        ' whatever the "@" path set.
        If comment.displayTime <= 0 Then
            comment.displayTime = 1
        End If
    End Sub

    ''' <summary>
    ''' Copies the text character by character, keeping CR and LF but dropping other codes 0–31 and
    ''' 127, so tabs are removed.
    ''' </summary>
    Public Shared Function removeControlMoji(xmlText As String) As String
        Dim ret As String = xmlText
        Dim sb As New System.Text.StringBuilder
        For i As Integer = 0 To ret.Length - 1

            Dim str As String = ret.Substring(i, 1)

            If str = vbCr Or str = vbLf Then
                sb.Append(str)
                Continue For
            End If

            ' Asc reports the character's code in the system ANSI code page, where double-byte
            ' characters can come out negative; the ascii < 0 test keeps those.
            Dim ascii As Integer = Asc(str.Chars(0))

            If ascii < 0 OrElse ascii > 31 Then
                If ascii <> 127 Then
                    sb.Append(str)
                End If
            End If
        Next

        ' If nothing survives, including empty input, the original string is returned unchanged,
        ' so an all-control input such as two tabs comes back as is.
        If sb.Length > 0 Then
            ret = sb.ToString
        End If

        Return ret
    End Function

    Public Shared permCommentDisplay As Boolean = False

    Public Shared commentList As New List(Of clsComment)

    Public Shared partCommentList As New List(Of clsPartCommentList)
    Public Shared bspCommentList As New List(Of clsComment)

    ''' <summary>
    ''' Read by analyseCommentCommand on every call. The default comparer makes lookups
    ''' case-sensitive.
    ''' </summary>
    Public Shared commandRemoveList As New HashSet(Of String)

    ''' <summary>
    ''' When True, analyseCommentCommand ignores commandRemoveList entirely and keeps every command.
    ''' </summary>
    Public Shared NG_ALL_CANCEL As Boolean = False

    Public Shared replaceCommentList As New List(Of clsReplaceComment)
    Public Shared reverseCommentList As New List(Of clsReverseComment)

    Public Shared selectComment As clsComment = Nothing

    Public Shared SOURCE_FILE_PATH As String = ""
    Public Shared WORK_FOLDER As String = ""
    Public Shared FFMPEG_PATH As String = ""
    Public Shared DELETE_WORK_FILE As Boolean = False

    Public Shared COMMENT_IMAGE_MULTI_THREAD As Boolean = False

    Public Shared VIDEO_RESOLUTION_CHANGE As Boolean = False
    Public Shared VIDEO_RESOLUTION As String = ""
    Public Shared ASPECT_RATE_KEEP As Boolean = False
    Public Shared VIDEO_RESOLUTION_CHANGE_EXEC_FFMPEG As Boolean = True

    Public Shared VIDEO_BIT_RATE_CHANGE As Boolean = False
    Public Shared VIDEO_BIT_RATE As String = ""

    Public Shared AUDIO_BIT_RATE_CHANGE As Boolean = False
    Public Shared AUDIO_BIT_RATE As String = ""

    Public Shared CRF_CHANGE As Boolean = False
    Public Shared CRF As String = "23"

    ''' <summary>
    ''' Objects with no state of their own, usable as SyncLock targets. savePngCnt is a shared
    ''' counter kept beside them.
    ''' </summary>
    Public Shared syncSavePng As New Object
    Public Shared savePngCnt As Long = 0
    Public Shared syncYoutubeImageDownload As New Object
    Public Shared syncJpegPngSave As New Object

End Class
