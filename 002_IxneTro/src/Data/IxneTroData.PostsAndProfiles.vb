Imports IxneTro.Components
Imports System.Data.OleDb
Imports System.Web

Namespace Data

    Partial Public Class IxneTroData
        Implements IIxneTroData

#Region "发贴和回贴"

        '保存帖子，除了投票贴的投票选项，其他均可用
        Public Function ValviNixSavePost(ByVal ValviNixPost As ValviNixPost, ByVal ValviNixVote As ValviNixVote) As ValviNixGoto Implements IIxneTroData.ValviNixSavePost
            ' Creates a topic row, its first post, and a vote row, then reads back the new IDs.
            ' For approved posts it also updates last-post info, forum and site counters, pinned
            ' lists, the author's topic count, and several cache entries. Attached uploads are
            ' linked at the end. The result carries TopicID, ReplyID and IsOk.
            Dim ValviNixReturn As New ValviNixGoto
            _SQLQuery = _SQLQuery + 1
            Dim SQLCommand As String
            Dim MyCommand As OleDbCommand
            ' OleDb binds ? markers by position. The four AddTextParameter calls below must stay
            ' in the order Title, TopicAuthor, Expression, PostTable. Numeric fields are
            ' concatenated directly into the statement.
            SQLCommand = "Insert Into [ValviNixTopic](Title,ForumID,ReplyCount,TopicAuthor,PublicTime,ReadCount,Expression,VoteCount,LastPostTime,PostTable,TopicType,TopicScore,IsTop,IsLocked,IsBest,IsVote,IsPassed,TopicMode) Values (?," & ValviNixPost.ForumID & ",0,?,Now(),0,?,0,Now(),?," & ValviNixPost.TopicType & ",0," & ValviNixPost.IsTop & "," & ValviNixPost.IsLocked & ",0," & ValviNixPost.IsVote & "," & ValviNixPost.IsPassed & "," & ValviNixPost.TopicMode & ")"
            MyCommand = New OleDbCommand(SQLCommand, ValviNixCheck.ForumConfig.Conn)
            AddTextParameter(MyCommand, ValviNixPost.Title)
            AddTextParameter(MyCommand, ValviNixPost.TopicAuthor)
            AddTextParameter(MyCommand, ValviNixPost.Expression)
            AddTextParameter(MyCommand, ValviNixPost.PostTable)
            MyCommand.ExecuteNonQuery()
            ' The new topic is taken to be this author's highest TopicID.
            SQLCommand = "Select Max(TopicID) From [ValviNixTopic] Where TopicAuthor=?"
            MyCommand = New OleDbCommand(SQLCommand, ValviNixCheck.ForumConfig.Conn)
            AddTextParameter(MyCommand, ValviNixPost.TopicAuthor)
            ValviNixReturn.TopicID = MyCommand.ExecuteScalar
            Dim SqlParams(15) As String
            ' PostTable is used here both as the bracketed table name and, above, as the value
            ' stored on the topic. RootID is the new TopicID and ParentID 0 marks the opening
            ' post. The ? order is author, title, content, IP, expression, UBB codes.
            SqlParams(0) = "Insert Into [" & ValviNixPost.PostTable & "] (RootID,ParentID,ForumID,PostAuthor,Topic,Content,PublicTime,Length,Orders,AuthorIP,Expression,IsSign,IsEmail,IsBest,IsLocked,IsPassed,IsUpLoad,UBBCodes) " & " Values (" & ValviNixReturn.TopicID & ",0," & ValviNixPost.ForumID & ",?,?,?,Now()," & ValviNixPost.Length & ",0,?,?," & ValviNixPost.IsSign & "," & ValviNixPost.IsEmail & "," & ValviNixPost.IsBest & "," & ValviNixPost.IsLocked & "," & ValviNixPost.IsPassed & "," & ValviNixPost.IsUpLoad & ",?)"
            MyCommand = New OleDbCommand(SqlParams(0), ValviNixCheck.ForumConfig.Conn)
            AddTextParameter(MyCommand, ValviNixPost.TopicAuthor)
            AddTextParameter(MyCommand, ValviNixPost.Title)
            AddTextParameter(MyCommand, ValviNixPost.Content)
            AddTextParameter(MyCommand, ValviNixPost.AuthorIP)
            AddTextParameter(MyCommand, ValviNixPost.Expression)
            AddTextParameter(MyCommand, ValviNixPost.UBBCodes)
            MyCommand.ExecuteNonQuery()
            ' ReplyID is the author's highest PostID in that post table.
            SqlParams(0) = "Select Max(PostID) From [" & ValviNixPost.PostTable & "] Where PostAuthor=?"
            MyCommand = New OleDbCommand(SqlParams(0), ValviNixCheck.ForumConfig.Conn)
            AddTextParameter(MyCommand, ValviNixPost.TopicAuthor)
            ValviNixReturn.ReplyID = MyCommand.ExecuteScalar

            ' A vote row is inserted on every call, whatever IsVote says. The ? order is
            ' VoteContent, VoteCount, TimeOut.
            SqlParams(0) = "Insert Into [ValviNixVote](VoteContent,VoteCount,VoteType,IsLocked,VoterCount,TimeOut,PostCount,UserMoney,UserExperience) Values (?,?," & ValviNixVote.VoteType & ",0,0,?," & ValviNixVote.PostCount & "," & ValviNixVote.UserMoney & "," & ValviNixVote.UserExperience & ")"
            MyCommand = New OleDbCommand(SqlParams(0), ValviNixCheck.ForumConfig.Conn)
            AddTextParameter(MyCommand, ValviNixVote.VoteContent)
            AddTextParameter(MyCommand, ValviNixVote.VoteCount)
            AddTextParameter(MyCommand, ValviNixVote.TimeOut)
            MyCommand.ExecuteNonQuery()
            ' The vote's ID is taken as the highest VoteID with the same VoteContent.
            SQLCommand = "Select Max(VoteID) From [ValviNixVote] Where VoteContent=?"
            MyCommand = New OleDbCommand(SQLCommand, ValviNixCheck.ForumConfig.Conn)
            AddTextParameter(MyCommand, ValviNixVote.VoteContent)
            ValviNixVote.VoteID = MyCommand.ExecuteScalar

            ' When IsPassed is False, the counters, caches and last-post info are not touched.
            ' Only the topic's VoteID is set, in the Else branch.
            If ValviNixPost.IsPassed = True Then
                Dim ValviNixCache As Caching.Cache = HttpContext.Current.Cache
                '如果是发帖（不是回复帖），则更新最新版面帖子信息，并更新统计信息
                With ValviNixPost
                    ' Content on the caller's object is overwritten with the last-post record
                    ' author|$0|$forum|$title|$topic|$reply|$time, for example
                    ' "amy|$0|$7|$Hello|$120|$455|$<now>". After this call it no longer holds the
                    ' post text.
                    .Content = ValviNixPost.TopicAuthor & "|$0|$" & ValviNixPost.ForumID.ToString & "|$" & ValviNixPost.Title & "|$" & ValviNixReturn.TopicID.ToString & "|$" & ValviNixReturn.ReplyID.ToString & "|$" & Now.ToString
                End With
                SQLCommand = "Update [ValviNixTopic] Set LastPostInfo=?,LastPostTime=Now(),VoteID=" & ValviNixVote.VoteID & " Where TopicID=" & ValviNixReturn.TopicID
                MyCommand = New OleDbCommand(SQLCommand, ValviNixCheck.ForumConfig.Conn)
                AddTextParameter(MyCommand, ValviNixPost.Content)
                MyCommand.ExecuteNonQuery()
                _SQLQuery = _SQLQuery + 1

                ' ForumParentStr is a pipe-separated list of ancestor forum IDs. The forum's own
                ' ID is appended and the pipes become commas for the IN list. For example, "0|2|5"
                ' with forum 9 becomes "0,2,5,9", so every ancestor and the forum itself are
                ' counted. An empty ForumParentStr produces a list that begins with a comma.
                ValviNixPost.ForumParentStr = ValviNixPost.ForumParentStr & "|" & ValviNixPost.ForumID.ToString
                ValviNixPost.ForumParentStr = ValviNixPost.ForumParentStr.Replace("|", ",")
                SQLCommand = "Update [ValviNixForum] Set TotalTopic=TotalTopic+1,TotalPost=TotalPost+1,TodayPost=TodayPost+1,LastPostInfo=? Where ForumID In (" & ValviNixPost.ForumParentStr & ")"
                MyCommand = New OleDbCommand(SQLCommand, ValviNixCheck.ForumConfig.Conn)
                AddTextParameter(MyCommand, ValviNixPost.Content)
                MyCommand.ExecuteNonQuery()
                _SQLQuery = _SQLQuery + 1

                ' The cached last-post list is rebuilt only after the forum rows hold the new
                ' LastPostInfo.
                ValviNixCache.Remove("GetAllForumLastPost")
                GetAllForumLastPost()

                ' IsTop 1 pins the topic within its forum by appending its ID to AreaTopList. An
                ' empty list "" becomes "120", and "88,97" becomes "88,97,120".
                If ValviNixPost.IsTop = 1 Then
                    '如果是本版的置顶帖，那么更新 [ValviNixForum] Set AreaTopList=new
                    SQLCommand = "Update [ValviNixForum] Set AreaTopList=? Where ForumID=" & ValviNixPost.ForumID
                    Dim AreaTopList As String
                    If ValviNixPost.AreaTopList = "" Then
                        AreaTopList = ValviNixReturn.TopicID.ToString
                    Else
                        AreaTopList = ValviNixPost.AreaTopList & "," & ValviNixReturn.TopicID
                    End If
                    MyCommand = New OleDbCommand(SQLCommand, ValviNixCheck.ForumConfig.Conn)
                    AddTextParameter(MyCommand, AreaTopList)
                    MyCommand.ExecuteNonQuery()

                    ValviNixCache.Remove("ValviNixSignerForum" & ValviNixPost.ForumID)
                    GetSignerForum(ValviNixPost.ForumID)
                End If

                ' When IsTop is 3, a second ? for TopTopicList is appended to the statement. Its
                ' parameter is added after Content so that the two bind in the order of the
                ' markers.
                SQLCommand = "Update [IxneTroInfo] Set TopicCount=TopicCount+1,PostCount=PostCount+1,TodayCount=TodayCount+1,LastPostInfo=?"
                Dim TopTopicList As String = Nothing
                If ValviNixPost.IsTop = 3 Then
                    If ValviNixPost.TopTopicList = "" Then
                        TopTopicList = ValviNixReturn.TopicID.ToString
                    Else
                        TopTopicList = ValviNixPost.TopTopicList & "," & ValviNixReturn.TopicID
                    End If
                    SQLCommand = SQLCommand & ",TopTopicList=?"
                End If

                MyCommand = New OleDbCommand(SQLCommand, ValviNixCheck.ForumConfig.Conn)
                AddTextParameter(MyCommand, ValviNixPost.Content)
                If ValviNixPost.IsTop = 3 Then AddTextParameter(MyCommand, TopTopicList)
                MyCommand.ExecuteNonQuery()
                _SQLQuery = _SQLQuery + 1

                ' The default info cache is rebuilt only for site-wide pins, once TopTopicList has
                ' been saved.
                If ValviNixPost.IsTop = 3 Then
                    ValviNixCache.Remove("GetDefaultInfo")
                    GetDefaultInfo()
                End If

                SQLCommand = "Update [ValviNixUser] Set UserTopicNum=UserTopicNum+1 Where UserName=?"
                MyCommand = New OleDbCommand(SQLCommand, ValviNixCheck.ForumConfig.Conn)
                AddTextParameter(MyCommand, ValviNixPost.TopicAuthor)
                MyCommand.ExecuteNonQuery()

                ' The author is loaded again through ValviNixGetUser with the post's stored name
                ' and password, after the topic count has changed.
                ValviNixGetUser(0, ValviNixPost.TopicAuthor, ValviNixPost.UserPassword, 1, ValviNixPost.ForumID, 0, True)

                ValviNixCache.Remove("ValviNix_BaseInfo")
                ValviNixBaseInfo()

                SQLCommand = "Update [ValviNixTopic] Set VoteID=" & ValviNixVote.VoteID & " Where TopicID=" & ValviNixReturn.TopicID
                MyCommand = New OleDbCommand(SQLCommand, ValviNixCheck.ForumConfig.Conn)
                MyCommand.ExecuteNonQuery()
                _SQLQuery = _SQLQuery + 1
            Else
                SQLCommand = "Update [ValviNixTopic] Set VoteID=" & ValviNixVote.VoteID & " Where TopicID=" & ValviNixReturn.TopicID
                MyCommand = New OleDbCommand(SQLCommand, ValviNixCheck.ForumConfig.Conn)
                MyCommand.ExecuteNonQuery()
                _SQLQuery = _SQLQuery + 1
            End If

            ' UpFileInfo is a comma-separated list of FileIDs spliced into the IN clause. Each
            ' listed file gets PostID "topic|reply", the post title as its readme, and FileFlag 0.
            If ValviNixPost.IsUpLoad Then
                SqlParams(0) = "Update [ValviNixUpFile] Set PostID='" & ValviNixReturn.TopicID & "|" & ValviNixReturn.ReplyID & "',FileReadme=?,FileFlag=0 Where FileID In (" & ValviNixPost.UpFileInfo & ")"
                MyCommand = New OleDbCommand(SqlParams(0), ValviNixCheck.ForumConfig.Conn)
                AddTextParameter(MyCommand, ValviNixPost.Title)
                MyCommand.ExecuteNonQuery()
            End If

            MyCommand.Dispose()
            ' IsOk is set only when every statement ran; any exception leaves the method before
            ' this line.
            ValviNixReturn.IsOk = True
            Return ValviNixReturn
        End Function

