' Data-access methods of the partial IxneTroData class that reorder and delete forums, save forum
' settings, check moderators, run the daily counter reset and store new topics, all through OleDb
' commands on ForumConfig.Conn. Most methods run their SQL in a fixed sequence, then remove keys
' such as "ValviNixSignerForum"+ID, "GetAllForum" and "GetAllForumLastPost" from the ASP.NET cache
' and call loaders such as GetSignerForum, GetAllForumLastPost, ValviNixJumpForum and
' ValviNixBaseInfo so the entries are filled again. A forum's ancestry is a pipe-separated string
' that is turned into a comma-separated IN list, and posts are spread over the tables that
' ValviNixLists returns. The cache and request come from HttpContext.Current, so these methods
' need a live web request.
Imports System.Text
Imports System.Data.SqlTypes
Imports System.Data.OleDb
Imports IxneTro.ValviNixCheck
Imports IxneTro.Components
Imports System.Web
Imports System.Web.Caching

Namespace Data

Partial Public Class IxneTroData
	Implements IIxneTroData

    '保存论坛排序
	Public Function ValviNix_SaveForumOrders(ByVal ValviNixForumGroups As ValviNixForumGroups) As Boolean Implements IIxneTroData.ValviNix_SaveForumOrders
		' The cache comes from the current request, so calling this outside a request fails before
		' any SQL runs.
		Dim _PingCache As Cache = HttpContext.Current.Cache
		' The counter goes up once for the whole batch, although one UPDATE runs per forum.
		_SQLQuery += 1

		Dim I As Integer
		Dim ValviNixForum As ValviNixForum
		Dim ValviNixCommand As OleDbCommand
		' Only ForumOrders and ForumID of each item are used. With an empty collection no command
		' is created and ValviNixCommand stays Nothing.
		For I = 0 To ValviNixForumGroups.Count - 1
            ValviNixForum = CType(ValviNixForumGroups(I), ValviNixForum)
            ValviNixCommand = New OleDbCommand("Update [ValviNixForum] Set ForumOrders=" & CStr(ValviNixForum.ForumOrders) & " Where ForumID=" & CStr(ValviNixForum.ForumID), ForumConfig.Conn)
            ValviNixCommand.ExecuteNonQuery()
			' Each forum's own cache entry is removed and rebuilt right after its row changes, so
			' the reloaded entry carries the new order.
			_PingCache.Remove("ValviNixSignerForum" & ValviNixForum.ForumID.ToString())
			GetSignerForum(ValviNixForum.ForumID)
		Next
		' The guard covers the empty-collection case. Only the last command created in the loop is
		' disposed here.
		If Not ValviNixCommand Is Nothing Then ValviNixCommand.Dispose()
        ' The forum-wide keys are cleared after every row is written. The jump list and last-post
        ' data are then rebuilt, while "GetAllForum" is only removed.
        _PingCache.Remove("GetAllForum")
        _PingCache.Remove("GetAllForumLastPost")
        _PingCache.Remove("ValviNixJumpForums")
        ValviNixJumpForum()
        GetAllForumLastPost()

		' The method returns True whenever it finishes; a failing command throws instead of
		' returning False.
		Return True
	End Function

	'删除论坛
	Public Function ValviNix_DelForum(ByVal ForumID As Integer) As Boolean Implements IIxneTroData.ValviNix_DelForum
		Dim _PingCache As Cache = HttpContext.Current.Cache
        _SQLQuery += 1

        Dim SQLQueryString As String
		Dim ValviNixCommand As OleDbCommand
        ' ParentStr, ForumChild, ForumDepth and ClassOrders of the target forum decide whether it
        ' can be deleted and which ancestors need updating.
        SQLQueryString = "Select ParentStr,ForumChild,ForumDepth,ClassOrders From [ValviNixForum] Where ForumID=" & CStr(ForumID)
        ValviNixCommand = New OleDbCommand(SQLQueryString, ForumConfig.Conn)
        Dim _ValviNixDataReader As OleDbDataReader = ValviNixCommand.ExecuteReader()

        Dim ParentStr, OldResult As String
		Dim ForumChild, ClassOrders As Byte
        Dim ForumDepth As Int16
        Dim Result As Boolean = False

        ' Nothing is deleted and False is returned when no row matches or the forum still has
        ' child forums (ForumChild > 0), so only leaf forums are removed.
        If _ValviNixDataReader.Read() Then
            If _ValviNixDataReader.GetByte(1) > 0 Then
                Result = False
            Else
                Result = True
                ParentStr = _ValviNixDataReader.GetString(0)
                ForumChild = _ValviNixDataReader.GetByte(1)
                ForumDepth = _ValviNixDataReader.GetInt16(2)
                ClassOrders = _ValviNixDataReader.GetByte(3)
            End If
        Else
            Result = False
        End If
        ' The reader is closed before the same connection is used for the updates and deletes
        ' below.
        _ValviNixDataReader.Close()

		If Result = True Then
			' At depth 0 there are no ancestors to adjust.
			If ForumDepth > 0 Then
                ' Pipes become commas, so ParentStr "5|9" gives IN (5,9), and each listed forum's
                ' ForumChild drops by one.
                SQLQueryString = "Update [ValviNixForum] Set ForumChild=ForumChild - 1 Where ForumID In (" & ParentStr.Replace("|", ",") & ")"
                ValviNixCommand = New OleDbCommand(SQLQueryString, ForumConfig.Conn)
                ValviNixCommand.ExecuteNonQuery()
                Dim I As Integer
                Dim ValviNixStr() As String = Split(ParentStr, "|")
                ' The loop starts at index 1, so for "5|9" only forum 9's cache entry is reloaded,
                ' not forum 5's.
                For I = 1 To ValviNixStr.Length - 1
                    ' The key is removed only if it is present. GetSignerForum then reloads it
                    ' from the updated row.
                    If Not IsNothing(_PingCache("ValviNixSignerForum" & ValviNixStr(I))) Then _PingCache.Remove("ValviNixSignerForum" & ValviNixStr(I))
                    GetSignerForum(CType(ValviNixStr(I), Integer))
                Next
            End If


            '删除论坛 

            SQLQueryString = "Delete From [ValviNixForum] Where ForumID=" & CStr(ForumID)
            ' The forum row is deleted before its posts, so a failure in a later delete leaves
            ' post rows whose forum no longer exists.
            ValviNixCommand = New OleDbCommand(SQLQueryString, ForumConfig.Conn)
            ValviNixCommand.ExecuteNonQuery()

			'删除帖子表
			Dim i2 As Integer
			' Posts are spread over several post tables, so each table listed by ValviNixLists is
			' cleared of this forum's rows.
			Dim _ValviNixLists As ValviNixLists = ValviNixLists()
			Dim _ValviNixList As ValviNixList
			' Every post table named in the list gets its own DELETE for this ForumID, with the
			' table name spliced in as a bracketed identifier.
			For i2 = 0 To _ValviNixLists.Count - 1
                _ValviNixList = CType(_ValviNixLists(i2), ValviNixList)
                SQLQueryString = "Delete From [" & _ValviNixList.ValviNixName & "] Where ForumID=" & CStr(ForumID)
                ValviNixCommand = New OleDbCommand(SQLQueryString, ForumConfig.Conn)
                ValviNixCommand.ExecuteNonQuery()
            Next

			'删除主题预览主表
            SQLQueryString = "Delete From [ValviNixTopic] Where ForumID=" & CStr(ForumID)
            ' The topic, best-post and upload tables are cleared by the same ForumID filter as the
            ' post tables.
            ValviNixCommand = New OleDbCommand(SQLQueryString, ForumConfig.Conn)
            ValviNixCommand.ExecuteNonQuery()

			'删除精华帖子主表
            SQLQueryString = "Delete From [ValviNixBest] Where ForumID=" & CStr(ForumID)
            ValviNixCommand = New OleDbCommand(SQLQueryString, ForumConfig.Conn)
            ValviNixCommand.ExecuteNonQuery()

			'删除论坛所属上传文件
            SQLQueryString = "Delete From [ValviNixUpFile] Where ForumID=" & CStr(ForumID)
            ValviNixCommand = New OleDbCommand(SQLQueryString, ForumConfig.Conn)
            ValviNixCommand.ExecuteNonQuery()

            ' The deleted forum's own cache entry is only removed, not rebuilt, because its row no
            ' longer exists.
            If Not IsNothing(_PingCache("ValviNixSignerForum" & ForumID.ToString())) Then _PingCache.Remove("ValviNixSignerForum" & ForumID.ToString())
            _PingCache.Remove("GetAllForumLastPost")
            GetAllForumLastPost()

            ' Only the last command created above is disposed.
            ValviNixCommand.Dispose()
            _PingCache.Remove("GetAllForum")
            _PingCache.Remove("ValviNixJumpForums")
            ValviNixJumpForum()
        End If

        ' False means the forum was missing or still had children, and in that case no SQL other
        ' than the first SELECT ran.
        Return Result
	End Function

	'保存论坛设置
	Public Function ValviNix_SaveForum_Setting(ByVal ForumID As Integer, ByVal Forum_Setting As String) As Boolean Implements IIxneTroData.ValviNix_SaveForum_Setting
        _SQLQuery += 1

        ' The setting text is bound to the single ? marker. OleDb binds parameters by position, so
        ' the "@Forum_Setting" name does not matter.
        Dim ValviNixCommand As New OleDbCommand("Update [ValviNixForum] Set Forum_Setting=? Where ForumID=" & CStr(ForumID), ForumConfig.Conn)
        ValviNixCommand.Parameters.Add("@Forum_Setting", Forum_Setting)
        ValviNixCommand.ExecuteNonQuery()
		ValviNixCommand.Dispose()
        Dim _PingCache As Cache = HttpContext.Current.Cache
		' The forum entry and the last-post data are reloaded after the update, while
		' "GetAllForum" is only removed.
		_PingCache.Remove("ValviNixSignerForum" & ForumID.ToString())
		GetSignerForum(ForumID)
        _PingCache.Remove("GetAllForumLastPost")
        GetAllForumLastPost()
        _PingCache.Remove("GetAllForum")

        Return True
	End Function

	'检查版主是否合法
	Public Function ValviNixChkForumUser(ByVal UserID As Integer, ByVal ForumID As Integer) As Boolean Implements IIxneTroData.ValviNixChkForumUser
		_SQLQuery += 1

		' Only ValviNixSpecil rows with SpecilType=1 for this forum and user count.
		Dim SQLQueryString As String = "Select UserID From [ValviNixSpecil] Where SpecilType=1 And ForumID=" & CStr(ForumID) & " And UserID=" & CStr(UserID)
		Dim ValviNixCommand As New OleDbCommand(SQLQueryString, ForumConfig.Conn)
        ' ExecuteScalar returns the matched UserID, or Nothing when no row matches. Nothing
        ' converts to 0, so a missing row gives False.
        Dim Result As Integer = CType(ValviNixCommand.ExecuteScalar(), Integer)
        If Result > 0 Then
            Return True
        Else
            Return False
        End If
	End Function

	'论坛每天0点自动更新
	Public Sub ValviNixUpdateOneDay() Implements IIxneTroData.ValviNixUpdateOneDay
		_SQLQuery += 1

		' Yesterday's count is taken from today's TodayCount before TodayCount is reset.
		Dim ValviNixCommand As New OleDbCommand("Select Top 1 TodayCount,MaxPostCount From [IxneTroInfo]", ForumConfig.Conn)
        Dim _ValviNixDataReader As OleDbDataReader = ValviNixCommand.ExecuteReader()
		Dim YesterDayCount As Integer
        Dim MaxPostCount As Integer
		' If IxneTroInfo has no row, both counts stay 0 and the update below writes zeros.
		If _ValviNixDataReader.Read() Then
			YesterDayCount = _ValviNixDataReader.GetInt32(0)
			MaxPostCount = _ValviNixDataReader.GetInt32(1)
        End If
        _ValviNixDataReader.Close()
		' The record only grows. With TodayCount 120 and MaxPostCount 100, MaxPostCount becomes
		' 120; with 80 and 100 it stays 100.
		If YesterDayCount > MaxPostCount Then
			MaxPostCount = YesterDayCount
		End If
        ' LastPostInfo uses "|$" between fields in the same layout as in ValviNixSavePost; the
        ' reset keeps only the current time.
        ValviNixCommand = New OleDbCommand("Update [IxneTroInfo] Set YesterDayCount=" & YesterDayCount & ",TodayCount=0,MaxPostCount=" & MaxPostCount & ",LastPostInfo='" & "|$0|$0|$|$0|$0|$" & Now() & "|$'", ForumConfig.Conn)
		ValviNixCommand.ExecuteNonQuery()
        ' Every forum's daily counter is reset in a single statement.
        ValviNixCommand = New OleDbCommand("Update [ValviNixForum] Set TodayPost=0", ForumConfig.Conn)
        ValviNixCommand.ExecuteNonQuery()

        '更新所有帖子表的帖子数
		Dim I As Integer
		Dim _ValviNixLists As ValviNixLists = ValviNixLists()
		Dim _ValviNixList As ValviNixList
		For I = 0 To _ValviNixLists.Count - 1
            _ValviNixList = CType(_ValviNixLists(I), ValviNixList)
            ' Each post table is recounted in full, and the total goes to both the cached list
            ' item and ValviNixList.
            ValviNixCommand = New OleDbCommand("Select Count(*) From [" & _ValviNixList.ValviNixName & "]", ForumConfig.Conn)
            ' Count(*) is converted to Integer and stored on the list item first, so the UPDATE
            ' that follows writes the same value.
            _ValviNixList.PostCount = CType(ValviNixCommand.ExecuteScalar(), Integer)
            ValviNixCommand = New OleDbCommand("Update [ValviNixList] Set PostCount=" & _ValviNixList.PostCount & " Where ListID=" & CStr(_ValviNixList.ListID), ForumConfig.Conn)
            ValviNixCommand.ExecuteNonQuery()
		Next
		ValviNixCommand.Dispose()
        Dim _PingCache As Cache = HttpContext.Current.Cache
        ' Base info, last posts and the post-table list are dropped and reloaded in turn, so the
        ' cache shows the reset counters and the new per-table totals.
        _PingCache.Remove("ValviNix_BaseInfo")
        ValviNixBaseInfo()
        _PingCache.Remove("GetAllForumLastPost")
        GetAllForumLastPost()
        _PingCache.Remove("ValviNixLists")
        ValviNixLists()
    End Sub

	'保存发表帖子
	Public Function ValviNixSavePost(ByVal ValviNixPost As ValviNixPost) As ValviNixGoto Implements IIxneTroData.ValviNixSavePost
		' The returned object carries the new TopicID and ReplyID, and IsOk is set at the end.
		Dim ValviNixGoto As New ValviNixGoto
		_SQLQuery += 1
		' Single quotes are stripped from the client address before it is stored.
		ValviNixPost.AuthorIP = HttpContext.Current.Request.UserHostAddress.Replace("'", "")

        Dim SQLQueryString As String
        ' The string values are bound to the ? markers in order (Title, TopicAuthor, Expression,
        ' PostTable), so the Add calls below must keep that order. Numeric values and flags are
        ' placed directly in the text.
        SQLQueryString = "Insert Into [ValviNixTopic](Title,ForumID,ReplyCount,TopicAuthor,PublicTime,ReadCount,Expression,VoteCount,LastPostTime,PostTable,TopicType,TopicScore,IsTop,IsLocked,IsBest,IsVote,IsPassed,TopicMode)" _
        & " Values (?," & ValviNixPost.ForumID & ",0,?,Now(),0,?,0,Now(),?," & CStr(ValviNixPost.TopicType) & ",0," & ValviNixPost.IsTop & "," & ValviNixPost.IsLocked & ",0," & ValviNixPost.IsVote & "," & ValviNixPost.IsPassed & "," & ValviNixPost.TopicMode & ")"
        Dim ValviNixCommand As New OleDbCommand(SQLQueryString, ForumConfig.Conn)
        ValviNixCommand.Parameters.Add("@Title", ValviNixPost.Title)
        ValviNixCommand.Parameters.Add("@TopicAuthor", ValviNixPost.TopicAuthor)
        ValviNixCommand.Parameters.Add("@Expression", ValviNixPost.Expression)
        ValviNixCommand.Parameters.Add("@PostTable", ValviNixPost.PostTable)
        ValviNixCommand.ExecuteNonQuery()

        ' The new topic's ID is taken as the highest TopicID written by this author.
        SQLQueryString = "Select Max(TopicID) From [ValviNixTopic] Where TopicAuthor=?"
        ValviNixCommand = New OleDbCommand(SQLQueryString, ForumConfig.Conn)
        ValviNixCommand.Parameters.Add("@TopicAuthor", ValviNixPost.TopicAuthor)
        ValviNixGoto.TopicID = CType(ValviNixCommand.ExecuteScalar(), Integer)

        Dim Paramters(15) As String

        ' The post insert is built in two pieces. RootID is the new TopicID, and ParentID and
        ' Orders are 0. Its markers bind in the order PostAuthor, Topic, Content, AuthorIP,
        ' Expression, UBBCodes, matching the Add calls.
        Paramters(0) = "Insert Into [" & ValviNixPost.PostTable & "] (RootID,ParentID,ForumID,PostAuthor,Topic,Content,PublicTime,Length,Orders,AuthorIP,Expression,IsSign,IsEmail,IsBest,IsLocked,IsPassed,IsUpLoad,UBBCodes) " _
        & " Values (" & ValviNixGoto.TopicID & ",0," & ValviNixPost.ForumID & ",?,?,?,Now()," & ValviNixPost.Length & ",0,?,?"
        Paramters(1) = "," & ValviNixPost.IsSign & "," & ValviNixPost.IsEmail & "," & ValviNixPost.IsBest & "," & ValviNixPost.IsLocked & "," & ValviNixPost.IsPassed & "," & ValviNixPost.IsUpLoad & ",?)"
        SQLQueryString = Paramters(0) & Paramters(1)
        ValviNixCommand = New OleDbCommand(SQLQueryString, ForumConfig.Conn)
        ValviNixCommand.Parameters.Add("@PostAuthor", ValviNixPost.TopicAuthor)
        ValviNixCommand.Parameters.Add("@Topic", ValviNixPost.Title)
        ValviNixCommand.Parameters.Add("@Content", ValviNixPost.Content)
        ValviNixCommand.Parameters.Add("@AuthorIP", ValviNixPost.AuthorIP)
        ValviNixCommand.Parameters.Add("@Expression", ValviNixPost.Expression)
        ValviNixCommand.Parameters.Add("@UBBCodes", ValviNixPost.UBBCodes)
        ValviNixCommand.ExecuteNonQuery()

        ' The reply ID is taken the same way, as this author's highest PostID in the chosen post
        ' table.
        SQLQueryString = "Select Max(PostID) From [" & ValviNixPost.PostTable & "] Where PostAuthor=?"
        ValviNixCommand = New OleDbCommand(SQLQueryString, ForumConfig.Conn)
        ValviNixCommand.Parameters.Add("@PostAuthor", ValviNixPost.TopicAuthor)
        ValviNixGoto.ReplyID = CType(ValviNixCommand.ExecuteScalar(), Integer)
        ' When IsPassed is False the topic and post rows are still inserted, but no counters,
        ' last-post info, pinned lists, user count or uploads are updated.
        If ValviNixPost.IsPassed = True Then
            Dim _PingCache As Cache = HttpContext.Current.Cache
            ' The post body is already stored, so Content is reused to hold the last-post string.
            ' Author "ann", forum 4, title "Hi", topic 12 and reply 30 give
            ' "ann|$0|$4|$Hi|$12|$30|$" followed by the current time.
            ValviNixPost.Content = ValviNixPost.TopicAuthor & "|$0|$" & CType(ValviNixPost.ForumID, String) & "|$" & ValviNixPost.Title & "|$" & CType(ValviNixGoto.TopicID, String) & "|$" & CType(ValviNixGoto.ReplyID, String) & "|$" & Now().ToString

            SQLQueryString = "Update [ValviNixTopic] Set LastPostInfo=?,LastPostTime=Now() Where TopicID=" & CStr(ValviNixGoto.TopicID)
            ValviNixCommand = New OleDbCommand(SQLQueryString, ForumConfig.Conn)
            ValviNixCommand.Parameters.Add("@LastPostInfo", ValviNixPost.Content)
            ValviNixCommand.ExecuteNonQuery()

            _SQLQuery += 1
            ' The forum's own ID is appended to its ancestors, so ForumParentStr "2|7" with forum
            ' 9 becomes "2,7,9". The topic, post and today counts then rise for the forum and
            ' every ancestor.
            ValviNixPost.ForumParentStr += "|" & ValviNixPost.ForumID.ToString()
            ValviNixPost.ForumParentStr = ValviNixPost.ForumParentStr.Replace("|", ",")
            SQLQueryString = "Update [ValviNixForum] Set TotalTopic=TotalTopic+1,TotalPost=TotalPost+1,TodayPost=TodayPost+1,LastPostInfo=? Where ForumID In (" & ValviNixPost.ForumParentStr & ")"
            ValviNixCommand = New OleDbCommand(SQLQueryString, ForumConfig.Conn)
            ValviNixCommand.Parameters.Add("@LastPostInfo", ValviNixPost.Content)
            ValviNixCommand.ExecuteNonQuery()

            _SQLQuery += 1
            _PingCache.Remove("GetAllForumLastPost")
            GetAllForumLastPost()

            ' IsTop 1 pins the topic within its forum. AreaTopList "5,8" with new topic 12 becomes
            ' "5,8,12", and an empty list becomes "12".
            If ValviNixPost.IsTop = 1 Then
                Dim AreaTopList As String
                SQLQueryString = "Update [ValviNixForum] Set AreaTopList=? Where ForumID=" & CStr(ValviNixPost.ForumID)
                If ValviNixPost.AreaTopList = "" Then
                    AreaTopList = CStr(ValviNixGoto.TopicID)
                Else
                    AreaTopList = ValviNixPost.AreaTopList & "," & CStr(ValviNixGoto.TopicID)
                End If
                ValviNixCommand = New OleDbCommand(SQLQueryString, ForumConfig.Conn)
                ValviNixCommand.Parameters.Add("@AreaTopList", AreaTopList)
                ValviNixCommand.ExecuteNonQuery()
                _PingCache.Remove("ValviNixSignerForum" & CStr(ValviNixPost.ForumID))
                GetSignerForum(ValviNixPost.ForumID)
            End If

            '最后保存IxneTroInfo
            SQLQueryString = "Update [IxneTroInfo] Set TopicCount=TopicCount+1,PostCount=PostCount+1,TodayCount=TodayCount+1,LastPostInfo=?"
            ' For IsTop 3 the ",TopTopicList=?" marker is appended after the LastPostInfo marker,
            ' so its parameter is added second. The list grows the same way as AreaTopList.
            Dim TopTopicList As String = Nothing
            If ValviNixPost.IsTop = 3 Then
                SQLQueryString += ",TopTopicList=?"
                If ValviNixPost.TopTopicList = "" Then
                    TopTopicList = CStr(ValviNixGoto.TopicID)
                Else
                    TopTopicList = ValviNixPost.TopTopicList & "," & CStr(ValviNixGoto.TopicID)
                End If
            End If
            ValviNixCommand = New OleDbCommand(SQLQueryString, ForumConfig.Conn)
            ValviNixCommand.Parameters.Add("@LastPostInfo", ValviNixPost.Content)
            If ValviNixPost.IsTop = 3 Then
                ValviNixCommand.Parameters.Add("@TopTopicList", TopTopicList)
            End If
            ValviNixCommand.ExecuteNonQuery()
            _SQLQuery += 1
            If ValviNixPost.IsTop = 3 Then
                ' Site-wide default info is rebuilt only when the site-wide pinned list changed.
                _PingCache.Remove("GetDefaultInfo")
                GetDefaultInfo()
            End If

            '保存HDLabUser
            SQLQueryString = "Update [ValviNixUser] Set UserTopicNum=UserTopicNum+1 Where UserName=?"
            ValviNixCommand = New OleDbCommand(SQLQueryString, ForumConfig.Conn)
            ValviNixCommand.Parameters.Add("@UserName", ValviNixPost.TopicAuthor)
            ValviNixCommand.ExecuteNonQuery()

            ValviNixGetUser(0, ValviNixPost.TopicAuthor, ValviNixPost.UserPassword, 1, ValviNixPost.ForumID, 0, True)
            ' Base info is dropped and reloaded so the cached totals include the new topic.
            _PingCache.Remove("ValviNix_BaseInfo")
            ValviNixBaseInfo()

            '是否有上传附件
            If ValviNixPost.IsUpLoad <> 0 Then
                ' UpFileInfo passes through ValviNixIntegerList, so the IN list contains only
                ' whole numbers.
                SQLQueryString = "Update [ValviNixUpFile] Set PostID=?,FileReadme=?,FileFlag=0 Where FileID In (" & ValviNixIntegerList(ValviNixPost.UpFileInfo) & ")"
                ValviNixCommand = New OleDbCommand(SQLQueryString, ForumConfig.Conn)
                ' PostID is stored as the text "topic|reply", for example "12|30".
                ValviNixCommand.Parameters.Add("@PostID", ValviNixGoto.TopicID & "|" & ValviNixGoto.ReplyID)
                ValviNixCommand.Parameters.Add("@FileReadme", ValviNixPost.Title)
                ValviNixCommand.ExecuteNonQuery()
            End If
        End If
        ValviNixCommand.Dispose()

        ' IsOk is set on every path that gets here, including posts that are not passed. Failures
        ' throw before this point.
        ValviNixGoto.IsOk = True

        Return ValviNixGoto
	End Function

	''' <summary>
	''' The list is split on commas, each piece is trimmed and converted with CInt, and the pieces
	''' are joined again, so " 3, 7" becomes "3,7". An empty or non-numeric piece makes CInt throw,
	''' and a fractional piece such as "2.5" rounds to the nearest even number, 2.
	''' </summary>
	Private Function ValviNixIntegerList(ByVal IDList As String) As String
		Dim Parts() As String = Split(IDList, ",")
		Dim I As Integer
		For I = 0 To Parts.Length - 1
			Parts(I) = CStr(CInt(Parts(I).Trim()))
		Next
		Return Join(Parts, ",")
	End Function

End Class

End Namespace
