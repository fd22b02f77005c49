' Saves forum replies and edits, and loads votes and posts for editing, through OleDb commands on
' the shared connection ForumConfig.Conn. A reply finds its parent and root, inserts a row into
' the post table named by the post, and reads back the new PostID. When the reply is passed, it
' also updates the counters and last-post lines of the topic, the forum chain, the site and the
' user, and refreshes two cache entries; uploaded files are then linked to the reply. An edit
' first rewrites the forum and topic last-post lines if they point at the edited post, then
' rewrites the post row with an edit stamp. Text values go through AddTextParameter as positional
' ? parameters, so they must be added in the same order as their placeholders.
Imports System.Data.OleDb
Imports System.Web
Imports System.Text.RegularExpressions
Imports IxneTro.Components
Namespace Data
    Partial Public Class IxneTroData
        Implements IIxneTroData
#Region "回复和修改"
		'保存回复
		Function ValviNixSaveReply(ByVal ValviNixPost As ValviNixPost) As ValviNixGoto Implements IIxneTroData.ValviNixSaveReply
			Dim ValviNixGoto As New ValviNixGoto
			ValviNixPost.AuthorIP = HttpContext.Current.Request.UserHostAddress.Replace("'", "")
			'处理回复跳转（回复时)
			If ValviNixPost.TopicID = ValviNixPost.ParentID Then
				Dim MaxIDSQL As String = "Select Top 1 PostID From [" & ValviNixPost.PostTable & "] Where RootID=" & ValviNixPost.TopicID & " Order By PostID"
				Dim Command0 As OleDbCommand = New OleDbCommand(MaxIDSQL, IxneTro.ValviNixCheck.ForumConfig.Conn)
				ValviNixPost.ParentID = CInt(Command0.ExecuteScalar)
					_SQLQuery = _SQLQuery +1
			End If
			'查询根贴ID
			Dim RootSQL As String = "Select RootID,Orders,IsEmail From [" & ValviNixPost.PostTable & "] Where PostID=" & ValviNixPost.ParentID
			Dim Command As OleDbCommand = New OleDbCommand(RootSQL, IxneTro.ValviNixCheck.ForumConfig.Conn)
			Dim Reader As OleDbDataReader = Command.ExecuteReader()
			If Reader.Read Then
				_SQLQuery = _SQLQuery +1
					ValviNixPost.RootID = Reader.GetInt32(0)
				ValviNixPost.Orders = Reader.GetInt32(1) + 1
				ValviNixGoto.IsOk = True
				ValviNixGoto.IsEmail = Reader.GetByte(2)
				ValviNixGoto.TopicID = ValviNixPost.TopicID
			Else
				' If the parent row is missing, nothing is inserted and the caller gets IsOk
				' False.
				ValviNixGoto.IsOk = False
			End If
			' The reader is closed before any further command runs on the same connection.
			Reader.Close()
			If ValviNixGoto.IsOk Then
				_SQLQuery = _SQLQuery +1
				' Numeric fields are joined into the text directly. The six ? placeholders are, in
				' order, PostAuthor, Topic, Content, AuthorIP, Expression and UBBCodes, matching
				' the six calls below. IsBest and Child start at 0, and PublicTime comes from the
				' database's Now().
				Dim InsertSQL As String = "Insert Into [" & ValviNixPost.PostTable & "] (RootID,ParentID,ForumID,PostAuthor,Topic,Content,PublicTime,Length,Orders,AuthorIP,Expression,IsSign,IsEmail,IsBest,IsLocked,IsPassed,IsUpLoad,UBBCodes,Child)  Values (" & ValviNixPost.RootID & "," & ValviNixPost.ParentID & "," & ValviNixPost.ForumID & ",?,?,?,Now()," & ValviNixPost.Length & "," & ValviNixPost.Orders & ",?,?," & ValviNixPost.IsSign & "," & ValviNixPost.IsEmail & ",0," & ValviNixPost.IsLocked & "," & ValviNixPost.IsPassed & "," & ValviNixPost.IsUpLoad & ",?,0)"
				Dim Command2 As OleDbCommand = New OleDbCommand(InsertSQL, IxneTro.ValviNixCheck.ForumConfig.Conn)
				AddTextParameter(Command2, ValviNixPost.TopicAuthor)
				AddTextParameter(Command2, ValviNixPost.Title)
				AddTextParameter(Command2, ValviNixPost.Content)
				AddTextParameter(Command2, ValviNixPost.AuthorIP)
				AddTextParameter(Command2, ValviNixPost.Expression)
				AddTextParameter(Command2, ValviNixPost.UBBCodes)
				Command2.ExecuteNonQuery()
				' The new reply's ID is taken as the highest PostID by this author, read right
				' after the insert.
				Dim Command1 As OleDbCommand = New OleDbCommand("Select Max(PostID) From [" & ValviNixPost.PostTable & "] Where PostAuthor=?", IxneTro.ValviNixCheck.ForumConfig.Conn)
				AddTextParameter(Command1, ValviNixPost.TopicAuthor)
					_SQLQuery = _SQLQuery +1
				ValviNixGoto.ReplyID = CInt(Command1.ExecuteScalar)
				' Counters and last-post lines change only for a passed post. An unpassed reply is
				' stored but leaves the totals as they were.
				If ValviNixPost.IsPassed Then
					'如果发帖成功，则更新数据库相关数据。
					Dim ValviNixCache As System.Web.Caching.Cache
					ValviNixCache = System.Web.HttpContext.Current.Cache
						' From here Content holds the last-post line rather than the post body.
						' Its fields are joined by "|$": author, 0, forum ID, the title (or the
						' first 100 characters of the body when there is no title), topic ID,
						' reply ID and time. An example is "ann|$0|$3|$Hello|$7|$42|$<now>".
						If ValviNixPost.Title = "" Then
							ValviNixPost.Content = ValviNixPost.TopicAuthor & _
							 "|$0|$" & ValviNixPost.ForumID.ToString & "|$" & _
							  Left(ValviNixPost.Content, 100) & "|$" & _
							   ValviNixPost.TopicID.ToString & "|$" & _
								ValviNixGoto.ReplyID.ToString & "|$" & _
								 Now.ToString

						 Else
							ValviNixPost.Content = ValviNixPost.TopicAuthor & _
							  "|$0|$" & ValviNixPost.ForumID.ToString & "|$" & _
							   ValviNixPost.Title & "|$" & _
							    ValviNixPost.TopicID.ToString & "|$" & _
								 ValviNixGoto.ReplyID.ToString & "|$" & _
								  Now.ToString
						  End If

					' The topic gets the new last-post line, the database time, and one more
					' reply.
					Dim UpdateSQL As String = "Update [ValviNixTopic] Set LastPostInfo=?,LastPostTime=Now(),ReplyCount=ReplyCount+1 Where TopicID=" & ValviNixPost.TopicID
					Dim Command3 As OleDbCommand = New OleDbCommand(UpdateSQL, IxneTro.ValviNixCheck.ForumConfig.Conn)
					AddTextParameter(Command3, ValviNixPost.Content)
					Command3.ExecuteNonQuery()
						_SQLQuery = _SQLQuery +1
					' The parent chain plus this forum becomes an IN list. For example, "1|2" with
					' forum 5 becomes "1,2,5", so each forum in the chain gets one more TotalPost
					' and TodayPost.
					ValviNixPost.ForumParentStr = ValviNixPost.ForumParentStr & "|" & ValviNixPost.ForumID.ToString
					ValviNixPost.ForumParentStr = ValviNixPost.ForumParentStr.Replace("|", ",")
					Dim UpdateForumSQL As String = "Update [ValviNixForum] Set TotalPost=TotalPost+1,TodayPost=TodayPost+1,LastPostInfo=?" & _
					 " Where ForumID In (" & ValviNixPost.ForumParentStr & ")"
					Dim Command4 As OleDbCommand = New OleDbCommand(UpdateForumSQL, IxneTro.ValviNixCheck.ForumConfig.Conn)
					AddTextParameter(Command4, ValviNixPost.Content)
					Command4.ExecuteNonQuery()
					_SQLQuery = _SQLQuery +1
					'清空缓存
					ValviNixCache.Remove("GetAllForumLastPost")
					'从新缓存
					GetAllForumLastPost()
					' The site-wide post totals and the site's last-post line are updated the same
					' way, with no WHERE clause.
					Dim UpdateInfoSQL As String = "Update [IxneTroInfo] Set PostCount=PostCount+1,TodayCount=TodayCount+1,LastPostInfo=?"
					Dim Command5 As OleDbCommand = New OleDbCommand(UpdateInfoSQL, IxneTro.ValviNixCheck.ForumConfig.Conn)
					AddTextParameter(Command5, ValviNixPost.Content)
					Command5.ExecuteNonQuery()
					_SQLQuery = _SQLQuery +1
					'更新作者发帖数量
					Dim UpSQL As String = "Update [ValviNixUser] Set UserTopicNum=UserTopicNum+1 Where UserName=?"
					Dim CMD As OleDbCommand = New OleDbCommand(UpSQL, IxneTro.ValviNixCheck.ForumConfig.Conn)
					AddTextParameter(CMD, ValviNixPost.TopicAuthor)
					CMD.ExecuteNonQuery()
					ValviNixGetUser(0, ValviNixPost.TopicAuthor, ValviNixPost.UserPassword, 1, ValviNixPost.ForumID, 0, True)
					'更新缓存
					ValviNixCache.Remove("ValviNix_BaseInfo")
					ValviNixBaseInfo()
				End If
				' UpFileInfo holds comma-separated file IDs, and one ? is built for each ID. For
				' example, "12, 15" gives "?,?" and the trimmed integers 12 and 15. A non-numeric
				' entry makes CInt throw.
				If ValviNixPost.IsUpLoad <> 0 Then
					Dim ValviNixUpSQL As String
					Dim FileIDs() As String = Split(CStr(ValviNixPost.UpFileInfo), ",")
					Dim FileMarks As String = ""
					Dim J As Integer
					For J = 0 To FileIDs.Length - 1
						If J > 0 Then FileMarks = FileMarks & ","
						FileMarks = FileMarks & "?"
					Next
					ValviNixUpSQL = "Update [ValviNixUpFile] Set PostID=?,FileReadme=?,FileFlag=0 " & _
								  "Where FileID In (" & FileMarks & ")"
					Dim Comm As OleDbCommand = New OleDbCommand(ValviNixUpSQL, IxneTro.ValviNixCheck.ForumConfig.Conn)
					' The parameter order is PostID, written as the text "TopicID|ReplyID" (for
					' example "7|42"), then FileReadme from the title, then the file IDs. Matched
					' files get FileFlag 0.
					AddTextParameter(Comm, ValviNixGoto.TopicID & "|" & ValviNixGoto.ReplyID)
					AddTextParameter(Comm, ValviNixPost.Title)
					For J = 0 To FileIDs.Length - 1
						Comm.Parameters.AddWithValue("?", CInt(Trim(FileIDs(J))))
					Next
					Comm.ExecuteNonQuery()
				End If
			End If
			Command.Dispose()
			Return ValviNixGoto
		End Function
		''' <summary>
		''' Removes every bracketed tag and keeps the text between tags. For example, "[b]hi[/b]"
		''' becomes "hi".
		''' </summary>
		Function ReUBB(ByVal Str As String) As String
			Str = Regex.Replace(Str, "\[(.[^\[]*)\]", "", RegexOptions.IgnoreCase)
			Return Str
		End Function
		''' <summary>
		''' A null value becomes an empty string. The ? name is only a placeholder, because OleDb
		''' binds parameters by position.
		''' </summary>
		Private Shared Sub AddTextParameter(ByVal Command As OleDbCommand, ByVal Value As String)
			If Value Is Nothing Then Value = ""
			Command.Parameters.AddWithValue("?", Value)
		End Sub
