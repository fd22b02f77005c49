' Runs bulk deletes and moves of forum content, and manages the set of post tables that hold
' posts, all through the one OleDb connection in ValviNixCheck.ForumConfig.Conn. Posts are spread
' over several post tables listed by ValviNixLists(), so each bulk action loops over every listed
' table and then updates the topic table, the recommendation table ValviNixBest and the upload
' table. A topic row records in its PostTable column which post table holds its thread, so
' thread-level work first reads TopicID and PostTable, acts on RootID in that table, and only then
' changes the topic rows. Adding a post table inserts its list row, creates the table and its
' indexes, and reloads the cached list; setting the default table rewrites the IsDefault flags and
' the site settings, then clears or reloads the cached copies. Two shared helpers bind positional
' text parameters and bracket-quote table names for every statement here.
Imports System.Data.OleDb
Imports IxneTro.Components

Namespace Data

Partial Public Class IxneTroData
    Implements IIxneTroData

#Region "批量处理"

    '公共函数

    '作用：批量处理
    '参数：Action:==1批量删除帖子，==2删除无回复主题，==3删除用户的帖子，==4删除长时间未登录用户
    '参数：Value:天数或用户名
    '参数：ForumID:所属论坛
    '返回值：0表示成功，1表示用户不存在，2表示用户为管理组成员
    Public Function ValviNix_AllDel(ByVal Action As Byte, ByVal ForumID As Integer, ByVal Value As String, ByVal UserMoney As Integer, ByVal UserExperience As Integer) As Integer Implements IIxneTroData.ValviNix_AllDel
        ' Result code: 1 for an unknown user and 2 for a protected group, both only in Action 3;
        ' it stays 0 otherwise, including for an Action outside 1 to 4, since there is no Case
        ' Else.
        Dim TempInteger As Integer = 0

        Dim TempI As Integer
        Dim TempJ As Integer
        Dim TempK As Integer
        Dim TempValviNixList As IxneTro.Components.ValviNixList
        ' The post-table list is read once here, so every loop in this call walks the same set of
        ' tables.
        Dim TempValviNixLists As IxneTro.Components.ValviNixLists = ValviNixLists()
        Dim TempCommand As OleDbCommand
        Dim TempCommandText As String
        ' Appended to Where clauses to limit a statement to one forum; an empty string leaves all
        ' forums in scope.
        Dim TempForumString As String '所处论坛的一个字符串组合
        Select Case Action
            '批量删除
            Case 1
                ' ForumID 0 means all forums; any other value, even a negative one, becomes a
                ' ForumID filter here and in Action 2, while Action 3 filters only when ForumID is
                ' greater than 0.
                If ForumID <> 0 Then
                    TempForumString = " And ForumID=" + ForumID.ToString
                Else
                    TempForumString = ""
                End If

                '删除帖子
                For TempI = 0 To TempValviNixLists.Count - 1
                    TempValviNixList = CType(TempValviNixLists.Item(TempI), ValviNixList)
                    ' CInt(Value) turns the day count into a number, so a non-numeric Value throws
                    ' before any SQL runs. Datediff counts day boundaries: with Value "30", a post
                    ' 31 days old gives 31 > 30 and is deleted, while one exactly 30 days old is
                    ' kept.
                    TempCommandText = "Delete From " + QuoteTableName(TempValviNixList.ValviNixName) + " Where Datediff('d',PublicTime,Now())>" + CStr(CInt(Value)) + TempForumString
                    TempCommand = New OleDbCommand(TempCommandText, ValviNixCheck.ForumConfig.Conn)
                    TempCommand.ExecuteNonQuery()
                Next

                '删除主题
                TempCommandText = "Delete From [ValviNixTopic] Where Datediff('d',PublicTime,Now())>" + CStr(CInt(Value)) + TempForumString
                ' Topic rows are tested against their own PublicTime, so rows are chosen table by
                ' table rather than thread by thread.
                TempCommand = New OleDbCommand(TempCommandText, ValviNixCheck.ForumConfig.Conn)
                TempCommand.ExecuteNonQuery()

                '删除推荐中的信息
                TempCommandText = "Delete From [ValviNixBest] Where Datediff('d',PublicTime,Now())>" + CStr(CInt(Value)) + TempForumString
                ' Recommendation rows likewise use their own PublicTime and the same forum filter.
                TempCommand = New OleDbCommand(TempCommandText, ValviNixCheck.ForumConfig.Conn)
                TempCommand.ExecuteNonQuery()
            Case 2
                '删除指定天数前的无回复主题
                If ForumID <> 0 Then
                    TempForumString = " And ForumID=" + ForumID.ToString
                Else
                    TempForumString = ""
                End If

                '删除部分
                Dim RootIDDS As New DataSet()
                ' Picks old topics with ReplyCount 0. Column 0 is TopicID and column 1 is
                ' PostTable, and the loop below reads them by position.
                TempCommandText = "Select TopicID,PostTable From [ValviNixTopic] Where Datediff('d',PublicTime,Now())>" + CStr(CInt(Value)) + " And ReplyCount=0" + TempForumString
                Dim RootIDDataAdapter As New OleDbDataAdapter(TempCommandText, ValviNixCheck.ForumConfig.Conn)
                RootIDDataAdapter.Fill(RootIDDS, "TempTable")
                RootIDDataAdapter.Dispose()

                ' For each picked topic, clears its posts from the post table it names and its
                ' recommendation rows. This must come before the topic delete, because the topic
                ' row is the only record of which table holds the thread.
                For TempI = 0 To RootIDDS.Tables("TempTable").Rows.Count - 1
                    TempCommandText = "Delete From " & QuoteTableName(RootIDDS.Tables("TempTable").Rows(TempI).Item(1)) & " Where RootID=" & RootIDDS.Tables("TempTable").Rows(TempI).Item(0)
                    TempCommand = New OleDbCommand(TempCommandText, ValviNixCheck.ForumConfig.Conn)
                    TempCommand.ExecuteNonQuery()

                    TempCommandText = "Delete From [ValviNixBest] Where RootID=" & RootIDDS.Tables("TempTable").Rows(TempI).Item(0)
                    TempCommand = New OleDbCommand(TempCommandText, ValviNixCheck.ForumConfig.Conn)
                    TempCommand.ExecuteNonQuery()
                Next

                ' Repeats the selection condition, so the topic rows removed are those whose posts
                ' were just cleared.
                TempCommandText = "Delete From [ValviNixTopic] Where Datediff('d',PublicTime,Now())>" + CStr(CInt(Value)) + " And ReplyCount=0" + TempForumString
                TempCommand = New OleDbCommand(TempCommandText, ValviNixCheck.ForumConfig.Conn)
                TempCommand.ExecuteNonQuery()

                '清除资源
                RootIDDS.Clear()
                RootIDDS.Dispose()
            Case 3
                '删除用户的帖子
                If ForumID > 0 Then
                    TempForumString = " And ForumID=" + ForumID.ToString
                Else
                    TempForumString = ""
                End If

                ' Looks up the user's group first, because the group decides whether anything is
                ' deleted.
                TempCommandText = "Select UserGroupID From [ValviNixUser] Where UserName=?"
                TempCommand = New OleDbCommand(TempCommandText, ValviNixCheck.ForumConfig.Conn)
                AddTextParameter(TempCommand, Value)
                Dim TempUserGroupID As Integer
                ' ExecuteScalar gives Nothing when no user matches, and CType(Nothing, Integer) is
                ' 0, so an unknown name leads to result 1.
                TempUserGroupID = CType(TempCommand.ExecuteScalar(), Integer)

                If TempUserGroupID = 0 Then
                    TempInteger = 1
                ElseIf TempUserGroupID = 1 Or TempUserGroupID = 2 Or TempUserGroupID = 3 Then
                    TempInteger = 2
                Else
                    Dim TotalNum As Integer = 0

                    ' In each post table, the user's posts are counted before they are deleted;
                    ' TotalNum collects the counts for the penalty applied at the end.
                    For TempI = 0 To TempValviNixLists.Count - 1
                        TempValviNixList = CType(TempValviNixLists.Item(TempI), ValviNixList)
                        TempCommandText = "Select Count(*) From " + QuoteTableName(TempValviNixList.ValviNixName) + " Where PostAuthor=?" + TempForumString
                        TempCommand = New OleDbCommand(TempCommandText, ValviNixCheck.ForumConfig.Conn)
                        AddTextParameter(TempCommand, Value)
                        TotalNum = TotalNum + CType(TempCommand.ExecuteScalar(), Integer)

                        '删除该用户的所有帖子
                        TempCommandText = "Delete From " + QuoteTableName(TempValviNixList.ValviNixName) + " Where PostAuthor=?" + TempForumString
                        TempCommand = New OleDbCommand(TempCommandText, ValviNixCheck.ForumConfig.Conn)
                        AddTextParameter(TempCommand, Value)
                        TempCommand.ExecuteNonQuery()
                    Next

                    '删除推荐中的信息
                    TempCommandText = "Delete From [ValviNixBest] Where Author=?" + TempForumString
                    TempCommand = New OleDbCommand(TempCommandText, ValviNixCheck.ForumConfig.Conn)
                    AddTextParameter(TempCommand, Value)
                    TempCommand.ExecuteNonQuery()

                    '删除上传文件总表中的记录
                    TempCommandText = "Delete From [ValviNixUpFile] Where UserName=?" + TempForumString
                    TempCommand = New OleDbCommand(TempCommandText, ValviNixCheck.ForumConfig.Conn)
                    AddTextParameter(TempCommand, Value)
                    TempCommand.ExecuteNonQuery()

                    '删除用户帖子记录
                    TempCommandText = "Select TopicID,PostTable From [ValviNixTopic] Where TopicAuthor=?" + TempForumString
                    TempCommand = New OleDbCommand(TempCommandText, ValviNixCheck.ForumConfig.Conn)
                    AddTextParameter(TempCommand, Value)
                    Dim RootIDDS As New DataSet()
                    Dim RootIDDataAdapter As New OleDbDataAdapter(TempCommand)
                    RootIDDataAdapter.Fill(RootIDDS, "TempTable")
                    RootIDDataAdapter.Dispose()

                    '删除部分
                    For TempI = 0 To RootIDDS.Tables("TempTable").Rows.Count - 1
                        ' Item(1) names the post table and Item(0) is the TopicID that those posts
                        ' hold as RootID.
                        TempCommandText = "Delete From " & QuoteTableName(RootIDDS.Tables("TempTable").Rows(TempI).Item(1)) & " Where RootID=" & RootIDDS.Tables("TempTable").Rows(TempI).Item(0)
                        TempCommand = New OleDbCommand(TempCommandText, ValviNixCheck.ForumConfig.Conn)
                        TempCommand.ExecuteNonQuery()

                        TempCommandText = "Delete From [ValviNixBest] Where RootID=" & RootIDDS.Tables("TempTable").Rows(TempI).Item(0)
                        TempCommand = New OleDbCommand(TempCommandText, ValviNixCheck.ForumConfig.Conn)
                        TempCommand.ExecuteNonQuery()
                    Next

                    '清除资源
                    RootIDDS.Clear()
                    RootIDDS.Dispose()

                    '删除主题
                    TempCommandText = "Delete From [ValviNixTopic] Where TopicAuthor=?" + TempForumString
                    ' Topic rows are removed after their threads, since the PostTable values were
                    ' needed first.
                    TempCommand = New OleDbCommand(TempCommandText, ValviNixCheck.ForumConfig.Conn)
                    AddTextParameter(TempCommand, Value)
                    TempCommand.ExecuteNonQuery()

                    '修改该用户的资料
                    TempCommandText = "Update [ValviNixUser] Set UserTopicNum=UserTopicNum - " + TotalNum.ToString + _
                    ",UserMoney=UserMoney - " + (TotalNum * UserMoney).ToString + _
                    ",UserExperience=UserExperience - " + (TotalNum * UserExperience).ToString + _
                     " Where UserName=?"

                    ' Applies the penalty from TotalNum, which counts only posts whose PostAuthor
                    ' is this user. For example, 12 posts with UserMoney 5 and UserExperience 2
                    ' subtract 12 topics, 60 money and 24 experience. Replies by others removed
                    ' with the user's threads are not counted here.
                    TempCommand = New OleDbCommand(TempCommandText, ValviNixCheck.ForumConfig.Conn)
                    AddTextParameter(TempCommand, Value)
                    TempCommand.ExecuteNonQuery()
                    TempInteger = 0
                End If
            Case 4
                Dim UserNameDS As New DataSet()
                ' Selects users whose last login is more than Value days ago; column 0 is UserName
                ' and column 1 is UserGroupID. ForumID is not used in this action.
                TempCommandText = "Select UserName,UserGroupID From [ValviNixUser] Where Datediff('d',UserLastLogin,Now())>" + CStr(CInt(Value))
                Dim UserNameDataAdapter As New OleDbDataAdapter(TempCommandText, ValviNixCheck.ForumConfig.Conn)
                UserNameDataAdapter.Fill(UserNameDS, "TempTable")

                '删除长时间未登录用户的所有数据
                For TempI = 0 To UserNameDS.Tables("TempTable").Rows.Count - 1
                    ' Only users whose group ID is above 3 are removed; the protected groups 1 to
                    ' 3, and 0 or below, are skipped.
                    If UserNameDS.Tables("TempTable").Rows(TempI).Item(1) > 3 Then
                        ' Deletes the user's posts in every post table, with no forum filter.
                        For TempK = 0 To TempValviNixLists.Count - 1
                            TempValviNixList = CType(TempValviNixLists.Item(TempK), ValviNixList)
                            TempCommandText = "Delete From " + QuoteTableName(TempValviNixList.ValviNixName) + " Where PostAuthor=?"
                            TempCommand = New OleDbCommand(TempCommandText, ValviNixCheck.ForumConfig.Conn)
                            AddTextParameter(TempCommand, UserNameDS.Tables("TempTable").Rows(TempI).Item(0))
                            TempCommand.ExecuteNonQuery()
                        Next

                        '删除上传文件总表中的记录
                        TempCommandText = "Delete From [ValviNixUpFile] Where UserName=?"
                        TempCommand = New OleDbCommand(TempCommandText, ValviNixCheck.ForumConfig.Conn)
                        AddTextParameter(TempCommand, UserNameDS.Tables("TempTable").Rows(TempI).Item(0))
                        TempCommand.ExecuteNonQuery()

                        '删除用户帖子记录
                        TempCommandText = "Select TopicID,PostTable From [ValviNixTopic] Where TopicAuthor=?"
                        TempCommand = New OleDbCommand(TempCommandText, ValviNixCheck.ForumConfig.Conn)
                        AddTextParameter(TempCommand, UserNameDS.Tables("TempTable").Rows(TempI).Item(0))
                        ' One TempTopicTable is reused for each user. Fill adds rows to an
                        ' existing table, so it is cleared first; otherwise the previous user's
                        ' topics would be processed again.
                        If Not UserNameDS.Tables("TempTopicTable") Is Nothing Then
                            UserNameDS.Tables("TempTopicTable").Clear()
                        End If
                        Dim TopicDataAdapter As New OleDbDataAdapter(TempCommand)
                        TopicDataAdapter.Fill(UserNameDS, "TempTopicTable")
                        TopicDataAdapter.Dispose()

                        ' Clears each of the user's threads from the post table it names, then its
                        ' recommendation rows, before the topic rows are deleted.
                        For TempJ = 0 To UserNameDS.Tables("TempTopicTable").Rows.Count - 1
                            TempCommandText = "Delete From " & QuoteTableName(UserNameDS.Tables("TempTopicTable").Rows(TempJ).Item(1)) & " Where RootID=" & UserNameDS.Tables("TempTopicTable").Rows(TempJ).Item(0)
                            TempCommand = New OleDbCommand(TempCommandText, ValviNixCheck.ForumConfig.Conn)
                            TempCommand.ExecuteNonQuery()

                            TempCommandText = "Delete From [ValviNixBest] Where RootID=" & UserNameDS.Tables("TempTopicTable").Rows(TempJ).Item(0)
                            TempCommand = New OleDbCommand(TempCommandText, ValviNixCheck.ForumConfig.Conn)
                            TempCommand.ExecuteNonQuery()
                        Next

                        '删除主题
                        TempCommandText = "Delete From [ValviNixTopic] Where TopicAuthor=?"
                        TempCommand = New OleDbCommand(TempCommandText, ValviNixCheck.ForumConfig.Conn)
                        AddTextParameter(TempCommand, UserNameDS.Tables("TempTable").Rows(TempI).Item(0))
                        TempCommand.ExecuteNonQuery()

                        ' Friend entries, friend groups and finally the user row are removed, so
                        ' the user record is the last thing to go.
                        TempCommandText = "Delete From [ValviNixFriend] Where UserName=?"
                        TempCommand = New OleDbCommand(TempCommandText, ValviNixCheck.ForumConfig.Conn)
                        AddTextParameter(TempCommand, UserNameDS.Tables("TempTable").Rows(TempI).Item(0))
                        TempCommand.ExecuteNonQuery()
                        TempCommandText = "Delete From [ValviNixFriendGroup] Where UserName=?"
                        TempCommand = New OleDbCommand(TempCommandText, ValviNixCheck.ForumConfig.Conn)
                        AddTextParameter(TempCommand, UserNameDS.Tables("TempTable").Rows(TempI).Item(0))
                        TempCommand.ExecuteNonQuery()
                        TempCommandText = "Delete From [ValviNixUser] Where UserName=?"
                        TempCommand = New OleDbCommand(TempCommandText, ValviNixCheck.ForumConfig.Conn)
                        AddTextParameter(TempCommand, UserNameDS.Tables("TempTable").Rows(TempI).Item(0))
                        TempCommand.ExecuteNonQuery()
                    End If
                Next
                ' The adapter is kept until after the loop and disposed here.
                UserNameDataAdapter.Dispose()

                '清除资源
                UserNameDS.Clear()
                UserNameDS.Dispose()

                TempInteger = 0
        End Select
        ' The guard covers an Action outside 1 to 4, where no command was ever created.
        If TempCommand IsNot Nothing Then TempCommand.Dispose()
        Return TempInteger
    End Function
    '公共函数

    '作用：批量移动/转移 
    '参数：Action:==1批量移动帖子，其他值批量转移用户的帖子
    '参数：OldForumID:原始论坛ID
    '参数：NewForumID:所属论坛ID
    '参数：Value:天数或用户名

    '返回值：0表示成功，1表示用户不存在
    Public Function ValviNix_AllMove(ByVal Action As Byte, ByVal OldForumID As Integer, ByVal NewForumID As Integer, ByVal Value As String) As Integer Implements IIxneTroData.ValviNix_AllMove
        ' Returns 1 only when the user named in Value is not found; otherwise it returns 0.
        Dim TempInteger As Integer = 0

        Dim TempI As Integer
        Dim TempValviNixList As IxneTro.Components.ValviNixList
        Dim TempValviNixLists As IxneTro.Components.ValviNixLists = ValviNixLists()
        Dim TempCommand As OleDbCommand
        Select Case Action
            '批量移动
            Case 1
                '移动帖子
                For TempI = 0 To TempValviNixLists.Count - 1
                    TempValviNixList = CType(TempValviNixLists.Item(TempI), ValviNixList)
                    ' Action 1 moves posts older than Value days from OldForumID to NewForumID in
                    ' every post table. With Value "7", a post 8 days old moves and a post 7 days
                    ' old stays.
                    TempCommand = New OleDbCommand("Update " + QuoteTableName(TempValviNixList.ValviNixName) + " Set ForumID=" + NewForumID.ToString + " Where ForumID=" + OldForumID.ToString + " And Datediff('d',PublicTime,Now())>" + CStr(CInt(Value)), ValviNixCheck.ForumConfig.Conn)
                    TempCommand.ExecuteNonQuery()
                Next
                '移动主题
                TempCommand = New OleDbCommand("Update [ValviNixTopic] Set ForumID=" + NewForumID.ToString + " Where ForumID=" + OldForumID.ToString + " And Datediff('d',PublicTime,Now())>" + CStr(CInt(Value)), ValviNixCheck.ForumConfig.Conn)
                ' Topic rows are filtered by their own PublicTime, independently of their posts.
                TempCommand.ExecuteNonQuery()
                '移动上传文件
                TempCommand = New OleDbCommand("Update [ValviNixUpFile] Set ForumID=" + NewForumID.ToString + " Where ForumID=" + OldForumID.ToString + " And Datediff('d',UpLoadTime,Now())>" + CStr(CInt(Value)), ValviNixCheck.ForumConfig.Conn)
                ' Uploads are aged by UpLoadTime rather than PublicTime.
                TempCommand.ExecuteNonQuery()

                '移动推荐中的信息
                TempCommand = New OleDbCommand("Update [ValviNixBest] Set ForumID=" + NewForumID.ToString + " Where ForumID=" + OldForumID.ToString + " And Datediff('d',PublicTime,Now())>" + CStr(CInt(Value)), ValviNixCheck.ForumConfig.Conn)
                ' Recommendation rows follow the same age and forum rule.
                TempCommand.ExecuteNonQuery()
            ' Every Action other than 1 moves one user's content, and Value holds that user's name
            ' rather than a day count.
            Case Else
                '转移
                TempCommand = New OleDbCommand("Select UserID From [ValviNixUser] Where UserName=?", ValviNixCheck.ForumConfig.Conn)
                AddTextParameter(TempCommand, Value)
                ' A missing user makes ExecuteScalar return Nothing, which converts to 0 and gives
                ' result 1 with nothing moved.
                Dim TempUserID As Integer = CType(TempCommand.ExecuteScalar(), Integer)
                If TempUserID = 0 Then
                    TempInteger = 1
                Else
                    '移动帖子
                    For TempI = 0 To TempValviNixLists.Count - 1
                        TempValviNixList = CType(TempValviNixLists.Item(TempI), ValviNixList)
                        ' Moves only this user's posts in OldForumID; replies in the user's
                        ' threads by others are moved by the RootID loop below.
                        TempCommand = New OleDbCommand("Update " + QuoteTableName(TempValviNixList.ValviNixName) + " Set ForumID=" + NewForumID.ToString + " Where ForumID=" + OldForumID.ToString + " And PostAuthor=?", ValviNixCheck.ForumConfig.Conn)
                        AddTextParameter(TempCommand, Value)
                        TempCommand.ExecuteNonQuery()
                    Next

                    ' The user's topics in OldForumID must be read before the topic Update below,
                    ' because after that Update their ForumID no longer matches.
                    Dim RootIDDS As New DataSet()
                    '获取根帖ID和寻址表名称
                    TempCommand = New OleDbCommand("Select TopicID,PostTable From [ValviNixTopic] Where ForumID=" + OldForumID.ToString + " And TopicAuthor=?", ValviNixCheck.ForumConfig.Conn)
                    AddTextParameter(TempCommand, Value)
                    Dim RootIDDataAdapter As New OleDbDataAdapter(TempCommand)
                    RootIDDataAdapter.Fill(RootIDDS, "TempTable")
                    RootIDDataAdapter.Dispose()

                    '移动根帖ForumID
                    For TempI = 0 To RootIDDS.Tables("TempTable").Rows.Count - 1
                        ' Moves every post of the thread, by any author, to NewForumID through its
                        ' RootID, in the table the topic names.
                        TempCommand = New OleDbCommand("Update " & QuoteTableName(RootIDDS.Tables("TempTable").Rows(TempI).Item(1)) & " Set ForumID=" & NewForumID & " Where RootID=" & RootIDDS.Tables("TempTable").Rows(TempI).Item(0), ValviNixCheck.ForumConfig.Conn)
                        TempCommand.ExecuteNonQuery()

                        '修改推荐中的信息
                        TempCommand = New OleDbCommand("Update [ValviNixBest] Set ForumID=" & NewForumID & " Where RootID=" & RootIDDS.Tables("TempTable").Rows(TempI).Item(0), ValviNixCheck.ForumConfig.Conn)
                        ' Recommendation rows for the thread are moved by RootID, whoever authored
                        ' them.
                        TempCommand.ExecuteNonQuery()

                    Next

                    '移动主题
                    TempCommand = New OleDbCommand("Update [ValviNixTopic] Set ForumID=" + NewForumID.ToString + " Where ForumID=" + OldForumID.ToString + " And TopicAuthor=?", ValviNixCheck.ForumConfig.Conn)
                    AddTextParameter(TempCommand, Value)
                    ' The topic rows themselves move only after their threads have been handled.
                    TempCommand.ExecuteNonQuery()
                    '移动上传文件
                    TempCommand = New OleDbCommand("Update [ValviNixUpFile] Set ForumID=" + NewForumID.ToString + " Where ForumID=" + OldForumID.ToString + " And UserName=?", ValviNixCheck.ForumConfig.Conn)
                    AddTextParameter(TempCommand, Value)
                    TempCommand.ExecuteNonQuery()

                    '修改推荐中的信息
                    TempCommand = New OleDbCommand("Update [ValviNixBest] Set ForumID=" + NewForumID.ToString + " Where ForumID=" + OldForumID.ToString + " And Author=?", ValviNixCheck.ForumConfig.Conn)
                    AddTextParameter(TempCommand, Value)
                    ' Catches recommendation rows credited to the user by Author that were not
                    ' reached through the user's own threads.
                    TempCommand.ExecuteNonQuery()

                    '清除资源
                    RootIDDS.Clear()
                    RootIDDS.Dispose()

                    TempInteger = 0
                End If
        End Select
        ' Both branches assign TempCommand before reaching here, so it is never Nothing at this
        ' point.
        TempCommand.Dispose()
        Return TempInteger
    End Function

    '为命令添加一个文本参数
    Private Shared Sub AddTextParameter(ByVal Command As OleDbCommand, ByVal Value As Object)
        ' Nothing becomes an empty string so the parameter always has a value. Value is an Object,
        ' so a DataRow item can be passed in directly.
        If Value Is Nothing Then Value = ""
        ' OleDb binds "?" markers by position and ignores the name, so parameters must be added in
        ' the same order as the markers in the SQL.
        Command.Parameters.AddWithValue("?", Value)
    End Sub

    '为表名加上方括号
    Private Shared Function QuoteTableName(ByVal Name As Object) As String
        ' Wraps a name in brackets and doubles any closing bracket inside it, so the name cannot
        ' end the quoted part early: "a]b" becomes "[a]]b]".
        Return "[" + Convert.ToString(Name).Replace("]", "]]") + "]"
    End Function

