' Bundles an emoji flag with an emoji bitmap and two comment bitmaps.
Imports System.Windows.Media.Imaging

Public Class clsYoutubeEmojiImage
    Public isEmoji As Boolean = False

    Public emojiImage As BitmapImage = Nothing

    Public commentImage As BitmapSource = Nothing
    Public commentKageImage As BitmapSource = Nothing
End Class
