' Runs the forum's admin data operations against an OLE DB database, all on the shared connection
' ForumConfig.Conn, which none of these methods opens. ValviNixUserAction applies one of three
' bulk actions to a comma-separated list of user IDs: removing users from every related table,
' moving them into a group at that group's lowest grade, or flagging all their posts as deleted
' and reducing their counters. ValviNix_UserWealth writes a user-setting string to the site
' defaults, to chosen forums, or to both, then drops the matching cache entries and calls the
' loaders again. The admin methods list, read, edit, add and remove rows of ValviNixAdmin. Adding
' or removing an admin also moves the user named in FrontUser into group 1 or group 4.
Imports IxneTro.Components
Imports IxneTro.ValviNixCheck
Imports System.Data.OleDb
Imports System.Web.Caching
Imports System.Web


Namespace Data
    Partial Public Class IxneTroData : Implements IIxneTroData

#Region "Private Fields"

#End Region

#Region "Public Methods"

	''' <summary>
	''' UserAction picks the operation (1, 2 or 3), and any other value runs no query. Each element
	''' of UserID goes through CInt before it is placed in SQL, so a non-numeric element throws
	''' part-way through and leaves the earlier IDs already processed. UserMoney and UserExperience
	''' are per-post amounts that only action 3 reads.
	''' </summary>
	Public Function ValviNixUserAction(ByVal UserAction As Byte, ByVal UserID As String, ByVal UserGroupID As Integer, ByVal UserMoney As Integer, ByVal UserExperience As Integer) As Boolean Implements IIxneTroData.ValviNixUserAction
		Dim Query As OleDbCommand
		Dim SQLQuery As String
		Dim UsersID() As String = Split(UserID, ",")
		Dim Forum As ValviNixList
		Dim i, n As Int32
		' The list is read once, and actions 1 and 3 use each entry's ValviNixName as the name of
		' a table whose rows carry PostAuthor.
		Dim ForumList As ValviNixLists = ValviNixLists()
		Dim Username As String
		If UserAction = 1 Then
			'/ 删除用户
			For i = 0 To UsersID.Length - 1

				' The name is looked up first because the dependent tables key on a user name
				' rather than on UserID. If no row matches, ExecuteScalar gives Nothing, which VB
				' treats as equal to "", so that ID is skipped.
				SQLQuery = "Select UserName From [ValviNixUser] Where UserID=" & CInt(UsersID(i))
				Query = New OleDbCommand(SQLQuery, ForumConfig.Conn)
				Username = Query.ExecuteScalar
				If Username <> "" Then
					SQLQuery = "Delete From [ValviNixSms] Where Author=? Or Incept=?"
					Query = New OleDbCommand(SQLQuery, ForumConfig.Conn)
					Query.Parameters.Add(New OleDbParameter("@Author", Username))
					Query.Parameters.Add(New OleDbParameter("@Incept", Username))
					Query.ExecuteNonQuery()

					SQLQuery = "Delete From [ValviNixFriend] Where UserName=?"
					Query = New OleDbCommand(SQLQuery, ForumConfig.Conn)
					Query.Parameters.Add(New OleDbParameter("@UserName", Username))
					Query.ExecuteNonQuery()

					SQLQuery = "Delete From [ValviNixFriendGroup] Where UserName=?"
					Query = New OleDbCommand(SQLQuery, ForumConfig.Conn)
					Query.Parameters.Add(New OleDbParameter("@UserName", Username))
					Query.ExecuteNonQuery()

					SQLQuery = "Delete From [ValviNixTopic] Where TopicAuthor=?"
					Query = New OleDbCommand(SQLQuery, ForumConfig.Conn)
					Query.Parameters.Add(New OleDbParameter("@TopicAuthor", Username))
					Query.ExecuteNonQuery()

					' Posts are hard-deleted from every listed table here, whereas action 3 only
					' sets IsDel.
					For n = 0 To ForumList.Count - 1
						Forum = ForumList(n)
						SQLQuery = "Delete From [" + Forum.ValviNixName + "] Where PostAuthor=?"
						Query = New OleDbCommand(SQLQuery, ForumConfig.Conn)
						Query.Parameters.Add(New OleDbParameter("@PostAuthor", Username))
						Query.ExecuteNonQuery()
					Next

					SQLQuery = "Delete From [ValviNixBest] Where Author=?"
					Query = New OleDbCommand(SQLQuery, ForumConfig.Conn)
					Query.Parameters.Add(New OleDbParameter("@Author", Username))
					Query.ExecuteNonQuery()

					SQLQuery = "Delete From [ValviNixUpFile] Where UserName=?"
					Query = New OleDbCommand(SQLQuery, ForumConfig.Conn)
					Query.Parameters.Add(New OleDbParameter("@UserName", Username))
					Query.ExecuteNonQuery()

					' The user row goes last, after every delete that matched on the name looked
					' up from it.
					SQLQuery = "Delete From [ValviNixUser] Where UserID=" & CInt(UsersID(i))
					Query = New OleDbCommand(SQLQuery, ForumConfig.Conn)
					Query.ExecuteNonQuery()
				End If
				Username = ""
			Next
		ElseIf UserAction = 2 Then
			'/ 提升会员为指定用户组
			Dim GradeName, GradePic, UserGroupName As String
			Dim i3 As Byte
			'/ 获取用户组及其上等级的等级名,等级,图片
			SQLQuery = "Select Top 1 U.UserGroupName,G.UserGradeName,G.UserGradePic,G.UserGrade From [ValviNixUserGrade] G Inner Join [ValviNixUserGroup] U On U.UserGroupID=G.UserGroupID Where G.UserGroupID=" & UserGroupID & " Order By LeastPost Asc"
			Query = New OleDbCommand(SQLQuery, ForumConfig.Conn)
			Dim QueryData As OleDb.OleDbDataReader = Query.ExecuteReader
			If QueryData.Read Then
				UserGroupName = QueryData.GetString(0)
				GradeName = QueryData.GetString(1)
				GradePic = QueryData.GetString(2)
				i3 = QueryData.GetByte(3)
			End If
			' The reader must be closed before the updates below run other commands on the same
			' connection.
			QueryData.Close()
			For i = 0 To UsersID.Length - 1
				' The numeric values are concatenated and the three text values bound through ?
				' markers. OLE DB binds these by position, so the Add calls must follow the order
				' UserGroup, UserGradeName, UserGradePic. For example, element "17", group 5 and
				' grade 2 give ...UserGroupID=5,...,UserGrade=2 Where UserID=17.
				SQLQuery = "Update [ValviNixUser] Set UserGroup=?,UserGroupID=" & UserGroupID & ",UserGradeName=?,UserGradePic=?,UserGrade=" & i3 & " Where UserID=" & CInt(UsersID(i))
				Query = New OleDbCommand(SQLQuery, ForumConfig.Conn)
				Query.Parameters.Add(New OleDbParameter("@UserGroup", UserGroupName & ""))
				Query.Parameters.Add(New OleDbParameter("@UserGradeName", GradeName & ""))
				Query.Parameters.Add(New OleDbParameter("@UserGradePic", GradePic & ""))
				Query.ExecuteNonQuery()
			Next
		ElseIf UserAction = 3 Then
			'/ 删除用户的全部帖子
			Dim UserPostCount As Int32
			' UserPostCount sums one user's counts over all listed tables and is reset to 0 at the
			' end of each ID.
			For i = 0 To UsersID.Length - 1
				SQLQuery = "Select UserName From [ValviNixUser] Where UserID=" & CInt(UsersID(i))
				Query = New OleDbCommand(SQLQuery, ForumConfig.Conn)
				Username = Query.ExecuteScalar
				If Username <> "" Then
					For n = 0 To ForumList.Count - 1
						Forum = ForumList(n)
						SQLQuery = "Select Count(PostID) From [" + Forum.ValviNixName + "] Where PostAuthor=? And IsDel=0"
						Query = New OleDbCommand(SQLQuery, ForumConfig.Conn)
						Query.Parameters.Add(New OleDbParameter("@PostAuthor", Username))
						' The count covers the rows by this author in the board table that are not
						' flagged yet, and is taken before they are flagged.
						UserPostCount += CInt(Query.ExecuteScalar)

						SQLQuery = "Update [" + Forum.ValviNixName + "] Set IsDel=1 Where PostAuthor=?"
						Query = New OleDbCommand(SQLQuery, ForumConfig.Conn)
						Query.Parameters.Add(New OleDbParameter("@PostAuthor", Username))
						Query.ExecuteNonQuery()
					Next

					' Rows in ValviNixBest are removed outright, while posts and topics are only
					' flagged with IsDel=1.
					SQLQuery = "Delete From [ValviNixBest] Where Author=?"
					Query = New OleDbCommand(SQLQuery, ForumConfig.Conn)
					Query.Parameters.Add(New OleDbParameter("@Author", Username))
					Query.ExecuteNonQuery()

					SQLQuery = "Update [ValviNixTopic] Set IsDel=1 Where TopicAuthor=?"
					Query = New OleDbCommand(SQLQuery, ForumConfig.Conn)
					Query.Parameters.Add(New OleDbParameter("@TopicAuthor", Username))
					Query.ExecuteNonQuery()

					' Each counter drops by the summed post count times the per-post amount. For
					' example, 4 posts with UserMoney 2 and UserExperience 3 subtract 4 from
					' UserTopicNum, 8 from UserMoney and 12 from UserExperience. Flagged topics do
					' not add to the count.
					SQLQuery = "Update [ValviNixUser] Set UserTopicNum=UserTopicNum - " & UserPostCount & ",UserMoney=UserMoney - " & UserPostCount * UserMoney & ",UserExperience=UserExperience - " & UserPostCount * UserExperience & " Where UserID=" & CInt(UsersID(i))
					Query = New OleDbCommand(SQLQuery, ForumConfig.Conn)
					Query.ExecuteNonQuery()

				End If
				UserPostCount = 0
				Username = ""
			Next
		End If
		Query.Dispose()
		Return True
	End Function

	''' <summary>用户资料选项是否设为默认值及全局保存到板块</summary>
	Public Function ValviNix_UserWealth(ByVal IsDefault As Boolean, ByVal SaveForums As String, ByVal Default_UserSetting As String) As Boolean Implements IIxneTroData.ValviNix_UserWealth
		_SQLQuery += 1
		Dim Query As OleDbCommand
		Dim Cache As Cache = HttpContext.Current.Cache
		If IsDefault = True Then
			Query = New OleDbCommand("Update [IxneTroInfo] Set Default_UserSetting=?", ForumConfig.Conn)
			Query.Parameters.Add(New OleDbParameter("@Default_UserSetting", Default_UserSetting & ""))
			Query.ExecuteNonQuery()
			' The cache entry is removed after the update so it cannot keep serving the old
			' setting, and GetDefaultInfo is called right away.
			Cache.Remove("GetDefaultInfo")
			GetDefaultInfo()
		End If
		If SaveForums <> "" Then
			' Spaces are stripped before splitting, so " 3, 7 ,12" becomes {"3","7","12"}. The
			' CInt round trip keeps non-numbers out of the In (...) list, and a bad element such
			' as one left by a trailing comma throws before any forum is updated.
			Dim Forums As String() = SaveForums.Replace(" ", "").Split(",")
			Dim ForumIDs(Forums.Length - 1) As String
			For i As Int32 = 0 To Forums.Length - 1
				ForumIDs(i) = CStr(CInt(Forums(i)))
			Next
			Query = New OleDbCommand("Update [ValviNixForum] Set Forum_UserSetting=? Where ForumID In (" & Join(ForumIDs, ",") & ")", ForumConfig.Conn)
			Query.Parameters.Add(New OleDbParameter("@Forum_UserSetting", Default_UserSetting & ""))
			Query.ExecuteNonQuery()
			For i As Int32 = 0 To Forums.Length - 1
				' Each forum's cache key is "ValviNixSignerForum" followed by the ID text as
				' split, and GetSignerForum then receives the numeric ID.
				Cache.Remove("ValviNixSignerForum" + Forums(i))
				GetSignerForum(CInt(Forums(i)))
			Next
		End If
		' Query is still Nothing when IsDefault is False and SaveForums is empty.
		If Query IsNot Nothing Then Query.Dispose()
		Return True
	End Function

	''' <summary>获取全部管理员列表</summary>
	Public Function ValviNix_AdminList() As ValviNixAdmins Implements IIxneTroData.ValviNix_AdminList
		Dim Admins As New ValviNixAdmins
		Dim Admin As ValviNixAdmin
		' Rows come newest AdminID first. GetString and GetDateTime throw on DBNull, so all four
		' columns need values in every row.
		Dim Query As OleDbCommand = New OleDbCommand("Select AdminID,AdminName,LastLogin,AdminLastIP From [ValviNixAdmin] Order By AdminID Desc", ForumConfig.Conn)
		Dim QueryData As OleDb.OleDbDataReader = Query.ExecuteReader
		Do While QueryData.Read
			Admin = New ValviNixAdmin
			Admin.AdminID = QueryData.GetInt32(0)
			Admin.AdminName = QueryData.GetString(1)
			Admin.LastLogin = QueryData.GetDateTime(2)
			Admin.AdminLastIP = QueryData.GetString(3)
			Admins.Add(Admin)
		Loop
		QueryData.Close()
		Query.Dispose()
		Return Admins
	End Function

	''' <summary>获取一位管理员的资料</summary>
	''' <param name="AdminID">管理员ID</param>
	Public Function ValviNix_GetSingerAdmin(ByVal AdminID As Integer) As ValviNixAdmin Implements IIxneTroData.ValviNix_GetSingerAdmin
		Dim SingerAdmin As New ValviNixAdmin
		Dim Query As OleDbCommand = New OleDbCommand("Select AdminID,AdminName,AdminPassword,AdminFlag,LastLogin,AdminLastIP,FrontUser From [ValviNixAdmin] Where AdminID=" & AdminID, ForumConfig.Conn)
		Dim QueryData As OleDb.OleDbDataReader = Query.ExecuteReader
		' AdminFlag is the only column checked for DBNull. When it is null, the property keeps
		' whatever default ValviNixAdmin gives it.
		If QueryData.Read Then
			SingerAdmin.AdminID = QueryData.GetInt32(0)
			SingerAdmin.AdminName = QueryData.GetString(1)
			SingerAdmin.AdminPassword = QueryData.GetString(2)
			If Not QueryData.IsDBNull(3) Then
				SingerAdmin.AdminFlag = QueryData.GetString(3)
			End If
			SingerAdmin.LastLogin = QueryData.GetDateTime(4)
			SingerAdmin.AdminLastIP = QueryData.GetString(5)
			SingerAdmin.FrontUser = QueryData.GetString(6)
		Else
			' A missing admin yields an object with AdminID 0 rather than Nothing, so callers test
			' AdminID.
			SingerAdmin.AdminID = 0
		End If
		QueryData.Close()
		Query.Dispose()
		Return SingerAdmin
	End Function

	''' <summary>编辑管理员资料</summary>
	''' <param name="ValviNixAdmin">管理员实体类</param>
	Public Function ValviNix_SaveAdmin(ByVal ValviNixAdmin As ValviNixAdmin) As Boolean Implements IIxneTroData.ValviNix_SaveAdmin
		Dim SQLQuery As String
		' An empty AdminPassword leaves the stored password untouched and updates only the name.
		If ValviNixAdmin.AdminPassword <> "" Then
			SQLQuery = "Update [ValviNixAdmin] Set AdminName=?,AdminPassword=? Where AdminID=" & ValviNixAdmin.AdminID
		Else
			SQLQuery = "Update [ValviNixAdmin] Set AdminName=? Where AdminID=" & ValviNixAdmin.AdminID
		End If
		Dim Query As OleDbCommand = New OleDbCommand(SQLQuery, ForumConfig.Conn)
		' Positional binding requires the name parameter before the password, matching
		' AdminName=?,AdminPassword=?.
		Query.Parameters.Add(New OleDbParameter("@AdminName", ValviNixAdmin.AdminName & ""))
		If ValviNixAdmin.AdminPassword <> "" Then
			Query.Parameters.Add(New OleDbParameter("@AdminPassword", ValviNixAdmin.AdminPassword))
		End If
		Query.ExecuteNonQuery()
		Query.Dispose()
		Return True
	End Function

	''' <summary>删除管理员</summary>
	''' <param name="AdminID">管理员ID</param>
	Public Function ValviNix_DelAdmin(ByVal AdminID As Integer) As Boolean Implements IIxneTroData.ValviNix_DelAdmin
		' FrontUser is read before the delete, since the row is gone afterwards. If no row
		' matches, AdminName is Nothing and is sent as "" below.
		Dim SQLQuery As String = "Select FrontUser From [ValviNixAdmin] Where AdminID=" & AdminID
		Dim Query As OleDbCommand = New OleDbCommand(SQLQuery, ForumConfig.Conn)
		Dim AdminName As String = Query.ExecuteScalar
		Query = New OleDbCommand("Delete From [ValviNixAdmin] Where AdminID=" & AdminID, ForumConfig.Conn)
		Query.ExecuteNonQuery()
		' The same lowest-LeastPost lookup as action 2, but for group 4. In this column order
		' UserGrade is index 2 and UserGradePic is index 3.
		SQLQuery = "Select Top 1 U.UserGroupName,G.UserGradeName,UserGrade,UserGradePic From [ValviNixUserGrade] G Inner Join [ValviNixUserGroup] U On G.UserGroupID=U.UserGroupID Where G.UserGroupID=4 Order By LeastPost Asc"
		Query = New OleDbCommand(SQLQuery, ForumConfig.Conn)
		Dim QueryData As OleDb.OleDbDataReader = Query.ExecuteReader
		Dim i3 As Byte
		Dim GradeName, GradePic, UserGroupName As String
		If QueryData.Read Then
			UserGroupName = QueryData.GetString(0)
			GradeName = QueryData.GetString(1)
			i3 = QueryData.GetByte(2)
			GradePic = QueryData.GetString(3)
		End If
		QueryData.Close()
		' The user whose UserName equals the removed admin's FrontUser is moved to group 4 with
		' that grade. No user row changes if none has that name.
		SQLQuery = "Update [ValviNixUser] Set UserGroupID=4,UserGroup=?,UserGradeName=?,UserGrade=" & i3 & ",UserGradePic=? Where UserName=?"
		Query = New OleDbCommand(SQLQuery, ForumConfig.Conn)
		Query.Parameters.Add(New OleDbParameter("@UserGroup", UserGroupName & ""))
		Query.Parameters.Add(New OleDbParameter("@UserGradeName", GradeName & ""))
		Query.Parameters.Add(New OleDbParameter("@UserGradePic", GradePic & ""))
		Query.Parameters.Add(New OleDbParameter("@UserName", AdminName & ""))
		Query.ExecuteNonQuery()
		Query.Dispose()
		Return True
	End Function

	''' <summary>添加管理员</summary>
	''' <param name="ValviNixAdmin">管理员实体类</param>
	Public Function ValviNix_AddAdmin(ByVal ValviNixAdmin As ValviNixAdmin) As Boolean Implements IIxneTroData.ValviNix_AddAdmin
		Dim SQLQuery As String
		' LastLogin is the current time from Now(), rendered as text in the server culture, and
		' AdminLastIP is the request address with single quotes removed. Both are placed in the
		' SQL text, and AdminFlag starts as '0'.
		SQLQuery = "Insert Into [ValviNixAdmin] (AdminName,AdminPassword,LastLogin,AdminLastIP,FrontUser,AdminFlag) Values (?,?,'" & Now() & "','" & HttpContext.Current.Request.UserHostAddress.Replace("'", "") & "',?,'0')"
		Dim Query As OleDbCommand = New OleDbCommand(SQLQuery, ForumConfig.Conn)
		Query.Parameters.Add(New OleDbParameter("@AdminName", ValviNixAdmin.AdminName & ""))
		Query.Parameters.Add(New OleDbParameter("@AdminPassword", ValviNixAdmin.AdminPassword & ""))
		Query.Parameters.Add(New OleDbParameter("@FrontUser", ValviNixAdmin.FrontUser & ""))
		Query.ExecuteNonQuery()
		' There is no Top 1 or ordering here, so the first grade row the database returns for
		' group 1 is the one used.
		SQLQuery = "Select U.UserGroupName,G.UserGradeName,UserGrade,UserGradePic From [ValviNixUserGrade] G Inner Join [ValviNixUserGroup] U On G.UserGroupID=U.UserGroupID Where G.UserGroupID=1"
		Query = New OleDbCommand(SQLQuery, ForumConfig.Conn)
		Dim QueryData As OleDb.OleDbDataReader = Query.ExecuteReader
		Dim i3 As Byte
		Dim GradeName, GradePic, UserGroupName As String
		If QueryData.Read Then
			UserGroupName = QueryData.GetString(0)
			GradeName = QueryData.GetString(1)
			i3 = QueryData.GetByte(2)
			GradePic = QueryData.GetString(3)
		End If
		QueryData.Close()
		' The user named in FrontUser is moved into group 1 with that grade, with the parameters
		' in the same order as the ? markers.
		SQLQuery = "Update [ValviNixUser] Set UserGroupID=1,UserGroup=?,UserGradeName=?,UserGrade=" & i3 & ",UserGradePic=? Where UserName=?"
		Query = New OleDbCommand(SQLQuery, ForumConfig.Conn)
		Query.Parameters.Add(New OleDbParameter("@UserGroup", UserGroupName & ""))
		Query.Parameters.Add(New OleDbParameter("@UserGradeName", GradeName & ""))
		Query.Parameters.Add(New OleDbParameter("@UserGradePic", GradePic & ""))
		Query.Parameters.Add(New OleDbParameter("@UserName", ValviNixAdmin.FrontUser & ""))
		Query.ExecuteNonQuery()
		Query.Dispose()
		Return True
	End Function

	''' <summary>保存管理员权限</summary>
	''' <param name="AdminID">管理员ID</param>
	''' <param name="AdminFlag">权限值</param>
	Public Function ValviNix_SaveAdminPress(ByVal AdminID As Integer, ByVal AdminFlag As String) As Boolean Implements IIxneTroData.ValviNix_SaveAdminPress
		' A Nothing AdminFlag is stored as "" through & "", and other values are stored exactly as
		' given.
		Dim SQLQuroy As String = "Update [ValviNixAdmin] Set AdminFlag=? Where AdminID=" & AdminID
		Dim Query As OleDbCommand = New OleDbCommand(SQLQuroy, ForumConfig.Conn)
		Query.Parameters.Add(New OleDbParameter("@AdminFlag", AdminFlag & ""))
		Query.ExecuteNonQuery()
		Return True
	End Function

#End Region

End Class

End Namespace