#End Region
#Region "投票"
		'查询投票
		Function ValviNixVoteList(ByVal VoteID As Integer) As ValviNixVote Implements IIxneTroData.ValviNixVoteList
			' If no vote row exists, the vote comes back with default fields and no items.
			Dim ValviNixVote As New ValviNixVote
			Dim Command As OleDbCommand = New OleDbCommand("Select VoteID,VoteContent,VoteCount,VoteType,IsLocked,VoterCount,TimeOut,PostCount,UserMoney,UserExperience From [ValviNixVote] Where VoteID=" & VoteID, IxneTro.ValviNixCheck.ForumConfig.Conn)
			Dim Reader As OleDbDataReader = Command.ExecuteReader()
			If Reader.Read Then
				ValviNixVote.VoteID = Reader.GetInt32(0)
				ValviNixVote.VoteContent = Reader.GetString(1)
				ValviNixVote.VoteCount = Reader.GetString(2)
				ValviNixVote.VoteType = Reader.GetByte(3)
				ValviNixVote.IsLocked = Reader.GetByte(4)
				ValviNixVote.VoterCount = Reader.GetInt32(5)
				ValviNixVote.TimeOut = Reader.GetDateTime(6)
				ValviNixVote.PostCount = Reader.GetInt32(7)
				ValviNixVote.UserMoney = Reader.GetInt32(8)
				ValviNixVote.UserExperience = Reader.GetInt32(9)
				' Item texts and counts are both pipe-separated and paired by position. For
				' example, "Yes|No" with "4|9" gives item 1 "Yes" with 4 votes and item 2 "No"
				' with 9. The count list needs at least as many entries as the text list.
				Dim Content() As String = Split(ValviNixVote.VoteContent, "|")
				Dim Count() As String = Split(ValviNixVote.VoteCount, "|")
				Dim I As Integer
				Dim VoteItem As ValviNixVoteItem
				For I = 0 To Content.Length - 1
					VoteItem = New ValviNixVoteItem
					VoteItem.ItemIndex = I + 1
					VoteItem.VoteItem = Content(I)
					VoteItem.VoteCount = CInt(Count(I))
					' VoteType 1 shows items as check boxes; any other value shows them as radio
					' buttons.
					If ValviNixVote.VoteType = 1 Then
						VoteItem.VoteType = "CheckBox"
					Else
						VoteItem.VoteType = "Radio"
					End If
					ValviNixVote.Add(VoteItem)
				Next
			End If
			Reader.Close()
			Command.Dispose()
			Return ValviNixVote
		End Function
