' Declares an empty clsNicoJson class and nicoAdComment, which holds one message string.
Namespace NicoJson
Public Class clsNicoJson
End Class

Public Class nicoAdComment
    Public message As String
End Class
End Namespace
