''' <summary>
''' Start's Mono-safe steps, in btnStart_Click's order: clear the shared lists, loadCommentFile,
''' commentListSort.
''' </summary>
Public Class CommentTests

    ''' <summary>
    ''' Writes the given chat elements, wrapped in a packet with one thread element, to a temporary
    ''' video.xml, empties the shared lists, then loads and sorts through a throwaway frmMain. The
    ''' returned list is clsCommon.commentList itself, not a copy, so the next call clears whatever
    ''' an earlier call returned.
    ''' </summary>
    Private Function LoadAndSort(chats As String) As List(Of clsComment)
        Dim folder As String = NewTempFolder()
        Dim commentFile As String = Path.Combine(folder, "video.xml")
        File.WriteAllText(commentFile, "<?xml version=""1.0"" encoding=""utf-8""?><packet><thread thread=""1"" />" & chats & "</packet>")
        clsCommon.commentList.Clear()
        clsCommon.partCommentList.Clear()
        clsCommon.bspCommentList.Clear()
        clsCommon.replaceCommentList.Clear()
        ' Each of these lists is a shared field, so clearing them here gives every call the same
        ' empty starting state.
        clsCommon.reverseCommentList.Clear()
        ' the default, which another test's frmConfig OK may have turned off
        clsCommon.applyNicoReplace = True
        Using f As New frmMain
            CallPrivate(f, "loadCommentFile", clsCommon.commentList, commentFile)
            ' The sort runs only when at least one comment loaded, so a file with no chat element
            ' returns an empty list without sorting.
            If clsCommon.commentList.Count > 0 Then f.commentListSort()
        End Using
        ' The folder is removed only after the form is disposed, when the comment file has already
        ' been read.
        Directory.Delete(folder, True)
        Return clsCommon.commentList
    End Function

    <Fact>
    Public Sub CommentsComeOutInVposOrderWithTheirCommands()
        Dim list = LoadAndSort(
            "<chat no=""3"" vpos=""300"" user_id=""3"" mail=""3sec"">c</chat>" &
            "<chat no=""1"" vpos=""100"" user_id=""1"" mail=""ue big"">a</chat>" &
            "<chat no=""2"" vpos=""200"" user_id=""2"" mail=""shita small @2.5"">b</chat>" &
            "<chat no=""4"" vpos=""50"" user_id=""4"" fork=""1"" mail=""red"">@デフォルト</chat>")

        ' The chats go in at vpos 300, 100, 200 and 50 and come out ascending, so index 0 is the
        ' red owner comment, 1 the ue big one, 2 the shita small @2.5 one and 3 the 3sec one.
        Assert.Equal({50L, 100L, 200L, 300L}, list.Select(Function(c) c.vpos))
        Assert.True(list(1).isUe AndAlso list(1).isBig)
        Assert.True(list(2).isShita AndAlso list(2).isSmall)
        ' The @2.5 mail command gives 2.5 s, held as 2500; 3sec on the next line gives 3000.
        Assert.Equal(2500, list(2).displayTime)
        Assert.Equal(3000, list(3).displayTime)
        Assert.Equal(Color.FromArgb(255, 255, 0, 0), list(0).colorRGB)
        ' Assert.Same shows that the @デフォルト owner comment goes into nicoDefaultColorList as the
        ' same object as in the sorted list.
        Assert.Same(list(0), clsCommon.nicoDefaultColorList.Single())
    End Sub

    <Fact>
    Public Sub PremiumCommandsAreRewritten()
        Dim list = LoadAndSort(
            "<chat vpos=""10"" premium=""3"">/vote start Q A B</chat>" &
            "<chat vpos=""20"" premium=""3"">/vote showresult per 300 100</chat>" &
            "<chat vpos=""30"" premium=""3"">/press show green ""hi"" ""@"" ""abc""</chat>" &
            "<chat vpos=""40"" premium=""3"">/gift id 123 user 100 """" item</chat>")

        Assert.Equal("Q" & vbCrLf & "1. A" & vbCrLf & "2. B" & vbCrLf, list(0).comment)
        Assert.True(list(0).isVoteStart)
        ' The question and choices come from the earlier /vote start; showresult per 300 100 gives
        ' 300 / (300 + 100) = 75.0% and 100 / 400 = 25.0%.
        Assert.Equal("Q" & vbCrLf & "1. A (75.0%)" & vbCrLf & "2. B (25.0%)" & vbCrLf, list(1).comment)
        ' The last quoted argument names the speaker and the first is the text, giving "abc: hi",
        ' while green is kept as the only command.
        Assert.Equal("abc: hi", list(2).comment)
        Assert.Equal({"green"}, list(2).cmds)
        Assert.Equal("user: item (+100)", list(3).comment)
        ' The press and gift comments are also collected in bspCommentList in their sorted order;
        ' the two vote comments are not.
        Assert.Equal({list(2), list(3)}, clsCommon.bspCommentList)
    End Sub

    <Fact>
    Public Sub OwnerScriptsRewriteTheCommentsTheyCover()
        Dim list = LoadAndSort(
            "<chat vpos=""1000"" fork=""1"" mail=""@10"">@置換 foo bar 単 全</chat>" &
            "<chat vpos=""1500"" user_id=""1"">foofoo</chat>" &
            "<chat vpos=""2500"" user_id=""1"">foo</chat>" &
            "<chat vpos=""2900"" fork=""1"">/replace(target:""user"",src:""q"",dest:)</chat>" &
            "<chat vpos=""3000"" fork=""1"">/replace(target:""user"",src:""xa"",dest:""yb"")</chat>" &
            "<chat vpos=""3050"" fork=""1"">/replace(target:""user"",src:"""",dest:""zz"")</chat>" &
            "<chat vpos=""3100"" user_id=""1"">xa xa q</chat>" &
            "<chat vpos=""3200"" fork=""1"">xa</chat>")

        ' @置換 covers vpos 1000 to 2000 (validTime 10 s)
        Assert.Equal("barbar", list(1).comment)
        ' vpos 2500 lies past the 1000 to 2000 window, so this foo is left unchanged.
        Assert.Equal("foo", list(2).comment)
        ' /replace with target user rewrites later user comments only; a script that fails
        ' to parse adds nothing, and an empty src replaces nothing
        Assert.Equal("yb yb q", list(6).comment)
        ' The owner's own xa at vpos 3200 carries fork="1" and is not a user comment, so the
        ' user-targeted rule leaves it as it is.
        Assert.Equal("xa", list(7).comment)
    End Sub

    <Fact>
    Public Sub PartsSplitByPartCommentCount()
        ' Five chats, c1 to c5, at vpos 100, 200, 300, 400 and 500.
        Dim chats As String = String.Concat(Enumerable.Range(1, 5).Select(Function(i) $"<chat vpos=""{i * 100}"">c{i}</chat>"))
        ' PART_COMMENT_COUNT is shared, so the Finally block puts the old value back even when an
        ' assertion fails.
        Dim saved As Integer = clsCommon.PART_COMMENT_COUNT
        Try
            ' a part holds PART_COMMENT_COUNT / 3 comments
            clsCommon.PART_COMMENT_COUNT = 6
            LoadAndSort(chats)
            ' 6 / 3 = 2 comments per part, so five comments split into parts of 2, 2 and 1,
            ' starting at the vpos of c1, c3 and c5.
            Assert.Equal({2, 2, 1}, clsCommon.partCommentList.Select(Function(p) p.commentList.Count))
            Assert.Equal({100L, 300L, 500L}, clsCommon.partCommentList.Select(Function(p) p.startVpos))

            ' A count of 0 gives one part whose comment list is the shared commentList object
            ' itself.
            clsCommon.PART_COMMENT_COUNT = 0
            Dim list = LoadAndSort(chats)
            Assert.Same(list, clsCommon.partCommentList.Single().commentList)
        Finally
            clsCommon.PART_COMMENT_COUNT = saved
        End Try
    End Sub

    <Fact>
    Public Sub LoadingRetriesWithoutControlCharactersAndNeedsAChatElement()
        ' ChrW(1) is not allowed in XML, so the first parse fails; the retry with control
        ' characters removed yields "ab".
        Dim list = LoadAndSort("<chat vpos=""1"">a" & ChrW(1) & "b</chat>")
        Assert.Equal("ab", list.Single().comment)

        ' Only chat elements become comments, so a file holding only comment elements loads
        ' nothing.
        Assert.Empty(LoadAndSort("<comment vpos=""1"">a</comment>"))

        ' the first chat found, depth first, names the chat list
        list = LoadAndSort("<a><chat vpos=""1"">x</chat></a><b><chat vpos=""2"">y</chat></b>")
        ' The y chat sits under a different parent from the first chat found, so only x is loaded.
        Assert.Equal("x", list.Single().comment)
    End Sub
End Class