#End Region
#Region "编辑"
		'查询帖子
		Function ValviNixGetEditPost(ByVal TopicID As Integer, ByVal PostID As Integer) As ValviNixPost Implements IIxneTroData.ValviNixGetEditPost
			' A TopicID of 0 in the result means the topic was not found. If the topic exists but
			' the post does not, PostID is 0.
			Dim ValviNixPost As New ValviNixPost
			Dim Command As OleDbCommand = New OleDbCommand("Select TopicID,Title,PostTable,TopicType,ReadCount,IsVote,VoteID,TopicAuthor From [ValviNixTopic] Where TopicID=" & TopicID, IxneTro.ValviNixCheck.ForumConfig.Conn)
			Dim Reader As OleDbDataReader = Command.ExecuteReader()
			If Reader.Read Then
				ValviNixPost.TopicID = Reader.GetInt32(0)
				ValviNixPost.Title = Reader.GetString(1)
				ValviNixPost.PostTable = Reader.GetString(2)
				ValviNixPost.TopicType = Reader.GetByte(3)
				' The author column is read through the indexer with CStr instead of GetString.
				ValviNixPost.TopicAuthor = CStr(Reader(7))
			Else
				ValviNixPost.TopicID = 0
			End If
			Reader.Close()
			If ValviNixPost.TopicID <> 0 Then
				' The inner join skips a post whose author has no ValviNixUser row, so such a post
				' reads as not found.
				Dim PostSQL As String = "Select H.PostAuthor,H.Topic,H.Content,H.PublicTime,H.IsSign,H.IsEmail,U.UserGroupID,H.PostID From [" & _
				  ValviNixPost.PostTable & "] H Inner Join [ValviNixUser] U On H.PostAuthor=U.UserName" & _
				   " Where H.RootID=" & ValviNixPost.TopicID & " And H.PostID=" & PostID

				' The post is matched on both RootID and PostID, so a PostID from another topic is
				' not found.
				Command = New OleDbCommand(PostSQL, IxneTro.ValviNixCheck.ForumConfig.Conn)
				Reader = Command.ExecuteReader()
				If Reader.Read Then
					ValviNixPost.TopicAuthor = Reader.GetString(0)
					ValviNixPost.Title = Reader.GetString(1)
					ValviNixPost.Content = Reader.GetString(2)
					ValviNixPost.PublicTime = Reader.GetDateTime(3)
					ValviNixPost.IsSign = Reader.GetBoolean(4)
					ValviNixPost.IsEmail = Reader.GetByte(5)
					ValviNixPost.RootID = Reader.GetInt32(6)
					ValviNixPost.PostID = Reader.GetInt32(7)
				Else
					ValviNixPost.PostID = 0
				End If
				Reader.Close()
			End If
			Command.Dispose()
			Return ValviNixPost
		End Function
		'保存编辑
		Function ValviNixSaveEdit(ByVal ValviNixPost As ValviNixPost) As ValviNixGoto Implements IIxneTroData.ValviNixSaveEdit
			' IsOk stays False unless the post row is found and rewritten.
			Dim ValviNixGoto As New ValviNixGoto
			'更新论坛和主题的最后回复
			Dim Check As Boolean = False
			Dim Info As String = Nothing
			Dim Command As OleDbCommand
			Dim Reader As OleDbDataReader
			Dim UpdateSQL As String
			' The forum's stored last-post line is assigned to index 0 of the post, and indexes 1,
			' 4 and 5 are read back to rebuild it. The rebuilt line has the new title cut to 40
			' characters with "|$" removed, so "Hello|$World" becomes "HelloWorld", and it gets
			' the current time.
			Dim UpdateInfoSQL As String = "Select LastPostInfo From [ValviNixForum] Where ForumID=" & ValviNixPost.ForumID
			Command = New OleDbCommand(UpdateInfoSQL, IxneTro.ValviNixCheck.ForumConfig.Conn)
			Reader = Command.ExecuteReader
			If Reader.Read Then
				ValviNixPost(0) = Reader.GetString(0)
				' Info is rebuilt only when index 5 equals the edited PostID. In the line written
				' by ValviNixSaveReply, field 5 is the reply's PostID, so only a last post that is
				' this post gets the new title.
				If CType(ValviNixPost(5), Double) = ValviNixPost.PostID Then
					Info = ValviNixPost(0) & "|$" & ValviNixPost(1) & "|$" & ValviNixPost.ForumID & "|$" & Left(ValviNixPost.Title, 40).Replace("|$", "") & "|$" & ValviNixPost(4) & "|$" & ValviNixPost(5) & "|$" & Now
					Check = True
				End If
			End If
			Reader.Close()
			If Check Then
				UpdateInfoSQL = "Update [ValviNixForum] Set LastPostInfo=? Where ForumID=" & ValviNixPost.ForumID
				Command = New OleDbCommand(UpdateInfoSQL, IxneTro.ValviNixCheck.ForumConfig.Conn)
				AddTextParameter(Command, Info)
				Command.ExecuteNonQuery()
				' Check is reset after each write, so the topic step below decides on its own
				' whether to update.
				Check = False
			End If
			' The same last-post check and rebuild is repeated for the topic's own line.
			UpdateInfoSQL = "Select LastPostInfo From [ValviNixTopic] Where TopicID=" & ValviNixPost.TopicID
			Command = New OleDbCommand(UpdateInfoSQL, IxneTro.ValviNixCheck.ForumConfig.Conn)
			Reader = Command.ExecuteReader
			If Reader.Read Then
				ValviNixPost(0) = Reader.GetString(0)
				If CType(ValviNixPost(5), Double) = ValviNixPost.PostID Then
					Info = ValviNixPost(0) & "|$" & ValviNixPost(1) & "|$" & ValviNixPost.ForumID & "|$" & Left(ValviNixPost.Title, 40).Replace("|$", "") & "|$" & ValviNixPost(4) & "|$" & ValviNixPost(5) & "|$" & Now
					Check = True
				End If
			End If
			Reader.Close()
			If Check Then
				UpdateInfoSQL = "Update [ValviNixTopic] Set LastPostInfo=? Where TopicID=" & ValviNixPost.TopicID
				Command = New OleDbCommand(UpdateInfoSQL, IxneTro.ValviNixCheck.ForumConfig.Conn)
				AddTextParameter(Command, Info)
				Command.ExecuteNonQuery()
				Check = False
			End If
			' The stored PostAuthor is put into UserPassword and compared with TopicAuthor, the
			' name of the editor, to choose the wording of the edit stamp. If the post row is
			' missing, nothing more is written.
			Dim SQL As String = "Select ParentID,PostAuthor From [" & ValviNixPost.PostTable & "] Where PostID=" & ValviNixPost.PostID
			Command = New OleDbCommand(SQL, IxneTro.ValviNixCheck.ForumConfig.Conn)
			Reader = Command.ExecuteReader
			If Reader.Read Then
				ValviNixPost.ParentID = Reader.GetInt32(0)
				ValviNixPost.UserPassword = Reader.GetString(1)
				Check = True
			End If
			Reader.Close()
			If Check Then
				' When ParentID is 0, the topic's title and TopicType are also updated from the
				' edited post.
				If ValviNixPost.ParentID = 0 Then
					UpdateSQL = "Update [ValviNixTopic] Set Title=?,TopicType=" & ValviNixPost.TopicType & " Where TopicID=" & ValviNixPost.TopicID
					Command = New OleDbCommand(UpdateSQL, IxneTro.ValviNixCheck.ForumConfig.Conn)
					AddTextParameter(Command, ValviNixPost.Title)
					Command.ExecuteNonQuery()
				End If
				' Any earlier edit stamp is removed, in both its bracket-markup and HTML forms,
				' before a new one is appended. This keeps repeated edits from piling up stamps.
				ValviNixPost.Content = Regex.Replace(ValviNixPost.Content, "\[align=right\]\[color=#000066\](.*)\[\/color\]\[\/align\]", "", RegexOptions.IgnoreCase)
				ValviNixPost.Content = Regex.Replace(ValviNixPost.Content, "<div align=right><font color=#000066>(.*)<\/font><\/div>", "", RegexOptions.IgnoreCase)

				If ValviNixPost.TopicAuthor <> ValviNixPost.UserPassword Then
					ValviNixPost.Content = ValviNixPost.Content & vbCr & vbLf & "[align=right]" & "[color=#000066][此贴子已经被" & ValviNixPost.TopicAuthor & "于" & Now & "编辑过][/color][/align]" & vbCr
				Else
					ValviNixPost.Content = ValviNixPost.Content & vbCr & vbLf & "[align=right]" & "[color=#000066][此贴子已经被作者于" & Now & "编辑过][/color][/align]" & vbCr
				End If
				ValviNixPost.UBBCodes = ValviNixPost.UBBCodes & "25,27,"
				ValviNixPost.AuthorIP = HttpContext.Current.Request.UserHostAddress.Replace("'", "")
				' The five ? placeholders are Topic, Content, AuthorIP, Expression and UBBCodes,
				' in that order. IsUpLoad is written only when it is 1, so an edit never clears an
				' existing upload flag.
				UpdateSQL = "Update [" & ValviNixPost.PostTable & "] Set Topic=?,Content=?,Length=" & ValviNixPost.Length & _
				   ",AuthorIP=?,Expression=?" & _
				   ",IsSign=" & CType(ValviNixPost.IsSign, Byte) & _
				   ",IsEmail=" & ValviNixPost.IsEmail & _
				   ",UBBCodes=?"
				If ValviNixPost.IsUpLoad = 1 Then
					UpdateSQL = UpdateSQL & ",IsUpLoad=" & ValviNixPost.IsUpLoad
				End If
				UpdateSQL = UpdateSQL & " Where PostID=" & ValviNixPost.PostID
				Command = New OleDbCommand(UpdateSQL, IxneTro.ValviNixCheck.ForumConfig.Conn)
				AddTextParameter(Command, ValviNixPost.Title)
				AddTextParameter(Command, ValviNixPost.Content)
				AddTextParameter(Command, ValviNixPost.AuthorIP)
				AddTextParameter(Command, ValviNixPost.Expression)
				AddTextParameter(Command, ValviNixPost.UBBCodes)
				Command.ExecuteNonQuery()
				' The caller is sent back to the edited post inside its topic.
				ValviNixGoto.IsOk = True
				ValviNixGoto.TopicID = ValviNixPost.TopicID
				ValviNixGoto.ReplyID = ValviNixPost.PostID
			End If
			Command.Dispose()
			Return ValviNixGoto
		End Function

#End Region
	End Class
End Namespace
