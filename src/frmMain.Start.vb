' Turns a video and its same-named comment XML into a new mp4 with the comments drawn onto every
' frame. After checking the paths, it creates a GUID work folder, runs ffmpeg to split the video
' into numbered PNG frames, and draws comments onto each frame with a WPF DrawingVisual. Each
' rendered bitmap goes to a thread-pool save callback, and the audio is then extracted and muxed
' with the frames. Frame loading is pipelined: while frame N is drawn, frame N+1 loads on a pool
' thread through a shared clsLoadPngArg. The UI thread polls with Application.DoEvents, and both
' loops watch the form-level bAbort flag.
Imports System.IO
Imports System.Threading
Imports System.Windows.Media
Imports System.Windows.Media.Imaging

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every Exit Sub here, including the validation exits, still runs the Finally block, which
    ''' re-enables the button and clears isProcessing.
    ''' </summary>
    Private Sub btnStart_Click(sender As Object, e As EventArgs) Handles btnStart.Click

        Dim ffmpegPath As String
        Dim workFolder As String
        Dim sourceFilePath As String
        Dim commentFilePath As String
        Dim sourceWorkFolder As String
        Dim commentWorkFolder As String
        Dim outWorkFolder As String
        Dim isVideoResolutionChange As Boolean
        Dim videoResolution As String
        Dim isAspectRatioKeep As Boolean
        Dim isVideoResolutionChangeExecFfmpeg As Boolean
        Dim videoWidth As Double
        Dim videoHeight As Double
        Dim frameBitRate As String
        Dim audioBitRate As String
        Dim args As String
        Dim files As String
        Dim loadPngArg As clsLoadPngArg
        Dim sourceFiles As String()
        Dim cnt As Long
        Dim extractAudioFilePath As String
        Dim resultFilePath As String
        Dim crf As String

        Try

            isProcessing = True

            Me.btnStart.Enabled = False

            ' bAbort is checked while waiting for the next frame, after each drawn frame, and in
            ' the final save-wait loop.
            bAbort = False

            Me.tsslMessage.Text = ""

            ffmpegPath = Me.txtFfmpegPath.Text
            workFolder = Me.txtWorkFolder.Text

            sourceFilePath = Me.txtSourceFilePath.Text

            ' The comment file must sit beside the video with the same base name, so
            ' C:\v\movie.mp4 expects C:\v\movie.xml.
            commentFilePath = System.IO.Path.GetDirectoryName(sourceFilePath) & "\" & System.IO.Path.GetFileNameWithoutExtension(sourceFilePath) & ".xml"

            If System.IO.Directory.Exists(workFolder) = False Then

                MsgBox("作業フォルダが無効です。", vbCritical)

                Exit Sub

            End If

            If System.IO.File.Exists(ffmpegPath) = False Then

                MsgBox("ffmpeg.exeファイルパス無効です。", vbCritical)

                Exit Sub

            End If

            If System.IO.File.Exists(sourceFilePath) = False Then

                MsgBox("動画ファイルファイルパス無効です。", vbCritical)

                Exit Sub

            End If

            If System.IO.File.Exists(commentFilePath) = False Then

                MsgBox("コメントファイルが存在しません。", vbCritical)

                Exit Sub

            End If

            ' The GUID subfolder gives each run fresh folders, so frame numbering from an earlier
            ' run can never mix into this one.
            workFolder = workFolder & "\" & System.Guid.NewGuid.ToString()
            System.IO.Directory.CreateDirectory(workFolder)

            ' slice receives the raw ffmpeg frames, comment receives the frames with comments
            ' drawn on, and output receives the mp3 and mp4.
            sourceWorkFolder = workFolder & "\" & "slice"
            System.IO.Directory.CreateDirectory(sourceWorkFolder)

            commentWorkFolder = workFolder & "\" & "comment"
            System.IO.Directory.CreateDirectory(commentWorkFolder)

            outWorkFolder = workFolder & "\" & "output"
            System.IO.Directory.CreateDirectory(outWorkFolder)

            '動画解像度
            isVideoResolutionChange = Me.cbVideoResolutionChange.Checked
            videoResolution = Me.cbVideoResolution.Text

            isAspectRatioKeep = Me.cbAspectRatioKeep.Checked

            isVideoResolutionChangeExecFfmpeg = Me.cbVideoResolutionChangeExecFfmpeg.Checked

            If isVideoResolutionChange = True Then

                Try

                    ' "1280x720" gives 1280 and 720. Text without "x" fails the (1) index and text
                    ' that is not a number fails CDbl, and both are caught here.
                    videoWidth = CDbl(videoResolution.Split("x")(0))
                    videoHeight = CDbl(videoResolution.Split("x")(1))

                Catch ex As Exception

                    MsgBox("映像解像度の入力値に誤りがあります。", vbCritical)

                    Exit Sub

                End Try

            End If

            ' Each option string begins with a space so it can be concatenated straight into
            ' ffmpeg arguments, and it stays empty when unchecked so ffmpeg's default applies.
            frameBitRate = ""
            If Me.cbVideoBitRateChange.Checked = True Then

                frameBitRate = " -b:v " & Me.cbVideoBitRate.Text

            End If

            audioBitRate = ""
            If Me.cbAudioBitRateChange.Checked = True Then

                audioBitRate = " -ab " & Me.cbAudioBitRate.Text

            End If

            crf = ""
            If Me.cbCrfChange.Checked = True Then


                crf = " -crf " & Me.txtCrf.Text

            End If

            clsCommon.DELETE_WORK_FILE = Me.cbDeleteWorkFile.Checked


            clsCommon.COMMENT_IMAGE_MULTI_THREAD = Me.cbCommentImageMultiThread.Checked

            sw.Reset()
            sw.Start()

            '①.コメントxml読込
            '_______________________________________

            Me.tsslMessage.Text = "コメント読み込み中..."
            Me.ssMain.Update()

            ' All five shared lists are emptied so a previous run's comments never carry over, but
            ' only commentList is filled here.
            clsCommon.commentList.Clear()
            clsCommon.partCommentList.Clear()
            clsCommon.bspCommentList.Clear()
            clsCommon.replaceCommentList.Clear()
            clsCommon.reverseCommentList.Clear()


            loadCommentFile(clsCommon.commentList, commentFilePath)

            If clsCommon.commentList.Count = 0 Then
                MsgBox("コメントが0件でした。", vbCritical)

                Exit Sub

            End If

            commentListSort()

            '②.連続写真化
            '_______________________________________
            Me.tsslMessage.Text = "動画を連続画像に変換中..."
            Me.ssMain.Update()

            '連続画像化
            '■ffmpeg 動画 を 連番画像に変換
            '{ffmpeg} -y -i "{sourceFilePath}" -f image2 -vcodec png -r {R} "{sourceWorkFolder}\image%09d.png"
            files = "-y -i """ & sourceFilePath & """" & " -f image2 -vcodec png -r " & clsCommon.FPS & " """ & sourceWorkFolder & "\image%09d.png"""

            ' With aspect kept, scale=-1:H lets ffmpeg derive the width, so 1440x1080 becomes
            ' 960x720 for a 1280x720 target. Otherwise -s forces the exact size.
            If isVideoResolutionChange = True AndAlso isVideoResolutionChangeExecFfmpeg = True Then

                If isAspectRatioKeep = True Then

                    files = "-y -i """ & sourceFilePath & """" & " -vf scale=-1:" & videoResolution.Split("x")(1) & " -f image2 -vcodec png -r " & clsCommon.FPS & " """ & sourceWorkFolder & "\image%09d.png"""

                Else

                    files = "-y -i """ & sourceFilePath & """" & " -s " & videoResolution & " -f image2 -vcodec png -r " & clsCommon.FPS & " """ & sourceWorkFolder & "\image%09d.png"""

                End If

            End If


            ' A False return from processStartWait is treated as a stop, and the run ends without
            ' drawing anything.
            If processStartWait(ffmpegPath, files) = False Then

                Me.tsslMessage.Text = "中止しました。"
                Me.ssMain.Update()

                Exit Sub

            End If

            '③.comment追加
            '_______________________________________
            clsCommon.commentHash = New clsComment(clsCommon.COMMENT_ROWS) {}

            ' The row counters, margins and previous-vote state are reset so that drawComment
            ' starts each run from an empty screen layout.
            topMargin = clsCommon.TOP_MARGIN
            bspHeight = 0
            prevVote = Nothing

            ueRow = 0
            shitaRow = 0
            ueRowFork = 0
            shitaRowFork = 0

            screenCommentCnt = 0

            clsCommon.savePngCnt = 0

            loadPngArg = Nothing

            ' The files are sorted so that cnt, the index passed to drawComment, follows frame
            ' order.
            sourceFiles = IO.Directory.GetFiles(sourceWorkFolder, "image*.png", IO.SearchOption.TopDirectoryOnly)
            Array.Sort(sourceFiles)

            cnt = 0

            For Each sourcePngFilePath In sourceFiles

                Me.tsslMessage.Text = "コメント描画中..." & "(" & cnt + 1 & "/" & sourceFiles.Count & ")"
                Me.ssMain.Update()

                Dim dv As New DrawingVisual()
                Dim dc As DrawingContext = dv.RenderOpen()

                'pngファイル読込
                Dim currPngImage As BitmapImage = Nothing

                ' Only the first frame is loaded synchronously; every later frame comes from the
                ' background load queued in the previous iteration.
                If cnt = 0 Then
                    '1回目

                    Dim loadPngArg1 As New clsLoadPngArg
                    loadPngArg1.filePath = sourcePngFilePath

                    Me.loadPngFile(loadPngArg1)

                    currPngImage = loadPngArg1.pngImage

                Else
                    '2回目以降

                    Do While True

                        ' The loop spins until the pool thread sets pngImage. DoEvents keeps the
                        ' form responsive so that an abort can set bAbort and break out.
                        If loadPngArg IsNot Nothing AndAlso loadPngArg.pngImage IsNot Nothing Then

                            Exit Do

                        End If

                        If bAbort = True Then

                            GoTo PROCESS_ABORT

                        End If

                        Application.DoEvents()

                    Loop

                    currPngImage = loadPngArg.pngImage

                    ' Clearing the reference ensures the next iteration waits on the newly queued
                    ' object rather than reusing this image.
                    loadPngArg = Nothing

                End If

                '次画像読込スレッド起動
                If cnt + 1 < sourceFiles.Count Then

                    ' Only one load is ever in flight. On the last frame nothing is queued and
                    ' loadPngArg stays Nothing.
                    loadPngArg = New clsLoadPngArg

                    loadPngArg.filePath = sourceFiles(cnt + 1)

                    ThreadPool.QueueUserWorkItem(waitCallbackLoadPngFile, loadPngArg)

                End If

                '画像を描画
                Dim imageWidth As Double
                Dim imageHeight As Double

                imageWidth = 0
                imageHeight = 0

                ' When ffmpeg did not resize, the canvas itself takes the target size and the
                ' frame is scaled while drawing.
                If isVideoResolutionChange = True AndAlso isVideoResolutionChangeExecFfmpeg = False Then

                    '解像度変更指定ありかつffmpeg実行をしない場合

                    imageWidth = CDbl(videoResolution.Split("x")(0))
                    imageHeight = CDbl(videoResolution.Split("x")(1))

                    Dim targetImageWidth As Double
                    Dim targetImageHeight As Double
                    Dim x As Double
                    Dim y As Double


                    targetImageWidth = imageWidth
                    targetImageHeight = imageHeight

                    x = 0
                    y = 0

                    If isAspectRatioKeep = True Then

                        ' A 1440x1080 frame (1.33) in a 1280x720 target (1.78) is narrower, so the
                        ' width is 720*1.33=960 and x=(1280-960)/2=160. A 1920x800 frame gives
                        ' height 1280*800/1920≈533 and y≈93.
                        If currPngImage.Width / currPngImage.Height < imageWidth / imageHeight Then

                            targetImageWidth = imageHeight * (currPngImage.Width / currPngImage.Height)
                            x = (imageWidth - targetImageWidth) / 2

                        Else

                            targetImageHeight = imageWidth * (currPngImage.Height / currPngImage.Width)
                            y = (imageHeight - targetImageHeight) / 2

                        End If

                        ' The black rectangle fills the letterbox or pillarbox bars. Without
                        ' aspect keeping, the image is stretched over the whole canvas and needs
                        ' no fill.
                        dc.DrawRectangle(New SolidColorBrush(System.Windows.Media.Colors.Black), Nothing, New System.Windows.Rect(0, 0, imageWidth, imageHeight))

                    End If

                    dc.DrawImage(currPngImage, New System.Windows.Rect(x, y, targetImageWidth, targetImageHeight))

                Else

                    ' BitmapImage.Width and Height are in device-independent units, so they equal
                    ' the pixel size only for 96-dpi images.
                    imageWidth = currPngImage.Width
                    imageHeight = currPngImage.Height

                    dc.DrawImage(currPngImage, New System.Windows.Rect(0, 0, currPngImage.Width, currPngImage.Height))

                End If

                'コメント描画
                drawComment(dc, cnt, imageWidth, imageHeight)

                ' The DrawingContext must be closed before Render, because its content is only
                ' committed to the visual on Close.
                dc.Close()
                dc = Nothing

                'イメージ化
                Dim rtb As New RenderTargetBitmap(
                        CInt(imageWidth),
                        CInt(imageHeight),
                        96D,
                        96D,
                        System.Windows.Media.PixelFormats.Pbgra32)

                rtb.Render(dv)

                ' Freezing makes the bitmap readable from the pool thread that saves it.
                rtb.Freeze()

                'pngとして保存
                Dim saveArgs As New clsSavePngArgs
                saveArgs.rtb = rtb
                saveArgs.commentWorkFolder = commentWorkFolder
                ' The final encode reads commentWorkFolder\image%09d.png, so saved frames must
                ' keep the source frame numbering.
                saveArgs.pngFilePath = sourcePngFilePath

                ThreadPool.QueueUserWorkItem(waitCallbackSavePng, saveArgs)

                cnt = cnt + 1

                Application.DoEvents()

                If bAbort = True Then

                    GoTo PROCESS_ABORT

                End If

            Next

