' Handles data access for forum members. User groups and grades are read once and then served from
' the ASP.NET application cache. Member lists come back a page at a time, chosen either by a
' numbered search type or by a criteria object. Other members check per-forum rows in
' ValviNixSpecil, recompute a member's post totals, and adjust a member's points or write a log
' row on a caller-supplied connection. Both list methods follow the same path: build a row query
' and a matching Count query, fill one page through a data adapter, copy seven columns into
' ValviNixUserTopList items, and then set UserCount from the count. Because HttpContext.Current is
' used, these members must run inside a web request, and the commands run directly on
' ForumConfig.Conn must find it open.
Imports System.Data.OleDb
Imports System.Web
Imports IxneTro.Components
Imports IxneTro.ValviNixCheck

Namespace Data

    Partial Public Class IxneTroData
        Implements IIxneTroData

        ''' <summary>
        ''' Adds the UserMoney and UserExperience deltas to the member's current values rather than
        ''' replacing them. For example, 5 and 10 produce "Set
        ''' UserMoney=UserMoney+5,UserExperience=UserExperience+10". SQLStr is appended verbatim
        ''' after the experience assignment, so it must be empty or begin with a comma and further
        ''' assignments. A Nothing UserName is bound as "", which matches only a row whose name is
        ''' empty.
        ''' </summary>
        Private Sub Update_User_Point(ByVal Conn As OleDbConnection, ByVal UserMoney As Integer, ByVal UserExperience As Integer, ByVal UserName As String, ByVal SQLStr As String)
            Dim cmd As New OleDbCommand("Update [ValviNixUser] Set UserMoney=UserMoney+" & UserMoney & ",UserExperience=UserExperience+" & UserExperience & SQLStr & " Where UserName=?", Conn)
            cmd.Parameters.AddWithValue("@UserName", If(UserName, ""))
            cmd.ExecuteNonQuery()
        End Sub
        ''' <summary>
        ''' Writes one log row on the caller's connection. It also overwrites the passed object's
        ''' AuthorIP with the current request's address, with single quotes removed, so the caller
        ''' sees that change afterwards. PublicTime comes from the database's Now(), not from the
        ''' web server clock.
        ''' </summary>
        Private Sub InsertLog(ByVal Conn As OleDbConnection, ByVal ValviNixLog As ValviNixLog)
            ' Each insert adds one to the class-wide _SQLQuery tally.
            _SQLQuery = _SQLQuery + 1
            ValviNixLog.AuthorIP = HttpContext.Current.Request.UserHostAddress.Replace("'", "")
            ' PostID, ForumID and LogType are placed into the text as numbers. The four ? markers
            ' are bound by position under OleDb, so the AddWithValue calls below must keep the
            ' order OObject, Author, Content, AuthorIP; their names are ignored.
            Dim cmd As New OleDbCommand("Insert Into [ValviNixLog] (PostID,ForumID,OObject,Author,Content,PublicTime,AuthorIP,LogType) Values (" & ValviNixLog.PostID & "," & ValviNixLog.ForumID & ",?,?,?,Now(),?," & ValviNixLog.LogType & ")", Conn)
            cmd.Parameters.AddWithValue("@OObject", If(ValviNixLog.OObject, ""))
            cmd.Parameters.AddWithValue("@Author", If(ValviNixLog.Author, ""))
            cmd.Parameters.AddWithValue("@Content", If(ValviNixLog.Content, ""))
            cmd.Parameters.AddWithValue("@AuthorIP", If(ValviNixLog.AuthorIP, ""))
            cmd.ExecuteNonQuery()
        End Sub

        ''' <summary>
        ''' Loads every group, ordered by UserGroupID, on the first call after the cache entry is
        ''' missing and stores the list for one year with absolute expiration. Later calls skip the
        ''' database entirely, so changes to ValviNixUserGroup are not seen until the entry is
        ''' removed or expires.
        ''' </summary>
        Public Function ValviNixUserGroups() As ValviNixUserGroups Implements IIxneTroData.ValviNixUserGroups
            Dim Cache As Web.Caching.Cache
            Dim UserGroups As ValviNixUserGroups

            Cache = HttpContext.Current.Cache
            If IsNothing(Cache("ValviNixUserGroups")) Then
                UserGroups = New ValviNixUserGroups
                Dim ValviNixUserGroup As ValviNixUserGroup
                Dim cmd As New OleDbCommand("Select UserGroupID,UserGroupName,UserGroupSetting From [ValviNixUserGroup] Order By UserGroupID Asc", ForumConfig.Conn)
                Dim dr As OleDbDataReader = cmd.ExecuteReader()
                While dr.Read()
                    ValviNixUserGroup = New ValviNixUserGroup
                    ValviNixUserGroup.UserGroupID = dr.GetInt32(0)
                    ValviNixUserGroup.UserGroupName = dr.GetString(1)
                    ' The UserGroupSetting text is stored through the object's default indexer at
                    ' index 0. GetString throws on a NULL column, so a group row with an empty
                    ' name or setting stops the whole load.
                    ValviNixUserGroup(0) = dr.GetString(2)
                    UserGroups.Add(ValviNixUserGroup)
                End While
                dr.Close()
                cmd.Dispose()
                ' No dependency and no sliding window are given, so only the one-year deadline, or
                ' removal by other code or by the cache itself, ends the entry.
                Cache.Insert("ValviNixUserGroups", UserGroups, Nothing, DateTime.Now.AddYears(1), System.Web.Caching.Cache.NoSlidingExpiration)
            End If
            ' The value is read back from the cache rather than taken from the local variable, so
            ' callers share the single cached instance and any change one makes to it is seen by
            ' all later calls.
            UserGroups = Cache("ValviNixUserGroups")
            Return UserGroups
        End Function
        ''' <summary>
        ''' Uses the same load-once pattern as ValviNixUserGroups, ordered by UserGrade ascending.
        ''' UserGrade is read with GetByte and the IDs and LeastPost with GetInt32, so the column
        ''' types must match those readers exactly or the load throws.
        ''' </summary>
        Public Function ValviNixUserGrades() As ValviNixUserGrades Implements IIxneTroData.ValviNixUserGrades
            Dim Cache As Web.Caching.Cache
            Dim UserGrades As ValviNixUserGrades

            Cache = HttpContext.Current.Cache
            If IsNothing(Cache("ValviNixUserGrades")) Then
                UserGrades = New ValviNixUserGrades
                Dim ValviNixUserGrade As ValviNixUserGrade
                Dim cmd As New OleDbCommand("Select UserGradeID,UserGradeName,UserGroupID,LeastPost,UserGradePic,UserGrade,UserGroupSetting From [ValviNixUserGrade] Order By UserGrade Asc", ForumConfig.Conn)
                Dim dr As OleDbDataReader = cmd.ExecuteReader()
                While dr.Read()
                    ValviNixUserGrade = New ValviNixUserGrade
                    ValviNixUserGrade.UserGradeID = dr.GetInt32(0)
                    ValviNixUserGrade.UserGradeName = dr.GetString(1)
                    ValviNixUserGrade.UserGroupID = dr.GetInt32(2)
                    ValviNixUserGrade.LeastPost = dr.GetInt32(3)
                    ValviNixUserGrade.UserGradePic = dr.GetString(4)
                    ValviNixUserGrade.UserGrade = dr.GetByte(5)
                    ' The UserGroupSetting column of the grade row is stored through the default
                    ' indexer at index 0.
                    ValviNixUserGrade(0) = dr.GetString(6)
                    UserGrades.Add(ValviNixUserGrade)
                End While
                dr.Close()
                cmd.Dispose()
                Cache.Insert("ValviNixUserGrades", UserGrades, Nothing, DateTime.Now.AddYears(1), System.Web.Caching.Cache.NoSlidingExpiration)
            End If
            UserGrades = Cache("ValviNixUserGrades")
            Return UserGrades
        End Function
        ''' <summary>
        ''' Returns one page of members for a fixed search type. Type 1 lists all members newest ID
        ''' first. Types 2 and 3 list the 100 members with the most or fewest topics. Types 4 and 5
        ''' list recent logins or registrations. Type 6 lists group 5, and type 7 lists groups below
        ''' 4. Types 8 and 9 list UserIsLocked values 2 and 1. Type 10 lists members that have
        ''' ValviNixSpecil rows. Each list is paired with a count query built over the same rows.
        ''' </summary>
        Public Function ValviNixUserResult(ByVal SearchType As Byte, ByVal CurrentPage As Integer, ByVal PageSize As Integer) As ValviNixUsers Implements IIxneTroData.ValviNixUserResult
            Dim ValviNixUserTopList As ValviNixUserTopList
            Dim ValviNixUsers As ValviNixUsers
            Dim Counter As Integer
            Dim cmd As OleDbCommand
            Dim dao As OleDbDataAdapter
            Dim ds As DataSet
            Dim SQLStr1, SQLStr2 As String

            Select Case SearchType
                Case 1
                    ' The inner join leaves out members whose UserGroupID has no row in
                    ' ValviNixUserGroup, in both the list and the count.
                    SQLStr1 = "Select U.Userid,U.UserName,U.UserEmail,U.UserLastLogin,U.UserLastIP,U.UserTopicNum,U.UserGroupID From [ValviNixUser] U Inner Join [ValviNixUserGroup] G On U.UserGroupID=G.UserGroupID Order By U.UserID Desc"
                    SQLStr2 = "Select Count(*) From [ValviNixUser] U Inner Join [ValviNixUserGroup] G On U.UserGroupID=G.UserGroupID"
                Case 2
                    SQLStr1 = "Select Top 100 U.Userid,U.UserName,U.UserEmail,U.UserLastLogin,U.UserLastIP,U.UserTopicNum,U.UserGroupID From [ValviNixUser] U Inner Join [ValviNixUserGroup] G On U.UserGroupID=G.UserGroupID Order By U.UserTopicNum Desc"
                    ' UserCount comes from a count over the same Top 100 query, so it never exceeds
                    ' 100 and matches what paging can reach.
                    SQLStr2 = "Select Count(*) From (Select Top 100 U.Userid From [ValviNixUser] U Inner Join [ValviNixUserGroup] G On U.UserGroupID=G.UserGroupID Order By U.UserTopicNum Desc) T"
                Case 3
                    SQLStr1 = "Select Top 100 U.Userid,U.UserName,U.UserEmail,U.UserLastLogin,U.UserLastIP,U.UserTopicNum,U.UserGroupID From [ValviNixUser] U Inner Join [ValviNixUserGroup] G On U.UserGroupID=G.UserGroupID Order By U.UserTopicNum Asc"
                    SQLStr2 = "Select Count(*) From (Select Top 100 U.Userid From [ValviNixUser] U Inner Join [ValviNixUserGroup] G On U.UserGroupID=G.UserGroupID Order By U.UserTopicNum Asc) T"
                Case 4
                    ' DateDiff with 'h' counts hour boundaries crossed, not elapsed hours. A login
                    ' at 10:59 checked at 11:00 counts as 1, so "<25" keeps logins up to 24
                    ' boundaries back.
                    SQLStr1 = "Select U.Userid,U.UserName,U.UserEmail,U.UserLastLogin,U.UserLastIP,U.UserTopicNum,U.UserGroupID From [ValviNixUser] U Inner Join [ValviNixUserGroup] G On U.UserGroupID=G.UserGroupID Where datediff('h',U.UserLastLogin,Now())<25 Order By U.UserLastLogin Desc"
                    SQLStr2 = "Select Count(*) From [ValviNixUser] U Inner Join [ValviNixUserGroup] G On U.UserGroupID=G.UserGroupID Where datediff('h',U.UserLastLogin,Now())<25"
                Case 5
                    SQLStr1 = "Select U.Userid,U.UserName,U.UserEmail,U.UserLastLogin,U.UserLastIP,U.UserTopicNum,U.UserGroupID From [ValviNixUser] U Inner Join [ValviNixUserGroup] G On U.UserGroupID=G.UserGroupID Where datediff('h',U.UserRegTime,Now())<25 Order By U.UserRegTime Desc"
                    SQLStr2 = "Select Count(*) From [ValviNixUser] U Inner Join [ValviNixUserGroup] G On U.UserGroupID=G.UserGroupID Where datediff('h',U.UserRegTime,Now())<25"
                Case 6
                    SQLStr1 = "Select U.Userid,U.UserName,U.UserEmail,U.UserLastLogin,U.UserLastIP,U.UserTopicNum,U.UserGroupID From [ValviNixUser] U Inner Join [ValviNixUserGroup] G On U.UserGroupID=G.UserGroupID Where U.UserGroupID=5 Order By U.UserID Desc"
                    SQLStr2 = "Select Count(*) From [ValviNixUser] U Inner Join [ValviNixUserGroup] G On U.UserGroupID=G.UserGroupID Where U.UserGroupID=5"
                Case 7
                    SQLStr1 = "Select U.Userid,U.UserName,U.UserEmail,U.UserLastLogin,U.UserLastIP,U.UserTopicNum,U.UserGroupID From [ValviNixUser] U Inner Join [ValviNixUserGroup] G On U.UserGroupID=G.UserGroupID Where U.UserGroupID<4 Order By U.UserGroupID Asc"
                    SQLStr2 = "Select Count(*) From [ValviNixUser] U Inner Join [ValviNixUserGroup] G On U.UserGroupID=G.UserGroupID Where U.UserGroupID<4"
                Case 8
                    SQLStr1 = "Select U.Userid,U.UserName,U.UserEmail,U.UserLastLogin,U.UserLastIP,U.UserTopicNum,U.UserGroupID From [ValviNixUser] U Inner Join [ValviNixUserGroup] G On U.UserGroupID=G.UserGroupID Where U.UserIsLocked=2 Order By U.UserID Desc"
                    SQLStr2 = "Select Count(*) From [ValviNixUser] U Inner Join [ValviNixUserGroup] G On U.UserGroupID=G.UserGroupID Where U.UserIsLocked=2"
                Case 9
                    SQLStr1 = "Select U.Userid,U.UserName,U.UserEmail,U.UserLastLogin,U.UserLastIP,U.UserTopicNum,U.UserGroupID From [ValviNixUser] U Inner Join [ValviNixUserGroup] G On U.UserGroupID=G.UserGroupID Where U.UserIsLocked=1 Order By U.UserID Desc"
                    SQLStr2 = "Select Count(*) From [ValviNixUser] U Inner Join [ValviNixUserGroup] G On U.UserGroupID=G.UserGroupID Where U.UserIsLocked=1"
                Case 10
                    ' The join yields one row for each matching ValviNixSpecil row, so a member
                    ' with several such rows is listed and counted several times.
                    SQLStr1 = "Select U.Userid,U.UserName,U.UserEmail,U.UserLastLogin,U.UserLastIP,U.UserTopicNum,U.UserGroupID From [ValviNixUser] U Inner Join [ValviNixUserGroup] G On U.UserGroupID=G.UserGroupID Inner Join [ValviNixSpecil] S On U.UserID=S.UserID Order By U.UserID Desc"
                    SQLStr2 = "Select Count(*) From [ValviNixUser] U Inner Join [ValviNixUserGroup] G On U.UserGroupID=G.UserGroupID Inner Join [ValviNixSpecil] S On U.UserID=S.UserID"
            End Select

            ValviNixUsers = New ValviNixUsers
            cmd = New OleDbCommand(SQLStr1, ForumConfig.Conn)
            ' CurrentPage is 1-based. Page 3 with PageSize 20 starts at row 40. Page 0 or lower
            ' gives a negative start, which Fill rejects with an exception.
            Dim StartRecordNumber As Integer = (CurrentPage - 1) * PageSize
            ds = New DataSet()
            dao = New OleDbDataAdapter(SQLStr1, ForumConfig.Conn)
            ' Fill runs the full query, skips StartRecordNumber rows and keeps at most PageSize
            ' rows. A page past the end yields an empty table and an empty list, while UserCount
            ' is still filled. Fill opens the connection itself if it is closed and leaves an
            ' already open one open.
            dao.Fill(ds, StartRecordNumber, PageSize, "TempUserList")
            For Counter = 0 To ds.Tables("TempUserList").Rows.Count - 1
                ValviNixUserTopList = New ValviNixUserTopList
                ' Columns are read by position, 0 to 6, in the order of the select list.
                ' Reordering those columns breaks this mapping. A NULL in any of them fails the
                ' conversion to the property's type.
                ValviNixUserTopList.UserID = ds.Tables("TempUserList").Rows(Counter).Item(0)
                ValviNixUserTopList.UserName = ds.Tables("TempUserList").Rows(Counter).Item(1)
                ValviNixUserTopList.UserEmail = ds.Tables("TempUserList").Rows(Counter).Item(2)
                ValviNixUserTopList.UserLastLogin = ds.Tables("TempUserList").Rows(Counter).Item(3)
                ValviNixUserTopList.UserLastIP = ds.Tables("TempUserList").Rows(Counter).Item(4)
                ValviNixUserTopList.UserTopicNum = ds.Tables("TempUserList").Rows(Counter).Item(5)
                ValviNixUserTopList.UserGroupID = ds.Tables("TempUserList").Rows(Counter).Item(6)
                ValviNixUsers.Add(ValviNixUserTopList)
            Next
            ds.Clear()
            dao.Dispose()
            cmd = New OleDbCommand(SQLStr2, ForumConfig.Conn)
            ' UserCount is the total number of matching rows, not the size of this page, so
            ' callers can work out the page count from it. The Object returned by ExecuteScalar is
            ' converted to Integer implicitly.
            ValviNixUsers.UserCount = cmd.ExecuteScalar()
            cmd.Dispose()
            Return ValviNixUsers
        End Function
        ''' <summary>
        ''' Builds a Where clause from each criterion that is set, meaning non-empty text or a value
        ''' above 0, and joins them with And. Text criteria become bound Like '%text%' tests, except
        ''' for an exact UserName match when ChkUserName is 1. Number criteria are placed into the
        ''' text. Both queries are capped by Top MaxList, and the rows are ordered newest UserID
        ''' first.
        ''' </summary>
        Public Function ValviNixUserResult(ByVal ValviNixUserSearch As ValviNixUserSearch, ByVal CurrentPage As Integer, ByVal PageSize As Integer) As ValviNixUsers Implements IIxneTroData.ValviNixUserResult
            Dim ValviNixUserTopList As ValviNixUserTopList
            Dim ValviNixUsers As ValviNixUsers
            Dim Counter As Integer
            Dim cmd As OleDbCommand
            Dim dao As OleDbDataAdapter
            Dim ds As DataSet
            Dim SQLStr As String
            Dim SQLStr2 As String
            ' Holds the parameter values in the exact order their ? markers are added to SQLStr.
            ' OleDb binds by position, so each Values.Add must stay next to its clause.
            Dim Values As New List(Of Object)

            ' SQLStr starts as Nothing, and in VB Nothing = "" is True, so the first criterion
            ' that applies always takes the branch without And. A Nothing text field also fails
            ' the <> "" test, so it is skipped.
            If ValviNixUserSearch.UserName <> "" Then
                If ValviNixUserSearch.ChkUserName = 1 Then
                    SQLStr = " U.UserName=?"
                    Values.Add(ValviNixUserSearch.UserName)
                Else
                    SQLStr = " U.UserName Like ?"
                    ' For example, "ab" is bound as "%ab%" and matches any name containing ab. A %
                    ' or _ typed by the user is also treated as a wildcard.
                    Values.Add("%" & ValviNixUserSearch.UserName & "%")
                End If
            End If
            If ValviNixUserSearch.UserGroupID > 0 Then
                If SQLStr = "" Then
                    SQLStr = " U.UserGroupID=" & ValviNixUserSearch.UserGroupID
                Else
                    SQLStr &= " And U.UserGroupID=" & ValviNixUserSearch.UserGroupID
                End If
            End If
            If ValviNixUserSearch.UserGrade > 0 Then
                If SQLStr = "" Then
                    SQLStr = " U.UserGrade=" & ValviNixUserSearch.UserGrade
                Else
                    SQLStr &= " And U.UserGrade=" & ValviNixUserSearch.UserGrade
                End If
            End If
            If ValviNixUserSearch.UserEmail <> "" Then
                If SQLStr = "" Then
                    SQLStr = " U.UserEmail Like ?"
                Else
                    SQLStr &= " And U.UserEmail Like ?"
                End If
                Values.Add("%" & ValviNixUserSearch.UserEmail & "%")
            End If
            If ValviNixUserSearch.UserIM <> "" Then
                If SQLStr = "" Then
                    SQLStr = " (U.UserOICQ Like ? Or U.UserICQ Like ? Or U.UserMSN Like ? Or U.HomePage Like ?)"
                Else
                    SQLStr &= " And (U.UserOICQ Like ? Or U.UserICQ Like ? Or U.UserMSN Like ? Or U.HomePage Like ?)"
                End If
                Values.Add("%" & ValviNixUserSearch.UserIM & "%")
                Values.Add("%" & ValviNixUserSearch.UserIM & "%")
                Values.Add("%" & ValviNixUserSearch.UserIM & "%")
                Values.Add("%" & ValviNixUserSearch.UserIM & "%")
            End If
            If ValviNixUserSearch.UserLastIP <> "" Then
                If SQLStr = "" Then
                    SQLStr = " U.UserLastIP Like ?"
                Else
                    SQLStr &= " And U.UserLastIP Like ?"
                End If
                Values.Add("%" & ValviNixUserSearch.UserLastIP & "%")
            End If
            If ValviNixUserSearch.UserTitle <> "" Then
                If SQLStr = "" Then
                    SQLStr = " U.UserTitle Like ?"
                Else
                    SQLStr &= " And U.UserTitle Like ?"
                End If
                Values.Add("%" & ValviNixUserSearch.UserTitle & "%")
            End If
            If ValviNixUserSearch.UserSign <> "" Then
                If SQLStr = "" Then
                    SQLStr = " U.UserSign Like ?"
                Else
                    SQLStr &= " And U.UserSign Like ?"
                End If
                Values.Add("%" & ValviNixUserSearch.UserSign & "%")
            End If
            If ValviNixUserSearch.UserReal <> "" Then
                If SQLStr = "" Then
                    SQLStr = " U.UserInfo Like ?"
                Else
                    SQLStr &= " And U.UserInfo Like ?"
                End If
                Values.Add("%" & ValviNixUserSearch.UserReal & "%")
            End If
            ' LoginNum equal to 1 selects the at-least test, and any other value selects the
            ' at-most test. A LoginSearch of 0 turns the filter off, so a search for members with
            ' zero logins can't be expressed here.
            If ValviNixUserSearch.LoginSearch > 0 Then
                If SQLStr = "" Then
                    If ValviNixUserSearch.LoginNum = 1 Then
                        SQLStr = " U.UserLoginNum >= " & ValviNixUserSearch.LoginSearch
                    Else
                        SQLStr = " U.UserLoginNum <= " & ValviNixUserSearch.LoginSearch
                    End If
                Else
                    If ValviNixUserSearch.LoginNum = 1 Then
                        SQLStr &= " And U.UserLoginNum >= " & ValviNixUserSearch.LoginSearch
                    Else
                        SQLStr &= " And U.UserLoginNum <= " & ValviNixUserSearch.LoginSearch
                    End If
                End If
            End If
            ' DateDiff with 'd' counts calendar-day boundaries. With NotLoginSearch 30 and
            ' NotLoginNum 1, the test keeps members whose last login is on a day 30 or more dates
            ' back.
            If ValviNixUserSearch.NotLoginSearch > 0 Then
                If SQLStr = "" Then
                    If ValviNixUserSearch.NotLoginNum = 1 Then
                        SQLStr = " datediff('d',U.UserLastLogin,Now()) >= " & ValviNixUserSearch.NotLoginSearch
                    Else
                        SQLStr = " datediff('d',U.UserLastLogin,Now()) <= " & ValviNixUserSearch.NotLoginSearch
                    End If
                Else
                    If ValviNixUserSearch.NotLoginNum = 1 Then
                        SQLStr &= " And datediff('d',U.UserLastLogin,Now()) >= " & ValviNixUserSearch.NotLoginSearch
                    Else
                        SQLStr &= " And datediff('d',U.UserLastLogin,Now()) <= " & ValviNixUserSearch.NotLoginSearch
                    End If
                End If
            End If
            If ValviNixUserSearch.RegSearch > 0 Then
                If SQLStr = "" Then
                    If ValviNixUserSearch.RegNum = 1 Then
                        SQLStr = " datediff('d',U.UserRegTime,Now()) >= " & ValviNixUserSearch.RegSearch
                    Else
                        SQLStr = " datediff('d',U.UserRegTime,Now()) <= " & ValviNixUserSearch.RegSearch
                    End If
                Else
                    If ValviNixUserSearch.RegNum = 1 Then
                        SQLStr &= " And datediff('d',U.UserRegTime,Now()) >= " & ValviNixUserSearch.RegSearch
                    Else
                        SQLStr &= " And datediff('d',U.UserRegTime,Now()) <= " & ValviNixUserSearch.RegSearch
                    End If
                End If
            End If
            ' Unlike the login and date filters, the topic-count tests are strict. With PostSearch
            ' 10 and PostNum 1, only counts of 11 and above are kept.
            If ValviNixUserSearch.PostSearch > 0 Then
                If SQLStr = "" Then
                    If ValviNixUserSearch.PostNum = 1 Then
                        SQLStr = " U.UserTopicNum > " & ValviNixUserSearch.PostSearch
                    Else
                        SQLStr = " U.UserTopicNum < " & ValviNixUserSearch.PostSearch
                    End If
                Else
                    If ValviNixUserSearch.PostNum = 1 Then
                        SQLStr &= " And U.UserTopicNum > " & ValviNixUserSearch.PostSearch
                    Else
                        SQLStr &= " And U.UserTopicNum < " & ValviNixUserSearch.PostSearch
                    End If
                End If
            End If
            ' " Where" is added only when at least one criterion applied. With no criteria set,
            ' every member whose group exists is returned, up to MaxList.
            If SQLStr <> "" Then
                SQLStr = " Where" & SQLStr
            End If
            ' The count wraps the same Top MaxList query, so UserCount equals the smaller of
            ' MaxList and the number of matches. For example, with MaxList 50 and 120 matches it
            ' is 50. MaxList must be a positive number for Top to parse.
            SQLStr2 = "Select Count(*) From (Select Top " & ValviNixUserSearch.MaxList & " U.Userid From [ValviNixUser] U Inner Join [ValviNixUserGroup] G On U.UserGroupID=G.UserGroupID " & SQLStr & ") T"
            SQLStr = "Select Top " & ValviNixUserSearch.MaxList & " U.Userid,U.UserName,U.UserEmail,U.UserLastLogin,U.UserLastIP,U.UserTopicNum,U.UserGroupID From [ValviNixUser] U Inner Join [ValviNixUserGroup] G On U.UserGroupID=G.UserGroupID " & SQLStr & " Order By U.UserID Desc"
            ValviNixUsers = New ValviNixUsers
            cmd = New OleDbCommand(SQLStr, ForumConfig.Conn)
            Dim StartRecordNumber As Integer = (CurrentPage - 1) * PageSize
            ds = New DataSet()
            dao = New OleDbDataAdapter(SQLStr, ForumConfig.Conn)
            ' The markers live in the adapter's SelectCommand, so the values are bound there.
            ' Giving every parameter the name "@Value" works because OleDb ignores parameter
            ' names.
            For Each Value As Object In Values
                dao.SelectCommand.Parameters.AddWithValue("@Value", Value)
            Next
            dao.Fill(ds, StartRecordNumber, PageSize, "TempUserList")
            For Counter = 0 To ds.Tables("TempUserList").Rows.Count - 1
                ValviNixUserTopList = New ValviNixUserTopList
                ValviNixUserTopList.UserID = ds.Tables("TempUserList").Rows(Counter).Item(0)
                ValviNixUserTopList.UserName = ds.Tables("TempUserList").Rows(Counter).Item(1)
                ValviNixUserTopList.UserEmail = ds.Tables("TempUserList").Rows(Counter).Item(2)
                ValviNixUserTopList.UserLastLogin = ds.Tables("TempUserList").Rows(Counter).Item(3)
                ValviNixUserTopList.UserLastIP = ds.Tables("TempUserList").Rows(Counter).Item(4)
                ValviNixUserTopList.UserTopicNum = ds.Tables("TempUserList").Rows(Counter).Item(5)
                ValviNixUserTopList.UserGroupID = ds.Tables("TempUserList").Rows(Counter).Item(6)
                ValviNixUsers.Add(ValviNixUserTopList)
            Next
            ds.Clear()
            dao.Dispose()
            cmd = New OleDbCommand(SQLStr2, ForumConfig.Conn)
            ' The count command is a separate command with the same markers in the same order, so
            ' it needs its own copy of every value.
            For Each Value As Object In Values
                cmd.Parameters.AddWithValue("@Value", Value)
            Next
            ValviNixUsers.UserCount = cmd.ExecuteScalar()
            cmd.Dispose()
            Return ValviNixUsers
        End Function

        ''' <summary>
        ''' Returns True when a ValviNixSpecil row matches the forum, user and type. With no row,
        ''' ExecuteScalar returns Nothing, which converts to 0 and gives False. A matching row whose
        ''' SpecilID is 0 or negative also gives False.
        ''' </summary>
        Public Function UserPermission(ByVal ForumID As Integer, ByVal UserID As Integer, ByVal SpecilType As Byte) As Boolean Implements IIxneTroData.UserPermission
            Dim cmd As OleDbCommand
            Dim SpecilID As Integer

            cmd = New OleDbCommand("Select SpecilID From [ValviNixSpecil] Where ForumID=" & ForumID & " And UserID=" & UserID & " And SpecilType=" & SpecilType, ForumConfig.Conn)
            SpecilID = cmd.ExecuteScalar()
            If SpecilID > 0 Then
                Return True
            Else
                Return False
            End If
        End Function
        ''' <summary>
        ''' Returns Specil_Setting from the first matching row, or Nothing when no row matches. The
        ''' three numbers are placed into the query text.
        ''' </summary>
        Public Function GetPermission(ByVal ForumID As Integer, ByVal UserID As Integer, ByVal SpecilType As Byte) As String Implements IIxneTroData.GetPermission
            Dim cmd As OleDbCommand
            Dim Permission As String

            cmd = New OleDbCommand("Select Specil_Setting From [ValviNixSpecil] Where ForumID=" & ForumID & " And UserID=" & UserID & " And SpecilType=" & SpecilType, ForumConfig.Conn)
            Permission = cmd.ExecuteScalar()
            Return Permission
        End Function
        ''' <summary>
        ''' Recomputes the member's topic and featured-topic totals from the post tables and stores
        ''' them, overwriting the old values rather than adding to them. It returns True once the
        ''' update has run. Any database error comes back to the caller as an exception instead of
        ''' False.
        ''' </summary>
        Public Function ValviNixFixUserData(ByVal UserName As String) As Boolean Implements IIxneTroData.ValviNixFixUserData
            Dim ValviNixList As ValviNixList
            Dim Counter, UserTopicNum, UserBestTopic As Integer
            Dim cmd As OleDbCommand
            Dim ValviNixLists As ValviNixLists

            ValviNixLists = Me.ValviNixLists()
            ' Posts are summed across every board table that ValviNixLists returns. The table name
            ' is taken from ValviNixName, and UserTopicNum starts at 0.
            For Counter = 0 To ValviNixLists.Count - 1
                ValviNixList = ValviNixLists(Counter)
                cmd = New OleDbCommand("Select Count(*) From [" & ValviNixList.ValviNixName & "] Where PostAuthor=?", ForumConfig.Conn)
                cmd.Parameters.AddWithValue("@UserName", If(UserName, ""))
                ' Adds this board's Count(*) to the running total. UserTopicNum starts at 0, so no
                ' boards means a total of 0.
                UserTopicNum = UserTopicNum + CInt(cmd.ExecuteScalar())
            Next
            ' Featured topics are counted by Author in ValviNixBest, a different column from
            ' PostAuthor.
            cmd = New OleDbCommand("Select Count(*) From [ValviNixBest] Where Author=?", ForumConfig.Conn)
            cmd.Parameters.AddWithValue("@UserName", If(UserName, ""))
            UserBestTopic = cmd.ExecuteScalar()
            ' Both totals are placed into the text as numbers, and the member is matched by name.
            ' A Nothing UserName is bound as "".
            cmd = New OleDbCommand("Update [ValviNixUser] Set UserTopicNum=" & UserTopicNum & ",UserBestTopic=" & UserBestTopic & " Where UserName=?", ForumConfig.Conn)
            cmd.Parameters.AddWithValue("@UserName", If(UserName, ""))
            cmd.ExecuteNonQuery()
            cmd.Dispose()
            Return True
        End Function

    End Class

End Namespace
