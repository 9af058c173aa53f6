' Holds the application's settings as Shared fields that start at built-in defaults, and moves
' them to and from a single XML file. load builds the file path from clsCommon. If the file is
' absent it returns False and leaves the defaults alone; otherwise it copies each attribute of the
' root's setting element into its field. Most reads fall back to the field's default when a value
' cannot be converted. save rebuilds the whole file from the fields after copying the old one to a
' weekday backup. Only load sets the path, so load must run before save.
Imports System.Drawing
Imports System.Xml

''' <summary>
''' The constructor does nothing, because all state is Shared. Every part of the program reads and
''' writes the same values without creating an instance.
''' </summary>
Public Class clsConfig
    Public Sub New()

    End Sub
    ''' <summary>
    ''' This stays empty until load runs. A save before any load finds no file to back up, its write
    ''' to an empty path fails, and the error ends in save's message box.
    ''' </summary>
    Private Shared configFilePath As String = ""
    ''' <summary>
    ''' Each initialiser is also the value load restores in its Catch block when the attribute is
    ''' absent or not convertible. Changing a default therefore means changing both the initialiser
    ''' and the matching Catch.
    ''' </summary>
    Public Shared speed As Double = 1
    Public Shared OWNER_DELETED_COMMENT_EFFECT As Boolean = True
    Public Shared big_small_factor As Double = 1.5
    ' 再起動が必要
    Public Shared fps As Integer = 60
    Public Shared comme_display As Boolean = False
    Public Shared comment_rows As Integer = 12
    Public Shared comment_display_time As Double = 5
    Public Shared fix_comment_display_time As Double = 3
    Public Shared top_margin As Double = 5
    Public Shared bottom_margin As Double = 5
    Public Shared comment_font_name As String = "ＭＳ Ｐゴシック"
    Public Shared comment_aa_font_name As String = "ＭＳ Ｐゴシック"
    Public Shared comment_font_weight As String = "Normal"
    Public Shared comment_font_italic As Boolean = False
    Public Shared comment_aa_font_weight As String = "Normal"
    Public Shared comment_aa_font_italic As Boolean = False
    Public Shared comment_font_size_rate As Integer = 70
    Public Shared comment_shift As Double = 0.0
    Public Shared comment_display_max As Integer = 0
    Public Shared comment_display_limit_per_min As Integer = 0
    Public Shared part_comment_count As Integer = 5000
    Public Shared main_window_left As Integer = 0
    Public Shared main_window_top As Integer = 0
    Public Shared main_window_width As Integer = 640
    Public Shared main_window_height As Integer = 480
    ''' <summary>
    ''' Numeric settings like this one are Doubles, so fractional values survive the trip through
    ''' the file as text.
    ''' </summary>
    Public Shared comment_fuchi As Double = 7.0
    Public Shared comment_fuchi_bokashi As Boolean = False
    Public Shared draw_type_direct2d As Boolean = False '2-D使用
    Public Shared draw_color_emoji As Boolean = False '2-D>絵文字
    Public Shared draw_custom_emoji As Boolean = False  'カスタム絵文字
    Public Shared comment_edging_style As Boolean = False
    Public Shared comment_kage_kyori As Double = 1.0
    ''' <summary>
    ''' Colours are kept as ARGB integers so they can be written as plain numbers. For example,
    ''' Color.White.ToArgb is -1 and Color.Black.ToArgb is -16777216.
    ''' </summary>
    Public Shared default_color As Integer = Color.White.ToArgb
    Public Shared outline_color As Integer = Color.Black.ToArgb
    Public Shared user_name_color As Integer = Color.Gray.ToArgb
    Public Shared member_name_color As Integer = Color.Green.ToArgb
    Public Shared default_color_random As Boolean = False
    '20.08.18
    Public Shared ue_shita_mspgothic As Boolean = True
    '20.08.17
    Public Shared comment_art_priority As Boolean = True
    Public Shared apply_nico_default_color As Boolean = True
    Public Shared apply_nico_replace As Boolean = True
    Public Shared ctrlv_streaming As Boolean = False '20.09.17
    Public Shared draw_type As Integer = 1 'ウィンドウ作成時に指定
    Public Shared user_name_display As Boolean = False 'ウィンドウ作成時に指定
    Public Shared badge_image_display As Boolean = False
    Public Shared danmaku_mode_no_display As Boolean = False 'シェルコメントを表示するか。
    Public Shared window_size_movie_size As Boolean = False
    Public Shared back_panel As Boolean = False
    Public Shared opacity As Integer = 100
    Public Shared opacity_up As Boolean = False
    Public Shared opacity_screen As Boolean = False
    Public Shared niconico_opacity_cancel As Boolean = False
    Public Shared perm_comment As Boolean = True
    ''' <summary>
    ''' Unlike the integer colour fields, this one is a Color. load and save convert it through
    ''' FromArgb and ToArgb, so Blue travels through the file as -16776961.
    ''' </summary>
    Public Shared perm_comment_color As Drawing.Color = Color.Blue
    Public Shared user_icon_display As Boolean = False
    ''' <summary>
    ''' Paths and encoder settings are plain strings stored verbatim. They are never converted, so
    ''' any text the file holds is accepted as is.
    ''' </summary>
    Public Shared SOURCE_FILE_PATH As String = ""
    Public Shared WORK_FOLDER As String = ""
    Public Shared FFMPEG_PATH As String = ""
    Public Shared DELETE_WORK_FILE As Boolean = False
    Public Shared COMMENT_IMAGE_MULTI_THREAD As Boolean = False
    Public Shared VIDEO_RESOLUTION_CHANGE As Boolean = False
    Public Shared VIDEO_RESOLUTION As String = ""
    Public Shared ASPECT_RATE_KEEP As Boolean = False
    Public Shared VIDEO_RESOLUTION_CHANGE_EXEC_FFMPEG As Boolean = True 'ビットレート変更時解像度も必要
    Public Shared VIDEO_BIT_RATE_CHANGE As Boolean = False
    Public Shared VIDEO_BIT_RATE As String = ""
    Public Shared AUDIO_BIT_RATE_CHANGE As Boolean = False
    Public Shared AUDIO_BIT_RATE As String = ""
    Public Shared CRF_CHANGE As Boolean = False
    Public Shared CRF As String = ""
    ''' <summary>
    ''' Returns True once every attribute has been read. Most fields are wrapped so that a bad or
    ''' missing value restores that field's default. A field read without a Try lets its conversion
    ''' exception escape to the caller. Fields read before that point keep their new values, and the
    ''' rest keep whatever they held before.
    ''' </summary>
    Public Shared Function load() As Boolean
        ' The path takes the form <config folder>\<appFileName>.config. It is stored even when the
        ' file turns out to be missing, so a later save creates the file at that path.
        configFilePath = clsCommon.CONFIG_FOLDER & "\" & clsCommon.appFileName & ".config"
        If Not System.IO.File.Exists(configFilePath) Then
            Return False
        End If
        ' XmlDocument.Load throws on malformed XML, and nothing in this method catches it, so a
        ' corrupt file escapes to the caller.
        Dim cDoc As New System.Xml.XmlDocument
        cDoc.Load(configFilePath)

        'setting設定
        Dim cElem As System.Xml.XmlElement = cDoc.DocumentElement.SelectSingleNode("setting")
        Try
            ' GetAttribute returns an empty string for an absent attribute, and CDbl("") throws. A
            ' file without speed therefore lands in the Catch and restores 1, while speed="1.5"
            ' gives 1.5.
            speed = CDbl(cElem.GetAttribute("speed"))
        Catch ex As Exception
            speed = 1
        End Try
        Try
            ' save writes Booleans as the text True or False, which CBool reads back. An empty
            ' value throws and restores True here.
            OWNER_DELETED_COMMENT_EFFECT = CBool(cElem.GetAttribute("OWNER_DELETED_COMMENT_EFFECT"))
        Catch ex As Exception
            OWNER_DELETED_COMMENT_EFFECT = True
        End Try
        Try
            big_small_factor = CDbl(cElem.GetAttribute("big_small_factor"))
        Catch ex As Exception
            big_small_factor = 1.5
        End Try
        ' fps, comment_rows, comment_display_time, comment_shift and comment_display_max are
        ' converted without a fallback. An absent or non-numeric value for any of them throws out
        ' of load at that read.
        fps = CInt(cElem.GetAttribute("fps"))
        Try
            comme_display = CBool(cElem.GetAttribute("comme_display"))
        Catch ex As Exception
            comme_display = False
        End Try
        comment_rows = CInt(cElem.GetAttribute("comment_rows"))
        comment_display_time = CDbl(cElem.GetAttribute("comment_display_time"))
        Try
            fix_comment_display_time = CDbl(cElem.GetAttribute("fix_comment_display_time"))
        Catch ex As Exception
            fix_comment_display_time = 3
        End Try
        Try
            top_margin = CDbl(cElem.GetAttribute("top_margin"))
        Catch ex As Exception
            top_margin = 5
        End Try
        Try
            bottom_margin = CDbl(cElem.GetAttribute("bottom_margin"))
        Catch ex As Exception
            bottom_margin = 5
        End Try

        ' Because these reads are not converted, an absent attribute becomes an empty string
        ' rather than keeping the initialiser's value.
        SOURCE_FILE_PATH = cElem.GetAttribute("SOURCE_FILE_PATH")
        WORK_FOLDER = cElem.GetAttribute("WORK_FOLDER")
        FFMPEG_PATH = cElem.GetAttribute("FFMPEG_PATH")


        ' This read has no fallback, so a file without comment_font_name leaves the main font name
        ' empty. The AA font name just below does get one.
        comment_font_name = cElem.GetAttribute("comment_font_name")

        comment_aa_font_name = cElem.GetAttribute("comment_aa_font_name")

        ' GetAttribute on an existing element never returns Nothing. The Length test is what
        ' catches an absent attribute and restores the default font name.
        If comment_aa_font_name Is Nothing OrElse comment_aa_font_name.Length = 0 Then
            comment_aa_font_name = "ＭＳ Ｐゴシック"
        End If
        ' Weights are stored as text, for example Normal, and are taken exactly as written.
        comment_font_weight = cElem.GetAttribute("comment_font_weight")
        Try
            comment_font_italic = CBool(cElem.GetAttribute("comment_font_italic"))
        Catch ex As Exception
            comment_font_italic = False
        End Try
        comment_aa_font_weight = cElem.GetAttribute("comment_aa_font_weight")
        Try
            comment_aa_font_italic = CBool(cElem.GetAttribute("comment_aa_font_italic"))
        Catch ex As Exception
            comment_aa_font_italic = False
        End Try
        Try
            ' CInt accepts decimal text and rounds it, so "70.6" becomes 71. Text that is not
            ' numeric restores 70.
            comment_font_size_rate = CInt(cElem.GetAttribute("comment_font_size_rate"))
        Catch ex As Exception
            comment_font_size_rate = 70
        End Try
        comment_shift = CDbl(cElem.GetAttribute("comment_shift"))
        comment_display_max = CInt(cElem.GetAttribute("comment_display_max"))
        Try
            comment_display_limit_per_min = CInt(cElem.GetAttribute("comment_display_limit_per_min"))
        Catch ex As Exception
            comment_display_limit_per_min = 0
        End Try
        Try
            part_comment_count = CInt(cElem.GetAttribute("part_comment_count"))
        Catch ex As Exception
            part_comment_count = 5000
        End Try
        main_window_left = CInt(cElem.GetAttribute("main_window_left"))
        main_window_top = CInt(cElem.GetAttribute("main_window_top"))


        Try
            main_window_left = CInt(cElem.GetAttribute("main_window_left"))
        Catch ex As Exception
            main_window_left = 0
        End Try
        Try
            main_window_top = CInt(cElem.GetAttribute("main_window_top"))
        Catch ex As Exception
            main_window_top = 0
        End Try
        Try
            ' A missing or unreadable size falls back to a 640 by 480 window.
            main_window_width = CInt(cElem.GetAttribute("main_window_width"))
        Catch ex As Exception
            main_window_width = 640
        End Try
        Try
            main_window_height = CInt(cElem.GetAttribute("main_window_height"))
        Catch ex As Exception
            main_window_height = 480
        End Try
        Try
            comment_fuchi = CDbl(cElem.GetAttribute("comment_fuchi"))
        Catch ex As Exception
            comment_fuchi = 7.0
        End Try
        Try
            comment_fuchi_bokashi = CBool(cElem.GetAttribute("comment_fuchi_bokashi"))
        Catch ex As Exception
            comment_fuchi_bokashi = False
        End Try
        Try
            draw_type_direct2d = CBool(cElem.GetAttribute("draw_type_direct2d"))
        Catch ex As Exception
            draw_type_direct2d = False
        End Try
        Try
            draw_color_emoji = CBool(cElem.GetAttribute("draw_color_emoji"))
        Catch ex As Exception
            draw_color_emoji = False
        End Try
        Try
            draw_custom_emoji = CBool(cElem.GetAttribute("draw_custom_emoji"))
        Catch ex As Exception
            draw_custom_emoji = False
        End Try

        Try
            comment_edging_style = CBool(cElem.GetAttribute("comment_edging_style"))
        Catch ex As Exception
            comment_edging_style = False
        End Try
        Try
            comment_kage_kyori = CDbl(cElem.GetAttribute("comment_kage_kyori"))
        Catch ex As Exception
            comment_kage_kyori = 1.0
        End Try
        Try
            ' Colours are read back as signed integers, so default_color="-1" gives opaque white.
            ' A missing value restores the initial colour.
            default_color = CInt(cElem.GetAttribute("default_color"))
        Catch ex As Exception
            default_color = Color.White.ToArgb
        End Try
        Try
            outline_color = CInt(cElem.GetAttribute("outline_color"))
        Catch ex As Exception
            outline_color = Color.Black.ToArgb
        End Try
        Try
            user_name_color = CInt(cElem.GetAttribute("user_name_color"))
        Catch ex As Exception
            user_name_color = Color.Gray.ToArgb
        End Try
        Try
            member_name_color = CInt(cElem.GetAttribute("member_name_color"))
        Catch ex As Exception
            member_name_color = Color.Green.ToArgb
        End Try
        Try
            default_color_random = CBool(cElem.GetAttribute("default_color_random"))
        Catch ex As Exception
            default_color_random = False
        End Try

        Try
            ue_shita_mspgothic = CBool(cElem.GetAttribute("ue_shita_mspgothic"))
        Catch ex As Exception
            ue_shita_mspgothic = True
        End Try
        Try
            comment_art_priority = CBool(cElem.GetAttribute("comment_art_priority"))
        Catch ex As Exception
            comment_art_priority = True
        End Try
        Try
            apply_nico_default_color = CBool(cElem.GetAttribute("apply_nico_default_color"))
        Catch ex As Exception
            apply_nico_default_color = True
        End Try
        Try
            apply_nico_replace = CBool(cElem.GetAttribute("apply_nico_replace"))
        Catch ex As Exception
            apply_nico_replace = True
        End Try
        Try
            ctrlv_streaming = CBool(cElem.GetAttribute("ctrlv_streaming"))
        Catch ex As Exception
            ctrlv_streaming = False
        End Try
        Try
            ' draw_type is an integer code that falls back to 1. The code here never checks that
            ' it is within a range.
            draw_type = CInt(cElem.GetAttribute("draw_type"))
        Catch ex As Exception
            draw_type = 1
        End Try
        Try
            user_name_display = CBool(cElem.GetAttribute("user_name_display"))
        Catch ex As Exception
            user_name_display = False
        End Try
        Try
            badge_image_display = CBool(cElem.GetAttribute("badge_image_display"))
        Catch ex As Exception
            badge_image_display = False
        End Try
        Try
            danmaku_mode_no_display = CBool(cElem.GetAttribute("danmaku_mode_no_display"))
        Catch ex As Exception
            danmaku_mode_no_display = False
        End Try
        Try
            window_size_movie_size = CBool(cElem.GetAttribute("window_size_movie_size"))
        Catch ex As Exception
            window_size_movie_size = False
        End Try

        Try
            back_panel = CBool(cElem.GetAttribute("back_panel"))
        Catch ex As Exception
            back_panel = False
        End Try
        Try
            opacity = CInt(cElem.GetAttribute("opacity"))
        Catch ex As Exception
            opacity = 100
        End Try
        Try
            opacity_up = CBool(cElem.GetAttribute("opacity_up"))
        Catch ex As Exception
            opacity_up = False
        End Try
        Try
            opacity_screen = CBool(cElem.GetAttribute("opacity_screen"))
        Catch ex As Exception
            opacity_screen = False
        End Try
        Try
            niconico_opacity_cancel = CBool(cElem.GetAttribute("niconico_opacity_cancel"))
        Catch ex As Exception
            niconico_opacity_cancel = False
        End Try
        Try
            DELETE_WORK_FILE = CBool(cElem.GetAttribute("DELETE_WORK_FILE"))
        Catch ex As Exception
            DELETE_WORK_FILE = False
        End Try
        Try
            COMMENT_IMAGE_MULTI_THREAD = CBool(cElem.GetAttribute("COMMENT_IMAGE_MULTI_THREAD"))
        Catch ex As Exception
            COMMENT_IMAGE_MULTI_THREAD = False
        End Try
        Try
            VIDEO_RESOLUTION_CHANGE = CBool(cElem.GetAttribute("VIDEO_RESOLUTION_CHANGE"))
        Catch ex As Exception
            VIDEO_RESOLUTION_CHANGE = False
        End Try
        Try
            ASPECT_RATE_KEEP = CBool(cElem.GetAttribute("ASPECT_RATE_KEEP"))
        Catch ex As Exception
            ASPECT_RATE_KEEP = False
        End Try
        Try
            VIDEO_RESOLUTION_CHANGE_EXEC_FFMPEG = CBool(cElem.GetAttribute("VIDEO_RESOLUTION_CHANGE_EXEC_FFMPEG"))
        Catch ex As Exception
            VIDEO_RESOLUTION_CHANGE_EXEC_FFMPEG = True
        End Try
        Try
            VIDEO_BIT_RATE_CHANGE = CBool(cElem.GetAttribute("VIDEO_BIT_RATE_CHANGE"))
        Catch ex As Exception
            VIDEO_BIT_RATE_CHANGE = False
        End Try
        Try
            AUDIO_BIT_RATE_CHANGE = CBool(cElem.GetAttribute("AUDIO_BIT_RATE_CHANGE"))
        Catch ex As Exception
            AUDIO_BIT_RATE_CHANGE = False
        End Try
        Try
            CRF_CHANGE = CBool(cElem.GetAttribute("CRF_CHANGE"))
        Catch ex As Exception
            CRF_CHANGE = False
        End Try
        ' For these string fields, GetAttribute on an existing element does not throw. The Catch
        ' blocks run only when the setting element itself is missing; an absent attribute just
        ' yields an empty string.
        Try
            VIDEO_RESOLUTION = cElem.GetAttribute("VIDEO_RESOLUTION")
        Catch ex As Exception
            VIDEO_RESOLUTION = ""
        End Try
        Try
            VIDEO_BIT_RATE = cElem.GetAttribute("VIDEO_BIT_RATE")
        Catch ex As Exception
            VIDEO_BIT_RATE = ""
        End Try
        Try
            AUDIO_BIT_RATE = cElem.GetAttribute("AUDIO_BIT_RATE")
        Catch ex As Exception
            AUDIO_BIT_RATE = ""
        End Try
        Try
            CRF = cElem.GetAttribute("CRF")
        Catch ex As Exception
            CRF = "23"
        End Try
        Try
            perm_comment = CBool(cElem.GetAttribute("perm_comment"))
        Catch ex As Exception
            perm_comment = True
        End Try
        Try
            ' The stored integer is turned back into a Color with FromArgb, the reverse of the
            ' ToArgb in save. Text that is missing or not numeric restores Blue.
            perm_comment_color = Drawing.Color.FromArgb(CInt(cElem.GetAttribute("perm_comment_color")))
        Catch ex As Exception
            perm_comment_color = Drawing.Color.Blue
        End Try
        Try
            user_icon_display = CBool(cElem.GetAttribute("user_icon_display"))
        Catch ex As Exception
            user_icon_display = False
        End Try

        ' Fields the file could not supply through a guarded read keep their default values.
        Return True
    End Function

    ''' <summary>
    ''' Any failure, from the backup copy to the final write, is caught at the end. The exception
    ''' text is shown in a critical message box and False is returned, so callers see only the
    ''' Boolean.
    ''' </summary>
    Public Shared Function save() As Boolean
        Try

            If System.IO.File.Exists(configFilePath) Then
                ' Before the file is overwritten, it is copied to a name suffixed with the current
                ' day of the week, replacing the copy from a week earlier. At most seven backups
                ' therefore sit beside the file.
                System.IO.File.Copy(configFilePath, configFilePath & "_" & Now.DayOfWeek, True)
            End If
            Dim cDoc As New System.Xml.XmlDocument
            ' The declaration names UTF-8, and XmlDocument.Save uses that encoding when writing
            ' the file.
            cDoc.AppendChild(cDoc.CreateXmlDeclaration("1.0", "UTF-8", Nothing))

            ' The root element is named config and holds a single setting element, which is the
            ' shape load expects when it selects setting under the document element.
            Dim cConfig As System.Xml.XmlElement = cDoc.CreateElement("config")
            cDoc.AppendChild(cConfig)
            Dim cElem As System.Xml.XmlElement

            'clsConfig
            cElem = cDoc.CreateElement("setting")
            cConfig.AppendChild(cElem)
            ' SetAttribute takes a string, so VB converts each number or Boolean using the current
            ' culture. load's CDbl and CBool parse with the same culture, so a value such as 1.5
            ' round-trips on the same machine.
            cElem.SetAttribute("speed", speed)
            cElem.SetAttribute("OWNER_DELETED_COMMENT_EFFECT", OWNER_DELETED_COMMENT_EFFECT)

            cElem.SetAttribute("big_small_factor", big_small_factor)
            cElem.SetAttribute("fps", fps)
            cElem.SetAttribute("comme_display", comme_display)
            cElem.SetAttribute("comment_rows", comment_rows)
            cElem.SetAttribute("comment_display_time", comment_display_time)
            cElem.SetAttribute("fix_comment_display_time", fix_comment_display_time)
            cElem.SetAttribute("top_margin", top_margin)
            cElem.SetAttribute("bottom_margin", bottom_margin)


            ' Attribute names must match the ones load reads. Renaming one on only one side makes
            ' that value fall back to its default on the next load.
            cElem.SetAttribute("SOURCE_FILE_PATH", SOURCE_FILE_PATH)
            cElem.SetAttribute("WORK_FOLDER", WORK_FOLDER)
            cElem.SetAttribute("FFMPEG_PATH", FFMPEG_PATH)

            cElem.SetAttribute("comment_font_name", comment_font_name)
            cElem.SetAttribute("comment_aa_font_name", comment_aa_font_name)

            cElem.SetAttribute("comment_font_weight", comment_font_weight)
            cElem.SetAttribute("comment_font_italic", comment_font_italic)
            cElem.SetAttribute("comment_aa_font_weight", comment_aa_font_weight)
            cElem.SetAttribute("comment_aa_font_italic", comment_aa_font_italic)

            cElem.SetAttribute("comment_font_size_rate", comment_font_size_rate)
            cElem.SetAttribute("comment_shift", comment_shift)

            cElem.SetAttribute("comment_display_max", comment_display_max)
            cElem.SetAttribute("comment_display_limit_per_min", comment_display_limit_per_min)
            cElem.SetAttribute("part_comment_count", part_comment_count)

            cElem.SetAttribute("main_window_left", main_window_left)
            cElem.SetAttribute("main_window_top", main_window_top)
            cElem.SetAttribute("main_window_width", main_window_width)
            cElem.SetAttribute("main_window_height", main_window_height)
            cElem.SetAttribute("comment_fuchi", comment_fuchi)
            cElem.SetAttribute("comment_fuchi_bokashi", comment_fuchi_bokashi)


            cElem.SetAttribute("draw_type_direct2d", draw_type_direct2d)
            cElem.SetAttribute("draw_color_emoji", draw_color_emoji)

            cElem.SetAttribute("draw_custom_emoji", draw_custom_emoji)

            cElem.SetAttribute("comment_edging_style", comment_edging_style)

            cElem.SetAttribute("comment_kage_kyori", comment_kage_kyori)
            ' The colour integers are written as signed decimal text, so opaque white appears as
            ' -1.
            cElem.SetAttribute("default_color", default_color)
            cElem.SetAttribute("outline_color", outline_color)
            cElem.SetAttribute("user_name_color", user_name_color)
            cElem.SetAttribute("member_name_color", member_name_color)
            cElem.SetAttribute("default_color_random", default_color_random)

            cElem.SetAttribute("ue_shita_mspgothic", ue_shita_mspgothic)
            cElem.SetAttribute("comment_art_priority", comment_art_priority)

            cElem.SetAttribute("apply_nico_default_color", apply_nico_default_color)
            cElem.SetAttribute("apply_nico_replace", apply_nico_replace)

            cElem.SetAttribute("ctrlv_streaming", ctrlv_streaming)

            cElem.SetAttribute("draw_type", draw_type)
            cElem.SetAttribute("user_name_display", user_name_display)
            cElem.SetAttribute("badge_image_display", badge_image_display)
            cElem.SetAttribute("danmaku_mode_no_display", danmaku_mode_no_display)
            cElem.SetAttribute("window_size_movie_size", window_size_movie_size)
            cElem.SetAttribute("back_panel", back_panel)
            cElem.SetAttribute("opacity", opacity)
            cElem.SetAttribute("opacity_up", opacity_up)


            cElem.SetAttribute("opacity_screen", opacity_screen)

            cElem.SetAttribute("niconico_opacity_cancel", niconico_opacity_cancel)

            cElem.SetAttribute("DELETE_WORK_FILE", DELETE_WORK_FILE)
            cElem.SetAttribute("COMMENT_IMAGE_MULTI_THREAD", COMMENT_IMAGE_MULTI_THREAD)
            cElem.SetAttribute("VIDEO_RESOLUTION_CHANGE", VIDEO_RESOLUTION_CHANGE)
            cElem.SetAttribute("VIDEO_RESOLUTION", VIDEO_RESOLUTION)

            cElem.SetAttribute("ASPECT_RATE_KEEP", ASPECT_RATE_KEEP)
            cElem.SetAttribute("VIDEO_RESOLUTION_CHANGE_EXEC_FFMPEG", VIDEO_RESOLUTION_CHANGE_EXEC_FFMPEG)
            cElem.SetAttribute("VIDEO_BIT_RATE_CHANGE", VIDEO_BIT_RATE_CHANGE)
            cElem.SetAttribute("VIDEO_BIT_RATE", VIDEO_BIT_RATE)
            cElem.SetAttribute("AUDIO_BIT_RATE_CHANGE", AUDIO_BIT_RATE_CHANGE)
            cElem.SetAttribute("CRF_CHANGE", CRF_CHANGE)
            cElem.SetAttribute("AUDIO_BIT_RATE", AUDIO_BIT_RATE)
            cElem.SetAttribute("CRF", CRF)
            cElem.SetAttribute("perm_comment", perm_comment)
            ' The Color is flattened to its ARGB integer so that load can rebuild it with
            ' FromArgb.
            cElem.SetAttribute("perm_comment_color", perm_comment_color.ToArgb)
            cElem.SetAttribute("user_icon_display", user_icon_display)
            ' SetAttribute on a name that is already present replaces its value, so the file still
            ' holds one main_window_left and one main_window_top.
            cElem.SetAttribute("main_window_left", main_window_left)
            cElem.SetAttribute("main_window_top", main_window_top)


            ' The document is rebuilt from the fields on every save, so any attribute in the old
            ' file that is not written here is not kept.
            cDoc.Save(configFilePath)
            Return True
        Catch ex As Exception
            MsgBox(ex.Message, vbCritical, "エラー")
            Return False
        End Try
    End Function
End Class
