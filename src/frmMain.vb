' Sets up the form's start-up: it loads library assemblies embedded as resources and installs a
' resolver for them, picks a configuration folder, and loads the saved configuration under a mutex
' shared by all running copies. It then chooses default fonts from the OS version, copies every
' saved setting into the clsCommon shared fields, and fills the video-encoding controls from those
' fields, with fallback defaults. Handlers for an external process write its output into the log
' box and record when it exits. The embedded assemblies are loaded first, so that later steps
' needing them can be resolved through the installed handler.
Option Explicit On
Option Infer On

Imports System.IO
Imports System.Threading
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports System.Reflection

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Fields shared by the form's methods; sw, rnd and the counters live as long as the form does.
    ''' </summary>
    Private sw As New Stopwatch
    Private bAbort As Boolean = False
    Private topMargin As Double = 0
    Private commentDrawHeight As Double = 0
    Private ueRow As Integer = 0
    Private shitaRow As Integer = 0
    Private ueRowFork As Integer = 0
    Private shitaRowFork As Integer = 0
    ''' <summary>
    ''' The generator is seeded from the millisecond tick count, so each run gives a different
    ''' sequence.
    ''' </summary>
    Private rnd As New Random(Environment.TickCount)
    Private screenCommentCnt As Integer = 0
    Private prevVote As clsVote = Nothing

    Private bspHeight As Double = 0

    Private mouseDownComment As clsComment = Nothing
    Private isProcessing As Boolean = False
    Private isProcessExited As Boolean = False

    ''' <summary>
    ''' Each WaitCallback is built once and kept, so every queuing of that work item reuses the same
    ''' delegate instead of creating a new one.
    ''' </summary>
    Private waitCallbackLoadPngFile As New WaitCallback(AddressOf loadPngFile)
    Private waitCallbackSavePng As New WaitCallback(AddressOf savePngThread)
    Private waitCallbackDownloadUserIconForYoutube As New WaitCallback(AddressOf downloadUserIconForYoutube)
    Private waitCallbackDownloadBadgeImageForYoutube As New WaitCallback(AddressOf downloadBadgeImageForYoutube)
    Private waitCallbackDownloadEmojiForYoutube As New WaitCallback(AddressOf downloadEmojiForYoutube)
    Private waitCallbackDownloadStickerForYoutube As New WaitCallback(AddressOf downloadStickerForYoutube)
    Private waitCallbackDownloadUserIcon As New WaitCallback(AddressOf downloadUserIcon)
    Private waitCallbackDirect2D As New WaitCallback(AddressOf direct2DMojiDrawThread)

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    Friend WithEvents msMain As MenuStrip
    Friend WithEvents tsmiFile As ToolStripMenuItem
    Friend WithEvents tsmiExit As ToolStripMenuItem
    Friend WithEvents tsmiTool As ToolStripMenuItem
    Friend WithEvents tsmiHelp As ToolStripMenuItem

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Must run before anything that needs an embedded library, because the runtime asks the
    ''' AssemblyResolve handler installed here only for assemblies it cannot find on disk.
    ''' </summary>
    Private Sub loadDll()
        Dim dlls As New Dictionary(Of String, Assembly)
        Dim asm = Assembly.GetExecutingAssembly()
        ' Only manifest resources whose names end in ".dll" are treated as assemblies; other
        ' embedded resources are skipped.
        Dim resources = asm.GetManifestResourceNames().Where(Function(n) n.EndsWith(".dll"))

        For Each resource In resources
            Using resourceStream = asm.GetManifestResourceStream(resource)
                If resourceStream IsNot Nothing Then
                    ' VB array bounds are inclusive, so an upper bound of Length - 1 gives exactly
                    ' Length bytes; a 10-byte resource gets indices 0 to 9.
                    Dim buffer = New Byte(CInt(resourceStream.Length - 1)) {}
                    resourceStream.Read(buffer, 0, buffer.Length)
                    ' A resource that fails to load only shows a message box; the loop goes on
                    ' with the rest, and the resolver later returns Nothing for that name.
                    Try
                        dlls.Add(resource, Assembly.Load(buffer))
                    Catch ex As Exception
                        MsgBox($"Failed to load: {resource}, Exception: {ex.Message}")
                    End Try
                End If
            End Using
        Next
        ' The handler looks up "commein.<simple assembly name>.dll", so an embedded library is
        ' found only when its resource name has that exact form; any other name, such as a
        ' satellite resource assembly, gets Nothing. The dictionary stays alive because this
        ' lambda captures it.
        AddHandler AppDomain.CurrentDomain.AssemblyResolve, Function(sender As Object, args As ResolveEventArgs) dlls.FirstOrDefault(Function(kv) kv.Key = $"commein.{New AssemblyName(args.Name).Name}.dll").Value
    End Sub
    Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' 自分に埋め込まれているdllを読み込む
        loadDll()

        ' The default configuration folder sits under the user's roaming application data.
        clsCommon.CONFIG_FOLDER = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\" + "commein.example"

        ' A .config file named after the application next to the executable switches the app to a
        ' portable mode, where settings live in the executable's own folder. Otherwise the
        ' application-data folder is created, and CreateDirectory does nothing if it already
        ' exists.
        If File.Exists(Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location) & "\" & clsCommon.appFileName & ".config") Then
            clsCommon.CONFIG_FOLDER = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
        Else
            System.IO.Directory.CreateDirectory(clsCommon.CONFIG_FOLDER)
        End If

        'configファイル読み込み
        Dim mu As Mutex = Nothing
        ' Records whether WaitOne actually acquired the mutex, so that Finally releases only a
        ' mutex this thread owns.
        Dim muOwned As Boolean = False
        Try
            ' The named mutex is shared across processes, so several running copies read the
            ' config one at a time. The wait lasts at most 10,000 ms. Loading goes on after a
            ' timeout, and the mutex is then released only if it was taken.
            mu = New Mutex(False, "commein akpg")
            muOwned = mu.WaitOne(10000)
            clsConfig.load()

        Catch ex As Exception
            ' Any failure, including one in clsConfig.load, is only reported; start-up continues
            ' with whatever values clsConfig then holds.
            MsgBox(ex.Message)
        Finally
            If muOwned Then
                mu.ReleaseMutex()
            End If
        End Try

        ' Versions above 6, and 6.2 or later within major version 6, get the first font pair. For
        ' example, 6.1 falls back to the older fonts, while 6.2 and 10.0 both take the first pair.
        Dim os As OperatingSystem = System.Environment.OSVersion
        If os.Version.Major > 6 Then
            clsCommon.GOTHIC_FONT_NAME = "游ゴシック"
        Else
            If os.Version.Major = 6 AndAlso os.Version.Minor >= 2 Then
                clsCommon.GOTHIC_FONT_NAME = "游ゴシック"
            Else
                clsCommon.GOTHIC_FONT_NAME = "Gulim"
            End If
        End If
        If os.Version.Major > 6 Then
            clsCommon.MINCHO_FONT_NAME = "游明朝"
        Else
            If os.Version.Major = 6 AndAlso os.Version.Minor >= 2 Then
                clsCommon.MINCHO_FONT_NAME = "游明朝"
            Else
                clsCommon.MINCHO_FONT_NAME = "Simsun"
            End If
        End If

        'clsConfigに保存してある設定をclsCommonに反映

        clsCommon.SPEED = clsConfig.speed
        clsCommon.OWNER_DELETED_COMMENT_EFFECT = clsConfig.OWNER_DELETED_COMMENT_EFFECT
        clsCommon.BIG_SMALL_FACTOR = clsConfig.big_small_factor

        clsCommon.FPS = clsConfig.fps
        clsCommon.COMME_DISPLAY = clsConfig.comme_display

        clsCommon.COMMENT_ROWS = clsConfig.comment_rows
        clsCommon.COMMENT_DISPLAY_TIME = clsConfig.comment_display_time
        clsCommon.FIX_COMMENT_DISPLAY_TIME = clsConfig.fix_comment_display_time
        clsCommon.TOP_MARGIN = clsConfig.top_margin
        clsCommon.BOTTOM_MARGIN = clsConfig.bottom_margin
        clsCommon.COMMENT_FONT_WEIGHT = clsConfig.comment_font_weight
        clsCommon.COMMENT_FONT_ITALIC = clsConfig.comment_font_italic
        clsCommon.COMMENT_AA_FONT_WEIGHT = clsConfig.comment_aa_font_weight
        clsCommon.COMMENT_AA_FONT_ITALIC = clsConfig.comment_aa_font_italic
        clsCommon.COMMENT_FONT_SIZE_RATE = clsConfig.comment_font_size_rate
        clsCommon.COMMENT_DISPLAY_MAX = clsConfig.comment_display_max
        clsCommon.COMMENT_DISPLAY_LIMIT_PER_MIN = clsConfig.comment_display_limit_per_min
        clsCommon.PART_COMMENT_COUNT = clsConfig.part_comment_count
        clsCommon.COMMENT_FONT = clsConfig.comment_font_name
        clsCommon.COMMENT_AA_FONT = clsConfig.comment_aa_font_name
        clsCommon.COMMENT_FUCHI = clsConfig.comment_fuchi
        clsCommon.COMMENT_FUCHI_BOKASHI = clsConfig.comment_fuchi_bokashi
        clsCommon.DRAW_TYPE_DIRECT2D = clsConfig.draw_type_direct2d
        clsCommon.DRAW_COLOR_EMOJI = clsConfig.draw_color_emoji
        clsCommon.DRAW_CUSTOM_EMOJI = clsConfig.draw_custom_emoji
        clsCommon.COMMENT_EDGING_STYLE = clsConfig.comment_edging_style
        clsCommon.COMMENT_KAGE_KYORI = clsConfig.comment_kage_kyori

        ' Colours are stored as packed ARGB integers and unpacked with Color.FromArgb.
        clsCommon.defaultColor = Drawing.Color.FromArgb(clsConfig.default_color)
        clsCommon.defaultColorRandom = clsConfig.default_color_random
        clsCommon.ueShitaMSPGothic = clsConfig.ue_shita_mspgothic
        clsCommon.COMMENT_ART_PRIORITY = clsConfig.comment_art_priority
        clsCommon.applyNicoDefaultColor = clsConfig.apply_nico_default_color
        clsCommon.applyNicoReplace = clsConfig.apply_nico_replace
        clsCommon.ctrlVStreaming = clsConfig.ctrlv_streaming

        clsCommon.outlineColor = Color.FromArgb(clsConfig.outline_color)
        clsCommon.userNameColor = Color.FromArgb(clsConfig.user_name_color)
        clsCommon.memberNameColor = Color.FromArgb(clsConfig.member_name_color)

        clsCommon.DRAW_TYPE = clsConfig.draw_type
        clsCommon.USER_NAME_DISPLAY = clsConfig.user_name_display
        clsCommon.BADGE_IMAGE_DISPLAY = clsConfig.badge_image_display
        clsCommon.DANMAKU_MODE_NO_DISPLAY = clsConfig.danmaku_mode_no_display

        clsCommon.BACK_PANEL = clsConfig.back_panel
        clsCommon.OPACITY = clsConfig.opacity
        clsCommon.OPACITY_UP = clsConfig.opacity_up
        clsCommon.OPACITY_SCREEN = clsConfig.opacity_screen
        clsCommon.NICONICO_OPACITY_CANCEL = clsConfig.niconico_opacity_cancel

        clsCommon.PERM_COMMENT = clsConfig.perm_comment
        clsCommon.USER_ICON_DISPLAY = clsConfig.user_icon_display
        clsCommon.SOURCE_FILE_PATH = clsConfig.SOURCE_FILE_PATH
        clsCommon.WORK_FOLDER = clsConfig.WORK_FOLDER
        clsCommon.FFMPEG_PATH = clsConfig.FFMPEG_PATH
        clsCommon.DELETE_WORK_FILE = clsConfig.DELETE_WORK_FILE
        clsCommon.COMMENT_IMAGE_MULTI_THREAD = clsConfig.COMMENT_IMAGE_MULTI_THREAD
        clsCommon.VIDEO_RESOLUTION_CHANGE = clsConfig.VIDEO_RESOLUTION_CHANGE
        clsCommon.VIDEO_RESOLUTION = clsConfig.VIDEO_RESOLUTION
        clsCommon.ASPECT_RATE_KEEP = clsConfig.ASPECT_RATE_KEEP
        clsCommon.VIDEO_RESOLUTION_CHANGE_EXEC_FFMPEG = clsConfig.VIDEO_RESOLUTION_CHANGE_EXEC_FFMPEG

        clsCommon.VIDEO_BIT_RATE_CHANGE = clsConfig.VIDEO_BIT_RATE_CHANGE
        clsCommon.VIDEO_BIT_RATE = clsConfig.VIDEO_BIT_RATE
        clsCommon.AUDIO_BIT_RATE_CHANGE = clsConfig.AUDIO_BIT_RATE_CHANGE
        clsCommon.AUDIO_BIT_RATE = clsConfig.AUDIO_BIT_RATE

        clsCommon.CRF_CHANGE = clsConfig.CRF_CHANGE
        clsCommon.CRF = clsConfig.CRF

        ' A saved draw type of 2 is mapped to 1, so older configurations that chose it still load.
        If clsCommon.DRAW_TYPE = 2 Then 'GDI廃止
            clsCommon.DRAW_TYPE = 1
        End If

        ' Forced on after the copy above, so the saved draw_type_direct2d value has no effect
        ' here.
        clsCommon.DRAW_TYPE_DIRECT2D = True

        txtSourceFilePath.Text = clsCommon.SOURCE_FILE_PATH
        txtWorkFolder.Text = clsCommon.WORK_FOLDER
        txtFfmpegPath.Text = clsCommon.FFMPEG_PATH
        ' These entries are only presets; the combo boxes are editable, so a saved value outside
        ' the list is still shown through Text.
        cbVideoResolution.Items.Add("480x270")
        cbVideoResolution.Items.Add("640x360")
        cbVideoResolution.Items.Add("960x540")
        cbVideoResolution.Items.Add("1280x720")
        cbVideoResolution.Items.Add("1440x810")
        cbVideoResolution.Items.Add("1920x1080")
        cbVideoBitRate.Items.Add("2000k")
        cbVideoBitRate.Items.Add("4000k")
        cbVideoBitRate.Items.Add("6000k")
        cbVideoBitRate.Items.Add("8000k")
        cbVideoBitRate.Items.Add("10000k")
        cbAudioBitRate.Items.Add("128k")
        cbAudioBitRate.Items.Add("192k")
        cbAudioBitRate.Items.Add("256k")

        cbVideoResolutionChange.Checked = clsCommon.VIDEO_RESOLUTION_CHANGE
        cbVideoResolution.Text = clsCommon.VIDEO_RESOLUTION
        cbAspectRatioKeep.Checked = clsCommon.ASPECT_RATE_KEEP
        cbVideoResolutionChangeExecFfmpeg.Checked = clsCommon.VIDEO_RESOLUTION_CHANGE_EXEC_FFMPEG
        cbVideoBitRateChange.Checked = clsCommon.VIDEO_BIT_RATE_CHANGE
        cbVideoBitRate.Text = clsCommon.VIDEO_BIT_RATE
        cbAudioBitRateChange.Checked = clsCommon.AUDIO_BIT_RATE_CHANGE
        cbAudioBitRate.Text = clsCommon.AUDIO_BIT_RATE
        cbCrfChange.Checked = clsCommon.CRF_CHANGE
        txtCrf.Text = clsCommon.CRF
        cbDeleteWorkFile.Checked = clsCommon.DELETE_WORK_FILE
        cbCommentImageMultiThread.Checked = clsCommon.COMMENT_IMAGE_MULTI_THREAD

        ' Empty or blank saved values get defaults. For example, a saved resolution of "" becomes
        ' "1280x720", and a blank CRF becomes "23".
        If cbVideoResolution.Text.Trim = "" Then
            cbVideoResolution.Text = "1280x720"
        End If
        If cbVideoBitRate.Text.Trim = "" Then
            cbVideoBitRate.Text = "6000k"
        End If
        If cbAudioBitRate.Text.Trim = "" Then
            cbAudioBitRate.Text = "128k"
        End If
        If txtCrf.Text.Trim = "" Then
            txtCrf.Text = "23"
        End If

        ' Called last, after every control has its value.
        sizeChange()
    End Sub

    ''' <summary>
    ''' Sets a flag that other code can poll to tell that the external process has finished.
    ''' </summary>
    Private Sub p_Exited(ByVal sender As Object, ByVal e As System.EventArgs)

        isProcessExited = True

    End Sub

    ''' <summary>
    ''' Each received line is appended with a line break. At the end of the stream e.Data is
    ''' Nothing, which concatenates as an empty string, so only a blank line is added.
    ''' </summary>
    Private Sub p_OutputDataReceived(ByVal sender As Object, ByVal e As System.Diagnostics.DataReceivedEventArgs)
        txtLog.AppendText(e.Data & vbCrLf)
    End Sub
    Private Sub p_ErrorDataReceived(ByVal sender As Object, ByVal e As System.Diagnostics.DataReceivedEventArgs)

        txtLog.AppendText(e.Data & vbCrLf)
    End Sub

#Region " SharpDX "

    ''' <summary>
    ''' Native GDI call that frees a GDI object handle, such as one returned by Bitmap.GetHbitmap.
    ''' Such handles are not freed by the garbage collector, and it returns True on success.
    ''' </summary>
    <DllImport("gdi32.dll")> Private Shared Function DeleteObject(hObject As IntPtr) As Boolean
    End Function

#End Region
End Class