' Reached on normal completion or by GoTo on abort, with cnt holding the number of frames queued
' for saving.
PROCESS_ABORT:

            Do While True

                Me.tsslMessage.Text = "コメント描画スレッド終了待機中..." & "(" & clsCommon.savePngCnt & "/" & cnt & ")"
                Me.ssMain.Update()

                ' The loop ends once savePngCnt reaches the number of queued frames or an abort is
                ' requested, sleeping 16 ms per pass to avoid a tight spin.
                If clsCommon.savePngCnt >= cnt OrElse bAbort = True Then

                    Exit Do

                End If

                Application.DoEvents()

                Thread.Sleep(16)

            Loop

            ' On abort the method returns without waiting for saves still running on pool threads.
            If bAbort = True Then

                Me.tsslMessage.Text = "中止しました。"
                Me.ssMain.Update()

                Exit Sub

            End If

            '④.音声抽出
            '_______________________________________

            Me.tsslMessage.Text = "元動画から音声抽出中..."
            Me.ssMain.Update()

            extractAudioFilePath = outWorkFolder & "\" & System.IO.Path.GetFileNameWithoutExtension(sourceFilePath) & ".mp3"

            '音声抽出
            args = "-y -i """ & sourceFilePath & """" & audioBitRate & " """ & extractAudioFilePath & """"

            If processStartWait(ffmpegPath, args) = False Then

                Me.tsslMessage.Text = "中止しました。"
                Me.ssMain.Update()

                Exit Sub

            End If

            '⑤.動画変換
            '_______________________________________

            Me.tsslMessage.Text = "連続画像と音声を動画に変換中..."
            Me.ssMain.Update()

            resultFilePath = outWorkFolder & "\" & System.IO.Path.GetFileNameWithoutExtension(sourceFilePath) & ".mp4"

            '動画変換
            args = "-y -framerate " & clsCommon.FPS & " -i """ & commentWorkFolder & "\image%09d.png" & """ -i """ & extractAudioFilePath & """ -vcodec libx264 -pix_fmt yuv420p" & frameBitRate & audioBitRate & " -r " & clsCommon.FPS & crf & " """ & resultFilePath & """"

            If processStartWait(ffmpegPath, args) = False Then

                Me.tsslMessage.Text = "中止しました。"
                Me.ssMain.Update()

                Exit Sub

            End If

            '⑥.作業ファイル削除
            '_______________________________________
            If clsCommon.DELETE_WORK_FILE = True Then

                Me.tsslMessage.Text = "作業ファイル削除中..."
                Me.ssMain.Update()

                System.IO.File.Delete(extractAudioFilePath)

                Dim commentPngFiles As String() = IO.Directory.GetFiles(commentWorkFolder, "image*.png", IO.SearchOption.TopDirectoryOnly)

                For Each commentPngFilePath In commentPngFiles

                    System.IO.File.Delete(commentPngFilePath)

                    Application.DoEvents()

                Next

            End If

            Me.txtLog.AppendText("出力先フォルダ:" & outWorkFolder & vbCrLf)

            Me.tsslMessage.Text = "完了しました。"
            ' The hh:mm:ss format shows only the time-of-day part, so runs of 24 hours or more
            ' wrap around.
            Me.tsslProcessTime.Text = "経過時間 " & New TimeSpan(0, 0, 0, 0, CInt(sw.ElapsedMilliseconds)).ToString("hh\:mm\:ss")

        Catch ex As Exception

            ' Any exception, including from ffmpeg launching or file access, ends the run with its
            ' message, and Finally still restores the button.
            Me.tsslMessage.Text = "例外エラーが発生しました。"

            MsgBox(ex.Message, vbCritical)

            Exit Sub

        Finally

            Me.btnStart.Enabled = True

            isProcessing = False

        End Try

    End Sub

    ''' <summary>
    ''' Fills arg.pngImage with a fully loaded, frozen bitmap, whether called on the UI thread for
    ''' the first frame or on a pool thread for later ones.
    ''' </summary>
    Private Sub loadPngFile(arg As clsLoadPngArg)

        ' 読み込み用bmp用意
        Dim bmp = New BitmapImage()

        Using stream As Stream = File.OpenRead(arg.filePath)

            bmp.BeginInit()
            ' OnLoad reads the whole stream during EndInit, so the file can be closed when Using
            ' ends. Freeze then lets a bitmap made on a pool thread be drawn on the UI thread.
            bmp.CacheOption = BitmapCacheOption.OnLoad
            bmp.StreamSource = stream
            bmp.EndInit()
            bmp.Freeze()

        End Using

        ' Assigning pngImage last is the signal the UI-thread polling loop waits for, so the image
        ' is complete before it becomes visible there.
        arg.pngImage = bmp

    End Sub

End Class
