Imports System.Windows.Media.Imaging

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
    Public rtb As RenderTargetBitmap = Nothing
    Public commentWorkFolder As String = Nothing
    Public pngFilePath As String = Nothing
End Class

''' <summary>
''' Sorts comments by vpos ascending, then by numeric comment number; items must be clsComment or
''' the cast throws.
''' </summary>
Public Class clsVposSorter
    Implements IComparer

    Public Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare
        If CType(x, clsComment).vpos > CType(y, clsComment).vpos Then
            Return 1
        ElseIf CType(x, clsComment).vpos < CType(y, clsComment).vpos Then
            Return -1
        End If

        ' If either number is missing, empty, non-numeric or too large for Integer, the pair
        ' counts as equal instead of throwing.
        Try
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

        ' Equal items may swap places, since the .NET sorts that take an IComparer are not stable.
        Return 0
    End Function
End Class

''' <summary>
''' Orders comments by y only; equal y values are left unordered.
''' </summary>
Public Class clsFixCommentPosSorter
    Implements IComparer

    ''' <summary>
    ''' True puts the largest y first.
    ''' </summary>
    Public desc As Boolean = False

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
