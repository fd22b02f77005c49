Imports System.Text
Imports System.Web
Imports System.Data.OleDb
Imports IxneTro.Components

Namespace Data
Partial Public Class IxneTroData
	Implements IIxneTroData

	''' <summary>
	''' Reads one topic by TopicID and, when the row exists, adds one to its stored ReadCount. A
	''' missing row is reported as TopicID 0, not as Nothing. The returned ReadCount is the value
	''' read before the update, so a topic stored with 10 reads comes back as 10 while the table now
	''' holds 11.
	''' </summary>
	Public Function ValviNixGetSingerTopic(ByVal TopicID As Integer) As ValviNixTopicList Implements IIxneTroData.ValviNixGetSingerTopic
		Dim m_SingerTopic As New ValviNixTopicList
		_SQLQuery += 1
		Dim objCommand As OleDbCommand = New OleDbCommand("Select TopicID,Title,PostTable,TopicType,ReadCount,IsVote,VoteID,TopicAuthor From [ValviNixTopic] Where TopicID=" & TopicID,ValviNixCheck.ForumConfig.Conn)
		Dim Result As OleDbDataReader = objCommand.ExecuteReader()
		If Result.Read() Then
			m_SingerTopic.TopicID = Result.GetInt32(0)
			m_SingerTopic.Title = Result.GetString(1)
			m_SingerTopic.PostTable = Result.GetString(2)
			m_SingerTopic.TopicType = Result.GetByte(3)
			m_SingerTopic.ReadCount = Result.GetInt32(4)
			m_SingerTopic.IsVote = Result.GetBoolean(5)
			If Not Result.IsDBNull(6) Then m_SingerTopic.VoteID = Result.GetInt32(6)
			m_SingerTopic.TopicAuthor = Result(7)
		Else
			m_SingerTopic.TopicID = 0
		End If
		' The reader is closed here so that the Update below runs on the same connection with no
		' reader left open on it.
		Result.Close()

		'更新阅读数量
		If m_SingerTopic.TopicID > 0 Then
			objCommand = New OleDbCommand("Update [ValviNixTopic] Set ReadCount=ReadCount+1 Where TopicID=" & TopicID,ValviNixCheck.ForumConfig.Conn)
			objCommand.ExecuteNonQuery()
		End If
		objCommand.Dispose()
		Return m_SingerTopic
	End Function

	''' <summary>
	''' Returns every forum as ID, name and depth, ordered by ClassOrders and then ForumOrders. The
	''' list is built once and kept in the application-wide cache under ValviNixJumpForums for a
	''' year with no sliding expiry. Later calls from any request skip the database and see the
	''' forums as they were when the entry was made, until the entry is removed.
	''' </summary>
	Public Function ValviNixJumpForum() As ValviNixJumpForums Implements IIxneTroData.ValviNixJumpForum
		Dim m_Cache As System.Web.Caching.Cache = HttpContext.Current.Cache
		If IsNothing(m_Cache("ValviNixJumpForums")) Then
			Dim m_ValviNixJumpForums As New ValviNixJumpForums
			_SQLQuery += 1
			Dim objCommand As OleDbCommand = New OleDbCommand("Select ForumID,ForumName,ForumDepth From [ValviNixForum] Order By ClassOrders,ForumOrders",ValviNixCheck.ForumConfig.Conn)
			Dim Result As OleDbDataReader = objCommand.ExecuteReader()
			Dim m_ValviNixJumpForum As New ValviNixJumpForum
			While Result.Read()
				' Each row fills the current object and adds it, then the object is replaced with
				' a new one, so no row overwrites an entry already added.
				m_ValviNixJumpForum.ForumID = CType(Result("ForumID"), Integer)
				m_ValviNixJumpForum.ForumName = CType(Result("ForumName"), String)
				m_ValviNixJumpForum.ForumDepth = CType(Result("ForumDepth"), Short)
				m_ValviNixJumpForums.Add(m_ValviNixJumpForum)
				m_ValviNixJumpForum = New ValviNixJumpForum
			End While
			Result.Close()
			objCommand.Dispose()

			m_Cache.Insert("ValviNixJumpForums", m_ValviNixJumpForums, Nothing, DateTime.Now.AddYears(1), System.Web.Caching.Cache.NoSlidingExpiration)
		End If

		Return CType(m_Cache("ValviNixJumpForums"), ValviNixJumpForums)
	End Function

	''' <summary>
	''' Builds the navigation list for one forum. The first entry is the forum itself, from
	''' GetSignerForum, followed by its direct child forums in ForumOrders order. The list is cached
	''' per forum under ValviNixParentStr_Cache followed by the ID, so ForumID 5 uses
	''' ValviNixParentStr_Cache5 and keeps its list for a year unless the entry is removed.
	''' </summary>
	Public Function ValviNixForumNav(ByVal ForumID As Integer) As ValviNixForumNavs Implements IIxneTroData.ValviNixForumNav
		Dim m_Cache As System.Web.Caching.Cache = HttpContext.Current.Cache
		Dim _CacheParentStr As String = "ValviNixParentStr_Cache" & ForumID
		Dim m_ForumNavs As New ValviNixForumNavs
		If IsNothing(m_Cache(_CacheParentStr)) Then

			_SQLQuery += 1
			Dim myForum As ValviNixForum = Me.GetSignerForum(ForumID)
			Dim m_ForumNav As New ValviNixForumNav
			m_ForumNav.ForumID = myForum.ForumID
			m_ForumNav.ForumName = myForum.ForumName
			m_ForumNav.ParentID = myForum.ParentID
			m_ForumNavs.Add(m_ForumNav)

			' A forum whose ForumChild is 0 gets a one-entry list holding only itself. The child
			' query selects by ParentID, so it lists one level down and no grandchildren.
			If myForum.ForumChild > 0 Then
				Dim objCommand As OleDbCommand = New OleDbCommand("Select ForumID,ForumName,ParentID From [ValviNixForum] Where ParentID=" & ForumID & " Order By ForumOrders Asc",ValviNixCheck.ForumConfig.Conn)
				Dim Result As OleDbDataReader = objCommand.ExecuteReader()
				m_ForumNav = New ValviNixForumNav
				While Result.Read()
					m_ForumNav.ForumID = CType(Result("ForumID"), Integer)
					m_ForumNav.ForumName = CType(Result("ForumName"), String)
					m_ForumNav.ParentID = CType(Result("ParentID"), Integer)
					m_ForumNavs.Add(m_ForumNav)
					m_ForumNav = New ValviNixForumNav
				End While
				Result.Close()
				objCommand.Dispose()
			End If
			myForum = Nothing

			m_Cache.Insert(_CacheParentStr, m_ForumNavs, Nothing, DateTime.Now.AddYears(1), System.Web.Caching.Cache.NoSlidingExpiration)
		End If
		Return DirectCast(m_Cache(_CacheParentStr), ValviNixForumNavs)
	End Function

	''' <summary>
	''' Loads one skin row by SkinID and caches it per skin under ForumSkinCache followed by the ID,
	''' so SkinID 1 is kept under ForumSkinCache1. When no row matches, nothing is cached: the
	''' method writes a message to the response and calls Response.End. Response.End stops the
	''' request by raising ThreadAbortException, so no caller receives a result for a missing skin.
	''' </summary>
	Public Function ValviNixGetForumSkin(ByVal SkinID As Integer) As ValviNixForumSkin Implements IIxneTroData.ValviNixGetForumSkin
		Dim m_Cache As System.Web.Caching.Cache = HttpContext.Current.Cache
		Dim _SkinCacheInfo As String = "ForumSkinCache" & SkinID

		If IsNothing(m_Cache(_SkinCacheInfo)) Then

			_SQLQuery += 1
			Dim m_ForumSkin As ValviNixForumSkin

			'读入模板
			Dim objCommand As OleDbCommand = New OleDbCommand("Select SkinID,SkinName,Template,CssPath,NomalPath,StatePicPath,UBBPicPath,TopicPicPath,EmotCount,BoardPicPath,TopicFaceCount,UBBPicCount,UserFaceCount,IxneTroColors From ValviNixSkin Where SkinID=" & SkinID,ValviNixCheck.ForumConfig.Conn)
			Dim SqlDataReader As OleDbDataReader = objCommand.ExecuteReader()
			If SqlDataReader.Read() Then
				m_ForumSkin = New ValviNixForumSkin
				m_ForumSkin.SkinID = SqlDataReader("SkinID")
				m_ForumSkin.SkinName = CType(SqlDataReader("SkinName"),String)
				m_ForumSkin.Template = CType(SqlDataReader("Template"),String)
				m_ForumSkin.CssPath = CType(SqlDataReader("CssPath"),String)
				m_ForumSkin.NomalPath = CType(SqlDataReader("NomalPath"),String)
				m_ForumSkin.StatePicPath = CType(SqlDataReader("StatePicPath"),String)
				m_ForumSkin.UBBPicPath = CType(SqlDataReader("UBBPicPath"),String)
				m_ForumSkin.TopicPicPath = CType(SqlDataReader("TopicPicPath"),String)
				m_ForumSkin.EmotCount = CType(SqlDataReader("EmotCount"),Byte)
				' The table column BoardPicPath feeds the ForumPicPath property.
				m_ForumSkin.ForumPicPath = CType(SqlDataReader("BoardPicPath"),String)
				m_ForumSkin.TopicFaceCount = CType(SqlDataReader("TopicFaceCount"),Byte)
				m_ForumSkin.UBBPicCount = CType(SqlDataReader("UBBPicCount"),Byte)
				m_ForumSkin.UserFaceCount = CType(SqlDataReader("UserFaceCount"),Byte)
				m_ForumSkin.IxneTroColors = CType(SqlDataReader("IxneTroColors"),String)

				SqlDataReader.Close()
				'将模板写入缓存
				m_Cache.Insert(_SkinCacheInfo, m_ForumSkin, Nothing, DateTime.Now.AddYears(1), System.Web.Caching.Cache.NoSlidingExpiration)
			Else
				SqlDataReader.Close()
				HttpContext.Current.Response.Write("没有找到此模板，请指定正确的模板参数。")
				HttpContext.Current.Response.End()
			End If
			objCommand.Dispose()
		End If
		Return CType(m_Cache(_SkinCacheInfo),ValviNixForumSkin)
	End Function

	''' <summary>
	''' Returns all skins as one string in SkinID order, each entry written as the name, @#, the ID
	''' and $||$. Skins 1 Default and 2 Blue give Default@#1$||$Blue@#2$||$. Every entry, the last
	''' one included, ends with $||$, so splitting on it leaves a trailing empty item. The string is
	''' cached under ValviNixSkinList for a year.
	''' </summary>
	Public Function ValviNixForumSkinList() As String Implements IIxneTroData.ValviNixForumSkinList
		Dim m_Cache As System.Web.Caching.Cache = HttpContext.Current.Cache
		If IsNothing(m_Cache("ValviNixSkinList")) Then
			Dim stringBuf As StringBuilder = New StringBuilder()

			_SQLQuery += 1
			Dim objCommand As OleDbCommand = New OleDbCommand("Select SkinID,SkinName From ValviNixSkin Order By SkinID",ValviNixCheck.ForumConfig.Conn)
			Dim Result As OleDbDataReader = objCommand.ExecuteReader()

			Do  While Result.Read()
				stringBuf.Append(Result("SkinName"))
				stringBuf.Append("@#")
				stringBuf.Append(Result("SkinID"))
				stringBuf.Append("$||$")
			Loop
			Result.Close()
			objCommand.Dispose()
			m_Cache.Insert("ValviNixSkinList", stringBuf.ToString(), Nothing, DateTime.Now.AddYears(1), System.Web.Caching.Cache.NoSlidingExpiration)
		End If
		Return CType(m_Cache("ValviNixSkinList"), String)
	End Function

	''' <summary>
	''' Returns the current user. When ReLoad is False and Session holds a stored array, the user
	''' comes from that array; otherwise it comes from the database by UserName. The lookup yields
	''' UserID 0 when the name is unknown, when the password differs, or when the user's UserGrade
	''' has no row in ValviNixUserGrade, because of the inner join. The database path writes the
	''' array to Session for every result, including UserID 0, so later calls read it until ReLoad
	''' is passed.
	''' </summary>
	Public Function ValviNixGetUser(ByVal UserID As Integer, ByVal UserName As String, ByVal UserPassword As String, ByVal UserHidden As Integer, ByVal ForumID As Integer, ByVal Default_Setting37 As Integer, ByVal ReLoad As Boolean) As ValviNixUser Implements IIxneTroData.ValviNixGetUser
		Dim m_ValviNixUser As New ValviNixUser
		Dim m_UserOnLine As Boolean = False
		If ReLoad Then
			m_UserOnLine = False
		Else
			If IsNothing(HttpContext.Current.Session("UserID")) Then
				m_UserOnLine = False
			Else
				' An array with upper bound 4 or less counts as no stored user. The array written
				' below splits into 21 items, so its upper bound is 20.
				If UBound(CType(HttpContext.Current.Session("UserID"), Array), 1) <= 4 Then
					m_UserOnLine = False
				Else
					m_UserOnLine = True
				End If
			End If
		End If
		If m_UserOnLine Then
			'从Session数组中得到用户信息
			m_ValviNixUser.UserID = CType(HttpContext.Current.Session("UserID")(0), Integer)
			' LiveTime is set to the current time and ForumID comes from the parameter, so array
			' items 1 and 3 are written but not read back here.
			m_ValviNixUser.LiveTime = Now()
			m_ValviNixUser.PostTime = CType(HttpContext.Current.Session("UserID")(2), Date)
			m_ValviNixUser.ForumID = ForumID
			m_ValviNixUser.UserName = CType(HttpContext.Current.Session("UserID")(4), String)
			m_ValviNixUser.UserPassword = CType(HttpContext.Current.Session("UserID")(5), String)
			m_ValviNixUser.UserSex = CType(HttpContext.Current.Session("UserID")(6), Byte)
			m_ValviNixUser.UserLastLogin = CType(HttpContext.Current.Session("UserID")(7), Date)
			m_ValviNixUser.UserGroup = CType(HttpContext.Current.Session("UserID")(8), String)
			m_ValviNixUser.UserGroupID = CType(HttpContext.Current.Session("UserID")(9), Integer)
			m_ValviNixUser.UserIsVIP = CType(HttpContext.Current.Session("UserID")(10), Boolean)
			m_ValviNixUser.UserVIPOver = CType(HttpContext.Current.Session("UserID")(11), Date)
			m_ValviNixUser.UserTopicNum = CType(HttpContext.Current.Session("UserID")(12), Integer)
			m_ValviNixUser.UserMoney = CType(HttpContext.Current.Session("UserID")(13), Integer)
			m_ValviNixUser.UserExperience = CType(HttpContext.Current.Session("UserID")(14), Integer)
			m_ValviNixUser.UserGroupSetting = CType(HttpContext.Current.Session("UserID")(15), String)
			m_ValviNixUser.Master = CType(HttpContext.Current.Session("UserID")(16), Boolean)
			m_ValviNixUser.SuperForumMaster = CType(HttpContext.Current.Session("UserID")(17), Boolean)
			m_ValviNixUser.IsForumMaster = CType(HttpContext.Current.Session("UserID")(18), Boolean)
			m_ValviNixUser.UserSms = CType(HttpContext.Current.Session("UserID")(20), Byte)
		Else
			Dim strIP As String = HttpContext.Current.Request.UserHostAddress.Replace("'","")

			'取得该用户信息
			_SQLQuery += 1
			Dim objCommand As OleDbCommand = New OleDbCommand("Select U.UserID,U.UserName,U.UserPassword,U.UserSex,U.UserLastLogin,U.UserGroup,U.UserGroupID,U.UserIsVIP,U.UserVIPOver,U.UserTopicNum,U.UserMoney,U.UserExperience,G.UserGroupSetting,U.UserSms From [ValviNixUser] U Inner Join ValviNixUserGrade G On U.UserGrade=G.UserGrade Where U.UserName=?",ValviNixCheck.ForumConfig.Conn)
			objCommand.Parameters.Add("@UserName", OleDbType.VarWChar).Value = IIf(IsNothing(UserName), "", UserName)
			Dim Result As OleDbDataReader = objCommand.ExecuteReader()

			If Result.Read Then
				' The stored password is compared exactly with the given one. A mismatch returns
				' UserID 0 and fills no other field.
				If Result.GetString(2) <> UserPassword Then		'验证密码
					m_ValviNixUser.UserID = 0
				Else

					m_ValviNixUser.UserID = Result.GetInt32(0)
					m_ValviNixUser.UserName = Result.GetString(1)
					m_ValviNixUser.UserPassword = Result.GetString(2)
					m_ValviNixUser.UserSex = Result.GetByte(3)
					m_ValviNixUser.UserLastLogin = Result.GetDateTime(4)
					m_ValviNixUser.UserGroup = Result.GetString(5)
					m_ValviNixUser.UserGroupID = Result.GetInt32(6)
					m_ValviNixUser.UserIsVIP = Result.GetBoolean(7)
					m_ValviNixUser.UserVIPOver = Result.GetDateTime(8)
					m_ValviNixUser.UserTopicNum = Result.GetInt32(9)
					m_ValviNixUser.UserMoney = Result.GetInt32(10)
					m_ValviNixUser.UserExperience = Result.GetInt32(11)
					m_ValviNixUser.UserGroupSetting = Result.GetString(12)
					m_ValviNixUser.UserSms = Result.GetByte(13)

					' Group 1 sets Master and group 2 sets SuperForumMaster. Group 3 passes the
					' test but sets neither flag here.
					If m_ValviNixUser.UserGroupID < 4 Then 	'全局管理团队
						Select Case m_ValviNixUser.UserGroupID
							Case 1	'系统版主
								m_ValviNixUser.Master = True
							Case 2	'超级版主
								m_ValviNixUser.SuperForumMaster = True
						End Select
					End If
				End If
			Else
				m_ValviNixUser.UserID = 0
			End If
			Result.Close()

			If m_ValviNixUser.UserID > 0 Then
				'隐身登录处理
				If UserHidden = 2 And DateDiff(DateInterval.Second, m_ValviNixUser.UserLastLogin, Now()) > Default_Setting37 * 60 Then
					objCommand = New OleDbCommand("Update [ValviNixUser] set UserLastIP=?,UserLastLogin=Now() Where UserID=" & m_ValviNixUser.UserID,ValviNixCheck.ForumConfig.Conn)
					objCommand.Parameters.Add("@UserLastIP", OleDbType.VarWChar).Value = IIf(IsNothing(strIP), "", strIP)
					objCommand.ExecuteNonQuery()
				End If

				'处理到期的VIP用户
				If m_ValviNixUser.UserIsVIP And DateDiff(DateInterval.Day, m_ValviNixUser.UserVIPOver, Now()) > 0 Then
					objCommand = New OleDbCommand("Update [ValviNixUser] Set UserIsVIP=0,UserVIPOver=Now() Where UserID=" & m_ValviNixUser.UserID,ValviNixCheck.ForumConfig.Conn)
					objCommand.ExecuteNonQuery()
					m_ValviNixUser.UserIsVIP = False
				End If

				'判断用户是不是专家顾问
				If m_ValviNixUser.UserGroupID < 4 Then
					objCommand = New OleDbCommand("Select UserID From [ValviNixForumMaster] Where UserID=" & m_ValviNixUser.UserID & " And IsPassed=1",ValviNixCheck.ForumConfig.Conn)
					' ExecuteScalar returns Nothing when no passed row exists, and CType turns
					' that into 0. So IsForumMaster is True only when a passed row with a positive
					' UserID is found.
					If CType(objCommand.ExecuteScalar(), Integer) > 0 Then
						m_ValviNixUser.IsForumMaster = True
					Else
						m_ValviNixUser.IsForumMaster = False
					End If
				End If
			End If
			objCommand.Dispose()

			'保存用户信息到Session
			Dim m_TmpStr(7) As String
			' The Session string is built in three batches joined by $|$. Split then gives this
			' layout: 0 UserID, 1 LiveTime, 2 PostTime, 3 ForumID, 4 UserName, 5 UserPassword, 6
			' UserSex, 7 UserLastLogin, 8 UserGroup, 9 UserGroupID, 10 UserIsVIP, 11 UserVIPOver,
			' 12 UserTopicNum, 13 UserMoney, 14 UserExperience, 15 UserGroupSetting, 16 Master, 17
			' SuperForumMaster, 18 IsForumMaster, 19 the ValviNixLockIP result, 20 UserSms. The
			' session branch above reads by these indexes.
			m_TmpStr(0) = m_ValviNixUser.UserID.ToString() & "$|$"
			m_TmpStr(1) = m_ValviNixUser.LiveTime.ToString() & "$|$"
			m_TmpStr(2) = m_ValviNixUser.PostTime.ToString() & "$|$"
			m_TmpStr(3) = ForumID.ToString() & "$|$"
			Dim m_UserArray As String = String.Concat(m_TmpStr)

			' ReDim without Preserve clears the array, so the earlier batch survives only through
			' slot 0.
			ReDim m_TmpStr(12)
			m_TmpStr(0) = m_UserArray
			m_TmpStr(1) = m_ValviNixUser.UserName
			m_TmpStr(2) = "$|$"
			m_TmpStr(3) = m_ValviNixUser.UserPassword
			m_TmpStr(4) = "$|$"
			m_TmpStr(5) = m_ValviNixUser.UserSex.ToString() & "$|$"
			m_TmpStr(6) = m_ValviNixUser.UserLastLogin.ToString() & "$|$"
			m_TmpStr(7) = m_ValviNixUser.UserGroup
			m_TmpStr(8) = "$|$"
			m_TmpStr(9) = m_ValviNixUser.UserGroupID.ToString() & "$|$"
			m_UserArray = String.Concat(m_TmpStr)

			ReDim m_TmpStr(21)
			m_TmpStr(0) = m_UserArray
			m_TmpStr(1) = m_ValviNixUser.UserIsVIP.ToString() & "$|$"
			m_TmpStr(2) = m_ValviNixUser.UserVIPOver.ToString() & "$|$"
			m_TmpStr(3) = m_ValviNixUser.UserTopicNum.ToString() & "$|$"
			m_TmpStr(4) = m_ValviNixUser.UserMoney.ToString() & "$|$"
			m_TmpStr(5) = m_ValviNixUser.UserExperience.ToString() & "$|$"
			m_TmpStr(6) = m_ValviNixUser.UserGroupSetting & "$|$"
			m_TmpStr(7) = m_ValviNixUser.Master.ToString() & "$|$"
			m_TmpStr(8) = m_ValviNixUser.SuperForumMaster.ToString() & "$|$"
			m_TmpStr(9) = m_ValviNixUser.IsForumMaster.ToString() & "$|$"
			m_TmpStr(10) = ValviNixLockIP(HttpContext.Current.Request.UserHostAddress).ToString() & "$|$"
			m_TmpStr(11) = m_ValviNixUser.UserSms.ToString()
			m_UserArray = String.Concat(m_TmpStr)

			HttpContext.Current.Session("UserID") = Split(m_UserArray, "$|$")
		End If
		Return m_ValviNixUser
	End Function

End Class
End Namespace