#End Region

        '修改个人资料，获取用户资料
        Function ValviNixUserModify(ByVal UserName As String) As ValviNixUser Implements IIxneTroData.ValviNixUserModify
            ' Loads the full profile row for a user name. A missing user is returned as an object
            ' with UserID 0. Only the columns guarded by IsDBNull may be null; any other null
            ' column raises an exception on read.
            Dim ValviNixUser As New ValviNixUser
            _SQLQuery = _SQLQuery + 1
            Dim MyCommand As New OleDbCommand("Select UserID,UserName,UserPassword,UserEmail,UserSex,UserQuestion,UserAnswer,UserRegTime,UserLastLogin,UserLastIP,UserIsLocked,UserFace,FaceWidth,FaceHeight,UserBirthday,UserGroup,UserGroupID,UserOICQ,UserICQ,UserMSN,UserSign,HomePage,UserLoginNum,UserTitle,UserIsOpen,UserGradePic,UserGradeName,UserGrade,UserIsVIP,UserVIPOver,UserClassName,UserBestTopic,UserDelTopic,UserTopicNum,UserMoney,UserExperience,UserInfo From [ValviNixUser] Where UserName=?", ValviNixCheck.ForumConfig.Conn)
            AddTextParameter(MyCommand, UserName)
            Dim ValviNixDataRead As OleDbDataReader
            ValviNixDataRead = MyCommand.ExecuteReader

            If ValviNixDataRead.Read = True Then
                With ValviNixUser
                    .UserID = ValviNixDataRead.GetInt32(0)
                    .UserName = ValviNixDataRead.GetString(1)
                    .UserPassword = ValviNixDataRead.GetString(2)
                    .UserEmail = ValviNixDataRead.GetString(3)
                    .UserSex = ValviNixDataRead.GetByte(4)
                    .UserQuestion = ValviNixDataRead.GetString(5)
                    .UserAnswer = ValviNixDataRead.GetString(6)
                    .UserRegTime = ValviNixDataRead.GetDateTime(7)
                    .UserLastLogin = ValviNixDataRead.GetDateTime(8)
                    .UserLastIP = ValviNixDataRead.GetString(9)
                    .UserIsLocked = ValviNixDataRead.GetByte(10)
                    .UserFace = ValviNixDataRead.GetString(11)
                    .FaceWidth = ValviNixDataRead.GetByte(12)
                    .FaceHeight = ValviNixDataRead.GetByte(13)
                    If Not ValviNixDataRead.IsDBNull(14) Then .UserBirthday = ValviNixDataRead.GetString(14)
                    .UserGroup = ValviNixDataRead.GetString(15)
                    .UserGroupID = ValviNixDataRead.GetInt32(16)
                    If Not ValviNixDataRead.IsDBNull(17) Then .UserOICQ = ValviNixDataRead.GetString(17)
                    If Not ValviNixDataRead.IsDBNull(18) Then .UserICQ = ValviNixDataRead.GetString(18)
                    If Not ValviNixDataRead.IsDBNull(19) Then .UserMSN = ValviNixDataRead.GetString(19)
                    If Not ValviNixDataRead.IsDBNull(20) Then .UserSign = ValviNixDataRead.GetString(20)
                    If Not ValviNixDataRead.IsDBNull(21) Then .HomePage = ValviNixDataRead.GetString(21)
                    .UserLoginNum = ValviNixDataRead.GetInt32(22)
                    If Not ValviNixDataRead.IsDBNull(23) Then .UserTitle = ValviNixDataRead.GetString(23)
                    .UserIsOpen = ValviNixDataRead.GetBoolean(24)

                    .UserGradePic = ValviNixDataRead.GetString(25)
                    .UserGradeName = ValviNixDataRead.GetString(26)
                    .UserGrade = ValviNixDataRead.GetInt32(27)
                    .UserIsVIP = ValviNixDataRead.GetBoolean(28)
                    .UserVIPOver = ValviNixDataRead.GetDateTime(29)
                    .UserClassName = ValviNixDataRead.GetString(30)
                    .UserBestTopic = ValviNixDataRead.GetInt32(31)
                    .UserDelTopic = ValviNixDataRead.GetInt32(32)
                    .UserTopicNum = ValviNixDataRead.GetInt32(33)
                    .UserMoney = ValviNixDataRead.GetInt32(34)
                    .UserExperience = ValviNixDataRead.GetInt32(35)
                    ' The whole UserInfo column is stored in the first element of the UserInfo
                    ' array, without being split.
                    If Not ValviNixDataRead.IsDBNull(36) Then .UserInfo(0) = ValviNixDataRead.GetString(36)
                End With
            Else
                ValviNixUser.UserID = 0
            End If
            ValviNixDataRead.Close()
            MyCommand.Dispose()

            Return ValviNixUser
        End Function

        '修改个人资料保存
        Function ValviNixSaveUserModify(ByVal ValviNixUser As ValviNixUser, ByVal IsAdmin As Boolean) As Boolean Implements IIxneTroData.ValviNixSaveUserModify
            ' Non-admin saves write the profile fields only. Admin saves also write the lock
            ' state, money, experience, registration and login dates, group, grade, VIP fields and
            ' post counters. The method returns True whenever the update does not throw.
            _SQLQuery = _SQLQuery + 1
            Dim SQLCommand As String
            Dim TextValues() As Object
            If IsAdmin = False Then
                Dim SqlParams(19) As String
                SqlParams(0) = "Update [ValviNixUser] Set UserPassword=?,UserQuestion=?,UserAnswer=?,UserTitle=?,UserSex=" & ValviNixUser.UserSex & ",UserFace=?,FaceWidth=" & ValviNixUser.FaceWidth & ",FaceHeight=" & ValviNixUser.FaceHeight & ",UserBirthday=?,UserClassName=?"
                ' CByte(True) is 255 and CByte(False) is 0, so UserIsOpen is written as one of
                ' those two numbers.
                SqlParams(1) = ",UserSign=?,HomePage=?,UserEmail=?,UserOICQ=?,UserICQ=?,UserMSN=?,UserInfo=?,UserIsOpen=" & CByte(ValviNixUser.UserIsOpen) & " Where UserName=?"
                SQLCommand = SqlParams(0) & SqlParams(1)
                ' There are 15 values, one per ? marker in the same order, ending with UserName
                ' for the Where clause.
                TextValues = New Object() {ValviNixUser.UserPassword, ValviNixUser.UserQuestion, ValviNixUser.UserAnswer, ValviNixUser.UserTitle, ValviNixUser.UserFace, ValviNixUser.UserBirthday, ValviNixUser.UserClassName, ValviNixUser.UserSign, ValviNixUser.HomePage, ValviNixUser.UserEmail, ValviNixUser.UserOICQ, ValviNixUser.UserICQ, ValviNixUser.UserMSN, ValviNixUser.UserInfo, ValviNixUser.UserName}
            Else
                Dim SqlParams(25) As String
                SqlParams(0) = "Update [ValviNixUser] Set UserName=?,UserPassword=?,UserQuestion=?,UserAnswer=?,UserIsLocked=" & ValviNixUser.UserIsLocked & ",UserTitle=?,UserSex=" & ValviNixUser.UserSex & ",UserFace=?,FaceWidth=" & ValviNixUser.FaceWidth & ",FaceHeight=" & ValviNixUser.FaceHeight & ",UserBirthday=?,UserClassName=?"
                ' Dates are concatenated as quoted text in the current culture's format, so the
                ' database must parse that format.
                SqlParams(1) = ",UserSign=?,HomePage=?,UserEmail=?,UserOICQ=?,UserICQ=?,UserMSN=?,UserIsOpen=" & CByte(ValviNixUser.UserIsOpen) & ",UserInfo=?,UserMoney=" & ValviNixUser.UserMoney & ",UserExperience=" & ValviNixUser.UserExperience & ",UserRegTime='" & ValviNixUser.UserRegTime & "'"
                SqlParams(2) = ",UserLastLogin='" & ValviNixUser.UserLastLogin & "',UserGroup=?,UserGroupID=" & ValviNixUser.UserGroupID & ",UserGradePic=?,UserGradeName=?,UserGrade=" & ValviNixUser.UserGrade & ",UserIsVIP=" & CByte(ValviNixUser.UserIsVIP) & ",UserVIPOver='" & ValviNixUser.UserVIPOver & "',UserBestTopic=" & ValviNixUser.UserBestTopic & ",UserDelTopic=" & ValviNixUser.UserDelTopic & ",UserTopicNum=" & ValviNixUser.UserTopicNum & " Where UserName=?"
                SQLCommand = SqlParams(0) & SqlParams(1) & SqlParams(2)
                ' There are 19 values in ? order. Both the first value (for UserName=) and the
                ' last (for the Where clause) come from ValviNixUser.UserName, so the row is found
                ' by that name.
                TextValues = New Object() {ValviNixUser.UserName, ValviNixUser.UserPassword, ValviNixUser.UserQuestion, ValviNixUser.UserAnswer, ValviNixUser.UserTitle, ValviNixUser.UserFace, ValviNixUser.UserBirthday, ValviNixUser.UserClassName, ValviNixUser.UserSign, ValviNixUser.HomePage, ValviNixUser.UserEmail, ValviNixUser.UserOICQ, ValviNixUser.UserICQ, ValviNixUser.UserMSN, ValviNixUser.UserInfo, ValviNixUser.UserGroup, ValviNixUser.UserGradePic, ValviNixUser.UserGradeName, ValviNixUser.UserName}
            End If

            Dim MyCommand As New OleDbCommand(SQLCommand, ValviNixCheck.ForumConfig.Conn)
            For Each TextValue As Object In TextValues
                AddTextParameter(MyCommand, TextValue)
            Next
            MyCommand.ExecuteNonQuery()
            MyCommand.Dispose()

            Return True
        End Function

        '论坛用户列表
        Public Function ValviNixUserTopList(ByVal Orders As Byte, ByVal CurrentPage As Integer, ByVal PageSize As Integer) As ValviNixUsers Implements IIxneTroData.ValviNixUserTopList
            ' Returns one page of users. Orders 1, 2 and 3 take the top 20 by topic count,
            ' registration time and money. Order 4 lists everyone newest ID first, order 5 lists
            ' group IDs of 3 or below, and any other value lists everyone by topic count.
            ' UserCount is set for paging.
            _SQLQuery = _SQLQuery + 1
            Dim UserTopItem As IxneTro.Components.ValviNixUserTopList
            Dim MyValviNixUsers As New ValviNixUsers
            Dim i As Integer
            Dim SortCommand As OleDbDataAdapter
            Dim SQLCommand As String
            Dim MyRow As DataRow
            Dim MyDataSet As DataSet
            Select Case Orders
                Case 1
                    SQLCommand = "Select Top 20 UserID,UserName,UserEmail,UserOICQ,HomePage,UserRegTime,UserGradeName,UserTopicNum,UserMoney From [ValviNixUser] Order By UserTopicNum Desc"

                Case 2
                    SQLCommand = "Select Top 20 UserID,UserName,UserEmail,UserOICQ,HomePage,UserRegTime,UserGradeName,UserTopicNum,UserMoney From [ValviNixUser] Order By UserRegTime Desc"
                Case 3
                    SQLCommand = "Select Top 20 UserID,UserName,UserEmail,UserOICQ,HomePage,UserRegTime,UserGradeName,UserTopicNum,UserMoney From [ValviNixUser] Order By UserMoney Desc"
                Case 4
                    SQLCommand = "Select UserID,UserName,UserEmail,UserOICQ,HomePage,UserRegTime,UserGradeName,UserTopicNum,UserMoney From [ValviNixUser] Order By UserID Desc"
                Case 5
                    SQLCommand = "Select UserID,UserName,UserEmail,UserOICQ,HomePage,UserRegTime,UserGradeName,UserTopicNum,UserMoney From [ValviNixUser] Where UserGroupID<=3"
                Case Else
                    SQLCommand = "Select UserID,UserName,UserEmail,UserOICQ,HomePage,UserRegTime,UserGradeName,UserTopicNum,UserMoney From [ValviNixUser] Order By UserTopicNum Desc"
            End Select

            Dim IsNum As Integer
            ' Fill skips IsNum records and keeps up to PageSize. For page 3 with a page size of
            ' 10, records 20 to 29 are returned.
            IsNum = (CurrentPage - 1) * PageSize
            MyDataSet = New DataSet()
            SortCommand = New OleDbDataAdapter(SQLCommand, ValviNixCheck.ForumConfig.Conn)
            SortCommand.Fill(MyDataSet, IsNum, PageSize, "TempUserList")
            SortCommand.Dispose()
            SortCommand = Nothing

            For i = 0 To MyDataSet.Tables("TempUserList").Rows.Count - 1
                MyRow = MyDataSet.Tables("TempUserList").Rows(i)
                UserTopItem = New Components.ValviNixUserTopList
                ' Cells are assigned by position with implicit conversion. Only OICQ and HomePage
                ' are checked for DBNull.
                UserTopItem.UserID = MyRow(0)
                UserTopItem.UserName = MyRow(1)
                UserTopItem.UserEmail = MyRow(2)
                If Not IsDBNull(MyRow(3)) Then UserTopItem.UserOICQ = CStr(MyRow(3))
                If Not IsDBNull(MyRow(4)) Then UserTopItem.HomePage = CStr(MyRow(4))
                UserTopItem.UserRegTime = MyRow(5)
                UserTopItem.UserGradeName = MyRow(6)
                UserTopItem.UserTopicNum = MyRow(7)
                UserTopItem.UserMoney = MyRow(8)

                MyValviNixUsers.Add(UserTopItem)
            Next
            MyDataSet.Clear()
            MyDataSet.Dispose()

            ' For order 4 the total comes from the cached base info UserCount, not from a count
            ' query.
            If Orders = 4 Then
                Dim MyValviNixBaseInfo As Admin.ValviNixBaseInfo = ValviNixBaseInfo()
                MyValviNixUsers.UserCount = ValviNixBaseInfo.UserCount
                MyValviNixBaseInfo = Nothing

                Return MyValviNixUsers
            ElseIf Orders = 5 Then
                Dim Sqlcmd As New OleDbCommand("Select Count(*) From [ValviNixUser] Where UserGroupID<=3", ValviNixCheck.ForumConfig.Conn)
                MyValviNixUsers.UserCount = Sqlcmd.ExecuteScalar
                Sqlcmd.Dispose()

                Return MyValviNixUsers
            Else
                ' For the top-20 orders, UserCount is the number of rows on this page, at most 20.
                ' A page of 10 rows gives 10.
                If MyValviNixUsers.Count < 20 Then
                    MyValviNixUsers.UserCount = MyValviNixUsers.Count
                Else
                    MyValviNixUsers.UserCount = 20
                End If

                Return MyValviNixUsers
            End If
        End Function

        '获取用户设置
        Function ValviNixGetUserSetting(ByVal UserGroupID As Integer) As String Implements IIxneTroData.ValviNixGetUserSetting
            ' Returns a group's UserGroupSetting text. Only group 6 is cached, under
            ' "GuestGroupSetting" with an absolute one-year expiry. Every other group is read from
            ' the database on each call.
            Dim ValviNixCache As Caching.Cache = HttpContext.Current.Cache
            Dim HasInCache As Boolean = False
            Dim UserGroupSetting As String
            If UserGroupID = 6 Then
                If Not IsNothing(ValviNixCache("GuestGroupSetting")) Then HasInCache = True
            End If
            If Not HasInCache Then
                _SQLQuery = _SQLQuery + 1
                Dim MyCommand As New OleDbCommand("Select UserGroupSetting From [ValviNixUserGroup] Where UserGroupID=" & UserGroupID, ValviNixCheck.ForumConfig.Conn)
                UserGroupSetting = MyCommand.ExecuteScalar
                MyCommand.Dispose()
                If UserGroupID = 6 Then
                    ValviNixCache.Insert("GuestGroupSetting", UserGroupSetting, Nothing, DateTime.Now.AddYears(1), Caching.Cache.NoSlidingExpiration)
                End If

                Return UserGroupSetting
            Else
                Return ValviNixCache("GuestGroupSetting")
            End If
        End Function

    End Class
End Namespace
