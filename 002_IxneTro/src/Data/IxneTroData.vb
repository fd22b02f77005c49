' Reads forums, topics and posts over OleDb through the shared connection
' ValviNixCheck.ForumConfig.Conn and turns the rows into component objects that carry ready-made
' HTML fragments. The forum list, the per-forum statistics and single forums are kept in the
' ASP.NET cache for a year. GetAllForum(path) joins the cached forum list with GetAllForumLastPost
' purely by position, so both queries must return rows in the same ClassOrders, ForumOrders order.
' Topic and post lists skip rows to reach the requested page, then a separate Count query supplies
' the pager total. _SQLQuery is raised once on each cache miss and once per list call.
Imports Microsoft.VisualBasic
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.Caching
Imports System
Imports System.Text.RegularExpressions
Imports IxneTro.Components

Namespace Data
    Partial Public Class IxneTroData
        Implements Components.IIxneTroData
        ''' <summary>
        ''' Counter of database round trips made through this instance. It is raised by one per
        ''' cache miss or list call, not once per command, so a topic list that runs three commands
        ''' adds only one.
        ''' </summary>
        Private _SQLQuery As Int32 = 0

        Public Property SQLQuery() As Int32 Implements Components.IIxneTroData.SQLQuery
            Get
                Return _SQLQuery
            End Get
            Set(ByVal vNewValue As Int32)
                ' Any assignment resets the counter to 0, whatever value is passed, so callers can
                ' only clear it.
                _SQLQuery = 0
            End Set
        End Property

        ''' <summary>
        ''' Builds the forum index for display. The static forum rows come from a year-long cache
        ''' entry. Live counts, last-post details and the status icon are then written onto those
        ''' rows on every call, from GetAllForumLastPost. NomalPath is the folder prefix for the
        ''' icon file names.
        ''' </summary>
        Function GetAllForum(ByVal NomalPath As String) As ValviNixForumGroups Implements Components.IIxneTroData.GetAllForum
            Dim ForumC As ValviNixForum
            ' On a miss the whole table is read once and cached; later calls skip straight to the
            ' merge below.
            If IsNothing(HttpContext.Current.Cache("GetAllForum")) Then
                Dim ForumAll As New Components.ValviNixForumGroups
                _SQLQuery += 1
                Dim SQLStr As New OleDbCommand("Select ForumID,ForumName,ParentID,ForumDepth,ClassOrders,ForumOrders,ForumReadme,Forum_Setting,ForumMaster,ForumPic,ForumChild From [ValviNixForum] Order By ClassOrders,ForumOrders", ValviNixCheck.ForumConfig.Conn)
                Dim SQLDataReader As OleDbDataReader = SQLStr.ExecuteReader()
                While SQLDataReader.Read()
                    ForumC = New ValviNixForum
                    ForumC.ForumID = SQLDataReader.GetInt32(0)
                    ForumC.ForumName = SQLDataReader.GetString(1)
                    ForumC.ParentID = SQLDataReader.GetInt32(2)
                    ForumC.ForumDepth = SQLDataReader.GetInt16(3)
                    ForumC.ClassOrders = SQLDataReader.GetByte(4)
                    ForumC.ForumOrders = SQLDataReader.GetByte(5)
                    ForumC.ForumReadme = SQLDataReader.GetString(6)
                    ForumC.Forum_Setting = SQLDataReader.GetString(7)
                    ForumC.ForumChild = SQLDataReader.GetByte(10)
                    ' A moderator column that is null or empty gets the fixed no-moderator text
                    ' instead of links.
                    If Not SQLDataReader.IsDBNull(8) Then
                        If SQLDataReader.GetString(8) = "" Then
                            ForumC.ForumMaster = "暂无版主"
                        Else
                            ' Moderator names are stored joined by "|$". For example, "a|$b"
                            ' yields two profile links, each URL-encoded with the response
                            ' encoding and HTML-encoded for display.
                            Dim StrTemp() As String = Split(SQLDataReader.GetString(8), "|$")
                            For AddI As Integer = 0 To UBound(StrTemp)
                                ForumC.ForumMaster += "  <a href=ValviNixShowUser.aspx?UserName=" & HttpUtility.UrlEncode(StrTemp(AddI), HttpContext.Current.Response.ContentEncoding) & ">" & HttpUtility.HtmlEncode(StrTemp(AddI)) & "</a>  "
                            Next
                        End If
                    Else
                        ForumC.ForumMaster = "暂无版主"
                    End If
                    If Not SQLDataReader.IsDBNull(9) Then ForumC.ForumPic = SQLDataReader.GetString(9)
                    ForumAll.Add(ForumC)
                End While
                SQLDataReader.Close()
                SQLStr.Dispose()
                ' Absolute expiry one year out with no sliding window, so the entry stays until it
                ' expires or something removes it.
                HttpContext.Current.Cache.Insert("GetAllForum", ForumAll, Nothing, DateTime.Now.AddYears(1), Cache.NoSlidingExpiration)
            End If

            ' Item i of the statistics list is taken as belonging to forum i. This holds only
            ' while both cached lists were built from the same rows in the same order. A forum
            ' added after one of them was cached would shift the pairing or run past the end.
            Dim ForumLastPost As ValviNixForumGroups = GetAllForumLastPost()
            Dim ForumAll2 As ValviNixForumGroups = CType(HttpContext.Current.Cache("GetAllForum"), ValviNixForumGroups)
            For i As Int32 = 0 To ForumAll2.Count - 1
                ForumC = ForumAll2.Item(i)
                ' LastPostInfo is the "|$"-split last-post string. This method reads slot 0 as
                ' author, 2 as forum ID, 3 as title, 4 as topic ID, 5 as reply ID and 6 as date.
                Dim ForumLastPostC As ValviNixForumLastPost = ForumLastPost.Item(i)
                ForumC.TodayPost = ForumLastPostC.TodayPost
                ForumC.TotalPost = ForumLastPostC.TotalPost
                ForumC.TotalTopic = ForumLastPostC.TotalTopic
                ForumC.LastPostInfo_Author = ForumLastPostC.LastPostInfo(0)
                ForumC.LastPostInfo_Date = ForumLastPostC.LastPostInfo(6)
                ' The ellipsis is added even to short titles: "Hello" becomes "Hello...", while a
                ' 15-character title is cut to its first 10 characters plus "...".
                ForumC.LastPostInfo_Topic = Left(ForumLastPostC.LastPostInfo(3), 10) & "..."
                ' Query-string fragment for linking to the last reply, e.g.
                ' "ForumID=3&TopicID=120&ReplyID=455" when slots 2, 4 and 5 hold 3, 120 and 455.
                ForumC.LastPostInfo_LastUrl = "ForumID=" & ForumLastPostC.LastPostInfo(2) & "&TopicID=" & ForumLastPostC.LastPostInfo(4) & "&ReplyID=" & ForumLastPostC.LastPostInfo(5)
                ' A value of 1 in the forum's Item(6) selects the locked icon and skips the
                ' new-post check entirely.
                If CByte(ForumC.Item(6)) = 1 Then
                    ForumC.ForumShowPic = NomalPath & "ForumLocked.Gif"
                    ForumC.ForumShowPicTitle = "本版面已锁定"
                Else
                    ' Full dates are compared. DateDiff counts day boundaries from the last post
                    ' to now. A post made before today gives a positive count and shows NoNew,
                    ' while a post made today gives 0 and shows HaveNew.
                    If DateDiff("d", CDate(ForumLastPostC.LastPostInfo(6)), Now) > 0 Then
                        ForumC.ForumShowPic = NomalPath & "NoNew.Gif"
                        ForumC.ForumShowPicTitle = "无新帖"
                    Else
                        ForumC.ForumShowPic = NomalPath & "HaveNew.Gif"
                        ForumC.ForumShowPicTitle = "有新帖"
                    End If
                End If
            Next
            Return ForumAll2
        End Function

        '由于上面是带缓存的，用上面的要出乱子，组件用户区会因此改大量的代码，所以用这个
        Function GetAllForum() As ValviNixForumGroups Implements Components.IIxneTroData.GetAllForum
            ' Uncached read of only four columns, in the same order as the cached list. Every
            ' other field of each ValviNixForum is left at its default.
            Dim ForumC As ValviNixForum
            Dim ForumAll As New Components.ValviNixForumGroups
            Dim SQLStr As New OleDbCommand("Select ForumID,ForumName,ForumDepth,AreaTopList From [ValviNixForum] Order By ClassOrders,ForumOrders", ValviNixCheck.ForumConfig.Conn)
            Dim SQLDataReader As OleDbDataReader
            SQLDataReader = SQLStr.ExecuteReader()
            While SQLDataReader.Read()
                ForumC = New ValviNixForum
                ForumC.ForumID = SQLDataReader.GetInt32(0)
                ForumC.ForumName = SQLDataReader.GetString(1)
                ForumC.ForumDepth = SQLDataReader.GetInt16(2)
                If Not SQLDataReader.IsDBNull(3) Then
                    ForumC.AreaTopList = SQLDataReader.GetString(3)
                End If
                ForumAll.Add(ForumC)
            End While
            SQLDataReader.Close()
            SQLStr.Dispose()
            Return ForumAll
        End Function

        ''' <summary>
        ''' Returns one forum with its full settings, cached per ID, so changes to that forum's row
        ''' are not seen until the entry expires or is removed.
        ''' </summary>
        Function GetSignerForum(ByVal ForumID As Int32) As ValviNixForum Implements Components.IIxneTroData.GetSignerForum
            Dim ForumC As ValviNixForum
            ' Each forum is cached under its own key, "ValviNixSignerForum" followed by the ID.
            If IsNothing(HttpContext.Current.Cache("ValviNixSignerForum" & ForumID)) Then
                _SQLQuery += 1
                ForumC = New ValviNixForum
                ' ForumID is an Int32, so only a number can be concatenated into the Where clause.
                Dim SQLStr As New OleDbCommand("Select ForumID,ForumName,ParentID,ForumDepth,ClassOrders,ForumOrders,ForumReadme,Forum_Setting,ForumMaster,ForumPic,ForumChild,SkinID,ForumAds,ParentStr,AreaTopList,Forum_UserSetting,CustomSetting From ValviNixForum Where ForumID=" & ForumID, ValviNixCheck.ForumConfig.Conn)
                Dim SQLDataReader As OleDbDataReader = SQLStr.ExecuteReader()
                ' If no row matches, the loop never runs and an empty ValviNixForum is still
                ' cached under that ID. If several rows matched, the last one would win.
                While SQLDataReader.Read()
                    ForumC.ForumID = SQLDataReader.GetInt32(0)
                    ForumC.ForumName = SQLDataReader.GetString(1)
                    ForumC.ParentID = SQLDataReader.GetInt32(2)
                    ForumC.ForumDepth = SQLDataReader.GetInt16(3)
                    ForumC.ClassOrders = SQLDataReader.GetByte(4)
                    ForumC.ForumOrders = SQLDataReader.GetByte(5)
                    ForumC.ForumReadme = SQLDataReader.GetString(6)
                    ForumC.Forum_Setting = SQLDataReader.GetString(7)
                    ForumC.SkinID = SQLDataReader.GetInt32(11)
                    If Not SQLDataReader.IsDBNull(8) Then ForumC.ForumMaster = SQLDataReader.GetString(8)
                    If Not SQLDataReader.IsDBNull(9) Then ForumC.ForumPic = SQLDataReader.GetString(9)
                    ForumC.ForumChild = SQLDataReader.GetByte(10)
                    ' ForumAds, ParentStr and Forum_UserSetting are read without a null check, so
                    ' these columns are expected to be non-null. The ads string is split on "|$"
                    ' into an array.
                    ForumC.ForumAds = Split(SQLDataReader.GetString(12), "|$")
                    ForumC.ParentStr = SQLDataReader.GetString(13)
                    If Not SQLDataReader.IsDBNull(14) Then ForumC.AreaTopList = SQLDataReader.GetString(14)
                    ForumC.Forum_UserSetting = SQLDataReader.GetString(15)
                    If Not SQLDataReader.IsDBNull(16) Then ForumC.CustomSetting = SQLDataReader.GetString(16)
                End While
                SQLDataReader.Close()
                SQLStr.Dispose()
                ' Same one-year absolute expiry as the list caches. Each forum expires
                ' independently of the others.
                HttpContext.Current.Cache.Insert("ValviNixSignerForum" & ForumID, ForumC, Nothing, DateTime.Now.AddYears(1), Cache.NoSlidingExpiration)
            End If
            Return CType(HttpContext.Current.Cache("ValviNixSignerForum" & ForumID), ValviNixForum)
        End Function

        ''' <summary>
        ''' Per-forum statistics, cached separately from the forum rows so the two can be read
        ''' together by index in GetAllForum.
        ''' </summary>
        Function GetAllForumLastPost() As ValviNixForumGroups Implements Components.IIxneTroData.GetAllForumLastPost
            If IsNothing(HttpContext.Current.Cache("GetAllForumLastPost")) Then
                Dim ForumAll As New ValviNixForumGroups
                _SQLQuery += 1
                ' The ordering must match the GetAllForum query, because rows are paired by
                ' position and no ForumID is selected here.
                Dim SQLStr As New OleDbCommand("Select TodayPost,TotalPost,TotalTopic,LastPostInfo From [ValviNixForum] Order By ClassOrders,ForumOrders", ValviNixCheck.ForumConfig.Conn)
                Dim SQLDataReader As OleDbDataReader = SQLStr.ExecuteReader()
                While SQLDataReader.Read()
                    Dim ForumAllInfo As New ValviNixForumLastPost
                    ForumAllInfo.TodayPost = SQLDataReader.GetInt32(0)
                    ForumAllInfo.TotalPost = SQLDataReader.GetInt32(1)
                    ForumAllInfo.TotalTopic = SQLDataReader.GetInt32(2)
                    ' The whole last-post string is split on "|$". GetAllForum expects at least
                    ' seven slots, through index 6.
                    ForumAllInfo.LastPostInfo = Split(SQLDataReader.GetString(3), "|$")
                    ForumAll.Add(ForumAllInfo)
                End While
                SQLDataReader.Close()
                SQLStr.Dispose()
                HttpContext.Current.Cache.Insert("GetAllForumLastPost", ForumAll, Nothing, DateTime.Now.AddYears(1), Cache.NoSlidingExpiration)
            End If
            Return CType(HttpContext.Current.Cache("GetAllForumLastPost"), ValviNixForumGroups)
        End Function

        ''' <summary>
        ''' Returns one page of a forum's topic list. Any topics named in TopListStr come first and
        ''' are added on every page. Then the requested page of unpinned topics follows, and
        ''' TopicCount is set to the number of unpinned topics only. PageSize must be positive,
        ''' because the page-count arithmetic divides by it.
        ''' </summary>
        Function ValviNixTopicList(ByVal ForumID As Int32, ByVal CurrentPage As Int32, ByVal PageSize As Int32, ByVal StatePicPath As String, ByVal HotsReply As Int32, ByVal TopicMode As Byte, ByVal TopListStr As String) As ValviNixTopicGroups Implements Components.IIxneTroData.ValviNixTopicList
            Dim TopicList As New ValviNixTopicGroups
            _SQLQuery += 1
            ' The pattern admits only digits, commas and spaces, so the list can be pasted into
            ' the In (...) clause. An empty or non-matching string skips the block.
            If TopListStr <> "" AndAlso Regex.IsMatch(TopListStr & "", "^[0-9, ]+$") Then
                ' Selected purely by TopicID, not by ForumID. Rows come in descending IsTop order,
                ' then newest last post first.
                Dim TopListCommand As New OleDbCommand("Select TopicID,Title,ForumID,ReplyCount,TopicAuthor,PublicTime,ReadCount,VoteCount,LastPostInfo,LastPostTime,TopicScore,MarkUser,TopicType,IsTop,IsBest,IsVote From [ValviNixTopic] Where TopicID In (" & TopListStr & ") Order By IsTop Desc,LastPostTime Desc", ValviNixCheck.ForumConfig.Conn)
                Dim TopListDataReader As OleDbDataReader = TopListCommand.ExecuteReader()
                Dim TopicListC As ValviNixTopicList
                While TopListDataReader.Read()
                    TopicListC = New ValviNixTopicList
                    TopicListC.TopicID = CType(TopListDataReader.Item(0), Int32)
                    TopicListC.Title = ValviNixTopicType(TopListDataReader.GetByte(12), TopListDataReader.GetString(1))
                    TopicListC.ForumID = TopListDataReader.GetInt32(2)
                    TopicListC.ReplyCount = TopListDataReader.GetInt32(3)
                    TopicListC.TopicAuthor = TopListDataReader.GetString(4)
                    TopicListC.PublicTime = TopListDataReader.GetDateTime(5)
                    TopicListC.ReadCount = TopListDataReader.GetInt32(6)
                    TopicListC.VoteCount = TopListDataReader.GetInt32(7)
                    TopicListC(0) = TopListDataReader.GetString(8)
                    TopicListC.TopicScore = TopListDataReader.GetByte(10)
                    TopicListC.TopicType = TopListDataReader.GetByte(12)
                    TopicListC.IsTop = TopListDataReader.GetByte(13)
                    TopicListC.IsBest = TopListDataReader.GetBoolean(14).ToString.ToLower
                    TopicListC.IsVote = TopListDataReader.GetBoolean(15).ToString.ToLower
                    Dim j As Int32
                    ' Page count is the ceiling of ReplyCount / PageSize. With 25 replies and size
                    ' 10, 25 Mod 10 = 5, so j = 2 + 1 = 3. With 20 replies it is exactly 2.
                    If TopListDataReader.GetInt32(3) Mod PageSize = 0 Then
                        j = TopListDataReader.GetInt32(3) \ PageSize
                    Else
                        j = TopListDataReader.GetInt32(3) \ PageSize + 1
                    End If
                    ' Zero replies give 0 pages, which is raised to 1. A single page gets no page
                    ' links at all.
                    If j = 0 Then j = 1
                    If j > 1 Then
                        TopicListC.PageList = "[ <img src=" & StatePicPath & "PageList.Gif Border=0>"
                        ' Pages 1 to 6 and the last page get links, and "..." is written when Ti
                        ' reaches 8 if there are more than 8 pages. For 20 pages this gives 1 2 3
                        ' 4 5 6 ... 20. For exactly 8 pages it gives 1 to 6 and 8.
                        For Ti As Int32 = 1 To j
                            If Ti < 7 Or Ti = j Then
                                TopicListC.PageList += "<a href=ValviNixShowPost.aspx?ForumID=" & TopListDataReader.GetInt32(2) & "&TopicID=" & TopListDataReader.GetInt32(0) & "&Page=" & Ti.ToString & "><font class=FontClass1> " & Ti.ToString & " </font></a>"
                            End If
                            If Ti = 8 And j > 8 Then
                                TopicListC.PageList += "..."
                            End If
                        Next
                        TopicListC.PageList += " ]"
                    End If
                    TopicList.Add(TopicListC)
                End While
                TopListDataReader.Close()
                TopListCommand.Dispose()
            End If

            Dim SQLQueryStringStr As String
            ' TopicMode 0 means no mode filter. IsTop=0 keeps pinned topics out of the paged part
            ' in both queries.
            If TopicMode = 0 Then
                SQLQueryStringStr = "Select TopicID,Title,ForumID,ReplyCount,TopicAuthor,PublicTime,ReadCount,VoteCount,LastPostInfo,LastPostTime,TopicScore,MarkUser,TopicType,IsTop,IsBest,IsVote,IsLocked From [ValviNixTopic] Where ForumID=" & ForumID & " And IsTop=0 Order By LastPostTime Desc"
            Else
                SQLQueryStringStr = "Select TopicID,Title,ForumID,ReplyCount,TopicAuthor,PublicTime,ReadCount,VoteCount,LastPostInfo,LastPostTime,TopicScore,MarkUser,TopicType,IsTop,IsBest,IsVote,IsLocked From [ValviNixTopic] Where ForumID=" & ForumID & " And IsTop=0 And TopicMode=" & TopicMode & " Order By LastPostTime Desc"
            End If

            ' Rows to skip before the page starts: page 3 with size 20 starts at 40, giving the
            ' 41st to 60th rows. A CurrentPage below 1 yields a negative start, which Fill
            ' rejects.
            Dim CurrentStart As Int32 = (CurrentPage - 1) * PageSize
            Dim SQLDataSet As New DataSet
            Dim SQLDataAdapter As New OleDbDataAdapter(SQLQueryStringStr, ValviNixCheck.ForumConfig.Conn)
            ' Fill reads through the skipped rows and keeps at most PageSize rows in table
            ' "TempTopicList".
            SQLDataAdapter.Fill(SQLDataSet, CurrentStart, PageSize, "TempTopicList")
            SQLDataAdapter.Dispose() : SQLDataAdapter = Nothing
            Dim SQLDataRow As DataRow
            ' Same mapping and page-link rules as the pinned block above, but reading untyped
            ' DataRow values, which are converted on assignment.
            For i As Int32 = 0 To SQLDataSet.Tables("TempTopicList").Rows.Count - 1
                SQLDataRow = SQLDataSet.Tables("TempTopicList").Rows(i)
                Dim TopicListC As New ValviNixTopicList
                TopicListC.TopicID = CType(SQLDataRow.Item(0), Int32)
                TopicListC.Title = ValviNixTopicType(SQLDataRow.Item(12), SQLDataRow.Item(1))
                TopicListC.ForumID = CType(SQLDataRow.Item(2), Int32)
                TopicListC.ReplyCount = CType(SQLDataRow.Item(3), Int32)
                TopicListC.TopicAuthor = CType(SQLDataRow.Item(4), String)
                TopicListC.PublicTime = CType(SQLDataRow.Item(5), Date)
                TopicListC.ReadCount = CType(SQLDataRow.Item(6), Int32)
                TopicListC.VoteCount = CType(SQLDataRow.Item(7), Int32)
                TopicListC(0) = CType(SQLDataRow.Item(8), String)
                TopicListC.TopicScore = CType(SQLDataRow.Item(10), Byte)
                TopicListC.TopicType = CType(SQLDataRow.Item(12), Byte)
                TopicListC.IsTop = CType(SQLDataRow.Item(13), Byte)
                TopicListC.IsBest = CType(SQLDataRow.Item(14).ToString.ToLower, Boolean)
                TopicListC.IsVote = CType(SQLDataRow.Item(15).ToString.ToLower, Boolean)
                TopicListC.IsLocked = CType(SQLDataRow.Item(16), Int32)
                Dim Ppage As Integer
                ' Same ceiling calculation as j above, done with late-bound arithmetic on the
                ' row's ReplyCount.
                If SQLDataRow.Item(3) Mod PageSize = 0 Then
                    Ppage = SQLDataRow.Item(3) \ PageSize
                Else
                    Ppage = SQLDataRow.Item(3) \ PageSize + 1
                End If
                If Ppage = 0 Then Ppage = 1
                If Ppage > 1 Then
                    TopicListC.PageList = "[ <img src=" & StatePicPath & "PageList.Gif Border=0>"
                    For j As Integer = 1 To Ppage
                        If j < 7 Or j = Ppage Then
                            TopicListC.PageList += "<a href=ValviNixShowPost.aspx?ForumID=" & SQLDataRow.Item(2) & "&TopicID=" & SQLDataRow.Item(0) & "&Page=" & j.ToString & "><font class=FontClass1> " & j.ToString & " </font></a>"
                        End If
                        If j = 8 And Ppage > 8 Then
                            TopicListC.PageList += "..."
                        End If
                    Next
                    TopicListC.PageList += " ]"
                End If

                TopicList.Add(TopicListC)
            Next
            SQLDataRow = Nothing
            SQLDataSet.Clear() : SQLDataSet = Nothing
            ' The pager's total: every topic the query above pages through.
            Dim CountCommand As New OleDbCommand("Select Count(*) From [ValviNixTopic] Where ForumID=? And IsTop=0" & If(TopicMode = 0, "", " And TopicMode=?"), ValviNixCheck.ForumConfig.Conn)
            ' OleDb binds "?" placeholders by the order parameters are added, so ForumID must be
            ' added before TopicMode. TopicMode is added only when the clause was appended.
            CountCommand.Parameters.AddWithValue("?", ForumID)
            If TopicMode <> 0 Then CountCommand.Parameters.AddWithValue("?", TopicMode)
            TopicList.TopicCount = CInt(CountCommand.ExecuteScalar())
            Return TopicList
        End Function

        ''' <summary>
        ''' HTML-encodes the title first, then wraps it in a colour by type: 1 red, 2 blue, 3 green,
        ''' any other value plain. For example, type 2 with "a&lt;b" gives "&lt;font
        ''' color=blue&gt;a&amp;lt;b&lt;/font&gt;".
        ''' </summary>
        Private Function ValviNixTopicType(ByVal TopicType As Byte, ByVal Title As String) As String
            Title = HttpUtility.HtmlEncode(Title)
            Select Case TopicType
                Case 1
                    ValviNixTopicType = "<font color=red>" & Title & "</font>"
                Case 2
                    ValviNixTopicType = "<font color=blue>" & Title & "</font>"
                Case 3
                    ValviNixTopicType = "<font color=green>" & Title & "</font>"
                Case Else
                    ValviNixTopicType = Title
            End Select
            Return ValviNixTopicType
        End Function

        ''' <summary>
        ''' Returns one page of a topic's posts, joined with each author's profile. Content goes
        ''' through the UBB renderer, which is configured for the viewing user and this forum.
        ''' PostCount is the topic's total post count from a separate query.
        ''' </summary>
        Function ValviNixShowPostList(ByVal ForumID As Int32, ByVal TopicID As Int32, ByVal ReplyID As Int32, ByVal PostTable As String, ByVal CurrentPage As Int32, ByVal PageSize As Int32, ByVal Forum_Setting As String, ByVal SkinType As Byte, ByVal ValviNixUser As ValviNixUser) As ValviNixShowPostGroups Implements Components.IIxneTroData.ValviNixShowPostList
            Dim PostListGroup As New ValviNixShowPostGroups
            _SQLQuery += 1
            Dim PostListC As ValviNixShowPost
            ' The renderer is set up once and reused for every row. Only UBBCodes changes per
            ' post.
            Dim ValviNixUbb As New IxneTro.ValviNixUBB.ValviNixUBB
            ValviNixUbb.Master = ValviNixUser.Master '加入这个版主验证
            ValviNixUbb.ValviNixUserName = ValviNixUser.UserName
            ValviNixUbb.ForumID = ForumID
            ' PostTable is spliced into the SQL as a table name, so it must be a single word of
            ' letters, digits or underscores. Otherwise an empty group comes back with PostCount
            ' never set.
            If Not Regex.IsMatch(PostTable & "", "^\w+$") Then Return PostListGroup
            ' The inner join leaves out posts whose author has no row in ValviNixUser. Ordering by
            ' PostID keeps the pages stable.
            Dim SQLQueryStringStr As String = "Select H.PostID,H.ForumID,H.PostAuthor,H.Topic,H.PublicTime,H.Content,H.Expression,H.AuthorIP,H.RootID,H.IsSign,H.IsBest,H.PostBuyUser" & _
                                                ",U.UserEmail,U.HomePage,U.UserOICQ,U.UserSign,U.UserClassName,U.UserTitle,U.FaceWidth,U.FaceHeight,U.UserTopicNum,U.UserFace" & _
                                                ",U.UserRegTime,U.UserMoney,U.UserExperience,U.UserBirthday,U.UserSex,U.UserGroup,U.UserIsLocked,U.UserGradePic,U.UserGroupID" & _
                                                ",U.UserLastLogin,H.UBBCodes,U.UserGradeName,H.IsLocked,H.Orders " & _
                                                "From [" & PostTable & "] H Inner Join ValviNixUser U On U.UserName=H.PostAuthor Where H.ForumID=" & ForumID & " And H.RootID=" & TopicID & " Order By H.PostID Asc"

            ' Same paging arithmetic as the topic list: page 2 with size 10 skips 10 rows and
            ' keeps rows 11 to 20.
            Dim CurrentStart As Int32 = (CurrentPage - 1) * PageSize
            Dim SQLDataSet As New DataSet
            Dim SQLDataAdapter As New OleDbDataAdapter(SQLQueryStringStr, ValviNixCheck.ForumConfig.Conn)
            SQLDataAdapter.Fill(SQLDataSet, CurrentStart, PageSize, "TempPostList")
            SQLDataAdapter.Dispose() : SQLDataAdapter = Nothing
            Dim SQLDataRow As DataRow
            ' Set after the fill but before any row is rendered, so every call to ValviNix_UbbCode
            ' in the loop sees it.
            ValviNixUbb.Forum_Setting = Forum_Setting
            For i As Integer = 0 To SQLDataSet.Tables("TempPostList").Rows.Count - 1
                SQLDataRow = SQLDataSet.Tables("TempPostList").Rows(i)
                PostListC = New ValviNixShowPost
                PostListC.PostID = CType(SQLDataRow.Item(0), Int32)
                PostListC.ForumID = CType(SQLDataRow.Item(1), Int32)
                PostListC.UserName = CType(SQLDataRow.Item(2), String)
                PostListC.Topic = CType(SQLDataRow.Item(3), String)
                PostListC.PublicTime = CType(SQLDataRow.Item(4), String)

                ' Column 34 is the post's IsLocked and 28 the author's UserIsLocked. A value of 2
                ' in either replaces the content with the fixed blocked notice, and the renderer
                ' is not called.
                If SQLDataRow.Item(34) = 2 Or SQLDataRow.Item(28) = 2 Then
                    PostListC.Content = "================================<br><FONT color=#00008b>该用户发言已被管理员屏蔽</font><br>================================"
                Else
                    ' Column 32 is the post's UBBCodes and 30 the author's group ID. The last
                    ' argument is 0 when per-post codes exist and 1 when they are null.
                    If Not IsDBNull(SQLDataRow.Item(32)) Then
                        ValviNixUbb.UBBCodes = CType(SQLDataRow.Item(32), String)
                        PostListC.Content = ValviNixUbb.ValviNix_UbbCode(CType(SQLDataRow.Item(5), String), CType(SQLDataRow.Item(30), Int32), 1, 0)
                    Else
                        PostListC.Content = ValviNixUbb.ValviNix_UbbCode(CType(SQLDataRow.Item(5), String), CType(SQLDataRow.Item(30), Int32), 1, 1)
                    End If
                End If
                PostListC.Expression = CType(SQLDataRow.Item(6), String)
                PostListC.AuthorIP = CType(SQLDataRow.Item(7), String)
                PostListC.RootID = CType(SQLDataRow.Item(8), Int32)
                PostListC.IsBest = CType(SQLDataRow.Item(10), Boolean)
                PostListC.UserEmail = CType(SQLDataRow.Item(12), String)
                If Not IsDBNull(SQLDataRow.Item(13)) Then PostListC.HomePage = CType(SQLDataRow.Item(13), String)
                If Not IsDBNull(SQLDataRow.Item(14)) Then PostListC.UserOICQ = CType(SQLDataRow.Item(14), String)
                If Not IsDBNull(SQLDataRow.Item(15)) Then
                    PostListC.UserSign = CType(SQLDataRow.Item(15), String)
                    ' The separator line is added only when the signature has visible text, so an
                    ' all-blank signature is stored without it.
                    If PostListC.UserSign.Trim() <> "" Then PostListC.UserSign = "--------------------------------------------------<br>" & PostListC.UserSign
                End If
                PostListC.UserClassName = CType(SQLDataRow.Item(16), String)
                If Not IsDBNull(SQLDataRow.Item(17)) Then PostListC.UserTitle = CType(SQLDataRow.Item(17), String)
                PostListC.FaceWidth = CType(SQLDataRow.Item(18), Byte)
                PostListC.FaceHeight = CType(SQLDataRow.Item(19), Byte)
                PostListC.UserTopicNum = CType(SQLDataRow.Item(20), Int32)
                PostListC.UserFace = CType(SQLDataRow.Item(21), String)
                PostListC.UserRegTime = CType(SQLDataRow.Item(22), Date)
                PostListC.UserMoney = CType(SQLDataRow.Item(23), Int32)
                PostListC.UserExperience = CType(SQLDataRow.Item(24), Int32)
                If Not IsDBNull(SQLDataRow.Item(25)) Then PostListC.UserBirthday = CType(SQLDataRow.Item(25), String)
                PostListC.UserSex = CType(SQLDataRow.Item(26), Byte)
                PostListC.UserGroup = CType(SQLDataRow.Item(27), String)
                PostListC.UserIsLocked = CType(SQLDataRow.Item(28), Byte)
                PostListC.UserGradePic = CType(SQLDataRow.Item(29), String)
                PostListC.UserGroupID = CType(SQLDataRow.Item(30), Int32)
                PostListC.UserLastLogin = CType(SQLDataRow.Item(31), Date)
                PostListC.UserGradeName = CType(SQLDataRow.Item(33), String)
                PostListC.Orders = SQLDataRow.Item(35)
                PostListGroup.Add(PostListC)
            Next
            ValviNixUbb = Nothing
            ' The pager's total: every post of the topic, on all pages.
            Dim CountCommand As New OleDbCommand("Select Count(*) From [" & PostTable & "] Where ForumID=? And RootID=?", ValviNixCheck.ForumConfig.Conn)
            ' Parameters are positional: ForumID fills the first "?" and TopicID the second, so
            ' this add order must match the clause order.
            CountCommand.Parameters.AddWithValue("?", ForumID)
            CountCommand.Parameters.AddWithValue("?", TopicID)
            PostListGroup.PostCount = CInt(CountCommand.ExecuteScalar())
            Return PostListGroup
        End Function
    End Class
End Namespace
