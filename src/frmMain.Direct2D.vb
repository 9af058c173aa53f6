' Turns a comment's text into a WPF bitmap and draws it, using DirectWrite for layout and Direct2D
' for rendering into a WIC bitmap. createDirect2DMoji lays out the text, draws an optional outline
' through FuchiTextRenderer and then the fill on top, and moves the pixels through a GDI+ bitmap
' into a BitmapSource. direct2DMoji starts that rendering at most once per comment while bDrawing
' is set, either on the thread pool or inline, and draws comment.imgSrc only once it exists and
' bDrawing is false.
Option Explicit On
Option Infer Off
Imports System.Collections.Concurrent
Imports System.IO
Imports System.Net.WebRequestMethods
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Security.Cryptography
Imports System.Windows
Imports SharpDX.Direct2D1
Imports SharpDX.DirectWrite
Imports SharpDX.DXGI
Imports SharpDX.Mathematics.Interop
Imports SharpDX.WIC
Imports Svg
Imports D2DColor = SharpDX.Mathematics.Interop.RawColor4
Imports FontStyle = System.Drawing.FontStyle

Imports WICBitmap = SharpDX.WIC.Bitmap

Imports D2DPixelFormat = SharpDX.Direct2D1.PixelFormat

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Private Function createDirect2DMoji(comment As clsComment, commentStr As String, commentColor As Color, bFuchidori As Boolean, fuchiColor As Color, fuchiSize As Single) As System.Windows.Media.Imaging.BitmapSource
        Try
            If comment.isGothic OrElse comment.isMincho OrElse comment.isCommentArtFont Then
                ' For these font kinds, each pair of ASCII spaces becomes one ideographic space
                ' U+3000, so "a    b" with four spaces ends up with two U+3000 characters.
                commentStr = Replace(commentStr, "  ", ChrW(&H3000))
            End If

            Using dwFactory As New SharpDX.DirectWrite.Factory()
                Using format As New TextFormat(dwFactory, getDrawFont(comment), getDrawFontBoldDirect2D(comment), getDrawFontStyleDirect2D(comment), comment.fontSize)
                Using layout As New TextLayout(dwFactory, commentStr, format, Single.MaxValue, Single.MaxValue)
                    If comment.isGothic OrElse comment.isMincho OrElse comment.isCommentArtFont Then
                        layout.SetLineSpacing(LineSpacingMethod.Uniform, comment.fontSize, comment.fontSize * 0.9)
                    End If

                    ' Trailing spaces count toward the width so they are not cropped. An outline
                    ' reaches half its width past the glyphs, so the text is drawn that far in
                    ' and the size grows by it on both sides, rounded up to whole pixels.
                    Dim margin As Single = If(bFuchidori, fuchiSize / 2, 0)
                    ' With fuchiSize 4 the margin is 2, so a layout width of 100.3 becomes
                    ' Ceiling(104.3) = 105 pixels.
                    Dim width As Integer = CInt(Math.Ceiling(layout.Metrics.WidthIncludingTrailingWhitespace + margin * 2))
                    Dim height As Integer = CInt(Math.Ceiling(layout.Metrics.Height + margin * 2))

                    Dim renderProperties As New RenderTargetProperties(
                        RenderTargetType.Software,
                        New D2DPixelFormat(SharpDX.DXGI.Format.Unknown, SharpDX.Direct2D1.AlphaMode.Unknown),
                        0, 0, RenderTargetUsage.None, FeatureLevel.Level_DEFAULT)

                    Using d2Factory As New SharpDX.Direct2D1.Factory()
                    Using wicFactory As New ImagingFactory()
                    ' Premultiplied BGRA is laid out in memory like GDI+'s Format32bppPArgb, so
                    ' the later raw byte copy needs no channel conversion.
                    Using bitmap As New WICBitmap(wicFactory, width, height, SharpDX.WIC.PixelFormat.Format32bppPBGRA, BitmapCreateCacheOption.CacheOnLoad)
                    Using rt As New WicRenderTarget(d2Factory, bitmap, renderProperties)
                        rt.BeginDraw()

                        Using brush As New SolidColorBrush(rt, New D2DColor(commentColor.R / 255.0, commentColor.G / 255.0, commentColor.B / 255.0, commentColor.A / 255.0))
                            ' The outline is drawn before the fill at the same offset, so the fill
                            ' covers its inner half and only the outer half shows around the
                            ' glyphs.
                            If bFuchidori Then
                                Using fuchiBrush As New SolidColorBrush(rt, New D2DColor(fuchiColor.R / 255.0, fuchiColor.G / 255.0, fuchiColor.B / 255.0, fuchiColor.A / 255.0))
                                Using fuchiStroke As New SolidColorBrush(rt, New D2DColor(fuchiColor.R / 255.0, fuchiColor.G / 255.0, fuchiColor.B / 255.0, fuchiColor.A / 255.0))
                                    Using renderer As New FuchiTextRenderer(d2Factory, rt, fuchiBrush, fuchiStroke, fuchiSize)
                                        layout.Draw(renderer, margin, margin)
                                    End Using
                                End Using
                                End Using
                            End If
                            ' EnableColorFont draws color glyphs such as emoji in their own
                            ' colors; without it they are filled with the single brush.
                            If clsCommon.DRAW_COLOR_EMOJI Then
                                rt.DrawTextLayout(New RawVector2(margin, margin), layout, brush, DrawTextOptions.EnableColorFont)
                            Else
                                rt.DrawTextLayout(New RawVector2(margin, margin), layout, brush, DrawTextOptions.None)
                            End If
                        End Using

                        ' EndDraw flushes the queued drawing into the WIC bitmap, which has to
                        ' happen before CopyPixels reads it.
                        rt.EndDraw()
                    End Using
                    ' The buffer is tightly packed at 4 bytes per pixel with a stride of width *
                    ' 4, so a 105 x 30 image needs 12,600 bytes.
                    Dim pixels(width * height * 4 - 1) As Byte
                    bitmap.CopyPixels(pixels, width * 4)

                    Using bmp As New System.Drawing.Bitmap(width, height)
                        Dim data As System.Drawing.Imaging.BitmapData = bmp.LockBits(New System.Drawing.Rectangle(0, 0, width, height),
                                    System.Drawing.Imaging.ImageLockMode.WriteOnly, System.Drawing.Imaging.PixelFormat.Format32bppPArgb)
                        ' A 32-bit GDI+ bitmap's rows are also width * 4 bytes, so the whole
                        ' buffer fits into the locked region with a single copy.
                        System.Runtime.InteropServices.Marshal.Copy(pixels, 0, data.Scan0, pixels.Length)
                        bmp.UnlockBits(data)

                        Dim h As IntPtr = bmp.GetHbitmap()
                        Dim wpfBitmap As System.Windows.Media.Imaging.BitmapSource =
                                System.Windows.Interop.Imaging.CreateBitmapSourceFromHBitmap(
                                    h, IntPtr.Zero, Int32Rect.Empty,
                                    System.Windows.Media.Imaging.BitmapSizeOptions.FromEmptyOptions())

                        ' The HBITMAP from GetHbitmap is handed to DeleteObject once the
                        ' BitmapSource has been built from it.
                        DeleteObject(h)

                        ' Returning inside the nested Using blocks still disposes every Direct2D,
                        ' DirectWrite, WIC and GDI+ object on the way out.
                        Return wpfBitmap
                    End Using
                    End Using
                    End Using
                    End Using
                End Using
                End Using
            End Using

        Catch ex As Exception
            ' Any failure yields a 1 x 1 image at 96 DPI from a zero-filled buffer, so callers
            ' always get a bitmap back rather than an exception.
            Dim pixels(4) As Byte
            Dim stride As Integer = CInt((1 * System.Windows.Media.PixelFormats.Pbgra32.BitsPerPixel + 7) / 8)
            Return System.Windows.Media.Imaging.BitmapSource.Create(1, 1, 96.0, 96.0, System.Windows.Media.PixelFormats.Pbgra32, Nothing, pixels, stride)
        End Try
    End Function

    Private Sub direct2DMoji(drawingContext As System.Windows.Media.DrawingContext, x As Double, y As Double, ByRef comment As clsComment)
        ' bDrawing set before starting keeps later calls from starting a second render while one
        ' is in progress.
        If comment.imgSrc Is Nothing AndAlso comment.bDrawing = False Then
            comment.bDrawing = True
            If clsCommon.COMMENT_IMAGE_MULTI_THREAD Then
                ' In multi-thread mode this call returns at once, and the image is drawn by a
                ' later call after the worker finishes.
                System.Threading.ThreadPool.QueueUserWorkItem(waitCallbackDirect2D, comment)
            Else
                direct2DMojiDrawThread(comment)
            End If
        End If
        ' After an inline render this check runs right away, so the same call can draw the result.
        If comment.imgSrc IsNot Nothing AndAlso comment.bDrawing = False Then
            drawingContext.DrawImage(comment.imgSrc, New Rect(x, y, comment.width, comment.height))
        End If
    End Sub
End Class
