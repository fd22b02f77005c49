Imports IxneTro.Components
Imports System.Globalization.CultureInfo
Imports System.Web.Caching
Imports System.Xml.XPath
Imports System.Text
Imports System.Text.RegularExpressions

Namespace Data
Partial Public Class IxneTroData
    Implements IIxneTroData


    ''' <summary>
    ''' Builds two SQL texts, one selecting rows and one counting them, from sType and its
    ''' sub-selectors nSearch, pSearch and s. It runs the count first, then fetches only the
    ''' requested page of rows and maps each row into a ValviNixTopicList.
    ''' </summary>
    Public Function ValviNixSearchList(ByVal ValviNixSearch As ValviNixSearch) As ValviNixTopicGroups Implements IIxneTroData.ValviNixSearchList
        Dim ValviNixTopicRecordSet As ValviNixTopicGroups
        Dim ValviNixTopicList As ValviNixTopicList
        Dim i As Integer
        Dim SqlString, SqlTopicCount As String
        Dim TopicCount As OleDb.OleDbCommand
        Dim DataAdapter As OleDb.OleDbDataAdapter
        Dim Ds As DataSet
        Dim PageLowerBound As Integer
        ' SqlParam stays Nothing in the branches that bind no value (sType 3, 4 and 6). In that
        ' case no "?" parameter is added to either command, so those SQL texts must contain no
        ' placeholder.
        Dim SqlParam As String = Nothing


        ' Top caps the rows at MaxList, so MaxList = 500 gives "Select Top 500". Branches that
        ' reassign SqlString outright (sType 3, 5 and 6) drop this cap.
        SqlString = "Select Top " + CStr(ValviNixSearch.MaxList)
        SqlTopicCount = "Select Count(*) From "

        ' Each column list aliases its columns to TopicID, PostID, Title, ForumID, Expression,
        ' TopicAuthor and LastPostTime, because the mapping loop reads them by those names.
        ' Post-table searches map RootID to TopicID and Topic to Title, and also fetch Content.
        If (ValviNixSearch.sType = 1 And (ValviNixSearch.nSearch = 2 Or ValviNixSearch.nSearch = 3)) Then
            SqlString = SqlString + " PostID,ForumID,RootID As TopicID,Topic As Title,Expression,PostAuthor As TopicAuthor,PublicTime As LastPostTime,IsBest,IsLocked,Content From "
        ElseIf ValviNixSearch.sType = 2 And ValviNixSearch.pSearch = 2 Then
            ' The T1 prefix matches the alias given to the post table in the ContainsTable join
            ' built below.
            SqlString = SqlString + " T1.PostID,T1.ForumID,T1.RootID As TopicID,T1.Topic As Title,T1.Expression,T1.PostAuthor As TopicAuthor,T1.PublicTime As LastPostTime,T1.IsBest,T1.IsLocked,T1.Content From "
        ElseIf ValviNixSearch.sType = 3 Then
            ' The recycle-bin listing uses a fixed Top 50 instead of MaxList.
            SqlString = "Select Top 50 TopicID,TopicID As PostID,Title,ForumID,Expression,TopicAuthor,PublicTime As LastPostTime,IsBest,IsLocked From "
        Else
            SqlString = SqlString + " TopicID,TopicID As PostID,Title,ForumID,Expression,TopicAuthor,PublicTime As LastPostTime,IsBest,IsLocked From "
        End If

        ' SearchForum and SearchDate are spliced in as raw text between Where and the final
        ' condition, so each must be empty or a condition ending in "And", like the one the
        ' hot-topic case builds.
        Select Case ValviNixSearch.sType
            Case 1 '用户搜索
                SqlParam = ValviNixSearch.KeyWord & ""
                Select Case ValviNixSearch.nSearch
                    Case 1 '搜索主题
                        ' KeyWord is bound to the single "?" and matched exactly against the
                        ' author name.
                        SqlString = SqlString + " ValviNixTopic Where " + ValviNixSearch.SearchForum + " " + ValviNixSearch.SearchDate + " TopicAuthor=? Order By TopicID Desc"
                        SqlTopicCount = SqlTopicCount + " ValviNixTopic Where " + ValviNixSearch.SearchForum + " " + ValviNixSearch.SearchDate + " TopicAuthor=?"
                    Case 2 '搜索帖子
                        ' ValviNixLists is spliced in as the table name. ParentID>0 leaves out
                        ' rows whose ParentID is 0 or less, which Case 3 and Case Else keep.
                        SqlString = SqlString + ValviNixSearch.ValviNixLists + " Where " + ValviNixSearch.SearchForum + " " + ValviNixSearch.SearchDate + " ParentID>0 And PostAuthor=? Order By PostID Desc"
                        SqlTopicCount = SqlTopicCount + ValviNixSearch.ValviNixLists + " Where " + ValviNixSearch.SearchForum + " " + ValviNixSearch.SearchDate + " ParentID>0 And PostAuthor=?"
                    Case 3 '搜索用户
                        SqlString = SqlString + ValviNixSearch.ValviNixLists + " Where " + ValviNixSearch.SearchForum + " " + ValviNixSearch.SearchDate + " PostAuthor=? Order By PostID Desc"
                        SqlTopicCount = SqlTopicCount + ValviNixSearch.ValviNixLists + " Where " + ValviNixSearch.SearchForum + " " + ValviNixSearch.SearchDate + " PostAuthor=?"
                    Case Else
                        SqlString = SqlString + ValviNixSearch.ValviNixLists + " Where " + ValviNixSearch.SearchForum + " " + ValviNixSearch.SearchDate + " PostAuthor=? Order By PostID Desc"
                        SqlTopicCount = SqlTopicCount + ValviNixSearch.ValviNixLists + " Where " + ValviNixSearch.SearchForum + " " + ValviNixSearch.SearchDate + " PostAuthor=?"
                End Select
            Case 2 '标题搜索
                Select Case ValviNixSearch.pSearch
                    Case 1 '搜索主题
                        ' The keyword is wrapped for a substring LIKE match, so KeyWord "abc"
                        ' binds as "%abc%".
                        SqlParam = "%" & ValviNixSearch.KeyWord & "%"
                        SqlString = SqlString + " ValviNixTopic Where " + ValviNixSearch.SearchForum + " " + ValviNixSearch.SearchDate + " Title like ? Order By TopicID Desc"
                        SqlTopicCount = SqlTopicCount + " ValviNixTopic Where " + ValviNixSearch.SearchForum + " " + ValviNixSearch.SearchDate + " Title like ?"
                    Case 2 '搜索帖子
                        ' KeyWord is bound unchanged as the ContainsTable search condition, so it
                        ' must be valid full-text syntax, and MaxList limits how many ranked
                        ' matches the join sees. A pSearch other than 1 or 2 appends nothing,
                        ' leaving both texts ending at "From ".
                        SqlParam = ValviNixSearch.KeyWord & ""
                        ' The four branches exist because each filter fragment carries a trailing
                        ' "And". When one fragment stands alone after Where, its "And" is removed,
                        ' and its column gets the T1 prefix. Replace compares case-sensitively, so
                        ' only "And" spelled exactly that way is stripped.
                        If Trim(ValviNixSearch.SearchForum) = "" And Trim(ValviNixSearch.SearchDate) = "" Then
                            SqlString = SqlString + ValviNixSearch.ValviNixLists + " T1 Inner Join ContainsTable(" + ValviNixSearch.ValviNixLists + ",Content,?," + CStr(ValviNixSearch.MaxList) + ") As T2 ON T1.PostID = T2.[KEY] Order By T1.PostID Desc"
                            SqlTopicCount = SqlTopicCount + ValviNixSearch.ValviNixLists + " T1 Inner Join ContainsTable(" + ValviNixSearch.ValviNixLists + ",Content,?," + CStr(ValviNixSearch.MaxList) + ") As T2 ON T1.PostID = T2.[KEY]"
                        ElseIf Trim(ValviNixSearch.SearchForum) = "" Then
                            SqlString = SqlString + ValviNixSearch.ValviNixLists + " T1 Inner Join ContainsTable(" + ValviNixSearch.ValviNixLists + ",Content,?," + CStr(ValviNixSearch.MaxList) + ") As T2 ON T1.PostID = T2.[KEY] Where  " + Replace(Replace(ValviNixSearch.SearchDate, "And", ""), "PublicTime", "T1.PublicTime") + " Order By T1.PostID Desc"
                            SqlTopicCount = SqlTopicCount + ValviNixSearch.ValviNixLists + " T1 Inner Join ContainsTable(" + ValviNixSearch.ValviNixLists + ",Content,?," + CStr(ValviNixSearch.MaxList) + ") As T2 ON T1.PostID = T2.[KEY] Where  " + Replace(Replace(ValviNixSearch.SearchDate, "And", ""), "PublicTime", "T1.PublicTime") + ""
                        ElseIf Trim(ValviNixSearch.SearchDate) = "" Then
                            SqlString = SqlString + ValviNixSearch.ValviNixLists + " T1 Inner Join ContainsTable(" + ValviNixSearch.ValviNixLists + ",Content,?," + CStr(ValviNixSearch.MaxList) + ") As T2 ON T1.PostID = T2.[KEY] Where " + Replace(Replace(ValviNixSearch.SearchForum, "And", ""), "ForumID", "T1.ForumID") + " Order By T1.PostID Desc"
                            SqlTopicCount = SqlTopicCount + ValviNixSearch.ValviNixLists + " T1 Inner Join ContainsTable(" + ValviNixSearch.ValviNixLists + ",Content,?," + CStr(ValviNixSearch.MaxList) + ") As T2 ON T1.PostID = T2.[KEY] Where " + Replace(Replace(ValviNixSearch.SearchForum, "And", ""), "ForumID", "T1.ForumID") + ""
                        Else
                            ' With both filters present, the forum fragment keeps its "And" to
                            ' join onto the date fragment, and only the date fragment's "And" is
                            ' removed.
                            SqlString = SqlString + ValviNixSearch.ValviNixLists + " T1 Inner Join ContainsTable(" + ValviNixSearch.ValviNixLists + ",Content,?," + CStr(ValviNixSearch.MaxList) + ") As T2 ON T1.PostID = T2.[KEY] Where " + Replace(ValviNixSearch.SearchForum, "ForumID", "T1.ForumID") + " " + Replace(Replace(ValviNixSearch.SearchDate, "And", ""), "PublicTime", "T1.PublicTime") + " Order By T1.PostID Desc"
                            SqlTopicCount = SqlTopicCount + ValviNixSearch.ValviNixLists + " T1 Inner Join ContainsTable(" + ValviNixSearch.ValviNixLists + ",Content,?," + CStr(ValviNixSearch.MaxList) + ") As T2 ON T1.PostID = T2.[KEY] Where " + Replace(ValviNixSearch.SearchForum, "ForumID", "T1.ForumID") + " " + Replace(Replace(ValviNixSearch.SearchDate, "And", ""), "PublicTime", "T1.PublicTime") + ""
                        End If
                End Select
            Case 3 '回收站
                ' No filter is applied, so TopicCount counts every row of ValviNixTopic.
                SqlString = SqlString + " ValviNixTopic Order By TopicID Desc"
                SqlTopicCount = SqlTopicCount + " ValviNixTopic"
            Case 4 '热点
                ' The date filter is replaced here, so HotTopicDay = 7 gives "
                ' datediff('d',PublicTime,Now()) < 7 and ". KeyWord is appended as SQL text, not
                ' bound, so it must be empty or a complete condition fragment.
                ValviNixSearch.SearchDate = " datediff('d',PublicTime,Now()) < " + CStr(ValviNixSearch.HotTopicDay) + " and "
                SqlString = SqlString + " ValviNixTopic Where " + ValviNixSearch.SearchDate + " ReadCount>" + CStr(ValviNixSearch.HotTopicView) + " " + ValviNixSearch.KeyWord + " Order By TopicID Desc"
                SqlTopicCount = SqlTopicCount + " ValviNixTopic Where " + ValviNixSearch.SearchDate + " ReadCount>" + CStr(ValviNixSearch.HotTopicView) + " " + ValviNixSearch.KeyWord + ""
            Case 5
                ' Both branches discard the earlier SqlString and cap the result at 200 rows.
                SqlParam = ValviNixSearch.UserName & ""
                If ValviNixSearch.s = 1 Then '版主查询
                    ' The subquery gathers up to 200 RootIDs from the user's newest rows with
                    ' ParentID>0, and the outer query lists those topics. The count's subquery has
                    ' no Order By, so its 200 roots need not be the same ones.
                    SqlString = "Select top 200 TopicID,TopicID As PostID,Title,ForumID,Expression,TopicAuthor,PublicTime As LastPostTime,IsBest,IsLocked From [ValviNixTopic] Where TopicID In (Select top 200 Rootid From " + ValviNixSearch.ValviNixLists + " Where ParentID>0 And PostAuthor=? Order By PostID desc) and ForumID<>444 Order By TopicID Desc"
                    SqlTopicCount = "Select Count(*) From [ValviNixTopic] Where TopicID In (Select top 200 Rootid From " + ValviNixSearch.ValviNixLists + " Where ParentID>0 And PostAuthor=?) and ForumID<>444"
                Else
                    ' This branch lists topics the user started that have ReplyCount>0, with no
                    ' ordering.
                    SqlString = "Select top 200 TopicID,TopicID As PostID,Title,ForumID,Expression,TopicAuthor,PublicTime As LastPostTime,IsBest,IsLocked From [ValviNixTopic] Where TopicAuthor=? And ReplyCount>0 And ForumID<>444"
                    SqlTopicCount = "Select Count(*) From [ValviNixTopic] Where TopicAuthor=? And ReplyCount>0 And ForumID<>444"
                End If
            Case 6 '搜索精华
                ' KeyWord is spliced straight after the table name, so it must be empty or start
                ' with Where. In the Else branch it follows the stripped forum condition, so there
                ' it must be empty or start with And.
                If ValviNixSearch.SearchForum = "" Then
                    SqlString = "Select PostID,ForumID,RootID As TopicID,Title,Expression,Author As TopicAuthor,PublicTime As LastPostTime From ValviNixBest " + ValviNixSearch.KeyWord + " Order By BestID Desc"
                    SqlTopicCount = "Select Count(*) From ValviNixBest " + ValviNixSearch.KeyWord + ""
                Else
                    SqlString = "Select PostID,ForumID,RootID As TopicID,Title,Expression,Author As TopicAuthor,PublicTime As LastPostTime From ValviNixBest Where " + Replace(ValviNixSearch.SearchForum, "And", "") + " " + ValviNixSearch.KeyWord + " Order By BestID Desc"
                    SqlTopicCount = "Select Count(*) From [ValviNixBest] Where " + Replace(ValviNixSearch.SearchForum, "And", "") + " " + ValviNixSearch.KeyWord + ""
                End If
        End Select

        ValviNixTopicRecordSet = New ValviNixTopicGroups
        ' The shared query counter goes up once per call, although two statements run.
        _SQLQuery = _SQLQuery + 1
        ' OleDbCommand.ExecuteScalar needs an open connection, so ForumConfig.Conn must already be
        ' open. The count has no Top, so TopicCount can exceed the rows that paging can reach.
        TopicCount = New OleDb.OleDbCommand(SqlTopicCount, ValviNixCheck.ForumConfig.Conn)
        ' Every SQL text here holds at most one "?". OleDb binds parameters by position, so the
        ' name "?" has no effect.
        If Not SqlParam Is Nothing Then TopicCount.Parameters.Add(New OleDb.OleDbParameter("?", SqlParam))
        ValviNixTopicRecordSet.TopicCount = CInt(TopicCount.ExecuteScalar())
        TopicCount.Dispose()

        ' For example, CurrentPage 3 and PageSize 20 give 40, so rows 41 to 60 are kept. A
        ' CurrentPage below 1 gives a negative start, which Fill rejects with an
        ' ArgumentException.
        PageLowerBound = (ValviNixSearch.CurrentPage - 1) * ValviNixSearch.PageSize
        Ds = New DataSet
        DataAdapter = New OleDb.OleDbDataAdapter(SqlString, ValviNixCheck.ForumConfig.Conn)
        If Not SqlParam Is Nothing Then DataAdapter.SelectCommand.Parameters.Add(New OleDb.OleDbParameter("?", SqlParam))
        ' Fill reads and discards the first PageLowerBound rows on the client. Pages beyond the
        ' Top cap therefore come back empty.
        DataAdapter.Fill(Ds, PageLowerBound, ValviNixSearch.PageSize, "TempQueryList")
        For i = 0 To Ds.Tables("TempQueryList").Rows.Count - 1
            ValviNixTopicList = New ValviNixTopicList
            ValviNixTopicList.TopicID = Ds.Tables("TempQueryList").Rows(i).Item("TopicID")
            ValviNixTopicList.PostID = Ds.Tables("TempQueryList").Rows(i).Item("PostID")
            ValviNixTopicList.ForumID = Ds.Tables("TempQueryList").Rows(i).Item("ForumID")
            ' Appending "" turns a DBNull title into an empty string.
            ValviNixTopicList.Title = Ds.Tables("TempQueryList").Rows(i).Item("Title") & ""
            ValviNixTopicList.Expression = Ds.Tables("TempQueryList").Rows(i).Item("Expression")
            ValviNixTopicList.TopicAuthor = Ds.Tables("TempQueryList").Rows(i).Item("TopicAuthor")
            ValviNixTopicList.LastPostInfo_Date = Ds.Tables("TempQueryList").Rows(i).Item("LastPostTime")
            ' Only user searches over posts fall back to the first 50 characters of Content for an
            ' empty title. The full-text branch also selects Content but does not use it here.
            If (ValviNixSearch.sType = 1 And (ValviNixSearch.nSearch = 2 Or ValviNixSearch.nSearch = 3)) Then
                If ValviNixTopicList.Title = "" Then ValviNixTopicList.Title = Left(Ds.Tables("TempQueryList").Rows(i).Item("Content"), 50)
            End If
            ValviNixTopicRecordSet.Add(ValviNixTopicList)
        Next
        Ds.Clear()
        DataAdapter.Dispose()
        Return ValviNixTopicRecordSet
    End Function

    ''' <summary>
    ''' Loads the post being replied to or quoted and returns it with TopicID doubling as a status.
    ''' -1 means the topic is locked for this user, 0 means no such topic, -2 means no such post,
    ''' and -3 means the group settings forbid the reply. Otherwise TopicID holds the target PostID.
    ''' </summary>
    Public Function ValviNixReplyPost(ByVal TopicID As Integer, ByVal ReplyID As Integer, ByVal Action As String, ByVal ValviNixUser As ValviNixUser, ByVal IsHtml As Byte) As ValviNixPost Implements IIxneTroData.ValviNixReplyPost
        Dim ValviNixPost As ValviNixPost
        Dim Sqlcom As OleDb.OleDbCommand
        Dim ValviNixPostReader As OleDb.OleDbDataReader
        Dim UserGroupSetting() As String

        ' The comma-separated group settings are read by position at indices 3, 5 and 6. A list
        ' with fewer entries throws when an index is reached.
        UserGroupSetting = Split(ValviNixUser.UserGroupSetting, ",")

        _SQLQuery = _SQLQuery + 1
        ValviNixPost = New ValviNixPost()
        ' PostTable names the table that holds this topic's posts, and every later query is built
        ' against it.
        Sqlcom = New OleDb.OleDbCommand("Select PostTable,IsLocked From [ValviNixTopic] Where TopicID=" + CStr(TopicID), ValviNixCheck.ForumConfig.Conn)
        ValviNixPostReader = Sqlcom.ExecuteReader()
        If ValviNixPostReader.Read() Then
            ' A lock value of 1 stops only users who are neither Master, SuperForumMaster nor
            ' IsForumMaster. Those users get -1 and an empty PostTable, so everything below is
            ' skipped.
            If ValviNixPostReader.GetInt32(1) = 1 And (Not (ValviNixUser.Master Or ValviNixUser.SuperForumMaster Or ValviNixUser.IsForumMaster)) Then
                ValviNixPost.TopicID = -1 '如果引用或回复的主题已被锁定，返回-1
            Else
                ValviNixPost.PostTable = ValviNixPostReader.GetString(0)
            End If
        Else
            ValviNixPost.TopicID = 0
        End If
        ValviNixPostReader.Close()

        ' VB treats a Nothing string as equal to "", so an unset PostTable also skips this block.
        If ValviNixPost.PostTable <> "" Then
            ' Replying to the topic itself targets its earliest post, the lowest PostID with that
            ' RootID. With no rows, ExecuteScalar returns Nothing, CInt gives 0, and TopicID
            ' becomes -2.
            If ReplyID = TopicID Then
                Sqlcom = New OleDb.OleDbCommand("Select Top 1 PostID From [" + ValviNixPost.PostTable + "] Where RootID=" + CStr(ReplyID) + " Order By PostID", ValviNixCheck.ForumConfig.Conn)
                ReplyID = CInt(Sqlcom.ExecuteScalar())
                If ReplyID > 0 Then
                    ValviNixPost.TopicID = ReplyID
                Else
                    ValviNixPost.TopicID = -2
                End If
            End If

            If ValviNixPost.TopicID <> -2 Then
                ' The inner join to ValviNixUser means a post whose author has no user row is
                ' reported as -2, the same as a missing post.
                Sqlcom = New OleDb.OleDbCommand("Select H.Topic,H.Content,H.IsLocked,H.PostAuthor,H.PublicTime,H.IsBest,U.UserIsLocked,U.UserGroupID,H.PostID From [" + ValviNixPost.PostTable + "] H Inner Join [ValviNixUser] U On H.PostAuthor=U.UserName Where H.PostID=" + CStr(ReplyID), ValviNixCheck.ForumConfig.Conn)
                ValviNixPostReader = Sqlcom.ExecuteReader()
                If ValviNixPostReader.Read() = False Then
                    ValviNixPost.TopicID = -2
                Else
                    ValviNixPost.TopicID = ValviNixPostReader.GetInt32(8)
                    If Not ValviNixPostReader.IsDBNull(0) Then ValviNixPost.Title = ValviNixPostReader.GetString(0)
                    ' Content is blanked, first match winning, when the author's UserIsLocked is 1
                    ' or 2, when the post's IsLocked is 2, or when the post is marked best and
                    ' group setting 3 is 0.
                    If ValviNixPostReader.GetByte(6) = 1 Or ValviNixPostReader.GetByte(6) = 2 Then
                        ValviNixPost.Content = ""
                    ElseIf ValviNixPostReader.GetInt32(2) = 2 Then
                        ValviNixPost.Content = ""
                    ElseIf (ValviNixPostReader.GetBoolean(5) = True) And (CByte(UserGroupSetting(3)) = 0) Then
                        ValviNixPost.Content = ""
                    Else
                        ValviNixPost.Content = ValviNixPostReader.GetString(1)
                    End If

                    ValviNixPost.TopicAuthor = ValviNixPostReader.GetString(3)
                    ValviNixPost.PublicTime = ValviNixPostReader.GetDateTime(4)
                    ' Setting 5 governs replies to one's own posts and setting 6 governs replies
                    ' to others'. Any value but 1 gives -3, yet Title and Content are still filled
                    ' in.
                    If ValviNixUser.UserName = ValviNixPost.TopicAuthor Then
                        If CByte(UserGroupSetting(5)) <> 1 Then ValviNixPost.TopicID = -3
                    Else
                        If CByte(UserGroupSetting(6)) <> 1 Then ValviNixPost.TopicID = -3
                    End If
                    If ValviNixPost.Title <> "" Then
                        ValviNixPost.Title = "回复：（" + ValviNixPost.TopicAuthor + "）" + ValviNixPost.Title
                    Else
                        ' A post without a title falls back to 50 characters of content, which is
                        ' empty if the content was blanked above.
                        ValviNixPost.Title = Left(ValviNixPost.Content, 50)
                    End If
                    ' Only a quote keeps the content. Any other Action returns it empty, so a
                    ' plain reply starts blank.
                    If Action = "Quote" Then
                        ValviNixPost.Content = reUBBCode(ValviNixPost.Content)
                        ' "&gt;" and "&lt;" are decoded before the final HtmlEncode so they come
                        ' out as "&gt;" again, not as "&amp;gt;".
                        ValviNixPost.Content = Replace(ValviNixPost.Content, "&gt;", ">")
                        ValviNixPost.Content = Replace(ValviNixPost.Content, "&lt;", "<")
                        ' IsHtml 1 wraps the quote in an HTML div. Any other value wraps it in UBB
                        ' [QUOTE] tags with CR LF line breaks. CStr formats PublicTime in the
                        ' current culture.
                        If IsHtml = 1 Then
                            ValviNixPost.Content = "<DIV class=quote><b>以下是引用<i>" + ValviNixPost.TopicAuthor + "在" + CStr(ValviNixPost.PublicTime) + "</i>的发言：</b><br>" + ValviNixPost.Content + "<br></div>"
                        Else
                            ValviNixPost.Content = "[QUOTE][B]以下是引用[i]" + ValviNixPost.TopicAuthor + "在" + CStr(ValviNixPost.PublicTime) + "[/i]的发言：[/b]" + Chr(&HD) + Chr(&HA) + ValviNixPost.Content + Chr(&HD) + Chr(&HA) + "[/QUOTE]"
                        End If
                        ' The whole text, wrapper included, is HTML-encoded, so "<DIV" becomes
                        ' "&lt;DIV". HttpContext.Current must exist, so this only runs inside a
                        ' web request.
                        ValviNixPost.Content = System.Web.HttpContext.Current.Server.HtmlEncode(ValviNixPost.Content)
                    Else
                        ValviNixPost.Content = ""
                    End If
                End If
                ValviNixPostReader.Close()

            End If
        End If
        Sqlcom.Dispose()
        Return ValviNixPost
    End Function

    ''' <summary>
    ''' Strips content that should not be carried into a quote and returns the rest.
    ''' </summary>
    Private Function reUBBCode(ByVal strContent) As String
        strContent = Replace(strContent, "&nbsp;", " ")
        ' Removes quote blocks whose body holds no "[" after its first character, so
        ' "[quote]hi[/quote]x" becomes "x", while a quote with tags inside stays.
        strContent = Regex.Replace(strContent, "(\[QUOTE\])(.[^\[]*)(\[\/QUOTE\])", "", RegexOptions.IgnoreCase)
        ' These patterns use a greedy (.*), and "." does not match a newline. "[money=5]a[/money]
        ' b [money=5]c[/money]" on one line therefore collapses to a single "&nbsp;".
        strContent = Regex.Replace(strContent, "(\[point=*([0-9]*)\])(.*)(\[\/point\])", "&nbsp;", RegexOptions.IgnoreCase)
        strContent = Regex.Replace(strContent, "(\[post=*([0-9]*)\])(.*)(\[\/post\])", "&nbsp;", RegexOptions.IgnoreCase)
        strContent = Regex.Replace(strContent, "(\[power=*([0-9]*)\])(.*)(\[\/power\])", "&nbsp;", RegexOptions.IgnoreCase)
        strContent = Regex.Replace(strContent, "(\[usercp=*([0-9]*)\])(.*)(\[\/usercp\])", "&nbsp;", RegexOptions.IgnoreCase)
        strContent = Regex.Replace(strContent, "(\[money=*([0-9]*)\])(.*)(\[\/money\])", "&nbsp;", RegexOptions.IgnoreCase)
        strContent = Regex.Replace(strContent, "(\[replyview\])(.*)(\[\/replyview\])", "&nbsp;", RegexOptions.IgnoreCase)
        strContent = Regex.Replace(strContent, "(\[usemoney=*([0-9]*)\])(.*)(\[\/usemoney\])", "&nbsp;", RegexOptions.IgnoreCase)
        ' Replace compares case-sensitively, so only an uppercase, empty "<I></I>" pair is
        ' removed.
        strContent = Replace(strContent, "<I></I>", "")
        Dim Regex1 As Regex = Nothing
        Return (strContent)
    End Function
End Class
End Namespace
