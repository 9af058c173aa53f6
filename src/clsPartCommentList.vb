''' <summary>
''' Groups a list of comments, created empty, under one starting vpos.
''' </summary>
Public Class clsPartCommentList
    Public startVpos As Long
    Public commentList As New List(Of clsComment)
End Class
