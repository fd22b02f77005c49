' Recounts stored forum, user, topic and post figures from the underlying tables and reads and
' writes the menu table, all through OleDb on ForumConfig.Conn. The bulk recount functions go row
' by row: each computes fresh values, writes them back, then writes and flushes a script from
' Script, so a page's img2 bar and txt2 text advance while the request runs. After its loop, each
' of them writes a closing script that sets the bar to full width. UpdateUserGrade reads
' UserTopicNum and UpdateUserMoney reads UserTopicNum and UserLoginNum, so their results reflect
' the last UpdateUserPost run for the same users. The menu functions fill ValviNixMenus from
' ValviNixMenu rows, and ValviNixAddMenu works out the class, depth and position of a new row.
Imports System.Data.OleDb
Imports IxneTro.Components
Imports IxneTro.ValviNixCheck
Imports System.Web.HttpContext
Namespace Data
Partial Public Class IxneTroData
    Implements IIxneTroData


#Region "论坛工具箱"

    ''' <summary>
    ''' Recounts one forum when ForumID is above 0, or every forum otherwise, and writes TotalPost,
    ''' TotalTopic, TodayPost and LastPostInfo back to ValviNixForum. ForumCount only serves as the
    ''' progress denominator. NomalPath is passed to GetAllForum when the forum list cache is
    ''' rebuilt. Returns True once the loop ends; a failing query surfaces as an exception.
    ''' </summary>
    Public Function ValviNix_UpdateForum(ByVal ForumID As Integer, ByVal ForumCount As Integer, ByVal NomalPath As String) As Boolean Implements IIxneTroData.ValviNix_UpdateForum
        ' Raised because a whole-board recount runs several queries per forum within one request.
        Current.Server.ScriptTimeout = 99999

        Dim Cache As System.Web.Caching.Cache = Current.Cache
        Dim TempTotalPost, TempPostCount, TempTodayPost, TempTopicCount As Integer
        Dim Signer As String()
        Dim i As Integer
        Dim LastPostInfo As String
        Dim TempCmd As OleDbCommand
        Dim TempReader As OleDbDataReader
        Dim TempRow As DataRow
        Dim tempds As New DataSet
        Dim SqlStr, Sqlsel As String
        If ForumID > 0 Then
            Sqlsel = "Select ForumID,ForumName,ParentStr,ClassOrders,ForumChild,Forum_Setting,AreaTopList From [ValviNixForum] Where ForumID=" & ForumID
        Else
            ' The sort puts rows with a smaller ForumChild first, so forums with ForumChild 0 are
            ' recounted and written before any row that goes on to sum other forums' stored
            ' totals.
            Sqlsel = "Select ForumID,ForumName,ParentStr,ClassOrders,ForumChild,Forum_Setting,AreaTopList From [ValviNixForum] Order By ForumChild,ClassOrders,ForumOrders Desc"
        End If
        Dim TemporaryAdapter As New OleDbDataAdapter(Sqlsel, ForumConfig.Conn)
        TemporaryAdapter.Fill(tempds, "TempForumList")

        For i = 0 To tempds.Tables("TempForumList").Rows.Count - 1
            TempRow = tempds.Tables("TempForumList").Rows(i)
            ' Forum_Setting is a "|$"-separated list. Only its first field is used below, where it
            ' decides whether child totals are added to this forum's own counts or replace them.
            Signer = Split(TempRow(5), "|$")
            ' Sum is Null for a forum with no topics, which is why column 1 is checked with
            ' IsDBNull while Count yields 0.
            Sqlsel = "Select Count(TopicID),Sum(ReplyCount) From [ValviNixTopic] Where ForumID=" & TempRow(0)
            TempCmd = New OleDbCommand(Sqlsel, ForumConfig.Conn)
            TempReader = TempCmd.ExecuteReader
            If TempReader.Read Then
                TempTopicCount = TempReader.GetInt32(0)
                If Not (TempReader.IsDBNull(1)) Then
                    TempTotalPost = TempReader.GetInt32(1)
                Else
                    TempTotalPost = 0
                End If
            End If
            TempReader.Close()
            ' Each topic counts as one post plus its replies; for example, 10 topics with 35
            ' replies in total give TotalPost 45.
            TempTotalPost = TempTopicCount + TempTotalPost
            TempTodayPost = TodayPost(ForumConfig.Conn, TempRow(0))

            ' The newest topic by LastPostTime supplies the forum's LastPostInfo. ExecuteScalar
            ' returns Nothing for a forum with no topic, and the comparison with "" treats that
            ' like an empty string.
            Sqlsel = "Select Top 1 LastPostInfo From [ValviNixTopic] Where ForumID=" & TempRow(0) & " Order By LastPostTime Desc"
            TempCmd = New OleDbCommand(Sqlsel, ForumConfig.Conn)
            LastPostInfo = TempCmd.ExecuteScalar()
            If LastPostInfo = "" Then
                ' Placeholder in the same "|$"-separated layout, holding this forum's ID and the
                ' current time in place of a real last post.
                LastPostInfo = "无|$0|$" & TempRow(0) & "|$无|$0|$0|$" & Now()
            Else
                LastPostInfo = LastPostInfo.Replace("'", "")
            End If

            ' The counts are concatenated as integers, while LastPostInfo is bound to the ?
            ' placeholder; OleDb binds ? by position, so the parameter name is never matched.
            SqlStr = "Update [ValviNixForum] Set TotalPost=" & TempTotalPost & ",TotalTopic=" & TempTopicCount & ",TodayPost=" & TempTodayPost & ",LastPostInfo=? Where ForumID=" & TempRow(0)
            TempCmd = New OleDbCommand(SqlStr, ForumConfig.Conn)
            TempCmd.Parameters.AddWithValue("@LastPostInfo", LastPostInfo)
            TempCmd.ExecuteNonQuery()

            ' When ForumChild is above 0, the row is written a second time with the combined
            ' figures, overwriting the update just made.
            If TempRow(4) > 0 Then
                Dim Temp_ClassID As String
                ' A ParentStr of "0" sums every other forum in the same ClassOrders. Otherwise it
                ' matches rows whose ParentStr contains "ParentStr|ForumID".
                If TempRow(2) = "0" Then
                    Temp_ClassID = TempRow(0)
                    Sqlsel = "Select Sum(TotalPost),Sum(TotalTopic),Sum(TodayPost),Count(*) From [ValviNixForum] Where (Not ForumID=" & TempRow(0) & ") And ClassOrders=" & TempRow(3)
                Else
                    ' For example, ParentStr "0|3" and ForumID 7 give "0|3|7", and Like '%0|3|7%'
                    ' matches every forum whose ParentStr contains that path.
                    Temp_ClassID = TempRow(2) & "|" & TempRow(0)
                    Sqlsel = "Select Sum(TotalPost),Sum(TotalTopic),Sum(TodayPost),Count(*) From [ValviNixForum] Where ParentStr Like '%" & Temp_ClassID & "%'"
                End If

                TempCmd = New OleDbCommand(Sqlsel, ForumConfig.Conn)
                TempReader = TempCmd.ExecuteReader
                If TempReader.Read Then
                    ' "0" in the first setting field adds the matched forums' sums to this forum's
                    ' own counts; any other value replaces them with those sums alone.
                    If Signer(0) = "0" Then
                        If Not (TempReader.IsDBNull(0)) Then
                            TempTotalPost = TempTotalPost + TempReader.GetInt32(0)
                        End If

                        If Not (TempReader.IsDBNull(1)) Then
                            TempTopicCount = TempTopicCount + TempReader.GetInt32(1)
                        End If

                        If Not (TempReader.IsDBNull(2)) Then
                            TempTodayPost = TempTodayPost + TempReader.GetInt32(2)
                        End If

                        If Not (TempReader.IsDBNull(3)) Then
                            TempPostCount = TempPostCount + TempReader.GetInt32(3)
                        End If
                    Else
                        TempTotalPost = TempReader.GetInt32(0)
                        TempTopicCount = TempReader.GetInt32(1)
                        TempTodayPost = TempReader.GetInt32(2)
                        TempPostCount = TempReader.GetInt32(3)
                    End If
                End If
                TempReader.Close()

                ' Pipes become commas, so "0|3|7" asks for the newest topic among forums 0, 3 and
                ' 7; for a forum whose ParentStr is "0", the list holds only its own ID.
                Sqlsel = "Select Top 1 LastPostInfo From [ValviNixTopic] Where ForumID In (" & Temp_ClassID.Replace("|", ",") & ") Order By LastPostTime Desc"
                TempCmd = New OleDbCommand(Sqlsel, ForumConfig.Conn)
                LastPostInfo = TempCmd.ExecuteScalar()
                If LastPostInfo = "" Then
                    LastPostInfo = "无|$0|$" & TempRow(0) & "|$无|$0|$0|$" & Now()
                Else
                    LastPostInfo = LastPostInfo.Replace("'", "")
                End If

                SqlStr = "Update [ValviNixForum] Set TotalPost=" & TempTotalPost & ",TotalTopic=" & TempTopicCount & ",TodayPost=" & TempTodayPost & ",LastPostInfo=? Where ForumID=" & TempRow(0)
                TempCmd = New OleDbCommand(SqlStr, ForumConfig.Conn)
                TempCmd.Parameters.AddWithValue("@LastPostInfo", LastPostInfo)
                TempCmd.ExecuteNonQuery()
            End If
            ' Drops this forum's cache entry, then calls GetSignerForum, which reloads it from the
            ' row just written.
            Cache.Remove("ValviNixSignerForum" & TempRow(0))
            GetSignerForum(TempRow(0))

            ' Progress is i out of ForumCount. Because i starts at 0, the last forum shows just
            ' under full, and the script after the loop sets 100.
            Current.Response.Write(Script(i, ForumCount, "", "正在更新ID号为(" & TempRow(0) & ")的版面"))
            Current.Response.Flush()
        Next

        Current.Response.Write("<script>img2.width=400;txt2.innerHTML=""100"";</script>")
        If TempCmd IsNot Nothing Then TempCmd.Dispose()
        TemporaryAdapter.Dispose()
        tempds.Clear()
        tempds.Dispose()

        ' Same order as the per-forum cache: drop the key, then call the loader. The home page's
        ' figures are read anew on their next use.
        Cache.Remove("GetAllForumLastPost")
        Cache.Remove("GetAllForum")
        GetAllForum(NomalPath)

        Return True
    End Function

    ''' <summary>
    ''' Sets UserTopicNum for each user whose UserID is from BeginID to EndID inclusive, and returns
    ''' how many users the range held.
    ''' </summary>
    Public Function ValviNix_UpdateUserPost(ByVal BeginID As Integer, ByVal EndID As Integer) As Integer Implements IIxneTroData.ValviNix_UpdateUserPost
        Current.Server.ScriptTimeout = 99999

        Dim Number As Integer
        Dim TempCmd As OleDbCommand
        Dim TempAdapter As OleDbDataAdapter
        Dim TempRow As DataRow
        Dim tempds As New DataSet
        Dim ListCount As Integer

        TempAdapter = New OleDbDataAdapter("Select UserID,UserName From [ValviNixUser] Where UserID>=" & BeginID & " And UserID<=" & EndID, ForumConfig.Conn)
        TempAdapter.Fill(tempds, "TempUserList")

        ListCount = tempds.Tables("TempUserList").Rows.Count
        Dim TempUserPost As Integer
        If ListCount > 0 Then
            For Number = 0 To tempds.Tables("TempUserList").Rows.Count - 1
                TempRow = tempds.Tables("TempUserList").Rows(Number)

                ' Counts undeleted posts by user name across every post table. The value goes into
                ' UserTopicNum, which ValviNix_UpdateUserGrade compares against LeastPost.
                TempUserPost = ValviNixCountUserPost(TempRow(1), ForumConfig.Conn)
                TempCmd = New OleDbCommand("Update [ValviNixUser] Set UserTopicNum=" & TempUserPost & " Where UserID=" & TempRow(0), ForumConfig.Conn)
                TempCmd.ExecuteNonQuery()


                ' The denominator is EndID - BeginID, not ListCount, so with gaps in the user IDs
                ' the bar stops short until the closing script sets 100. The user name is
                ' HTML-encoded in UpMsg because that text ends up in innerHTML.
                Current.Response.Write(Script(Number, EndID - BeginID, "更新完<b>" & Current.Server.HtmlEncode(TempRow(1) & "") & "</b>的数据，正在更新下一个用户数据，", "正在更新用户(" & TempRow(1) & ")的数据"))
                Current.Response.Flush()
            Next
        End If

        Current.Response.Write("<script>img2.width=400;txt2.innerHTML=""100"";</script>")
        TempAdapter.Dispose()
        tempds.Clear()
        tempds.Dispose()

        Return ListCount
    End Function

    ''' <summary>
    ''' Assigns grade name, picture and level to group-4 users from BeginID to EndID by comparing
    ''' UserTopicNum with the LeastPost thresholds. Returns the first UserID above BeginID, or 0
    ''' when none exists, not a count.
    ''' </summary>
    Public Function ValviNix_UpdateUserGrade(ByVal BeginID As Integer, ByVal EndID As Integer) As Integer Implements IIxneTroData.ValviNix_UpdateUserGrade
        Current.Server.ScriptTimeout = 99999

        Dim Number As Integer
        Dim TempCmd As New OleDbCommand("Select Top 1 UserID From [ValviNixUser] Where UserID>" & BeginID & " Order By UserID Asc", ForumConfig.Conn)
        ' ExecuteScalar returns Nothing when no higher UserID exists, which converts to 0 and
        ' skips the grade pass. This probe uses UserID > BeginID, while the updates below use >=
        ' BeginID.
        Dim ReturnID As Integer = TempCmd.ExecuteScalar()
        Dim TempAdapter As OleDbDataAdapter
        Dim TempRow As DataRow
        Dim tempds As New DataSet
        Dim LeastPostNum As Integer

        If ReturnID > 0 Then
            TempAdapter = New OleDbDataAdapter("Select UserGradeName,LeastPost,UserGradePic,UserGrade From [ValviNixUserGrade] Where UserGroupID=4 Order By LeastPost Desc", ForumConfig.Conn)
            TempAdapter.Fill(tempds, "TempUserGradeList")

            ' Grades arrive in descending LeastPost order, so each one takes the band from its own
            ' LeastPost up to, but not including, the previous grade's. For thresholds 500, 100
            ' and 0 the bands are 500 and up, 100 to 499, and 0 to 99. Users below the lowest
            ' threshold keep their current grade.
            LeastPostNum = Integer.MaxValue
            For Number = 0 To tempds.Tables("TempUserGradeList").Rows.Count - 1
                TempRow = tempds.Tables("TempUserGradeList").Rows(Number)

                TempCmd = New OleDbCommand("Update [ValviNixUser] Set UserGradeName=?,UserGradePic=?,UserGrade=" & TempRow(3) & " Where (UserID>=" & BeginID & " And UserID<=" & EndID & ") And (UserTopicNum<" & LeastPostNum & " And UserTopicNum>=" & TempRow(1) & ") And UserGroupID=4", ForumConfig.Conn)
                TempCmd.Parameters.Add(New OleDbParameter("@UserGradeName", TempRow(0) & ""))
                TempCmd.Parameters.Add(New OleDbParameter("@UserGradePic", TempRow(2) & ""))
                TempCmd.ExecuteNonQuery()

                ' This grade's lower bound becomes the exclusive upper bound for the next, lower
                ' grade.
                LeastPostNum = TempRow(1)

                ' Number counts grades here, not users, so the bar shows grades done over the user
                ' ID span.
                Current.Response.Write(Script(Number, EndID - BeginID, "更新完等级为<b>" & Current.Server.HtmlEncode(TempRow(0) & "") & "</b>的数据，正在更新下一个等级的用户数据，", "正在更新等级为(" & TempRow(0) & ")的用户数据"))
                Current.Response.Flush()
            Next

            TempAdapter.Dispose()
            tempds.Clear()
            tempds.Dispose()
        End If

        ' Only the last command created is disposed here.
        TempCmd.Dispose()

        Current.Response.Write("<script>img2.width=400;txt2.innerHTML=""100"";</script>")

        Return ReturnID
    End Function

    ''' <summary>
    ''' Replaces UserMoney and UserExperience for each user from BeginID to EndID with values
    ''' derived from the stored login and post counts. Returns the number of users found.
    ''' </summary>
    Public Function ValviNix_UpdateUserMoney(ByVal BeginID As Integer, ByVal EndID As Integer) As Integer Implements IIxneTroData.ValviNix_UpdateUserMoney
        ' The settings are read once before the loop, so every user in the batch uses the same
        ' multipliers.
        Dim MyConfig As Components.IxneTro = GetDefaultInfo()
        Current.Server.ScriptTimeout = 99999

        Dim Number As Integer
        Dim TempCmd As OleDbCommand
        Dim TempAdapter As OleDbDataAdapter
        Dim TempRow As DataRow
        Dim tempds As New DataSet
        Dim ListCount As Integer

        TempAdapter = New OleDbDataAdapter("Select UserID,UserLoginNum,UserTopicNum From [ValviNixUser] Where UserID>=" & BeginID & " And UserID<=" & EndID, ForumConfig.Conn)
        TempAdapter.Fill(tempds, "TempUserMoneyList")

        ListCount = tempds.Tables("TempUserMoneyList").Rows.Count
        Dim TempUserMoney, TempUserExperience As Integer
        If ListCount > 0 Then
            For Number = 0 To tempds.Tables("TempUserMoneyList").Rows.Count - 1
                TempRow = tempds.Tables("TempUserMoneyList").Rows(Number)

                ' Money is logins times setting 6 plus posts times setting 2. For example, with
                ' settings of 2 and 5, 10 logins and 20 posts give 20 + 100 = 120. Experience
                ' likewise takes settings 7 and 3.
                TempUserMoney = TempRow(1) * CType(MyConfig.Default_UserSetting(6), Integer) + TempRow(2) * CType(MyConfig.Default_UserSetting(2), Integer)
                TempUserExperience = TempRow(1) * CType(MyConfig.Default_UserSetting(7), Integer) + TempRow(2) * CType(MyConfig.Default_UserSetting(3), Integer)
                TempCmd = New OleDbCommand("Update [ValviNixUser] Set UserMoney=" & TempUserMoney & ",UserExperience=" & TempUserExperience & " Where UserID=" & TempRow(0), ForumConfig.Conn)
                TempCmd.ExecuteNonQuery()


                Current.Response.Write(Script(Number, EndID - BeginID, "更新完用户<b>" & TempRow(0) & "</b>的数据，正在更新下一个用户的数据，", "正在更新用户(" & TempRow(0) & ")的用户数据"))
                Current.Response.Flush()
            Next
        End If

        TempAdapter.Dispose()
        tempds.Clear()
        tempds.Dispose()

        Current.Response.Write("<script>img2.width=400;txt2.innerHTML=""100"";</script>")

        Return ListCount
    End Function

    ''' <summary>
    ''' The moderation "Repair" step for each topic with a TopicID from BeginID to EndID: its reply
    ''' count (its posts less the opening one) and its last post time. Returns how many topics.
    ''' </summary>
    Public Function ValviNix_UpdatePost(ByVal BeginID As Integer, ByVal EndID As Integer) As Integer Implements IIxneTroData.ValviNix_UpdatePost
        Current.Server.ScriptTimeout = 99999

        Dim Number As Integer
        ' The two ? placeholders are bound in order, BeginID and then EndID.
        Dim TempCmd As New OleDbCommand("Select TopicID,PostTable From [ValviNixTopic] Where TopicID>=? And TopicID<=?", ForumConfig.Conn)
        TempCmd.Parameters.AddWithValue("@BeginID", BeginID)
        TempCmd.Parameters.AddWithValue("@EndID", EndID)
        Dim TempAdapter As New OleDbDataAdapter(TempCmd)
        Dim TempReader As OleDbDataReader
        Dim TempRow As DataRow
        Dim tempds As New DataSet
        Dim ReplyCount As Integer
        Dim LastPostDate As DateTime

        TempAdapter.Fill(tempds, "TempTopicList")
        Dim ListCount As Integer = tempds.Tables("TempTopicList").Rows.Count
        For Number = 0 To ListCount - 1
            TempRow = tempds.Tables("TempTopicList").Rows(Number)

            ' Max is Null when the topic has no post, and the time falls back to now, as in Repair.
            TempCmd = New OleDbCommand("Select Count(*),Max(PublicTime) From " & QuoteTableName(TempRow(1)) & " Where RootID=?", ForumConfig.Conn)
            TempCmd.Parameters.AddWithValue("@RootID", TempRow(0))
            TempReader = TempCmd.ExecuteReader()
            TempReader.Read()
            ' The opening post is not a reply; for example, 5 rows sharing the RootID give
            ' ReplyCount 4, and a topic with no rows gets -1.
            ReplyCount = TempReader.GetInt32(0) - 1
            If TempReader.IsDBNull(1) Then LastPostDate = Now() Else LastPostDate = TempReader.GetDateTime(1)
            TempReader.Close()

            TempCmd = New OleDbCommand("Update [ValviNixTopic] Set ReplyCount=?,LastPostTime=? Where TopicID=?", ForumConfig.Conn)
            TempCmd.Parameters.AddWithValue("@ReplyCount", ReplyCount)
            TempCmd.Parameters.AddWithValue("@LastPostTime", LastPostDate)
            TempCmd.Parameters.AddWithValue("@TopicID", TempRow(0))
            TempCmd.ExecuteNonQuery()

            Current.Response.Write(Script(Number, EndID - BeginID, "修复完主题<b>" & TempRow(0) & "</b>，正在修复下一个主题，", "正在修复主题(" & TempRow(0) & ")"))
            Current.Response.Flush()
        Next

        Current.Response.Write("<script>img2.width=400;txt2.innerHTML=""100"";</script>")
        TempAdapter.Dispose()
        tempds.Dispose()

        Return ListCount
    End Function

    ''' <summary>
    ''' Stores again, for each post with a PostID from BeginID to EndID in every post table, the
    ''' UBB code list that a post save computes from its content. Returns how many posts.
    ''' </summary>
    Public Function ValviNix_UpdateUBB(ByVal BeginID As Integer, ByVal EndID As Integer) As Integer Implements IIxneTroData.ValviNix_UpdateUBB
        Current.Server.ScriptTimeout = 99999

        Dim TempI As Integer
        Dim TempCmd As OleDbCommand
        Dim TempAdapter As OleDbDataAdapter
        Dim TempTable As String
        Dim TempIncUBB As New IxneTro.ValviNixUBB.IncUBB
        Dim TempValviNixLists As ValviNixLists = ValviNixLists()
        Dim ListCount As Integer = 0

        ' Each post table in ValviNixLists is scanned in turn with the same PostID range, so the
        ' range applies within each table separately.
        For TempI = 0 To TempValviNixLists.Count - 1
            TempTable = QuoteTableName(CType(TempValviNixLists.Item(TempI), ValviNixList).ValviNixName)
            TempCmd = New OleDbCommand("Select PostID,Content From " & TempTable & " Where PostID>=? And PostID<=?", ForumConfig.Conn)
            TempCmd.Parameters.AddWithValue("@BeginID", BeginID)
            TempCmd.Parameters.AddWithValue("@EndID", EndID)
            Dim tempds As New DataSet
            TempAdapter = New OleDbDataAdapter(TempCmd)
            TempAdapter.Fill(tempds, "TempPostList")
            For Each TempRow As DataRow In tempds.Tables("TempPostList").Rows
                TempCmd = New OleDbCommand("Update " & TempTable & " Set UBBCodes=? Where PostID=?", ForumConfig.Conn)
                ' The UBBInc result for the content, with a Null content turned into "" by & "",
                ' has "39," appended before it is stored.
                TempCmd.Parameters.AddWithValue("@UBBCodes", TempIncUBB.UBBInc(TempRow(1) & "") + "39,")
                TempCmd.Parameters.AddWithValue("@PostID", TempRow(0))
                TempCmd.ExecuteNonQuery()

                Current.Response.Write(Script(ListCount, EndID - BeginID, "更新完帖子<b>" & TempRow(0) & "</b>的UBB，正在更新下一个帖子，", "正在更新帖子(" & TempRow(0) & ")的UBB"))
                Current.Response.Flush()
                ' ListCount keeps running across tables, so both the progress position and the
                ' return value total the posts of every table.
                ListCount += 1
            Next
            TempAdapter.Dispose()
            tempds.Dispose()
        Next

        Current.Response.Write("<script>img2.width=400;txt2.innerHTML=""100"";</script>")

        Return ListCount
    End Function

    ''' <summary>
    ''' Handles only Action 1, which counts forum rows: 0 or 1 for a ForumID above 0, otherwise the
    ''' number of all forums.
    ''' </summary>
    Public Function ValviNix_UpdateCount(ByVal Action As Byte, ByVal ForumID As Integer) As Integer Implements IIxneTroData.ValviNix_UpdateCount
        Dim TempCmd As OleDbCommand
        Dim ReturnValue As Integer
        Dim SqlStr As String

        Select Case Action
            Case 1
                If ForumID > 0 Then
                    SqlStr = "Select Count(ForumID) From [ValviNixForum] Where ForumID=" & ForumID
                Else
                    SqlStr = "Select Count(ForumID) From [ValviNixForum]"
                End If
                TempCmd = New OleDbCommand(SqlStr, ForumConfig.Conn)
                ReturnValue = TempCmd.ExecuteScalar()
        End Select

        TempCmd.Dispose()

        Return ReturnValue
    End Function

    Private Function TodayPost(ByVal Conn As OleDbConnection, ByVal ForumID As Integer) As Integer
        Dim ThisDefaultTable As String = GetDefaultInfo.DefaultTable
        ' Counts today's posts for this forum in the current default post table.
        Dim TempCmd As New OleDbCommand("Select Count(PostID) From [" & ThisDefaultTable & "] Where ForumID=" & ForumID & " And Datediff('d',PublicTime,Now())=0", Conn)
        Dim TempNum As Integer = TempCmd.ExecuteScalar()

        Return TempNum
    End Function

    ''' <summary>
    ''' Counts this author's topics whose IsDel is 0; &amp; "" turns a Nothing user name into an
    ''' empty string parameter.
    ''' </summary>
    Private Function ValviNixCountUserTopic(ByVal UserName As String, ByVal Conn As OleDbConnection) As Integer
        Dim TempCmd As New OleDbCommand("Select Count(TopicID) From [ValviNixTopic] Where TopicAuthor=? And IsDel=0", Conn)
        TempCmd.Parameters.Add(New OleDbParameter("@TopicAuthor", UserName & ""))
        Dim ResultNum As Integer = TempCmd.ExecuteScalar()
        TempCmd.Dispose()

        Return ResultNum
    End Function

    Private Function ValviNixCountUserPost(ByVal UserName As String, ByVal Conn As OleDbConnection) As Integer
        Dim MyList As ValviNixList
        Dim Number As Integer
        Dim MyLists As ValviNixLists = ValviNixLists()
        Dim TempCmd As OleDbCommand
        Dim TempNum As Integer
        ' Adds each post table's count of this author's undeleted posts. ExecuteScalar returns an
        ' Object, which late binding adds to the running total.
        For Number = 0 To MyLists.Count - 1
            MyList = MyLists.Item(Number)
            TempCmd = New OleDbCommand("Select Count(PostID) From [" & MyList.ValviNixName & "] Where PostAuthor=? And IsDel=0", Conn)
            TempCmd.Parameters.Add(New OleDbParameter("@PostAuthor", UserName & ""))
            TempNum = TempNum + TempCmd.ExecuteScalar()
        Next
        TempCmd.Dispose()

        Return TempNum
    End Function

    ''' <summary>
    ''' Builds one script block that sets img2's width to i/C1 of 400 pixels, sets txt2 to UpMsg
    ''' followed by the percentage with four decimals, and sets UpMsg2 as img2's title. / is
    ''' floating division, so i 50 and C1 200 give width 100 and text "25.0000".
    ''' </summary>
    Private Function Script(ByVal i As Integer, ByVal C1 As Integer, ByVal UpMsg As String, ByVal UpMsg2 As String) As String
        Dim Temp As String
        Temp = "<script>document.getElementById('img2').width=" & Fix((i / C1) * 400) & ";" & vbCrLf
        Temp = Temp & "txt2.innerHTML=""" & ScriptText(UpMsg) & FormatNumber((i / C1) * 100, 4, TriState.True) & """;" & vbCrLf
        Temp = Temp & "document.getElementById('img2').title=""" & ScriptText(UpMsg2) & """;</script>" & vbCrLf

        Return Temp
    End Function

    ''' <summary>
    ''' Escapes a value for a double-quoted JavaScript string inside a script block. Backslashes
    ''' come first so the later escapes are not doubled. Quotes and line breaks are escaped so the
    ''' literal stays intact. &lt; and &gt; become \x3c and \x3e so text such as "&lt;/script&gt;"
    ''' cannot end the block. U+2028 and U+2029 are escaped because older JavaScript treats them as
    ''' line terminators. It does no HTML encoding, and Nothing gives "".
    ''' </summary>
    Private Function ScriptText(ByVal Value As String) As String
        If Value Is Nothing Then Return ""
        Return Value.Replace("\", "\\").Replace("""", "\""").Replace("'", "\'") _
            .Replace(vbCr, "\r").Replace(vbLf, "\n").Replace("<", "\x3c").Replace(">", "\x3e") _
            .Replace(ChrW(&H2028), "\u2028").Replace(ChrW(&H2029), "\u2029")
    End Function

#End Region

#Region "Menu"
    ''' <summary>
    ''' Reads every menu row when ClassOrders is 0, or only that class otherwise. Sorting by class,
    ''' depth and position puts a class's depth-0 row ahead of its items.
    ''' </summary>
    Public Function ValviNixMenuList(ByVal ClassOrders As Byte) As ValviNixMenus Implements IIxneTroData.ValviNixMenuList
        Dim MyMenu As ValviNixMenu
        Dim MyMenus As New ValviNixMenus

        Dim TempCmd As OleDbCommand
        Dim TempReader As OleDbDataReader
        Dim SqlStr As String
        If ClassOrders = 0 Then
            SqlStr = "Select MenuID,MenuName,MenuUrl,ClassOrders,MenuOrders,MenuDepth,MenuKey,IsShow From [ValviNixMenu] Order By ClassOrders,MenuDepth,MenuOrders"
        Else
            SqlStr = "Select MenuID,MenuName,MenuUrl,ClassOrders," _
                & "MenuOrders,MenuDepth,MenuKey,IsShow From [ValviNixMenu] " _
                & "Where ClassOrders=" & CType(ClassOrders, String) _
                & " Order By ClassOrders,MenuDepth,MenuOrders"
        End If
        TempCmd = New OleDbCommand(SqlStr, ForumConfig.Conn)
        TempReader = TempCmd.ExecuteReader
        While TempReader.Read
            MyMenu = New ValviNixMenu
            ' Typed reader getters do not convert, so the stored column types must match: GetByte
            ' for ClassOrders, MenuOrders, MenuDepth and IsShow, and GetInt16 for MenuKey.
            ' Otherwise they throw InvalidCastException.
            MyMenu.MenuID = TempReader.GetInt32(0)
            MyMenu.MenuName = TempReader.GetString(1)
            ' A Null MenuUrl leaves the property at its default.
            If Not TempReader.IsDBNull(2) Then
                MyMenu.MenuUrl = TempReader.GetString(2)
            End If
            MyMenu.ClassOrders = TempReader.GetByte(3)
            MyMenu.MenuOrders = TempReader.GetByte(4)
            MyMenu.MenuDepth = TempReader.GetByte(5)
            MyMenu.MenuKey = TempReader.GetInt16(6)
            MyMenu.IsShow = TempReader.GetByte(7)
            MyMenus.Add(MyMenu)
        End While
        TempReader.Close()
        TempCmd.Dispose()

        Return MyMenus
    End Function

    ''' <summary>
    ''' Returns only depth-0 rows, ordered by class, mapped field by field as in ValviNixMenuList.
    ''' </summary>
    Public Function ValviNixMenuClassList() As ValviNixMenus Implements IIxneTroData.ValviNixMenuClassList
        Dim MyMenu As ValviNixMenu
        Dim MyMenus As New ValviNixMenus

        Dim TempCmd As OleDbCommand
        Dim TempReader As OleDbDataReader
        Dim SqlStr As String = "Select MenuID,MenuName,MenuUrl,ClassOrders," _
                    & "MenuOrders,MenuDepth,MenuKey,IsShow From [ValviNixMenu] " _
                    & "Where MenuDepth=0 Order By ClassOrders"
        TempCmd = New OleDbCommand(SqlStr, ForumConfig.Conn)
        TempReader = TempCmd.ExecuteReader
        While TempReader.Read
            MyMenu = New ValviNixMenu
            MyMenu.MenuID = TempReader.GetInt32(0)
            MyMenu.MenuName = TempReader.GetString(1)
            If Not TempReader.IsDBNull(2) Then
                MyMenu.MenuUrl = TempReader.GetString(2)
            End If
            MyMenu.ClassOrders = TempReader.GetByte(3)
            MyMenu.MenuOrders = TempReader.GetByte(4)
            MyMenu.MenuDepth = TempReader.GetByte(5)
            MyMenu.MenuKey = TempReader.GetInt16(6)
            MyMenu.IsShow = TempReader.GetByte(7)
            MyMenus.Add(MyMenu)
        End While
        TempReader.Close()
        TempCmd.Dispose()
        Return MyMenus
    End Function

    ''' <summary>
    ''' Action 0 inserts a new row and derives its placement. Any other Action updates name, URL,
    ''' key and visibility of the row with the given MenuID, leaving its class, position and depth
    ''' unchanged. Returns True once the command has run.
    ''' </summary>
    Public Function ValviNixAddMenu(ByVal Action As Byte, ByVal ValviNixMenu As ValviNixMenu) As Boolean Implements IIxneTroData.ValviNixAddMenu
        Dim TempCmd As OleDbCommand
        Dim SqlStr As String
        If Action = 0 Then
            ' A ClassOrders above 0 adds an item to that class: its depth is one more than the
            ' class's row at MenuOrders 0, and its position follows the highest. With depth 0 and
            ' a highest MenuOrders of 4, the new row gets depth 1 and MenuOrders 5. The Byte
            ' conversion throws OverflowException past 255.
            If ValviNixMenu.ClassOrders > 0 Then
                SqlStr = "Select MenuDepth From [ValviNixMenu] " _
                    + "Where ClassOrders=" + CType(ValviNixMenu.ClassOrders, String) _
                    + " And MenuOrders=0"
                TempCmd = New OleDbCommand(SqlStr, ForumConfig.Conn)
                ValviNixMenu.MenuDepth = CType(TempCmd.ExecuteScalar + 1, Byte)

                SqlStr = "Select Max(MenuOrders) From [ValviNixMenu] " _
                    + "Where ClassOrders=" + CType(ValviNixMenu.ClassOrders, String)
                TempCmd = New OleDbCommand(SqlStr, ForumConfig.Conn)
                ValviNixMenu.MenuOrders = CType(TempCmd.ExecuteScalar + 1, Byte)
            Else
                ' Otherwise a new class is started, numbered one above the highest, or 1 when Max
                ' returns Null for an empty table; MenuOrders and MenuDepth are inserted as the
                ' caller set them.
                SqlStr = "Select Max(ClassOrders) From [ValviNixMenu]"
                TempCmd = New OleDbCommand(SqlStr, ForumConfig.Conn)
                If IsDBNull(TempCmd.ExecuteScalar) Then
                    ValviNixMenu.ClassOrders = 1
                Else
                    ' The same query runs a second time to read the value after the Null check.
                    ValviNixMenu.ClassOrders = TempCmd.ExecuteScalar + 1
                End If
            End If

            ' Name and URL are bound to the two ? placeholders in order; the numeric fields are
            ' concatenated into the statement.
            SqlStr = "Insert Into [ValviNixMenu] (MenuName,MenuUrl,ClassOrders," _
            + "MenuOrders,MenuDepth,MenuKey,IsShow) Values (?,?," _
            + CType(ValviNixMenu.ClassOrders, String) + "," _
            + CType(ValviNixMenu.MenuOrders, String) + "," _
            + CType(ValviNixMenu.MenuDepth, String) + "," _
            + CType(ValviNixMenu.MenuKey, String) + "," _
            + CType(ValviNixMenu.IsShow, String) + ")"

            TempCmd = New OleDbCommand(SqlStr, ForumConfig.Conn)
            TempCmd.Parameters.Add(New OleDbParameter("@MenuName", ValviNixMenu.MenuName & ""))
            TempCmd.Parameters.Add(New OleDbParameter("@MenuUrl", ValviNixMenu.MenuUrl & ""))
            TempCmd.ExecuteNonQuery()
        Else
            SqlStr = "Update [ValviNixMenu] Set MenuName=?" _
                + ",MenuUrl=?" _
                + ",MenuKey=" + CType(ValviNixMenu.MenuKey, String) _
                + ",IsShow=" + CType(ValviNixMenu.IsShow, String) _
                + " Where MenuID=" + CType(ValviNixMenu.MenuID, String)
            TempCmd = New OleDbCommand(SqlStr, ForumConfig.Conn)
            TempCmd.Parameters.Add(New OleDbParameter("@MenuName", ValviNixMenu.MenuName & ""))
            TempCmd.Parameters.Add(New OleDbParameter("@MenuUrl", ValviNixMenu.MenuUrl & ""))
            TempCmd.ExecuteNonQuery()
        End If
        TempCmd.Dispose()

        Return True
    End Function

#End Region

End Class
End Namespace
