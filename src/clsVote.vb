''' <summary>
''' Holds a vote question with three string lists, each created empty, for selections, answers and
''' answer percentages.
''' </summary>
Public Class clsVote
    Public question As String

    Public selection As New List(Of String)
    Public answer As New List(Of String)

    Public answerPercent As New List(Of String)
End Class