#End Region

#Region "管理论坛"

    '公共函数

    '作用：添加帖子数据表
    Public Function ValviNix_AddValviNix(ByVal ValviNixList As IxneTro.Components.ValviNixList) As Boolean Implements IIxneTroData.ValviNix_AddValviNix
        ' The list row starts with PostCount 0 and IsDefault 0. A new table becomes the default
        ' only through ValviNix_SetValviNixDefault.
        Dim TempCommandText As String = "Insert Into [ValviNixList] (ValviNixName,ValviNixReadMe,PostCount,IsDefault) Values (?,?,0,0)"
        ' Parameters are added in the order of the two markers: the name first, then the readme.
        Dim TempCommand As New OleDbCommand(TempCommandText, ValviNixCheck.ForumConfig.Conn)
        ' The list row is written before the table is created. Nothing runs in a transaction, so
        ' if a later statement throws, the earlier statements stay in effect and the exception
        ' reaches the caller.
        AddTextParameter(TempCommand, ValviNixList.ValviNixName)
        AddTextParameter(TempCommand, ValviNixList.ValviNixReadMe)
        TempCommand.ExecuteNonQuery()

        '创建新的帖子表
        TempCommandText = "CREATE TABLE [dbo]." + QuoteTableName(ValviNixList.ValviNixName) + " ([PostID] [int] IDENTITY (1, 1) NOT NULL CONSTRAINT PrimaryKey PRIMARY KEY," + _
  "[RootID] [int] Default 0 ," + _
  "[ParentID] [int] Default 0 ," + _
  "[ForumID] [int] NULL ," + _
  "[PostAuthor] [nvarchar] (50) NULL ," + _
  "[Topic] [nvarchar] (255) NULL ," + _
  "[Content] [ntext] NULL ," + _
  "[PublicTime] [smalldatetime] Default Now() ," + _
  "[Length] [int] Default 0 ," + _
  "[Orders] [int] Default 0 ," + _
  "[AuthorIP] [nvarchar] (20) NULL ," + _
  "[Expression] [nvarchar] (150) NULL ," + _
  "[IsSign] [bit] Default 0 ," + _
  "[IsEmail] [tinyint] Default 0 ," + _
  "[PostBuyUser] [ntext] NULL ," + _
  "[IsBest] [bit] Default 0 ," + _
  "[IsLocked] [tinyint] Default 0 ," + _
  "[IsPassed] [bit] Default 0 ," + _
  "[IsUpLoad] [tinyint] Default 0 ," + _
  "[IsDel] [tinyint] Default 0 ," + _
  "[UBBCodes] [nvarchar] (255) NULL ," + _
  "[Child] [int] Default 0 )"
        ' The new table's columns are the ones the bulk actions rely on: RootID links a post to
        ' its topic, and ForumID, PostAuthor and PublicTime drive the filters.
        TempCommand = New OleDbCommand(TempCommandText, ValviNixCheck.ForumConfig.Conn)
        TempCommand.ExecuteNonQuery()


        ' Index on PostID in descending order.
        TempCommandText = " CREATE  INDEX [PostIDByDesc] ON [dbo]." + QuoteTableName(ValviNixList.ValviNixName) + "([PostID] DESC ) ON [PRIMARY]"
        TempCommand = New OleDbCommand(TempCommandText, ValviNixCheck.ForumConfig.Conn)
        TempCommand.ExecuteNonQuery()

        ' RootID and ForumID together serve the thread-level deletes and moves that filter on
        ' RootID.
        TempCommandText = "CREATE  INDEX [ShowPost1] ON [dbo]." + QuoteTableName(ValviNixList.ValviNixName) + "([RootID], [ForumID]) ON [PRIMARY]"
        TempCommand = New OleDbCommand(TempCommandText, ValviNixCheck.ForumConfig.Conn)
        TempCommand.ExecuteNonQuery()

        ' RootID and Orders are indexed together for reading posts in a thread.
        TempCommandText = "CREATE  INDEX [Save1] ON [dbo]." + QuoteTableName(ValviNixList.ValviNixName) + "([RootID], [Orders]) ON [PRIMARY]"
        TempCommand = New OleDbCommand(TempCommandText, ValviNixCheck.ForumConfig.Conn)
        TempCommand.ExecuteNonQuery()

        ' A ForumID index serves the forum-filtered moves and deletes.
        TempCommandText = "CREATE  INDEX [ShowPost2] ON [dbo]." + QuoteTableName(ValviNixList.ValviNixName) + "([ForumID]) ON [PRIMARY]"
        TempCommand = New OleDbCommand(TempCommandText, ValviNixCheck.ForumConfig.Conn)
        TempCommand.ExecuteNonQuery()

        '缓存HDLabLists以加快访问速度
        Dim TempCache As System.Web.Caching.Cache = System.Web.HttpContext.Current.Cache
        ' Removing the cache entry and then calling ValviNixLists() reloads the list. The bulk
        ' operations loop over ValviNixLists(), so they include the new table at once.
        TempCache.Remove("ValviNixLists")
        ValviNixLists()

        ' Only the last command created is disposed here.
        TempCommand.Dispose()

        ' Always returns True; a failure reaches the caller as an exception instead.
        Return True
    End Function

    '公共函数

    '作用：设置默认帖子数据表
    Public Function ValviNix_SetValviNixDefault(ByVal ValviNixName As String) As Boolean Implements IIxneTroData.ValviNix_SetValviNixDefault
        ' All flags are cleared first so that at most the named table has IsDefault 1. If the name
        ' matches no row, no table is flagged, but IxneTroInfo still records the name.
        Dim TempCommandText As String = "Update [ValviNixList] Set IsDefault=0"
        Dim TempCommand As New OleDbCommand(TempCommandText, ValviNixCheck.ForumConfig.Conn)
        TempCommand.ExecuteNonQuery()
        TempCommandText = "Update [ValviNixList] Set IsDefault=1 Where ValviNixName=?"
        TempCommand = New OleDbCommand(TempCommandText, ValviNixCheck.ForumConfig.Conn)
        AddTextParameter(TempCommand, ValviNixName)
        TempCommand.ExecuteNonQuery()
        ' There is no Where clause, so every row of IxneTroInfo gets the name.
        TempCommandText = "Update [IxneTroInfo] Set DefaultTable=?"
        TempCommand = New OleDbCommand(TempCommandText, ValviNixCheck.ForumConfig.Conn)
        AddTextParameter(TempCommand, ValviNixName)
        TempCommand.ExecuteNonQuery()
        ' The database is updated before any cache is touched, so the reloads below read the new
        ' flags and the new default name.
        Dim TempCache As System.Web.Caching.Cache = System.Web.HttpContext.Current.Cache
        '缓存HDLabLists以加快访问速度
        TempCache.Remove("ValviNixLists")
        ' Drops and reloads the cached table list so its IsDefault values match the database.
        ValviNixLists()
        '缓存HDLab_BaseInfo以加快访问速度
        TempCache.Remove("ValviNix_BaseInfo")
        ' Drops and reloads the cached base info, which includes the DefaultTable just written.
        ValviNixBaseInfo()
        ' New topics take the default table from the cached site settings.
        TempCache.Remove("GetDefaultInfo")

        ' Only the last command created is disposed here.
        TempCommand.Dispose()

        ' Always returns True; database errors reach the caller as exceptions.
        Return True
    End Function

#End Region

End Class

End Namespace
