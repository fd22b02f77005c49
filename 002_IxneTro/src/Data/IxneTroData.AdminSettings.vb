Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Text
Imports IxneTro.Components

Imports IxneTro.Components.Admin

Namespace Data

Partial Public Class IxneTroData
    Implements IIxneTroData

#Region "IIxneTroData Members"

    ''' <summary>
    ''' The four text settings are bound as parameters, while the six counters from ValviNixBaseInfo
    ''' are written straight into the SQL text. The UPDATE has no WHERE clause, so it sets every row
    ''' of IxneTroInfo, whereas ValviNixBaseInfo later reads only the first. Returns True on every
    ''' path; a database error comes out as an exception instead of False.
    ''' </summary>
    Function ValviNixSaveDefaultInfo(ByVal ValviNixDefaultInfo As ValviNixDefaultInfo, ByVal ValviNixBaseInfo As ValviNixBaseInfo) As Boolean _
            Implements IIxneTroData.ValviNixSaveDefaultInfo
        ' _SQLQuery rises once per method call, not once per statement. ValviNix_GetLog runs two
        ' queries and ValviNixBaseInfo three, yet each adds one.
        _SQLQuery += 1
        ' OleDb binds ? markers by position and ignores parameter names. The four parameters below
        ' must therefore be added in the same order as Default_Info, Default_Setting,
        ' Default_Copyright and Default_ForumStop appear in this text.
        Dim ssql As String = "Update [IxneTroInfo] Set Default_Info=?,Default_Setting=?,Default_Copyright=?,Default_ForumStop=?,UserCount=" & ValviNixBaseInfo.UserCount & ",TopicCount=" & ValviNixBaseInfo.TopicCount & ",PostCount=" & ValviNixBaseInfo.PostCount & ",MaxPostCount=" & ValviNixBaseInfo.MaxPostCount & ",MaxOnline=" & ValviNixBaseInfo.MaxOnline & ",MaxOnlineDate='" & ValviNixBaseInfo.MaxOnlineDate & "'"
        Dim cmd As New OleDbCommand(ssql, ValviNixCheck.ForumConfig.Conn)
        cmd.Parameters.Add(New OleDbParameter("@Default_Info", SqlText(ValviNixDefaultInfo.Default_Info)))
        cmd.Parameters.Add(New OleDbParameter("@Default_Setting", SqlText(ValviNixDefaultInfo.Default_Setting)))
        cmd.Parameters.Add(New OleDbParameter("@Default_Copyright", SqlText(ValviNixDefaultInfo.Default_Copyright)))
        cmd.Parameters.Add(New OleDbParameter("@Default_ForumStop", SqlText(ValviNixDefaultInfo.Default_ForumStop)))
        cmd.ExecuteNonQuery()
        ' Remove first, then reload. Each getter queries only when its key is missing, so removing
        ' the key forces a fresh read, and calling the getter at once refills the cache during
        ' this request instead of on the next reader's.
        Dim _cache As System.Web.Caching.Cache = System.Web.HttpContext.Current.Cache
        _cache.Remove("GetDefaultInfo")
        GetDefaultInfo()
        _cache.Remove("ValviNix_BaseInfo")
        Me.ValviNixBaseInfo()
        Return True
    End Function

    Sub ValviNixInsertIntoLog(ByVal PostID As Integer, ByVal ForumID As Integer, ByVal Content As String, ByVal LogType As Integer, ByVal UserName As String, ByVal OObject As String) _
            Implements IIxneTroData.ValviNixInsertIntoLog
        _SQLQuery += 1
        ' Single quotes are stripped because the address is placed inside a quoted literal in the
        ' SQL text below.
        Dim AuthorIP As String = System.Web.HttpContext.Current.Request.UserHostAddress.Replace("'", "")
        ' PostID, ForumID and LogType are Integers and enter the text as digits. Now() is
        ' concatenated as text, so its format follows the server's current culture. The three ?
        ' markers are bound in the order OObject, Author, Content.
        Dim ssql As String = "Insert Into [ValviNixLog] (PostID,ForumID,OObject,Author,Content,PublicTime,AuthorIP,LogType) Values (" & PostID & "," & ForumID & ",?,?,?,'" & Now() & "','" & AuthorIP & "'," & LogType & ")"
        Dim cmd As New OleDbCommand(ssql, ValviNixCheck.ForumConfig.Conn)
        cmd.Parameters.Add(New OleDbParameter("@OObject", SqlText(OObject)))
        cmd.Parameters.Add(New OleDbParameter("@Author", SqlText(UserName)))
        cmd.Parameters.Add(New OleDbParameter("@Content", SqlText(Content)))
        cmd.ExecuteNonQuery()
    End Sub

    ''' <summary>
    ''' One page of the log rows of one type (0: every type), newest first; LogCount is the number
    ''' of those rows.
    ''' </summary>
    Function ValviNix_GetLog(ByVal LogType As Byte, ByVal PageSize As Integer, ByVal CurrentPage As Integer) As ValviNixLogs _
            Implements IIxneTroData.ValviNix_GetLog
        _SQLQuery += 1
        Dim MyValviNixLogs As New ValviNixLogs
        Dim ds As New DataSet()
        ' "?=0 Or LogType=?" needs LogType bound twice, because markers are positional. LogType 0
        ' makes the first test true for every row. LogType 3 makes it 0=3, which is false, so only
        ' rows with LogType 3 remain.
        Dim dao As New OleDbDataAdapter("Select LogID,PostID,ForumID,OObject,Author,Content,PublicTime,AuthorIP,LogType From [ValviNixLog] Where ?=0 Or LogType=? Order By LogID Desc", ValviNixCheck.ForumConfig.Conn)
        dao.SelectCommand.Parameters.AddWithValue("?", LogType)
        dao.SelectCommand.Parameters.AddWithValue("?", LogType)
        ' Fill skips (CurrentPage-1)*PageSize rows and keeps up to PageSize. Page 3 with PageSize
        ' 20 skips 40 rows and returns rows 41 to 60, newest LogID first. CurrentPage 0 gives a
        ' negative start, which Fill rejects with ArgumentException. PageSize 0 makes Fill return
        ' every row after the start.
        dao.Fill(ds, (CurrentPage - 1) * PageSize, PageSize, "TempLogList")
        For Each Row As DataRow In ds.Tables("TempLogList").Rows
            Dim MyValviNixLog As New ValviNixLog
            ' LogID, PostID, ForumID, PublicTime and LogType are assigned with no DBNull check, so
            ' a null in any of them raises on conversion. The four text columns fall back to "".
            MyValviNixLog.LogID = Row(0)
            MyValviNixLog.PostID = Row(1)
            MyValviNixLog.ForumID = Row(2)
            MyValviNixLog.OObject = If(IsDBNull(Row(3)), "", Row(3))
            MyValviNixLog.Author = If(IsDBNull(Row(4)), "", Row(4))
            MyValviNixLog.Content = If(IsDBNull(Row(5)), "", Row(5))
            MyValviNixLog.PublicTime = Row(6)
            MyValviNixLog.AuthorIP = If(IsDBNull(Row(7)), "", Row(7))
            MyValviNixLog.LogType = Row(8)
            MyValviNixLogs.Add(MyValviNixLog)
        Next
        ds.Dispose()
        dao.Dispose()
        ' The count uses the same filter as the page query, so LogCount is the total over all
        ' pages. With 45 matching rows and PageSize 20, a caller shows 3 pages.
        Dim cmd As New OleDbCommand("Select Count(*) From [ValviNixLog] Where ?=0 Or LogType=?", ValviNixCheck.ForumConfig.Conn)
        cmd.Parameters.AddWithValue("?", LogType)
        cmd.Parameters.AddWithValue("?", LogType)
        MyValviNixLogs.LogCount = CInt(cmd.ExecuteScalar())
        cmd.Dispose()
        Return MyValviNixLogs
    End Function

    ''' <summary>
    ''' Deletes the log rows whose LogID is in the comma list, such as "3,17,42".
    ''' </summary>
    Function ValviNix_DelLogs(ByVal LogID As String) As Boolean _
            Implements IIxneTroData.ValviNix_DelLogs
        _SQLQuery += 1
        ' Each comma-separated piece gets one ? marker and one Integer parameter, so "3,17,42"
        ' builds In (?,?,?). CInt throws on a piece that is not a number, such as the empty piece
        ' in "3,17,", and it does so before the DELETE runs.
        Dim LogIDs() As String = LogID.Split(","c)
        Dim cmd As New OleDbCommand("Delete From [ValviNixLog] Where LogID In (" & String.Join(",", System.Linq.Enumerable.Repeat("?", LogIDs.Length)) & ")", ValviNixCheck.ForumConfig.Conn)
        For Each ID As String In LogIDs
            cmd.Parameters.AddWithValue("?", CInt(ID))
        Next
        cmd.ExecuteNonQuery()
        cmd.Dispose()
        Return True
    End Function

    ''' <summary>
    ''' Deletes every log row of one type (0: every type).
    ''' </summary>
    Function ValviNix_DelLogs(ByVal LogType As Byte) As Boolean _
            Implements IIxneTroData.ValviNix_DelLogs
        _SQLQuery += 1
        ' Same filter as ValviNix_GetLog: LogType 0 deletes every log row, and any other value
        ' deletes only rows of that type.
        Dim cmd As New OleDbCommand("Delete From [ValviNixLog] Where ?=0 Or LogType=?", ValviNixCheck.ForumConfig.Conn)
        cmd.Parameters.AddWithValue("?", LogType)
        cmd.Parameters.AddWithValue("?", LogType)
        cmd.ExecuteNonQuery()
        cmd.Dispose()
        Return True
    End Function


    Function ValviNix_Login(ByVal ValviNixAdmin As ValviNixAdmin) As Boolean _
        Implements IIxneTroData.ValviNix_Login

        ' Quotes are stripped here because the address is later placed inside a quoted literal in
        ' the UPDATE text.
        ValviNixAdmin.AdminLastIP = System.Web.HttpContext.Current.Request.UserHostAddress.Replace("'", "")

        _SQLQuery += 1
        ' The name and FrontUser are bound in that order to the two markers. Only the first
        ' matching row is read.
        Dim ssql As String = "Select AdminID,AdminName,AdminPassword,AdminFlag,FrontUser From [ValviNixAdmin] Where AdminName=?" & _
        " And FrontUser=?"
        Dim cmd1 As New OleDbCommand(ssql, ValviNixCheck.ForumConfig.Conn)
        cmd1.Parameters.Add(New OleDbParameter("@AdminName", SqlText(ValviNixAdmin.AdminName)))
        cmd1.Parameters.Add(New OleDbParameter("@FrontUser", SqlText(ValviNixAdmin.FrontUser)))
        Dim reader1 As OleDbDataReader = cmd1.ExecuteReader
        If reader1.Read = True Then
            ' The password is compared in code as an exact, case-sensitive string match against
            ' column 2. A match copies the ID and flags; a mismatch sets AdminID to 0. When no row
            ' matches, AdminID keeps the caller's value, so the caller must pass 0 for a failed
            ' lookup to return False.
            If ValviNixAdmin.AdminPassword = reader1.GetString(2) Then
                ValviNixAdmin.AdminID = reader1.GetInt32(0)
                ' An AdminFlag that is null or empty is stored as "0", so an administrator without
                ' flags still gets a non-empty session value.
                If reader1.IsDBNull(3) = False Then
                    If reader1.GetString(3) <> "" Then
                        ValviNixAdmin.AdminFlag = reader1.GetString(3)
                    Else
                        ValviNixAdmin.AdminFlag = "0"
                    End If
                Else
                    ValviNixAdmin.AdminFlag = "0"
                End If
            Else
                ValviNixAdmin.AdminID = 0 'Require Return User Masseage 
            End If
        End If
        reader1.Close()
        ' AdminID 0 signals failure: the session value is not written and LastLogin stays
        ' unchanged.
        If ValviNixAdmin.AdminID = 0 Then
            Return False
        Else
            ssql = "Update [ValviNixAdmin] Set LastLogin='" & Now() & "',AdminLastIP='" & ValviNixAdmin.AdminLastIP & "' Where AdminID=" & ValviNixAdmin.AdminID
            Dim cmd As New OleDbCommand(ssql, ValviNixCheck.ForumConfig.Conn)
            cmd.ExecuteNonQuery()
            cmd.Dispose()
            ' ValviNixChkMaster reads this session value, so the login must run before any menu
            ' check in the same session.
            System.Web.HttpContext.Current.Session("AdminFlag") = ValviNixAdmin.AdminFlag
            Return True
        End If
    End Function

    Function ValviNix_QuickLaunch(ByVal UserName As String) As ValviNixQuickLanuchs Implements IIxneTroData.ValviNix_QuickLaunch
        Dim _QuickLaunchr As ValviNixQuickLanuchs = New ValviNixQuickLanuchs()
        _SQLQuery += 1
        ' Returns every shortcut row of the user, in the order the database yields them. An
        ' unknown user gives an empty collection.
        Dim ssql As String = "Select QuickID,QuickName,QuickUrl,QuickPic,PicWidth,PicHeight,QuickTitle,UserName From ValviNixQuickLaunch Where UserName=?"
        Dim cmd As New OleDbCommand(ssql, ValviNixCheck.ForumConfig.Conn)
        cmd.Parameters.Add(New OleDbParameter("@UserName", SqlText(UserName)))
        Dim reader As OleDbDataReader = cmd.ExecuteReader()
        While reader.Read()
            Dim singerinfo As ValviNixQuickLaunch = New ValviNixQuickLaunch()
            singerinfo.QuickID = CType(reader("QuickID"), Integer)
            singerinfo.QuickName = CType(reader("QuickName"), String)
            singerinfo.QuickUrl = CType(reader("QuickUrl"), String)
            singerinfo.QuickPic = CType(reader("QuickPic"), String)
            ' PicWidth and PicHeight are cast to Byte, so a stored value above 255 raises
            ' OverflowException. CType on a null column also raises, in any of these eight fields.
            singerinfo.PicWidth = CType(reader("PicWidth"), Byte)
            singerinfo.PicHeight = CType(reader("PicHeight"), Byte)
            singerinfo.QuickTitle = CType(reader("QuickTitle"), String)
            singerinfo.UserName = CType(reader("UserName"), String)

            _QuickLaunchr.Add(singerinfo)
        End While
        reader.Close()
        cmd.Dispose()
        Return _QuickLaunchr
    End Function


    Function ValviNixBaseInfo() As ValviNixBaseInfo Implements IIxneTroData.ValviNixBaseInfo
        Dim _cache As System.Web.Caching.Cache = System.Web.HttpContext.Current.Cache
        ' The totals are read once and then served from the cache until a writer, such as
        ' ValviNixSaveDefaultInfo, removes the key.
        If IsNothing(_cache.Item("ValviNix_BaseInfo")) Then
            Dim BaseInfo As ValviNixBaseInfo = New ValviNixBaseInfo()
            _SQLQuery += 1
            ' Top 1 reads only the first row. If IxneTroInfo is empty, the fields keep the values
            ' a new ValviNixBaseInfo starts with, and the two counts below still run.
            Dim ssql As String = "Select Top 1 MaxOnline,MaxOnlineDate,TopicCount,PostCount,TodayCount,YesterDayCount,UserCount,LastUser,LastPostInfo,MaxPostCount From IxneTroInfo"
            Dim cmd As New OleDbCommand(ssql, ValviNixCheck.ForumConfig.Conn)
            Dim reader As OleDbDataReader = cmd.ExecuteReader()
            If reader.Read() Then
                BaseInfo.PostCount = CType(reader("PostCount"), Integer)
                BaseInfo.TopicCount = CType(reader("TopicCount"), Integer)
                BaseInfo.UserCount = CType(reader("UserCount"), Integer)
                BaseInfo.MaxOnline = CType(reader("MaxOnline"), Integer)
                BaseInfo.MaxOnlineDate = CType(reader("MaxOnlineDate"), Date)
                BaseInfo.MaxPostCount = CType(reader("MaxPostCount"), Integer)
                BaseInfo.TodayCount = CType(reader("TodayCount"), Integer)
                BaseInfo.YesterDayCount = CType(reader("YesterDayCount"), Integer)
                BaseInfo.LastUser = CType(reader("LastUser"), String)
                ' Only element 0 of LastPostInfo is assigned, and it gets the whole column text
                ' unsplit.
                BaseInfo.LastPostInfo(0) = CType(reader("LastPostInfo"), String)
            End If
            reader.Close()

            ' Users whose UserGroupID is 5 are counted into NotPassUser.
            ssql = "Select count(*) From ValviNixUser Where UserGroupID=5"
            cmd = New OleDbCommand(ssql, ValviNixCheck.ForumConfig.Conn)
            BaseInfo.NotPassUser = System.Convert.ToInt32(cmd.ExecuteScalar)

            ssql = "Select count(*) From ValviNixForum"
            cmd = New OleDbCommand(ssql, ValviNixCheck.ForumConfig.Conn)
            BaseInfo.ForumCount = System.Convert.ToInt32(cmd.ExecuteScalar)

            cmd.Dispose()
            ' The entry expires one year after insertion and has no sliding expiration. Until then
            ' it changes only when a writer removes the key or the cache evicts it.
            _cache.Insert("ValviNix_BaseInfo", BaseInfo, Nothing, System.DateTime.Now.AddYears(1), System.Web.Caching.Cache.NoSlidingExpiration)
        End If
        Return CType(_cache("ValviNix_BaseInfo"), ValviNixBaseInfo)
    End Function

    Function ValviNixChkMaster(ByVal MenuUrl As String) As Boolean Implements IIxneTroData.ValviNixChkMaster
        ' The Action query value is appended so one page can map to different menu rows per
        ' action. With Action=Del, a request for a page named Log.aspx is looked up as
        ' "Log.aspx?Action=Del".
        Dim QueryActioin As String = System.Web.HttpContext.Current.Request.QueryString("Action")
        If QueryActioin <> "" Then
            MenuUrl += "?Action=" & QueryActioin
        End If
        ' Only the text after the last "/" is kept, so any folder part of the path is dropped
        ' before the lookup.
        Dim MenuUrls() As String = Split(MenuUrl, "/")
        MenuUrl = MenuUrls(MenuUrls.Length - 1)
        _SQLQuery += 1
        Dim cmd As New OleDbCommand("Select MenuKey From ValviNixMenu Where MenuUrl=?", ValviNixCheck.ForumConfig.Conn)
        cmd.Parameters.Add(New OleDbParameter("@MenuUrl", SqlText(MenuUrl)))
        ' Convert.ToString turns Nothing (no matching row) and DBNull into "", so an unknown page
        ' returns False on the next line.
        Dim MenuKey As String = System.Convert.ToString(cmd.ExecuteScalar)
        cmd.Dispose()
        If MenuKey.Trim = "" Then Return False
        ' Both sides are wrapped in commas so that a match covers whole entries. Key "2" against
        ' flags "1,12" searches ",1,12," for ",2," and fails, where a bare search for "2" would
        ' match inside "12".
        MenuKey = "," & MenuKey & ","
        ' Concat of a missing session value yields ",,", which contains no wrapped key. Without a
        ' login, every check therefore returns False.
        Dim AdminFlag As String = String.Concat(",", System.Web.HttpContext.Current.Session("AdminFlag"), ",")
        If AdminFlag.IndexOf(MenuKey) >= 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    Function ValviNix_Ads(ByVal IsDefault As Boolean, ByVal SaveForums As String, ByVal Default_Ads As String) As Boolean Implements IIxneTroData.ValviNix_Ads
        _SQLQuery += 1
        Dim _cache As System.Web.Caching.Cache = System.Web.HttpContext.Current.Cache
        Dim cmd As OleDbCommand = Nothing
        ' The site-wide ads are written only when IsDefault is True. The cached default info is
        ' then dropped and rebuilt so pages pick up the new text.
        If IsDefault Then
            cmd = New OleDbCommand("Update [IxneTroInfo] Set Default_Ads=?", ValviNixCheck.ForumConfig.Conn)
            cmd.Parameters.Add(New OleDbParameter("@Default_Ads", SqlText(Default_Ads)))
            cmd.ExecuteNonQuery()
            _cache.Remove("GetDefaultInfo")
            GetDefaultInfo()
        End If
        If SaveForums <> "" Then
            ' Spaces are removed before splitting, so "3, 7,9" gives 3, 7 and 9. The ForumAds
            ' marker comes first in the text, so its parameter must be added before the id
            ' parameters. CType throws on an empty or non-numeric piece.
            Dim Forumids() As String = SaveForums.Replace(" ", "").Split(","c)
            Dim i As Integer
            Dim ForumPlaceholders As New StringBuilder()
            For i = 0 To Forumids.Length - 1
                If i > 0 Then ForumPlaceholders.Append(",")
                ForumPlaceholders.Append("?")
            Next
            cmd = New OleDbCommand("Update [ValviNixForum] Set ForumAds=? Where ForumID In (" & ForumPlaceholders.ToString() & ")", ValviNixCheck.ForumConfig.Conn)
            ' Each listed board receives the same Default_Ads text that the site-wide branch
            ' writes.
            cmd.Parameters.Add(New OleDbParameter("@ForumAds", SqlText(Default_Ads)))
            For i = 0 To Forumids.Length - 1
                cmd.Parameters.Add("@ForumID" & i, OleDbType.Integer).Value = CType(Forumids(i), Integer)
            Next
            cmd.ExecuteNonQuery()
            For i = 0 To Forumids.Length - 1
                ' The cached copy of each changed board is dropped and reloaded through
                ' GetSignerForum, so its ForumAds shows the new text.
                _cache.Remove("ValviNixSignerForum" & Forumids(i))
                GetSignerForum(CType(Forumids(i), Integer))
            Next
        End If
        ' cmd is still Nothing when IsDefault is False and SaveForums is "". In that case no
        ' statement runs and the method still returns True.
        If Not cmd Is Nothing Then cmd.Dispose()
        Return True
    End Function


    ''' <summary>
    ''' Both word lists are stored exactly as given, in one UPDATE. The cached default info is then
    ''' rebuilt.
    ''' </summary>
    Function ValviNix_BardWords(ByVal BadWords As String, ByVal RegWords As String) As Boolean Implements IIxneTroData.ValviNix_BardWords
        _SQLQuery += 1
        Dim cmd As New OleDbCommand("Update [IxneTroInfo] Set Default_BadWords=?,Default_RegWords=?", ValviNixCheck.ForumConfig.Conn)
        cmd.Parameters.Add(New OleDbParameter("@Default_BadWords", SqlText(BadWords)))
        cmd.Parameters.Add(New OleDbParameter("@Default_RegWords", SqlText(RegWords)))
        cmd.ExecuteNonQuery()
        cmd.Dispose()
        Dim _cache As System.Web.Caching.Cache = System.Web.HttpContext.Current.Cache
        _cache.Remove("GetDefaultInfo")
        GetDefaultInfo()
        Return True
    End Function


    ''' <summary>
    ''' The new ID is assigned by the database and not read back. The class list cache is then
    ''' rebuilt so it includes the new row.
    ''' </summary>
    Function ValviNix_AddUserClass(ByVal UserClass As UserClass) As Boolean Implements IIxneTroData.ValviNix_AddUserClass
        _SQLQuery += 1
        Dim ssql As String = "Insert Into [ValviNixUserClass] (UserClassName) Values (?)"
        Dim cmd As New OleDbCommand(ssql, ValviNixCheck.ForumConfig.Conn)
        cmd.Parameters.Add(New OleDbParameter("@UserClassName", SqlText(UserClass.UserClassName)))
        cmd.ExecuteNonQuery()
        cmd.Dispose()
        Dim _cache As System.Web.Caching.Cache = System.Web.HttpContext.Current.Cache
        _cache.Remove("UserClasses")
        ValviNix_UserClasses()
        Return True
    End Function

    Function ValviNix_EditUserClass(ByVal UserClass As UserClass) As Boolean Implements IIxneTroData.ValviNix_EditUserClass
        _SQLQuery += 1
        ' UserClassID is an Integer placed into the text. Only the name is passed as a parameter.
        Dim cmd As New OleDbCommand("Update [ValviNixUserClass] Set UserClassName=@UserClassName Where UserClassID=" & UserClass.UserClassID, ValviNixCheck.ForumConfig.Conn)
        cmd.Parameters.Add(New OleDbParameter("@UserClassName", SqlText(UserClass.UserClassName)))
        cmd.ExecuteNonQuery()
        cmd.Dispose()
        Dim _cache As System.Web.Caching.Cache = System.Web.HttpContext.Current.Cache
        _cache.Remove("UserClasses")
        ValviNix_UserClasses()
        Return True
    End Function


    Function ValviNix_DelUserClass(ByVal UserClassID As Integer) As Boolean Implements IIxneTroData.ValviNix_DelUserClass
        _SQLQuery += 1
        Dim cmd As New OleDbCommand("Delete From [ValviNixUserClass] Where UserClassID=" & UserClassID, ValviNixCheck.ForumConfig.Conn)
        cmd.ExecuteNonQuery()
        cmd.Dispose()
        Dim _cache As System.Web.Caching.Cache = System.Web.HttpContext.Current.Cache
        _cache.Remove("UserClasses")
        ValviNix_UserClasses()
        Return True
    End Function

    ''' <summary>
    ''' Classes are cached in UserClassID order. The add, edit and delete methods above each remove
    ''' this key and call this method to refill it.
    ''' </summary>
    Function ValviNix_UserClasses() As UserClasses Implements IIxneTroData.ValviNix_UserClasses
        Dim _cache As System.Web.Caching.Cache = System.Web.HttpContext.Current.Cache
        If IsNothing(_cache("UserClasses")) Then
            Dim _UserClasses As UserClasses = New UserClasses()
            _SQLQuery += 1
            Dim cmd As New OleDbCommand("Select UserClassID,UserClassName From [ValviNixUserClass] Order By UserClassID Asc", ValviNixCheck.ForumConfig.Conn)
            Dim reader As OleDbDataReader = cmd.ExecuteReader()
            While reader.Read()
                Dim singerinfo As UserClass = New UserClass()
                singerinfo.UserClassID = CType(reader("UserClassID"), Integer)
                singerinfo.UserClassName = CType(reader("UserClassName"), String)

                _UserClasses.Add(singerinfo)
            End While
            reader.Close()
            cmd.Dispose()
            _cache.Insert("UserClasses", _UserClasses, Nothing, System.DateTime.Now.AddYears(1), System.Web.Caching.Cache.NoSlidingExpiration)
        End If
        Return CType(_cache("UserClasses"), IxneTro.Components.UserClasses)
    End Function

    ''' <summary>
    ''' When no row matches, the result is a fresh UserClass with its starting values, not Nothing.
    ''' Callers must test its fields to detect a missing ID.
    ''' </summary>
    Function ValviNix_GetSingerUserClass(ByVal UserClassID As Integer) As UserClass Implements IIxneTroData.ValviNix_GetSingerUserClass
        Dim singerinfo As UserClass = New Components.UserClass()
        _SQLQuery += 1
        Dim cmd As New OleDbCommand("Select UserClassID,UserClassName From [ValviNixUserClass] Where UserClassID=" & UserClassID, ValviNixCheck.ForumConfig.Conn)
        Dim reader As OleDbDataReader = cmd.ExecuteReader()
        While reader.Read()
            singerinfo.UserClassID = CType(reader("UserClassID"), Integer)
            singerinfo.UserClassName = CType(reader("UserClassName"), String)
        End While
        reader.Close()
        cmd.Dispose()
        Return singerinfo
    End Function


    Function ValviNix_AddLink(ByVal ValviNixLink As ValviNixLink) As Boolean Implements IIxneTroData.ValviNix_AddLink
        _SQLQuery += 1
        ' IsLogo is a Boolean concatenated into the text as True or False. The four ? markers are
        ' bound in the order LinkName, LinkReadMe, LinkUrl, LogoUrl.
        Dim ssql As String = "Insert Into ValviNixLink(LinkName,LinkReadMe,LinkUrl,LogoUrl,IsLogo) Values (?,?,?,?," & ValviNixLink.IsLogo & ")"
        Dim cmd As New OleDbCommand(ssql, ValviNixCheck.ForumConfig.Conn)
        cmd.Parameters.Add(New OleDbParameter("@LinkName", SqlText(ValviNixLink.LinkName)))
        cmd.Parameters.Add(New OleDbParameter("@LinkReadMe", SqlText(ValviNixLink.LinkReadMe)))
        cmd.Parameters.Add(New OleDbParameter("@LinkUrl", SqlText(ValviNixLink.LinkUrl)))
        cmd.Parameters.Add(New OleDbParameter("@LogoUrl", SqlText(ValviNixLink.LogoUrl)))
        cmd.ExecuteNonQuery()
        cmd.Dispose()
        Dim _cache As System.Web.Caching.Cache = System.Web.HttpContext.Current.Cache
        _cache.Remove("ValviNixLinks")
        ValviNix_Links()
        Return True
    End Function

    Function ValviNix_EditLink(ByVal ValviNixLink As ValviNixLink) As Boolean Implements IIxneTroData.ValviNix_EditLink
        _SQLQuery += 1
        Dim cmd As New OleDbCommand("Update [ValviNixLink] Set LinkName=?,LinkReadMe=?" & _
        ",LinkUrl=?,LogoUrl=?,IsLogo=" & ValviNixLink.IsLogo & " Where LinkID=" & ValviNixLink.LinkID, ValviNixCheck.ForumConfig.Conn)
        cmd.Parameters.Add(New OleDbParameter("@LinkName", SqlText(ValviNixLink.LinkName)))
        cmd.Parameters.Add(New OleDbParameter("@LinkReadMe", SqlText(ValviNixLink.LinkReadMe)))
        cmd.Parameters.Add(New OleDbParameter("@LinkUrl", SqlText(ValviNixLink.LinkUrl)))
        cmd.Parameters.Add(New OleDbParameter("@LogoUrl", SqlText(ValviNixLink.LogoUrl)))
        cmd.ExecuteNonQuery()
        cmd.Dispose()
        Dim _cache As System.Web.Caching.Cache = System.Web.HttpContext.Current.Cache
        _cache.Remove("ValviNixLinks")
        ValviNix_Links()
        Return True
    End Function

    ''' <summary>
    ''' Runs one UPDATE per link, each committed on its own. If one throws, the links before it stay
    ''' updated and the cache below is not refreshed.
    ''' </summary>
    Function ValviNix_EditLink(ByVal ValviNixLinks As ValviNixLinks) As Boolean Implements IIxneTroData.ValviNix_EditLink
        _SQLQuery += 1
        Dim cmd As OleDbCommand = Nothing
        ' An empty collection runs no statement and leaves cmd as Nothing; the link cache is still
        ' rebuilt.
        For i As Integer = 0 To ValviNixLinks.Count - 1
            Dim ValviNixLink As ValviNixLink = CType(ValviNixLinks(i), ValviNixLink)
            cmd = New OleDbCommand("UpDate [ValviNixLink] Set LinkName=?,LinkReadMe=?" & _
            ",LinkUrl=?,LogoUrl=?,IsLogo=" & ValviNixLink.IsLogo & " Where LinkID=" & ValviNixLink.LinkID, ValviNixCheck.ForumConfig.Conn)
            cmd.Parameters.Add(New OleDbParameter("@LinkName", SqlText(ValviNixLink.LinkName)))
            cmd.Parameters.Add(New OleDbParameter("@LinkReadMe", SqlText(ValviNixLink.LinkReadMe)))
            cmd.Parameters.Add(New OleDbParameter("@LinkUrl", SqlText(ValviNixLink.LinkUrl)))
            cmd.Parameters.Add(New OleDbParameter("@LogoUrl", SqlText(ValviNixLink.LogoUrl)))
            cmd.ExecuteNonQuery()
        Next
        If Not cmd Is Nothing Then cmd.Dispose()
        Dim _cache As System.Web.Caching.Cache = System.Web.HttpContext.Current.Cache
        _cache.Remove("ValviNixLinks")
        ValviNix_Links()
        Return True
    End Function

    Function ValviNix_DelLink(ByVal LinkID As Integer) As Boolean Implements IIxneTroData.ValviNix_DelLink
        _SQLQuery += 1
        Dim cmd As New OleDbCommand("Delete From [ValviNixLink] Where LinkID=" & LinkID, ValviNixCheck.ForumConfig.Conn)
        cmd.ExecuteNonQuery()
        cmd.Dispose()
        Dim _cache As System.Web.Caching.Cache = System.Web.HttpContext.Current.Cache
        _cache.Remove("ValviNixLinks")
        ValviNix_Links()
        Return True
    End Function

    ''' <summary>
    ''' Links are cached sorted by IsLogo, then LinkID. The add, edit and delete methods refresh
    ''' this entry.
    ''' </summary>
    Function ValviNix_Links() As ValviNixLinks Implements IIxneTroData.ValviNix_Links
        Dim _cache As System.Web.Caching.Cache = System.Web.HttpContext.Current.Cache
        If IsNothing(_cache("ValviNixLinks")) Then
            Dim Links As ValviNixLinks = New ValviNixLinks()
            _SQLQuery += 1
            Dim cmd As New OleDbCommand("Select LinkID,LinkName,LinkReadMe,LinkUrl,LogoUrl,IsLogo From [ValviNixLink] Order By IsLogo Asc,LinkID Asc", ValviNixCheck.ForumConfig.Conn)
            Dim reader As OleDbDataReader = cmd.ExecuteReader()
            While reader.Read()
                Dim singerinfo As ValviNixLink = New ValviNixLink()
                singerinfo.LinkID = CType(reader("LinkID"), Integer)
                ' CType raises on a null column, so any null text field in ValviNixLink makes the
                ' whole list fail to load.
                singerinfo.LinkName = CType(reader("LinkName"), String)
                singerinfo.LinkReadMe = CType(reader("LinkReadMe"), String)
                singerinfo.LinkUrl = CType(reader("LinkUrl"), String)
                singerinfo.LogoUrl = CType(reader("LogoUrl"), String)
                singerinfo.IsLogo = CType(reader("IsLogo"), Boolean)
                Links.Add(singerinfo)
            End While
            reader.Close()
            cmd.Dispose()
            _cache.Insert("ValviNixLinks", Links, Nothing, System.DateTime.Now.AddYears(1), System.Web.Caching.Cache.NoSlidingExpiration)
        End If
        Return CType(_cache("ValviNixLinks"), ValviNixLinks)
    End Function

    ''' <summary>
    ''' Like ValviNix_GetSingerUserClass, an unknown LinkID returns a new, unfilled ValviNixLink
    ''' instead of Nothing.
    ''' </summary>
    Function ValviNix_GetSingerLink(ByVal LinkID As Integer) As ValviNixLink Implements IIxneTroData.ValviNix_GetSingerLink
        Dim singerinfo As ValviNixLink = New ValviNixLink()
        _SQLQuery += 1
        Dim cmd As New OleDbCommand("Select LinkID,LinkName,LinkReadMe,LinkUrl,LogoUrl,IsLogo From [ValviNixLink] Where LinkID=" & LinkID, ValviNixCheck.ForumConfig.Conn)
        Dim reader As OleDbDataReader = cmd.ExecuteReader()
        While reader.Read()
            singerinfo.LinkID = CType(reader("LinkID"), Integer)
            singerinfo.LinkName = CType(reader("LinkName"), String)
            singerinfo.LinkReadMe = CType(reader("LinkReadMe"), String)
            singerinfo.LinkUrl = CType(reader("LinkUrl"), String)
            singerinfo.LogoUrl = CType(reader("LogoUrl"), String)
            singerinfo.IsLogo = CType(reader("IsLogo"), Boolean)
        End While
        reader.Close()
        cmd.Dispose()
        Return singerinfo
    End Function

#End Region

    ''' <summary>
    ''' Maps Nothing to "" so every text parameter above receives a string value. Any other value,
    ''' including "", is returned unchanged.
    ''' </summary>
    Private Shared Function SqlText(ByVal Value As String) As String
        If Value Is Nothing Then Return ""
        Return Value
    End Function

End Class

End Namespace
