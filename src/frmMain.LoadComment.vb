' Loads chat comments from an XML file into a list of clsComment objects. loadCommentFile reads
' the file as UTF-8 and passes the text to loadCommentXml. loadCommentXml parses it, uses
' searchChatNode to find the first chat element depth-first, and hands the chat elements sharing
' that element's parent to loadCommentList. loadCommentList copies attributes into a fresh
' comment, rewrites the text of recognised slash commands, and registers the comment in shared
' clsCommon lists before appending it to the caller's list. The form field prevVote carries a
' vote's question and choices from a /vote start comment to a later /vote showresult comment, so
' comments are processed in document order.
Imports System.IO
Imports System.Xml

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Entry point for a file on disk: the whole file is read into memory and parsed in one pass,
    ''' appending to commentList rather than replacing its contents.
    ''' </summary>
    Private Sub loadCommentFile(ByVal commentList As List(Of clsComment), ByVal filePath As String)
        Try
            Dim text As String = Nothing
            ' The encoding is fixed to UTF-8 whatever the file declares, because the text is
            ' decoded here before XmlDocument ever sees it.
            Dim stReader As New System.IO.StreamReader(filePath, System.Text.Encoding.GetEncoding("utf-8"))
            text = stReader.ReadToEnd() : stReader.Close() : stReader.Dispose()
            ' loadCommentXml swallows its own parse and extraction errors, so the message box
            ' below only reports problems opening or reading the file.
            loadCommentXml(commentList, text)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Depth-first, pre-order search that stores the first element named chat in cNode. The caller
    ''' must pass cNode as Nothing; the early-exit check after recursion relies on it staying
    ''' Nothing until a match is found.
    ''' </summary>
    Private Sub searchChatNode(ByVal pNode As XmlNode, ByRef cNode As XmlNode)
        For Each node As XmlNode In pNode.ChildNodes
            If node.Name = "chat" Then
                cNode = node
                Exit Sub
            End If
            ' Recurses only into nodes with children, so the search visits a node's whole subtree
            ' before moving to its next sibling.
            If node.HasChildNodes = True Then
                searchChatNode(node, cNode)
                ' Stops the loop at this level once a deeper call has found a match, so the first
                ' chat in document order wins.
                If cNode IsNot Nothing Then Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' Parses the XML text and feeds each chat element to loadCommentList. Any failure after
    ''' parsing ends the load silently through the empty Catch, keeping the comments already added.
    ''' </summary>
    Private Sub loadCommentXml(ByVal commentList As List(Of clsComment), ByVal xmlText As String)
        Try
            Dim enc As System.Text.Encoding = System.Text.Encoding.UTF8
            Dim doc As New System.Xml.XmlDocument
            Try
                ' A first parse attempt on the raw text; only if it throws is the cleaned text
                ' tried.
                doc.LoadXml(xmlText)
            Catch ex As Exception
                ' Retries once on the text passed through clsCommon.removeControlMoji. If this
                ' also throws, the outer Catch ends the load and nothing is added.
                doc.LoadXml(clsCommon.removeControlMoji(xmlText))
            End Try

            Dim chatNode As XmlNode = Nothing
            ' chatNode stays Nothing when the document has no chat element; the next line then
            ' throws and the outer Catch ends the load with nothing added.
            searchChatNode(doc.DocumentElement, chatNode)

            ' Only siblings of the first chat found are read, so chat elements under a different
            ' parent are ignored.
            Dim chatColl As XmlNodeList = chatNode.ParentNode.ChildNodes

            For Each chatElement As XmlElement In chatColl
                If chatElement.Name = "chat" Then

                    ' A new clsComment per element, so comments never share state through this
                    ' object.
                    Dim comment As New clsComment

                    loadCommentList(commentList, chatElement, comment)
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Fills one comment from a chat element and appends it to commentList and the shared clsCommon
    ''' lists. It returns False without touching anything when the element is not named chat; the
    ''' caller ignores the result.
    ''' </summary>
    Private Function loadCommentList(ByVal commentList As List(Of clsComment), ByRef chatNode As XmlElement, ByRef comment As clsComment) As Boolean
        If chatNode.Name <> "chat" Then
            Return False
        End If

        ' Keeps a reference to the element's full attribute collection, so attributes not copied
        ' into named fields below remain reachable.
        comment.attributes = chatNode.Attributes

        With chatNode

            ' vpos
            Try
                ' GetAttribute returns an empty string when the attribute is missing, and CLng("")
                ' throws, so a missing or non-numeric vpos becomes 0; vpos="1234" gives 1234.
                comment.vpos = CLng(.GetAttribute("vpos"))
            Catch ex As Exception
                comment.vpos = 0
            End Try

            ' no(comment No)
            comment.no = .GetAttribute("no")

            ' date(コメント投稿日時: 2012-11-19 10:38:20)
            comment.postDate = .GetAttribute("date")

            ' comment(コメント文)
            If .FirstChild Is Nothing Then
                ' Reached only for an element with no child nodes. An element's Value is Nothing,
                ' so the next line turns such a comment into an empty string.
                comment.comment = .Value
            Else
                comment.comment = .FirstChild.Value
            End If
            If comment.comment Is Nothing Then comment.comment = ""
            comment.rawComment = comment.comment
            ' rows counts LF-separated lines before any rewriting: "a" & vbLf & "b" gives 2, and
            ' an empty comment gives 1.
            comment.rows = Split(comment.comment, vbLf).Length

            ' rawComment was saved before this line, so it keeps the original tabs while the
            ' displayed text gets four spaces per tab.
            comment.comment = comment.comment.Replace(vbTab, Space(4)) ' タブは4スペースに変換

            ' user_id(ユーザーID186の場合は「id」が数字uidになってしまっているので注意)
            If .Attributes("user_id") Is Nothing Then
                ' The id attribute is used only when user_id is absent; when both exist, user_id
                ' wins.
                comment.userId = .GetAttribute("id")
            Else
                comment.userId = .GetAttribute("user_id")
            End If

            ' user_name(コメントした立ち見客のニックネーム)
            Dim user_name As String = .GetAttribute("user_name")
            ' Because GetAttribute yields an empty string for a missing attribute, only a
            ' non-empty user_name updates the shared table.
            If user_name IsNot Nothing AndAlso user_name.Length > 0 Then
                ' nickNameList is shared and keyed by userId, so a later comment from the same
                ' user overwrites the name stored by an earlier one.
                If clsCommon.nickNameList.ContainsKey(comment.userId) Then
                    clsCommon.nickNameList(comment.userId) = user_name
                Else
                    clsCommon.nickNameList.Add(comment.userId, user_name)
                End If
            End If

            ' name(人の名前)
            comment.name = .GetAttribute("name")

            ' premium(プレミアム番組のコメントの場合、有料会員になっていると「1」。一般は「0」。運営コメントは「2」。)
            comment.premium = .GetAttribute("premium")

            ' locale
            comment.locale = .GetAttribute("locale")

            ' anonymity(匿名)
            comment.anonymity = .GetAttribute("anonymity")

            ' score
            comment.score = .GetAttribute("score")

            ' nicoru
            comment.nicoru = .GetAttribute("nicoru")

            ' fork
            comment.fork = .GetAttribute("fork")

            ' deleted
            comment.deleted = .GetAttribute("deleted")

            ' youtube_icon_url
            comment.youtubeIconUrl = .GetAttribute("youtube_icon_url")

            ' youtube_sticker_url
            comment.youtubeStickerUrl = .GetAttribute("youtube_sticker_url")

            ' badge_image_url
            comment.badgeImageUrl = .GetAttribute("badge_image_url")

            ' user_icon_base64
            comment.userIconBase64 = .GetAttribute("user_icon_base64")

            ' header_primary_text
            comment.headerPrimaryText = .GetAttribute("header_primary_text")

            ' youtube_super_chat
            If .GetAttribute("youtube_super_chat") = "true" Then
                ' This and the flag blocks below are independent Ifs, so several can apply to one
                ' comment; isPerm and isBSP are only ever set to True by them.
                comment.isSuperChat = True
                comment.isPerm = True
                comment.isBSP = True
            End If

            ' new_sponsor
            If .GetAttribute("new_sponsor") = "true" Then
                comment.isNewSponsor = True
                comment.isPerm = True
                comment.isBSP = True
            End If

            ' gift_send
            If .GetAttribute("gift_send") = "true" Then
                comment.isGiftSend = True
                comment.isPerm = True
                comment.isBSP = True
            End If

            ' gift_recv
            If .GetAttribute("gift_recv") = "true" Then
                comment.isGiftRecv = True
                ' The user_name read above is prepended with a space; with no user_name the text
                ' just gains a leading space.
                comment.comment = user_name & " " & comment.comment
            End If

            ' sponsor
            If .GetAttribute("sponsor") = "true" Then
                comment.isSponsor = True
            End If

            ' moderator
            If .GetAttribute("moderator") = "true" Then
                comment.isModerator = True
                comment.isPerm = True
                comment.isBSP = True
            End If

            ' owner
            If .GetAttribute("owner") = "true" Then
                comment.isOwner = True
                comment.isPerm = True
                comment.isBSP = True
            End If

            ' verified
            If .GetAttribute("verified") = "true" Then
                comment.isVerified = True
                comment.isPerm = True
                comment.isBSP = True
            End If

            ' amount_text
            comment.amountText = .GetAttribute("amount_text")

            ' Indices 0 to 100 are probed, at most 101 positions, each able to add a text run and
            ' an emoji run in that order.
            Const Max_YT_RUNS As Integer = 100
            For i As Integer = 0 To Max_YT_RUNS
                Dim isAdded As Boolean = False
                ' The IsNot Nothing test always passes for XmlElement.GetAttribute; the Length
                ' test is what detects a missing attribute.
                If .GetAttribute("yt_text_" & i) IsNot Nothing AndAlso .GetAttribute("yt_text_" & i).Length > 0 Then
                    Dim runs As New clsRuns
                    runs.text = .GetAttribute("yt_text_" & i)
                    comment.runs.Add(runs)
                    isAdded = True
                End If

                If .GetAttribute("yt_emojiId_" & i) IsNot Nothing AndAlso .GetAttribute("yt_emojiId_" & i).Length > 0 Then
                    Dim runs As New clsRuns
                    runs.emojiId = .GetAttribute("yt_emojiId_" & i)
                    runs.emojiUrl = .GetAttribute("yt_emojiUrl_" & i)
                    comment.runs.Add(runs)
                    isAdded = True
                End If

                ' The scan stops at the first index with neither yt_text_ nor yt_emojiId_, so a
                ' gap ends it: with yt_text_0 and yt_text_2 only, index 2 is never read.
                If isAdded = False Then Exit For
            Next

            ' Any non-empty deleted value, whatever its content, marks the comment deleted.
            If comment.deleted IsNot Nothing AndAlso comment.deleted.Length > 0 Then
                comment.isDeleted = True
            End If

            comment.mail = .GetAttribute("mail")

            ' Runs before the premium-based rewriting below, so it sees the text after tab
            ' conversion and any gift_recv prefix but before command prefixes are stripped.
            Call clsCommon.analyseCommentCommand(comment)

            If comment.premium = "24" OrElse comment.premium = "25" Then
                comment.opacity = 0.5
            End If

            If .GetAttribute("youtube_caption") = "true" Then
                comment.isYoutubeCaption = True
            End If

            ' These premium values make the comment permanent, turn <br> into line breaks and
            ' strip markup.
            If comment.premium = "2" OrElse
                comment.premium = "3" OrElse
                comment.premium = "6" OrElse
                comment.premium = "7" Then
                comment.isPerm = True
                comment.displayTime = 15000
                ' <br> is converted before the tag strip on the next line; in the other order it
                ' would simply be removed.
                comment.comment = comment.comment.Replace("<br>", vbCrLf)
                ' The lazy pattern removes each tag separately: "a<b>x</b>c" becomes "axc" rather
                ' than losing everything between the first < and the last >.
                comment.comment = System.Text.RegularExpressions.Regex.Replace(comment.comment, "<.*?>", "")
                If comment.comment.StartsWith("/perm ") Then
                    comment.comment = comment.comment.Substring("/perm ".Length)
                End If
                If comment.name IsNot Nothing AndAlso comment.name.Length > 0 Then
                    ' Once a name prefix is added, the text no longer starts with "/", so the
                    ' command checks below that test StartsWith do not match that comment.
                    comment.comment = "《" & comment.name & "》" & comment.comment
                End If
            End If

            ' The command handlers below split the text on spaces with TextFieldParser, which
            ' honours double quotes, so a quoted field may contain spaces.
            If comment.premium = "3" AndAlso comment.comment.StartsWith("/gift ") Then
                Try
                    Dim ms As System.IO.Stream = New MemoryStream(System.Text.Encoding.UTF8.GetBytes(comment.comment))
                    Dim parser As New FileIO.TextFieldParser(ms, System.Text.Encoding.UTF8)
                    parser.TextFieldType = FileIO.FieldType.Delimited
                    parser.SetDelimiters(" ")
                    parser.TrimWhiteSpace = False
                    Dim comma_fields() As String = parser.ReadFields()
                    parser.Close()
                    ms.Close()

                    ' Takes fields 3, 6 and 4: "/gift a b c 10 d e" becomes "c: e (+10)". Too few
                    ' fields throws, leaving the text unchanged; the Finally still sets isBSP.
                    comment.comment = comma_fields(3) & ": " & comma_fields(6) & " (+" & comma_fields(4) & ")"
                Catch ex As Exception
                Finally
                    comment.isBSP = True
                End Try
            End If

            If comment.premium = "3" AndAlso comment.comment.StartsWith("/emotion ") Then
                Try
                    ' Keeps everything after the "/emotion " prefix verbatim, with no field
                    ' splitting.
                    comment.comment = comment.comment.Substring("/emotion ".Length)
                Catch ex As Exception
                Finally
                    comment.isBSP = True
                End Try
            End If

            If comment.premium = "3" AndAlso comment.comment.StartsWith("/quote ") Then
                Try
                    Dim ms As System.IO.Stream = New MemoryStream(System.Text.Encoding.UTF8.GetBytes(comment.comment))
                    Dim parser As New FileIO.TextFieldParser(ms, System.Text.Encoding.UTF8)
                    parser.TextFieldType = FileIO.FieldType.Delimited
                    parser.SetDelimiters(" ")
                    parser.TrimWhiteSpace = False
                    Dim comma_fields() As String = parser.ReadFields()
                    parser.Close()
                    ms.Close()

                    ' Field 1 is the quoted body: /quote "hi there" x gives "hi there".
                    comment.comment = comma_fields(1)
                    comment.isSmall = True
                    comment.isNiconamaInfo = True
                Catch ex As Exception
                Finally
                    comment.isBSP = True
                End Try
            End If

            If comment.premium = "3" AndAlso comment.comment.StartsWith("/spi ") Then
                Try
                    Dim ms As System.IO.Stream = New MemoryStream(System.Text.Encoding.UTF8.GetBytes(comment.comment))
                    Dim parser As New FileIO.TextFieldParser(ms, System.Text.Encoding.UTF8)
                    parser.TextFieldType = FileIO.FieldType.Delimited
                    parser.SetDelimiters(" ")
                    parser.TrimWhiteSpace = False
                    Dim comma_fields() As String = parser.ReadFields()
                    parser.Close()
                    ms.Close()

                    ' Same extraction as /quote: only field 1 survives.
                    comment.comment = comma_fields(1)
                    comment.isSmall = True
                    comment.isNiconamaInfo = True
                Catch ex As Exception
                Finally
                    comment.isBSP = True
                End Try
            End If

            If comment.premium = "3" AndAlso comment.comment.StartsWith("/cruise ") Then
                Try
                    Dim ms As System.IO.Stream = New MemoryStream(System.Text.Encoding.UTF8.GetBytes(comment.comment))
                    Dim parser As New FileIO.TextFieldParser(ms, System.Text.Encoding.UTF8)
                    parser.TextFieldType = FileIO.FieldType.Delimited
                    parser.SetDelimiters(" ")
                    parser.TrimWhiteSpace = False
                    Dim comma_fields() As String = parser.ReadFields()
                    parser.Close()
                    ms.Close()

                    ' Unlike /quote and /spi, isSmall is not set here.
                    comment.comment = comma_fields(1)
                    comment.isNiconamaInfo = True
                Catch ex As Exception
                Finally
                    comment.isBSP = True
                End Try
            End If

            If comment.premium = "3" AndAlso comment.comment.StartsWith("/info ") Then
                Try
                    Dim ms As System.IO.Stream = New MemoryStream(System.Text.Encoding.UTF8.GetBytes(comment.comment))
                    Dim parser As New FileIO.TextFieldParser(ms, System.Text.Encoding.UTF8)
                    parser.TextFieldType = FileIO.FieldType.Delimited
                    parser.SetDelimiters(" ")
                    parser.TrimWhiteSpace = False
                    Dim comma_fields() As String = parser.ReadFields()
                    parser.Close()
                    ms.Close()

                    ' Field 2 is taken, then tags removed: /info 2 "<b>hi</b>" gives "hi".
                    comment.comment = comma_fields(2)
                    comment.comment = System.Text.RegularExpressions.Regex.Replace(comment.comment, "<.*?>", "")
                    comment.isSmall = True
                    comment.isNiconamaInfo = True
                Catch ex As Exception
                Finally
                    comment.isBSP = True
                End Try
            End If

            If comment.premium = "2" AndAlso comment.comment.StartsWith("/uadpoint ") Then
                ' Only flagged; the text keeps its /uadpoint prefix.
                comment.isSmall = True
            End If

            ' The JSON after the prefix is deserialised into NicoJson.nicoAdComment. Unlike the
            ' other handlers, isBSP is set only on success, because there is no Finally.
            If comment.premium = "3" AndAlso comment.comment.StartsWith("/nicoad ") Then
                Try
                    Dim ms As New IO.MemoryStream
                    Dim sw As New IO.StreamWriter(ms)
                    sw.Write(comment.comment.Substring("/nicoad ".Length))
                    sw.Flush()
                    ' The stream is rewound after writing, otherwise ReadObject would start at its
                    ' end and find no data.
                    ms.Position = 0
                    Dim json_nicoad_comment As New Runtime.Serialization.Json.DataContractJsonSerializer(GetType(NicoJson.nicoAdComment))
                    Dim nicoad_comment As NicoJson.nicoAdComment = json_nicoad_comment.ReadObject(ms)

                    sw.Close()
                    ms.Close()

                    comment.comment = nicoad_comment.message
                    comment.isSmall = True
                    comment.isNiconamaInfo = True
                    comment.isBSP = True
                Catch ex As Exception
                End Try
            End If

            ' No premium check here: any comment starting with "/press show " is rewritten.
            If comment.comment.StartsWith("/press show ") Then
                Try
                    Dim ms As System.IO.Stream = New MemoryStream(System.Text.Encoding.UTF8.GetBytes(comment.comment))
                    Dim parser As New FileIO.TextFieldParser(ms, System.Text.Encoding.UTF8)
                    parser.TextFieldType = FileIO.FieldType.Delimited
                    parser.SetDelimiters(" ")
                    parser.TrimWhiteSpace = False
                    Dim comma_fields() As String = parser.ReadFields()
                    parser.Close()
                    ms.Close()

                    comment.cmds.Clear()
                    ' Field 2 replaces any commands already parsed for this comment.
                    comment.cmds.Add(comma_fields(2))

                    ' With exactly four fields the body stands alone; otherwise a speaker from
                    ' field 4, or from field 5 when field 4 is "@", is prefixed: /press show white
                    ' "hi" @ bob gives "bob: hi".
                    If UBound(comma_fields) = 3 Then
                        comment.comment = comma_fields(3)
                    Else
                        If comma_fields(4) = "@" Then
                            comment.comment = comma_fields(5) & ": " & comma_fields(3)
                        Else
                            comment.comment = comma_fields(4) & ": " & comma_fields(3)
                        End If
                    End If
                Catch ex As Exception
                Finally
                    comment.isBSP = True
                End Try
            End If

            If comment.comment.StartsWith("/farrecomment") Then
                Try
                    Dim ms As System.IO.Stream = New MemoryStream(System.Text.Encoding.UTF8.GetBytes(comment.comment))
                    Dim parser As New FileIO.TextFieldParser(ms, System.Text.Encoding.UTF8)
                    parser.TextFieldType = FileIO.FieldType.Delimited
                    parser.SetDelimiters(" ")
                    parser.TrimWhiteSpace = False
                    Dim comma_fields() As String = parser.ReadFields()
                    parser.Close()
                    ms.Close()

                    comment.cmds.Clear()
                    comment.cmds.Add(comma_fields(2))
                    ' Field 1 loses its first character: for /farrecomment f12 red "hello" the
                    ' cmds become red then 12.
                    comment.cmds.Add(comma_fields(1).Substring("f".Length))
                    ' Skips the first three raw fields and their three separators: 13+3+3+3 = 22
                    ' characters, leaving "hello" with its quotes, which the next two lines
                    ' remove.
                    comment.comment = comment.comment.Substring(comma_fields(0).Length +
                                                                comma_fields(1).Length +
                                                                comma_fields(2).Length +
                                                                3)
                    comment.comment = comment.comment.Substring(1)
                    comment.comment = comment.comment.Substring(0, comment.comment.Length - 1)
                    comment.isFarreComment = True
                    ' Set after the flags above, so it overrides any earlier isPerm = True for
                    ' this comment.
                    comment.isPerm = False
                Catch ex As Exception
                End Try
            End If

            If comment.comment.StartsWith("/koukoku show2") Then
                Try
                    comment.cmds.Clear()
                    comment.isShita = True
                    comment.comment = System.Text.RegularExpressions.Regex.Replace(comment.comment, "<.*?>", "")
                    ' Tags are stripped before the prefix is cut, so any markup earlier in the
                    ' text would shift what the fixed-length Substring removes.
                    comment.comment = comment.comment.Substring("/koukoku show2".Length)
                Catch ex As Exception
                Finally
                    comment.isBSP = True
                End Try
            End If

            If comment.comment.StartsWith("/telop") Then
                ' The show0 form takes field 2 as the whole text; every other /telop form strips
                ' tags and the "/telop" prefix instead.
                If comment.comment.StartsWith("/telop show0") Then
                    Try
                        Dim ms As System.IO.Stream = New MemoryStream(System.Text.Encoding.UTF8.GetBytes(comment.comment))
                        Dim parser As New FileIO.TextFieldParser(ms, System.Text.Encoding.UTF8)
                        parser.TextFieldType = FileIO.FieldType.Delimited
                        parser.SetDelimiters(" ")
                        parser.TrimWhiteSpace = False
                        Dim comma_fields() As String = parser.ReadFields()
                        parser.Close()
                        ms.Close()

                        comment.comment = comma_fields(2)
                    Catch ex As Exception
                    Finally
                        comment.isBSP = True
                    End Try
                Else
                    Try
                        comment.cmds.Clear()
                        comment.isShita = True
                        comment.comment = System.Text.RegularExpressions.Regex.Replace(comment.comment, "<.*?>", "")
                        comment.comment = comment.comment.Substring("/telop".Length)
                    Catch ex As Exception
                    Finally
                        comment.isBSP = True
                    End Try
                End If
            End If

            If comment.comment.StartsWith("/vote start") Then
                Try
                    Dim ms As System.IO.Stream = New MemoryStream(System.Text.Encoding.UTF8.GetBytes(comment.comment))
                    Dim parser As New FileIO.TextFieldParser(ms, System.Text.Encoding.UTF8)
                    parser.TextFieldType = FileIO.FieldType.Delimited
                    parser.SetDelimiters(" ")
                    parser.TrimWhiteSpace = False
                    Dim comma_fields() As String = parser.ReadFields()
                    parser.Close()
                    ms.Close()

                    Dim vote As New clsVote
                    Dim i As Integer = 0
                    ' Empty fields from repeated spaces are skipped and not counted, so i counts
                    ' only non-empty fields: the third is the question, later ones the choices.
                    For Each a As String In comma_fields
                        If a.Length > 0 Then
                            If i = 2 Then vote.question = a
                            If i > 2 Then vote.selection.Add(a)
                            i += 1
                        End If
                    Next
                    ' Saved on the form so a later /vote showresult can label its results; a new
                    ' /vote start replaces it.
                    prevVote = vote

                    ' Builds a numbered list: question "Q?" with choices A and B gives "Q?", "1.
                    ' A", "2. B", each followed by CRLF.
                    comment.comment = vote.question & vbCrLf
                    Dim no As Integer = 0
                    For Each a As String In vote.selection
                        no += 1
                        Dim b As String = no & ". " & a
                        comment.comment &= b & vbCrLf
                    Next
                    comment.isVoteStart = True
                Catch ex As Exception
                End Try
            End If

            If comment.comment.StartsWith("/vote showresult") Then
                Try
                    Dim ms As System.IO.Stream = New MemoryStream(System.Text.Encoding.UTF8.GetBytes(comment.comment))
                    Dim parser As New FileIO.TextFieldParser(ms, System.Text.Encoding.UTF8)
                    parser.TextFieldType = FileIO.FieldType.Delimited
                    parser.SetDelimiters(" ")
                    parser.TrimWhiteSpace = False
                    Dim comma_fields() As String = parser.ReadFields()
                    parser.Close()
                    ms.Close()

                    Dim vote As New clsVote
                    ' Without a preceding /vote start, question and choices stay at clsVote's
                    ' defaults.
                    If prevVote IsNot Nothing Then
                        vote.question = prevVote.question
                        For Each a As String In prevVote.selection
                            If a.Length > 0 Then
                                vote.selection.Add(a)
                            End If
                        Next
                    End If

                    Dim sum As Integer = 0
                    For Each a As String In comma_fields
                        ' Only numeric fields count as tallies, so "/vote showresult per 600 400"
                        ' yields answers 600 and 400 and a sum of 1000.
                        If a.Length > 0 AndAlso IsNumeric(a) Then
                            vote.answer.Add(a)
                            sum += CInt(a)
                        End If
                    Next
                    For Each a As String In comma_fields
                        If a.Length > 0 AndAlso IsNumeric(a) Then
                            ' Stores each share as a fraction, 600/1000 giving 0.6; when the sum
                            ' is 0 every share is 0.
                            vote.answerPercent.Add(CStr(If(sum = 0, 0, CInt(a) / sum)))
                        End If
                    Next

                    comment.comment = vote.question & vbCrLf
                    Dim no As Integer = 0
                    For Each a As String In vote.selection
                        no += 1
                        Dim b As String = no & ". " & a
                        ' The fraction is scaled to a percentage with one decimal, 0.6 giving
                        ' "60.0%", matched to choices by position.
                        Dim p As String = (CDbl(vote.answerPercent(no - 1)) * 100).ToString("##0.0") & "%"
                        comment.comment &= b & " (" & p & ")" & vbCrLf
                    Next

                    ' Result comments carry the same isVoteStart flag as a /vote start comment.
                    comment.isVoteStart = True
                Catch ex As Exception
                End Try
            End If

            If comment.comment.StartsWith("/vote stop") Then
                comment.isVoteStop = True
            End If

            ' 184ユーザーチェック
            If System.Text.RegularExpressions.Regex.IsMatch(comment.userId, "^[0-9]+$", System.Text.RegularExpressions.RegexOptions.ECMAScript) = False Then
                comment.is184 = True
            End If

            '
            ' 置換コメント
            '
            If comment.fork = "1" Then
                If comment.rawComment.StartsWith("@置換") OrElse
                    comment.rawComment.StartsWith("＠置換") Then
                    Try
                        ' Tokens come from the processed text, so tabs are already four spaces
                        ' here. Tokens 1 to 5 fill keyword, replacement, target, fork and
                        ' condition in order; missing ones stay unset.
                        Dim tokens() As String = getNicoscript(comment.comment)
                        Dim replaceComment As New clsReplaceComment
                        If tokens.Length > 1 Then replaceComment.keyword = tokens(1)
                        ' The two-character escapes \n and \t in the replacement become a real LF
                        ' and tab.
                        If tokens.Length > 2 Then replaceComment.replaceComment = tokens(2).Replace("\n", vbLf).Replace("\t", vbTab)
                        If tokens.Length > 3 Then replaceComment.target = tokens(3)
                        If tokens.Length > 4 Then replaceComment.forkComment = tokens(4)
                        If tokens.Length > 5 Then replaceComment.condition = tokens(5)
                        replaceComment.srcComment = comment
                        ' Kept in a shared list with a reference back to the source comment.
                        clsCommon.replaceCommentList.Add(replaceComment)
                    Catch ex As Exception
                    End Try
                End If
            End If

            '
            ' 逆コメント
            '
            If comment.fork = "1" Then
                If comment.rawComment.StartsWith("@逆") OrElse
                    comment.rawComment.StartsWith("＠逆") Then
                    Try
                        Dim tokens() As String = getNicoscript(comment.comment)
                        Dim reverseComment As New clsReverseComment
                        ' Only token 1 is used; the rule is registered with its source comment in
                        ' the shared reverse list.
                        If tokens.Length > 1 Then reverseComment.forkComment = tokens(1)
                        reverseComment.srcComment = comment
                        clsCommon.reverseCommentList.Add(reverseComment)
                    Catch ex As Exception
                    End Try
                End If
            End If

            If comment.isBSP = True Then
                ' The same object also goes to commentList below, so it is reachable from both
                ' lists.
                clsCommon.bspCommentList.Add(comment)
            End If

            ' Called after every text and flag change above, just before the comment is appended.
            clsCommon.setCommentDisplayTime(comment)
            commentList.Add(comment)

        End With

        Return True
    End Function

End Class
