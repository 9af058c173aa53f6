' Renders one video frame's comment overlay and runs two helpers: one waits for an external
' process and one saves a frame image. drawComment finds the comment parts around the current
' time, then walks their comments in a single pass. In that pass it retires finished or hidden
' comments, applies reverse-scroll rules, commits positions, draws through direct2DMoji and
' decides expiry. Comments in the ue and shita lists are only collected during that pass; their
' positions are chosen after it, so they are first drawn on a later frame. The row tables and
' counters (commentHash, ueRow, shitaRow, bspHeight) are form fields that carry state from frame
' to frame.
Option Strict Off
Imports System.IO
Imports System.Text
Imports System.Diagnostics
Imports System.Threading
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Text.Encoding
Imports SharpDX
Imports SharpDX.Direct2D1
Imports SharpDX.DirectWrite
Imports SharpDX.Windows
Imports Svg

Imports commein.clsCommon
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Must be called once per frame with increasing fileIdx. The current time in ms is 1 / FPS *
    ''' fileIdx * 1000, and a comment's vpos * 10 is on the same ms scale. For example, at FPS 30
    ''' and fileIdx 90 the time is 3000 ms, so a comment with vpos 250 (2500 ms) is due.
    ''' </summary>
    Private Sub drawComment(dc As DrawingContext, fileIdx As Long, canvasWidth As Double, canvasHeight As Double)
        ' Used only as a divisor for the BSP slide step: height / (10 / SPEED) equals height *
        ' SPEED / 10 per frame.
        Dim SCROLL_BY_FRAME As Double = SPEED
        Dim drawCnt As Integer = 0
        ' These four lists collect comments placed by rule during this frame, kept apart by
        ' whether fork is "1". They are positioned after the main loop.
        Dim ueCommentList As New List(Of clsComment)
        Dim ueCommentListFork As New List(Of clsComment)
        Dim shitaCommentList As New List(Of clsComment)
        Dim shitaCommentListFork As New List(Of clsComment)
        ' Each flag records whether its kind showed up this frame. If a kind did not, its row
        ' counter is reset at the end of the method.
        Dim bDrawUe As Boolean = False
        Dim bDrawShita As Boolean = False
        Dim bDrawUeFork As Boolean = False
        Dim bDrawShitaFork As Boolean = False
        ' Set by the first ue or shita comment this frame that has no committed position. After
        ' that, every later ue or shita comment in this frame is skipped.
        Dim bDrawBSPFixed As Boolean = False
        ' Height of the band where comments may go. For example, with a 1080 canvas, topMargin 40
        ' and BOTTOM_MARGIN 40 it is 1000.
        Me.commentDrawHeight = canvasHeight - topMargin - clsCommon.BOTTOM_MARGIN

        ' getScreenOpacity is a percentage, so dividing by 100 gives the 0 to 1 range. This push
        ' must be matched by the Pop after the loop.
        If OPACITY_SCREEN Then
            dc.PushOpacity(getScreenOpacity() / 100)
        End If
        Dim drawTargetPartComment As New List(Of clsPartCommentList)
        ' Counts the parts whose start lies before the current time, minus one, which gives the
        ' index of the last started part in list order. For example, with starts at 0, 6000 and
        ' 12000 ms and a time of 7000 ms, two parts have started and vposMax is 1. If no part has
        ' started it stays -1, no index matches, and nothing is drawn.
        Dim vposMax As Integer = -1
        For Each partComment As clsPartCommentList In clsCommon.partCommentList
            If 1 / FPS * fileIdx * 1000 > partComment.startVpos * 10 Then
                vposMax = vposMax + 1
            End If
        Next
        Dim scanCnt As Integer = 0
        ' Only the part at vposMax and its direct neighbours, where they exist, are scanned. This
        ' keeps each frame's work bounded while still catching comments that cross a part
        ' boundary.
        For Each partComment As clsPartCommentList In clsCommon.partCommentList
            If scanCnt = vposMax Then
                If scanCnt > 0 Then
                    drawTargetPartComment.Add(clsCommon.partCommentList(scanCnt - 1))
                End If
                drawTargetPartComment.Add(partComment)
                If scanCnt < clsCommon.partCommentList.Count - 1 Then
                    drawTargetPartComment.Add(clsCommon.partCommentList(scanCnt + 1))
                End If
                Exit For
            End If
            scanCnt = scanCnt + 1
        Next

        For Each partComment In drawTargetPartComment
            For Each comment In partComment.commentList

                'vposを過ぎて、overflow溢れしなかった奴が更新対象
                If comment.vpos < 0 Then Continue For

                'この時点でcompleteなら描画しなくてよい
                If comment.complete Then
                    ' The rendered image of a finished comment is released on every frame it is
                    ' visited.
                    comment.imgSrc = Nothing
                Else
                    'ニコるコメントの表示判定
                    If comment.vpos * 10 < 1 / FPS * fileIdx * 1000 Then
                        ' Empty, invisible and fork "1" slash-command comments are retired the
                        ' first time they come due, without ever being drawn.
                        If comment.comment.Length = 0 Then
                            comment.complete = True
                        ElseIf comment.isInvisible Then
                            '画面上に表示しないコメント
                            comment.complete = True
                        ElseIf comment.fork = "1" AndAlso comment.comment.StartsWith("/") Then
                            comment.complete = True
                        Else

                            ' A fork "1" comment whose raw text begins with either form of @ is
                            ' retired and skipped.
                            If comment.fork = "1" AndAlso (comment.rawComment.StartsWith("@") OrElse comment.rawComment.StartsWith("＠")) Then
                                '投票コメ
                                comment.complete = True
                                Continue For
                            End If

                            ' The first visit with no image and bDrawing False calls direct2DMoji
                            ' at x = canvasWidth, y = 0. With COMMENT_IMAGE_MULTI_THREAD on, the
                            ' comment is left for a later frame here.
                            If comment.imgSrc Is Nothing AndAlso comment.bDrawing = False Then

                                comment.windowWidth = canvasWidth
                                comment.windowHeight = commentDrawHeight
                                direct2DMoji(dc, canvasWidth, 0, comment)
                                If COMMENT_IMAGE_MULTI_THREAD Then
                                    Continue For
                                End If
                            End If

                            Dim bExecReverse As Boolean = False
                            ' A reverse entry is active from its source comment's time until
                            ' validTime + 100 ms later. The first active entry whose fork rule
                            ' matches this comment turns reversal on, and the loop is left.
                            For Each reverseComment As clsReverseComment In reverseCommentList
                                If 1 / FPS * fileIdx * 1000 >= reverseComment.srcComment.vpos * 10 AndAlso 1 / FPS * fileIdx * 1000 <= reverseComment.srcComment.vpos * 10 + reverseComment.srcComment.validTime + 100 Then
                                    Dim bForkHit = False
                                    ' The values "全" and "含む" match every comment, and "投コメ"
                                    ' matches only fork "1". The values "コメ" and "含まない", and an
                                    ' empty or Nothing rule, match comments whose fork is Nothing
                                    ' or not "1".
                                    If reverseComment.forkComment = "全" Then
                                        bForkHit = True
                                    ElseIf reverseComment.forkComment = "コメ" Then
                                        If comment.fork Is Nothing OrElse comment.fork <> "1" Then
                                            bForkHit = True
                                            GoTo ForkCheck
                                        End If
                                    ElseIf reverseComment.forkComment = "投コメ" AndAlso comment.fork = "1" Then
                                        bForkHit = True
                                    ElseIf reverseComment.forkComment = "含まない" Then
                                        If comment.fork Is Nothing OrElse comment.fork <> "1" Then
                                            bForkHit = True
                                            GoTo ForkCheck
                                        End If

                                    ElseIf reverseComment.forkComment = "含む" Then
                                        bForkHit = True
                                    ElseIf reverseComment.forkComment Is Nothing OrElse reverseComment.forkComment = "" Then
                                        If comment.fork Is Nothing OrElse comment.fork <> "1" Then
                                            bForkHit = True
                                        End If
                                    End If
ForkCheck:
                                    If bForkHit Then
                                        bExecReverse = True
                                        GoTo ReverseCheckEnd
                                    End If
                                End If
                            Next
ReverseCheckEnd:

                            ' Reversal is decided only on a comment's first draw and only for
                            ' plain scrolling comments. Setting x to -canvasWidth - width makes
                            ' drawX equal -width, so the comment starts just off the left edge.
                            If comment.isFirstDraw Then
                                comment.isFirstDraw = False
                                If bExecReverse AndAlso comment.bReset = False AndAlso comment.isUe = False AndAlso comment.isShita = False AndAlso comment.isPerm = False _
                                    AndAlso comment.isFixPos = False AndAlso comment.isVoteStart = False AndAlso comment.isVoteStop = False Then
                                    comment.x = -canvasWidth - comment.width
                                End If
                            End If


                            'ここで描画対象じゃなかったらcontinue
                            Dim drawX As Double = 0
                            Dim drawY As Double = 0
                            ' Scrolling comments store x relative to the right edge. x = 0 draws
                            ' at canvasWidth, and x = -(canvasWidth + width) puts the comment
                            ' fully off the left side.
                            drawX = canvasWidth + comment.x
                            ' Any ue or shita comment after the first uncommitted one is skipped
                            ' for this frame, whether or not its own position is committed.
                            If comment.isUe OrElse comment.isShita Then
                                If bDrawBSPFixed Then
                                    Continue For
                                ElseIf comment.bPosCommit = False Then
                                    bDrawBSPFixed = True
                                End If
                            End If
                            If comment.bDrawing = False Then
                                If comment.isFixPos Then
                                    If comment.bPosCommit = False Then
                                        Try
                                            ' Fixed positions are scaled from a 1024x576
                                            ' reference. bPosCommit is set even if the assignment
                                            ' throws, so it is never retried.
                                            comment.x = comment.fixPosX * (canvasWidth / 1024)
                                            comment.y = comment.fixPosY * (canvasHeight / 576)
                                        Catch ex As Exception
                                        End Try
                                        comment.bPosCommit = True
                                    End If
                                    ' A fixed-position comment is drawn at its scaled coordinates
                                    ' on every frame until its displayTime passes.
                                    drawX = comment.x
                                    drawY = comment.y
                                ElseIf comment.isUe Then
                                    drawX = comment.x
                                    drawY = comment.y
                                    ' Ue and shita comments are drawn here at whatever x and y
                                    ' they hold. New ones have bPosCommit False, so they are not
                                    ' drawn until the post-loop pass has placed them.
                                    If comment.fork = "1" Then
                                        bDrawUeFork = True
                                        ueCommentListFork.Add(comment)
                                    Else
                                        bDrawUe = True
                                        ueCommentList.Add(comment)
                                    End If
                                ElseIf comment.isShita Then
                                    drawX = comment.x
                                    drawY = comment.y
                                    If comment.fork = "1" Then
                                        bDrawShitaFork = True
                                        shitaCommentListFork.Add(comment)
                                    Else
                                        bDrawShita = True
                                        shitaCommentList.Add(comment)
                                    End If
                                ElseIf comment.isVoteStop Then
                                    ' Marks every isVoteStart comment in commentList as complete,
                                    ' up to and including this stop comment in list order.
                                    For Each comment2 As clsComment In clsCommon.commentList
                                        If comment2.isVoteStart Then
                                            comment2.complete = True
                                        End If
                                        If comment2 Is comment Then
                                            Exit For
                                        End If
                                    Next
                                    comment.complete = True
                                ElseIf comment.isPerm Then
                                    If comment.comment = "/panel clear" Then
                                        'なにもしない
                                    ElseIf comment.comment = "/clear" OrElse comment.comment = "/cls" Then
                                        '全部消し
                                        For Each comment2 As clsComment In clsCommon.permCommentList
                                            ' The selected comment and the one under the mouse are
                                            ' exempt from clearing.
                                            If comment2 IsNot clsCommon.selectComment AndAlso comment2 IsNot mouseDownComment Then
                                                comment2.complete = True
                                            End If
                                        Next
                                    Else
                                        If comment.isBSP Then
                                            If comment.bPosCommit = False Then
                                                ' bspHeight accumulates the heights of new BSP
                                                ' comments. Each new one starts below the bottom
                                                ' line by the pending bspHeight, less one step.
                                                bspHeight += comment.height
                                                comment.x = (canvasWidth - comment.width) / 2
                                                comment.y = commentDrawHeight - comment.height - 2
                                                comment.y = comment.y + bspHeight + topMargin - comment.height / (10 / SCROLL_BY_FRAME)
                                            End If
                                            If bspHeight > 0 Then
                                                ' Each frame, committed BSP comments slide up by
                                                ' height * SPEED / 10, capped at the remaining
                                                ' bspHeight. For example, with height 40 and SPEED 2
                                                ' the step is 8, so the stack rises over five
                                                ' frames.
                                                Dim downPlus As Double = comment.height / (10 / SCROLL_BY_FRAME)
                                                If bspHeight < downPlus Then
                                                    downPlus = bspHeight
                                                End If
                                                For Each comment2 As clsComment In clsCommon.bspCommentList
                                                    If comment2.isBSP AndAlso comment2.bPosCommit Then
                                                        comment2.y -= downPlus
                                                    End If
                                                Next
                                                bspHeight -= downPlus
                                            Else
                                                bspHeight = 0
                                            End If
                                            comment.bPosCommit = True
                                            drawX = comment.x
                                            drawY = comment.y
                                        Else
                                            ' A non-BSP perm comment takes the top-left spot once,
                                            ' clears the other perm comments except the selected
                                            ' and mouse-down ones, and then registers itself in
                                            ' permCommentList.
                                            If comment.bPosCommit = False Then
                                                comment.x = 0
                                                comment.y = 0 + topMargin
                                                comment.bPosCommit = True

                                                '全部消し
                                                For Each comment2 As clsComment In clsCommon.permCommentList
                                                    If comment2 IsNot clsCommon.selectComment AndAlso comment2 IsNot mouseDownComment Then
                                                        comment2.complete = True
                                                    End If
                                                Next

                                                clsCommon.permCommentList.Add(comment)
                                            End If
                                            drawX = comment.x
                                            drawY = comment.y
                                        End If
                                    End If
                                Else
                                    ' Scrolling comments get a y only on their first visit. On
                                    ' later visits only x changes.
                                    If comment.bPosCommit = False Then
                                        If comment.rows = 1 Then
                                            ' The band is split into COMMENT_ROWS equal rows, and
                                            ' the comment is centred in its row. For example, a
                                            ' 540 band with 12 rows gives rowMaster 45, so a
                                            ' 35-high comment has a margin of 5 and in row 3 gets
                                            ' y = 135 + topMargin + 5.
                                            Dim rowMaster As Double = Math.Floor(Me.commentDrawHeight / COMMENT_ROWS)
                                            Dim rowMargin As Double = (rowMaster - comment.height) / 2

                                            For i As Integer = 0 To COMMENT_ROWS - 1
                                                ' A free row is taken. A comment as tall as the
                                                ' band, or one that would run past the bottom, is
                                                ' placed but does not reserve the row.
                                                If commentHash(i) Is Nothing Then
                                                    comment.y = i * rowMaster + topMargin + rowMargin
                                                    If comment.height >= commentDrawHeight Then
                                                        comment.y = 0 + topMargin
                                                    ElseIf comment.y + comment.height - topMargin > commentDrawHeight Then
                                                        comment.y = rnd.Next(0, commentDrawHeight - comment.height) + topMargin
                                                    Else
                                                        commentHash(i) = comment
                                                    End If
                                                    comment.bPosCommit = True
                                                    Exit For
                                                Else
                                                    '前の奴の完了時間を求める
                                                    Dim lastSpeed As Double = (canvasWidth + commentHash(i).width) / commentHash(i).displayTime
                                                    Dim nextSpeed As Double = (canvasWidth + comment.width) / comment.displayTime
                                                    Dim lastCompleteTime As Double = (canvasWidth + commentHash(i).x + commentHash(i).width) / lastSpeed
                                                    Dim nextCompleteTime As Double = (canvasWidth + comment.x) / nextSpeed
                                                    ' AndAlso binds tighter than OrElse. The row is
                                                    ' reused if the previous comment is complete, or if
                                                    ' all of these hold: it is wholly left of the new
                                                    ' comment's x, it has moved further left than its
                                                    ' own width, and it will clear before the new one
                                                    ' arrives.
                                                    If commentHash(i).complete OrElse commentHash(i).x + commentHash(i).width < comment.x AndAlso commentHash(i).x * -1 > commentHash(i).width AndAlso lastCompleteTime < nextCompleteTime Then
                                                        comment.y = i * rowMaster + topMargin + rowMargin

                                                        If comment.height >= commentDrawHeight Then
                                                            comment.y = 0 + topMargin
                                                        ElseIf comment.y + comment.height - topMargin > commentDrawHeight Then
                                                            comment.y = rnd.Next(0, commentDrawHeight - comment.height) + topMargin
                                                        Else
                                                            commentHash(i) = comment
                                                        End If
                                                        comment.bPosCommit = True
                                                        Exit For
                                                    End If
                                                End If
                                            Next
                                        End If
                                        ' No row fit. In DANMAKU_MODE_NO_DISPLAY the comment is
                                        ' marked complete, but it still gets a y and is drawn once
                                        ' this frame. Otherwise it lands at a random height, or
                                        ' vertically centred when isNaka.
                                        If comment.bPosCommit = False Then
                                            If DANMAKU_MODE_NO_DISPLAY Then
                                                comment.complete = True
                                            End If

                                            If comment.height >= commentDrawHeight Then
                                                comment.y = 0 + topMargin
                                            Else
                                                comment.y = rnd.Next(0, commentDrawHeight - comment.height) + topMargin
                                            End If
                                            If comment.isNaka Then
                                                comment.y = (commentDrawHeight - comment.height) / 2 + topMargin
                                            End If

                                            comment.bPosCommit = True
                                        End If
                                    Else
                                        ' The step per frame is distance / seconds / FPS. For
                                        ' example, a 1920 canvas, width 400 and 4000 ms give 2320
                                        ' / 4 / 30 ≈ 19.3 px. drawX was taken before this move, so
                                        ' each frame draws the previous position.
                                        If bExecReverse Then
                                            comment.x += (canvasWidth + comment.width) / (comment.displayTime / 1000) / clsCommon.FPS
                                        Else
                                            comment.x -= (canvasWidth + comment.width) / (comment.displayTime / 1000) / clsCommon.FPS
                                        End If
                                    End If
                                    drawY = comment.y
                                End If
                                ' Only committed positions are drawn, and drawCnt counts them for
                                ' screenCommentCnt.
                                If comment.bPosCommit Then
                                    direct2DMoji(dc, drawX, drawY, comment)
                                    drawCnt = drawCnt + 1
                                End If

                                ' Fixed, ue and shita comments expire after displayTime. BSP
                                ' comments expire after 10000 ms or once they have risen above
                                ' -height.
                                If comment.isFixPos Then
                                    If comment.vpos * 10 + comment.displayTime < 1 / FPS * fileIdx * 1000 Then
                                        comment.complete = True
                                    End If
                                ElseIf comment.isUe OrElse comment.isShita OrElse comment.isBSP Then
                                    If comment.isBSP Then
                                        If comment.vpos * 10 + 10000 < 1 / FPS * fileIdx * 1000 Then
                                            comment.complete = True
                                        End If
                                        If drawY < -comment.height Then
                                            comment.complete = True
                                        End If
                                    Else
                                        If comment.vpos * 10 + comment.displayTime < 1 / FPS * fileIdx * 1000 Then
                                            comment.complete = True
                                        End If
                                    End If
                                ElseIf comment.isVoteStart Then
                                    'なにもしない
                                Else
                                    ' Perm comments whose text begins with "/perm " never expire
                                    ' by time here. Other scrolling comments finish as soon as
                                    ' drawX leaves the canvas.
                                    If comment.isPerm Then
                                        If comment.comment.StartsWith("/perm ") = False AndAlso comment.vpos * 10 + comment.displayTime < 1 / FPS * fileIdx * 1000 Then
                                            comment.complete = True
                                        End If
                                    ElseIf drawX < -comment.width OrElse drawX > canvasWidth Then
                                        'scroll表示専用
                                        comment.complete = True
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Next
        Next
        If OPACITY_SCREEN Then
            dc.Pop()
        End If

        Me.screenCommentCnt = drawCnt

        ' Pass 0 places the non-fork lists and pass 1 places the fork "1" lists. Each pass has its
        ' own fallback row counter.
        For i As Integer = 0 To 1
            Dim targetList As List(Of clsComment) = Nothing
            If i = 0 Then
                targetList = ueCommentList
            Else
                targetList = ueCommentListFork
            End If
            Dim notFixedList As List(Of clsComment) = Nothing
            If i = 0 Then
                notFixedList = shitaCommentList
            Else
                notFixedList = shitaCommentListFork
            End If

            '上が描画対象
            For Each targetComment In targetList
                ' x follows isLeft, isRight or centring. y is then searched among this frame's
                ' already-placed comments of the same list, which the sort order makes element 0
                ' the top-most.
                If targetComment.bPosCommit = False Then
                    If targetComment.isLeft Then
                        targetComment.x = 0
                    ElseIf targetComment.isRight Then
                        targetComment.x = canvasWidth - targetComment.width
                    Else
                        targetComment.x = (canvasWidth - targetComment.width) / 2
                    End If
                    Dim aliveList As New List(Of clsComment)
                    For Each alive In targetList
                        If alive.bPosCommit Then
                            aliveList.Add(alive)
                        End If
                    Next
                    Dim comparer As New clsFixCommentPosSorter
                    Dim aliveArray = aliveList.ToArray
                    Array.Sort(aliveArray, comparer)
                    Dim drawFixedY As Boolean = False
                    ' These are tried in order: the gap above the first placed comment, then the
                    ' first gap between neighbours tall enough, then the space below the last one.
                    If drawFixedY = False AndAlso aliveArray.Length > 0 AndAlso aliveArray(0).y >= targetComment.height + topMargin Then
                        targetComment.y = topMargin
                        drawFixedY = True
                    End If

                    If drawFixedY = False AndAlso aliveArray.Length > 1 Then
                        For ii As Integer = 1 To aliveArray.Length - 1
                            If aliveArray(ii).y - (aliveArray(ii - 1).y + aliveArray(ii - 1).height) >= targetComment.height Then
                                targetComment.y = aliveArray(ii - 1).y + aliveArray(ii - 1).height
                                drawFixedY = True
                                Exit For
                            End If
                        Next
                    End If
                    If drawFixedY = False AndAlso aliveArray.Length > 0 AndAlso commentDrawHeight + topMargin - (aliveArray(aliveArray.Length - 1).y + aliveArray(aliveArray.Length - 1).height) >= targetComment.height Then
                        targetComment.y = aliveArray(aliveArray.Length - 1).y + aliveArray(aliveArray.Length - 1).height
                        drawFixedY = True
                    End If
                    ' If no gap fits, ueRow stacks comments down from topMargin. It wraps to 0
                    ' when the next one would overflow or when nothing is placed yet.
                    If drawFixedY = False Then
                        If i = 0 Then
                            If ueRow > commentDrawHeight - targetComment.height OrElse aliveArray.Length = 0 Then
                                ueRow = 0
                            End If
                            targetComment.y = ueRow + topMargin
                            ueRow += targetComment.height
                        Else
                            If ueRowFork > commentDrawHeight - targetComment.height OrElse aliveArray.Length = 0 Then
                                ueRowFork = 0
                            End If
                            targetComment.y = ueRowFork + topMargin
                            ueRowFork += targetComment.height
                        End If

                    End If
                    targetComment.bPosCommit = True
                End If

            Next

            For Each targetComment In notFixedList
                If targetComment.bPosCommit = False Then
                    If targetComment.isLeft Then
                        targetComment.x = 0
                    ElseIf targetComment.isRight Then
                        targetComment.x = canvasWidth - targetComment.width
                    Else
                        targetComment.x = (canvasWidth - targetComment.width) / 2
                    End If
                    Dim aliveList As New List(Of clsComment)
                    For Each alive In notFixedList
                        If alive.bPosCommit Then
                            aliveList.Add(alive)
                        End If
                    Next
                    Dim comparer As New clsFixCommentPosSorter
                    ' With desc set, element 0 is treated as the lowest. The same three gap checks
                    ' then work from the bottom edge upward.
                    comparer.desc = True
                    Dim aliveArray = aliveList.ToArray
                    Array.Sort(aliveArray, comparer)
                    Dim drawFixedY As Boolean = False
                    If drawFixedY = False AndAlso aliveArray.Length > 0 AndAlso commentDrawHeight + topMargin - (aliveArray(0).y + aliveArray(0).height) >= targetComment.height Then
                        targetComment.y = commentDrawHeight + topMargin - targetComment.height
                        drawFixedY = True
                    End If

                    If drawFixedY = False AndAlso aliveArray.Length > 1 Then
                        For ii As Integer = 1 To aliveArray.Length - 1
                            If aliveArray(ii - 1).y - (aliveArray(ii).y + aliveArray(ii).height) >= targetComment.height Then
                                targetComment.y = aliveArray(ii - 1).y - targetComment.height
                                drawFixedY = True
                                Exit For
                            End If
                        Next
                    End If
                    If drawFixedY = False AndAlso aliveArray.Length > 0 AndAlso aliveArray(aliveArray.Length - 1).y >= targetComment.height + topMargin Then
                        targetComment.y = aliveArray(aliveArray.Length - 1).y - targetComment.height
                        drawFixedY = True
                    End If
                    ' The fallback grows upward from the bottom. For example, with a 1000 band,
                    ' topMargin 20 and heights of 50, it gives y = 970 and then 920.
                    If drawFixedY = False Then
                        If i = 0 Then
                            If shitaRow > commentDrawHeight - targetComment.height OrElse aliveArray.Length = 0 Then
                                shitaRow = 0
                            End If
                            shitaRow += targetComment.height
                            targetComment.y = commentDrawHeight - shitaRow + topMargin
                        Else
                            If shitaRowFork > commentDrawHeight - targetComment.height OrElse aliveArray.Length = 0 Then
                                shitaRowFork = 0
                            End If
                            shitaRowFork += targetComment.height
                            targetComment.y = commentDrawHeight - shitaRowFork + topMargin
                        End If
                    End If
                    targetComment.bPosCommit = True
                End If
            Next
        Next

        ' A row counter is cleared only when its kind drew nothing this frame, so a stack of large
        ' comments cannot keep pushing new ones off-band.
        If Not bDrawUe Then
            'アスキーアートなど大型のもので上コメが溢れた時対策
            ueRow = 0
        End If
        If Not bDrawShita Then
            shitaRow = 0
        End If
        If Not bDrawUeFork Then
            'アスキーアートなど大型のもので上コメが溢れた時対策
            ueRowFork = 0
        End If
        If Not bDrawShitaFork Then
            shitaRowFork = 0
        End If
    End Sub

    ''' <summary>
    ''' プロセス起動し、終了するまで待ちます
    ''' </summary>
    ''' <param name="fileName"></param>
    ''' <param name="arguments"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function processStartWait(fileName As String, arguments As String) As Boolean
        txtLog.AppendText(fileName + " " + arguments + vbCrLf)
        ' The flag is cleared before start. Exited is marshalled to this form's thread through
        ' SynchronizingObject, so it can only run during the DoEvents calls in the loop.
        isProcessExited = False
        Dim p As New Process()
        p.StartInfo.FileName = fileName
        p.StartInfo.Arguments = arguments
        p.SynchronizingObject = Me
        AddHandler p.Exited, AddressOf p_Exited
        p.EnableRaisingEvents = True
        p.StartInfo.RedirectStandardInput = False
        p.StartInfo.CreateNoWindow = True
        ' Output redirection needs UseShellExecute False. The Begin...ReadLine calls must follow
        ' Start, and they deliver each line to the data handlers.
        p.StartInfo.UseShellExecute = False
        p.StartInfo.RedirectStandardOutput = True
        p.StartInfo.RedirectStandardError = True
        AddHandler p.OutputDataReceived, AddressOf p_OutputDataReceived
        AddHandler p.ErrorDataReceived, AddressOf p_ErrorDataReceived
        p.Start()
        p.BeginOutputReadLine()
        p.BeginErrorReadLine()


        ' Polls every 16 ms while pumping UI messages, which lets both the Exited handler and an
        ' abort request through. An abort kills the process and returns False, and a normal exit
        ' returns True.
        While True
            If isProcessExited Then
                Exit While
            End If

            If bAbort Then
                p.Kill()
                p.Close()
                Return False
            End If

            System.Windows.Forms.Application.DoEvents()
            System.Threading.Thread.Sleep(16)
        End While
        p.Close()
        Return True
    End Function

    Private Sub savePngThread(state As Object)
        If bAbort Then Exit Sub
        ' state arrives as Object, and Option Strict Off lets it be assigned directly to
        ' clsSavePngArgs.
        Dim args As clsSavePngArgs = state
        Dim convertedBitmap As New System.Windows.Media.Imaging.FormatConvertedBitmap(args.rtb, System.Windows.Media.PixelFormats.Bgra32, Nothing, 0)
        convertedBitmap.Freeze()  '処理軽減のためにfreezeする
        Using pngBitmap As System.Drawing.Bitmap = clsBmpConverter.Convert(convertedBitmap)
            ' Saves under commentWorkFolder using only the file name of pngFilePath. The file at
            ' pngFilePath itself is deleted afterwards only when DELETE_WORK_FILE is set.
            pngBitmap.Save(args.commentWorkFolder & "\" & System.IO.Path.GetFileName(args.pngFilePath), System.Drawing.Imaging.ImageFormat.Png)
        End Using
        If clsCommon.DELETE_WORK_FILE Then
            File.Delete(args.pngFilePath)
        End If

        Dim lockTaken As Boolean = False
        Try
            ' The lockTaken form of Monitor.Enter lets the Catch release the lock only if it was
            ' actually acquired. savePngCnt counts finished saves across worker threads.
            Monitor.Enter(clsCommon.syncSavePng, lockTaken)
            clsCommon.savePngCnt += 1
            Monitor.Exit(clsCommon.syncSavePng)
        Catch ex As Exception
            If lockTaken Then
                Monitor.Exit(clsCommon.syncSavePng)
            End If
        End Try
    End Sub
End Class
