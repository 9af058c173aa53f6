Imports SharpDX
Imports SharpDX.Direct2D1
Imports SharpDX.DirectWrite
Imports SharpDX.Mathematics.Interop

''' <summary>
''' Draws a text layout's glyph runs as outline geometry on a render target: each run is filled
''' with one brush and stroked with another at the given width, so the text drawn over it next
''' keeps an outline around its letters.
''' </summary>
Public Class FuchiTextRenderer
    Inherits TextRendererBase

    Private d2Factory As SharpDX.Direct2D1.Factory
    Private rt As RenderTarget
    Private fillBrush As Brush
    Private strokeBrush As Brush
    Private strokeWidth As Single

    Public Sub New(d2Factory As SharpDX.Direct2D1.Factory, rt As RenderTarget, fillBrush As Brush, strokeBrush As Brush, strokeWidth As Single)
        Me.d2Factory = d2Factory
        Me.rt = rt
        Me.fillBrush = fillBrush
        Me.strokeBrush = strokeBrush
        Me.strokeWidth = strokeWidth
    End Sub

    Public Overrides Function DrawGlyphRun(clientDrawingContext As Object, baselineOriginX As Single, baselineOriginY As Single, measuringMode As MeasuringMode, glyphRun As GlyphRun, glyphRunDescription As GlyphRunDescription, clientDrawingEffect As ComObject) As Result
        Using path As New PathGeometry(d2Factory)
            Using sink As GeometrySink = path.Open()
                ' An odd bidi level means the run reads right to left.
                glyphRun.FontFace.GetGlyphRunOutline(glyphRun.FontSize, glyphRun.Indices, glyphRun.Advances, glyphRun.Offsets, glyphRun.Indices.Length, glyphRun.IsSideways, glyphRun.BidiLevel Mod 2 = 1, sink)
                sink.Close()
            End Using

            ' The outline is made at the origin, so it is moved to the run's baseline origin.
            Dim origin As New RawMatrix3x2(1, 0, 0, 1, baselineOriginX, baselineOriginY)
            Using placed As New TransformedGeometry(d2Factory, path, origin)
                rt.FillGeometry(placed, fillBrush)
                rt.DrawGeometry(placed, strokeBrush, strokeWidth)
            End Using
        End Using

        Return Result.Ok
    End Function
End Class
