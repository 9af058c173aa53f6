' Defines the record for one comment and the small helper types around it. clsComment gathers a
' comment's timing (vpos), layout geometry, color and opacity, parsed text runs, user and YouTube
' metadata, style flags and a rendered image. The argument classes pair a file path with an image,
' or a replacement rule with its source comment. clsVposSorter and clsFixCommentPosSorter are
' non-generic IComparer implementations that order clsComment objects. The first orders by vpos
' and then by number. The second orders by vertical position in either direction.
Imports System.Windows.Media.Imaging

Public Class clsComment
    ''' <summary>
    ''' Primary sort key in clsVposSorter, where a smaller vpos sorts earlier.
    ''' </summary>
    Public vpos As Long
    Public rows As Integer
    Public displayTime As Integer
    Public validTime As Integer
    Public fontSize As Single
    Public x As Double
    Public y As Double
    Public width As Double
    Public height As Double
    Public windowWidth As Double
    Public windowHeight As Double
    Public fixPosX As Double
    Public fixPosY As Double
    ''' <summary>
    ''' Defaults to 1, the fully opaque end of the usual 0-to-1 range, so a comment that never sets
    ''' it is still visible.
    ''' </summary>
    Public opacity As Double = 1
    Public colorRGB As System.Drawing.Color
    Public attributes As Xml.XmlAttributeCollection
    ''' <summary>
    ''' Both lists are created with each instance, so callers can Add to them without a null check.
    ''' </summary>
    Public cmds As New List(Of String)
    Public runs As New List(Of clsRuns)

    ''' <summary>
    ''' The rendered RenderTargetBitmap. Held As Object so that this class, and clsCommon's lists
    ''' of it, load where WPF is absent.
    ''' </summary>
    Public imgSrc As Object = Nothing

    ''' <summary>
    ''' Kept as a string; clsVposSorter converts it with CInt only to break vpos ties.
    ''' </summary>
    Public no As String
    Public postDate As String
    Public comment As String
    Public rawComment As String
    Public mail As String
    Public userId As String
    Public name As String
    Public premium As String
    Public locale As String
    Public anonymity As String
    Public score As String
    Public nicoru As String
    Public fork As String
    Public deleted As String
    Public youtubeIconUrl As String
    Public youtubeStickerUrl As String
    Public badgeImageUrl As String
    Public userIconBase64 As String
    Public headerPrimaryText As String
    Public amountText As String

    Public isUe As Boolean
    Public isShita As Boolean
    Public isBig As Boolean
    Public isSmall As Boolean
    Public isMedium As Boolean
    Public isInvisible As Boolean
    Public isFull As Boolean
    Public isLeft As Boolean
    Public isRight As Boolean
    Public isEnder As Boolean
    Public isGothic As Boolean
    Public isMincho As Boolean
    Public isDefont As Boolean
    Public isNaka As Boolean
    Public isFixPos As Boolean
    Public isCommentArtFont As Boolean
    Public isBSP As Boolean
    Public isPerm As Boolean
    Public isSuperChat As Boolean
    Public isNewSponsor As Boolean
    Public isGiftSend As Boolean
    Public isGiftRecv As Boolean
    Public isSponsor As Boolean
    Public isModerator As Boolean
    Public isOwner As Boolean
    Public isVerified As Boolean
    Public isDeleted As Boolean
    Public isYoutubeCaption As Boolean
    Public isNiconamaInfo As Boolean
    Public isFarreComment As Boolean
    Public isVoteStart As Boolean
    Public isVoteStop As Boolean
    Public is184 As Boolean
    Public isDefaultColor As Boolean
    Public isDoubleResize As Boolean
    Public complete As Boolean
    Public bDrawing As Boolean
    Public bPosCommit As Boolean
    Public bReset As Boolean
    ''' <summary>
    ''' Starts True so that drawComment places the comment on its first drawn frame.
    ''' </summary>
    Public isFirstDraw As Boolean = True
End Class

''' <summary>
''' One text or emoji run of a YouTube comment.
''' </summary>
Public Class clsRuns
    Public text As String
    Public emojiId As String
    Public emojiUrl As String
End Class

Public Class clsLoadPngArg
    Public filePath As String = Nothing '読み込み元のファイルパス
    Public pngImage As BitmapImage = Nothing '読み込み後の画像
End Class

Public Class clsReverseComment
    Public forkComment As String = Nothing 'ふきだしが分岐している場合に付随コメントが入る
    Public srcComment As clsComment '元コメント
End Class

Public Class clsReplaceComment
    Public keyword As String '置換対象キーワード
    Public replaceComment As String '置換後コメント
    Public target As String '置換対象コメント(users,owner,comment,all)
    Public forkComment As String = Nothing 'ふきだしが分岐している場合に付随コメントが入る
    Public condition As String '置換条件
    Public srcComment As clsComment '元コメント
End Class

Public Class clsSavePngArgs
    ''' <summary>
    ''' Bundles a rendered bitmap with a work folder and a PNG path; all three start as Nothing.
    ''' </summary>
    Public rtb As RenderTargetBitmap = Nothing
    Public commentWorkFolder As String = Nothing
    Public pngFilePath As String = Nothing
End Class

Public Class clsVposSorter
    Implements IComparer

    ''' <summary>
    ''' Orders by vpos ascending and, on equal vpos, compares no numerically. For example, with vpos
    ''' 300 on both and no values "12" and "5", 12 &gt; 5 returns 1, so x sorts after y; as strings,
    ''' "12" would have come first. Both arguments must be clsComment, because the vpos casts sit
    ''' outside the Try and throw InvalidCastException for any other type.
    ''' </summary>
    Public Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare
        If CType(x, clsComment).vpos > CType(y, clsComment).vpos Then
            Return 1
        ElseIf CType(x, clsComment).vpos < CType(y, clsComment).vpos Then
            Return -1
        End If

        Try
            ' The tie stays unbroken and 0 is returned when either no is Nothing or empty. The
            ' same happens when CInt throws on a non-numeric or out-of-range value, because the
            ' Catch swallows the error.
            If CType(x, clsComment).no Is Nothing = False AndAlso CType(x, clsComment).no.Length > 0 AndAlso CType(y, clsComment).no Is Nothing = False AndAlso CType(y, clsComment).no.Length > 0 Then
                Dim xno As Integer = CInt(CType(x, clsComment).no)
                Dim yno As Integer = CInt(CType(y, clsComment).no)
                If xno > yno Then
                    Return 1
                ElseIf xno < yno Then
                    Return -1
                End If
            End If
        Catch ex As Exception

        End Try

        Return 0
    End Function
End Class

Public Class clsFixCommentPosSorter
    Implements IComparer

    ''' <summary>
    ''' When True, comments with a larger y sort first.
    ''' </summary>
    Public desc As Boolean = False

    ''' <summary>
    ''' Compares only y, so equal y returns 0 with no tie-break. For example, with desc True, y 40
    ''' against 10 returns -1, so the comment at 40 comes first.
    ''' </summary>
    Public Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare
        If desc = True Then
            If CType(x, clsComment).y > CType(y, clsComment).y Then
                Return -1
            ElseIf CType(x, clsComment).y < CType(y, clsComment).y Then
                Return 1
            End If
        Else
            If CType(x, clsComment).y > CType(y, clsComment).y Then
                Return 1
            ElseIf CType(x, clsComment).y < CType(y, clsComment).y Then
                Return -1
            End If
        End If

        Return 0
    End Function
End Class
