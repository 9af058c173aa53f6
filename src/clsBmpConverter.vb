Imports System.Drawing.Imaging
Imports System.Windows.Media.Imaging

''' <summary>
''' Turns a rendered WPF frame into a GDI+ bitmap that can be saved as PNG.
''' </summary>
Public Class clsBmpConverter

    ''' <summary>
    ''' source must be Bgra32, whose byte order matches Format32bppArgb, so the pixels are copied
    ''' unchanged into a bitmap of the same size.
    ''' </summary>
    Public Shared Function Convert(source As BitmapSource) As System.Drawing.Bitmap
        Dim bmp As New System.Drawing.Bitmap(source.PixelWidth, source.PixelHeight, PixelFormat.Format32bppArgb)
        Dim data As BitmapData = bmp.LockBits(New Rectangle(0, 0, bmp.Width, bmp.Height), ImageLockMode.WriteOnly, PixelFormat.Format32bppArgb)
        Try
            source.CopyPixels(System.Windows.Int32Rect.Empty, data.Scan0, data.Stride * data.Height, data.Stride)
        Finally
            bmp.UnlockBits(data)
        End Try
        Return bmp
    End Function
End Class
