Imports System.Web
Imports System.Web.Caching
Imports System.Data.OleDb
Imports IxneTro.Components
Namespace Data
Partial Public Class IxneTroData
    Implements IIxneTroData

#Region "在线统计"

    ''' <summary>
    ''' Records the current visitor in the [ValviNixOnline] table, purges idle rows, recounts
    ''' visitors, and returns a ValviNixOnlines holding AllOnline and UserOnline. Guests (UserID 0)
    ''' are keyed by OnlineID and members by UserID. When the recount exceeds MaxOnline, the peak is
    ''' written to [IxneTroInfo] and the GetDefaultInfo cache entry is rebuilt. Default_Setting37 is
    ''' the idle limit in minutes.
    ''' </summary>
    Public Function ValviNixOnline(ByVal ValviNixUserOnline As ValviNixOnline, ByVal MaxOnline As Integer, ByVal Default_Setting37 As Integer) As ValviNixOnlines Implements IIxneTroData.ValviNixOnline
        Dim ValviNixOnlines As New ValviNixOnlines
        Dim HttpCache As System.Web.Caching.Cache = HttpContext.Current.Cache
        Dim IsMoving As Boolean = False

        ' IsMoving becomes True only when both cached counts exist. Both cache lookups are
        ' evaluated because Or does not short-circuit.
        If IsNothing(HttpCache("AllOnline")) Or IsNothing(HttpCache("UserOnline")) Then
            IsMoving = False
        Else
            IsMoving = True
        End If

        ' The array declared here is replaced by whatever the session holds under "UserID". That
        ' value must be a String array with at least indexes 1 and 3, or the indexing below raises
        ' an exception.
        Dim UserIDArray(3) As String
        UserIDArray = HttpContext.Current.Session("UserID")

        ' Slot 1 holds the visitor's last activity time as text, and slot 3 holds a forum ID. A
        ' non-date in slot 1 means the array has not been stamped yet.
        If IsDate(UserIDArray(1)) = False Then UserIDArray(3) = Now().ToString

        ' Slot 1 is stamped with the current time and slot 3 with the forum being viewed. The
        ' array is then stored back into the session.
        UserIDArray(1) = CStr(Now())
        UserIDArray(3) = ValviNixUserOnline.ForumID
        HttpContext.Current.Session("UserID") = UserIDArray

        ' Every request records its visitor and counts who is online afresh.
        IsMoving = False

        If IsMoving Then

            ValviNixOnlines.AllOnline = HttpCache("AllOnline")
            ValviNixOnlines.UserOnline = HttpCache("UserOnline")

        Else


            Dim ValviNixCom As OleDbCommand
            Dim strSql As String

            ' The query counter goes up once per call, not once per statement executed.
            _SQLQuery += 1
            ' Guests carry UserID 0 and are matched on OnlineID. Signed-in members are matched on
            ' UserID.
            If ValviNixUserOnline.UserID = 0 Then
                strSql = "Select OnlineID From [ValviNixOnline] Where OnlineID =" & ValviNixUserOnline.OnlineID
                ValviNixCom = New OleDbCommand(strSql, ValviNixCheck.ForumConfig.Conn)

                ' When no row matches, ExecuteScalar returns Nothing, which CDbl turns into 0, so
                ' a first visit takes the Insert branch.
                If CDbl(ValviNixCom.ExecuteScalar) > 0 Then
                    strSql = "Update [ValviNixOnline] Set LastTime=Now(),UserStats='" & _
                    Replace(ValviNixUserOnline.UserStats, "'", "''") & "',ForumID=" & _
                    ValviNixUserOnline.ForumID & " Where OnlineID=" & ValviNixUserOnline.OnlineID
                Else
                    ' Guest rows get the fixed guest name and group label, UserID 0, UserHidden 0
                    ' and UserGroupID 6. ComeTime and LastTime are both set to now.
                    strSql = "Insert Into [ValviNixOnline](OnlineID,Username,UserID,UserHidden,ForumID,UserStats,UserIP,UserGroup,UserGroupID,ComeTime,LastTime,Browser) Values (" & _
                    ValviNixUserOnline.OnlineID & ",'客人',0,0," & _
                    ValviNixUserOnline.ForumID & ",'" & _
                    Replace(ValviNixUserOnline.UserStats, "'", "''") & "','" & _
                    Replace(ValviNixUserOnline.UserIP, "'", "''") & "','客人',6,Now(),Now(),'" & _
                    Replace(ValviNixUserOnline.Browser, "'", "''") & "')"
                End If
                ValviNixCom = New OleDbCommand(strSql, ValviNixCheck.ForumConfig.Conn)
                ValviNixCom.ExecuteNonQuery()
            Else
                strSql = "Select UserID From [ValviNixOnline] Where UserID=" & ValviNixUserOnline.UserID
                ValviNixCom = New OleDbCommand(strSql, ValviNixCheck.ForumConfig.Conn)
                ' As with guests, a missing row yields Nothing, CInt turns it into 0, and the
                ' member is inserted rather than updated.
                If CInt(ValviNixCom.ExecuteScalar) > 0 Then
                    strSql = "Update [ValviNixOnline] Set LastTime=Now(),UserStats='" & _
                     Replace(ValviNixUserOnline.UserStats, "'", "''") & "',ForumID=" & _
                    ValviNixUserOnline.ForumID & " Where UserID=" & ValviNixUserOnline.UserID
                Else
                    ' Member rows store OnlineID 0 and UserHidden 2, together with the member's
                    ' own name, group and group ID.
                    strSql = "Insert Into [ValviNixOnline](OnlineID,Username,UserID,UserHidden,ForumID,UserStats,UserIP,UserGroup,UserGroupID,ComeTime,LastTime,Browser) Values (0,'" & _
                    Replace(ValviNixUserOnline.UserName, "'", "''") & "'," & _
                    ValviNixUserOnline.UserID & ",2," & _
                    ValviNixUserOnline.ForumID & ",'" & _
                    Replace(ValviNixUserOnline.UserStats, "'", "''") & "','" & _
                    Replace(ValviNixUserOnline.UserIP, "'", "''") & "','" & _
                    Replace(ValviNixUserOnline.UserGroup, "'", "''") & "'," & _
                    ValviNixUserOnline.UserGroupID & ",Now(),Now(),'" & _
                    Replace(ValviNixUserOnline.Browser, "'", "''") & "')"
                End If
                ValviNixCom = New OleDbCommand(strSql, ValviNixCheck.ForumConfig.Conn)
                ValviNixCom.ExecuteNonQuery()
            End If

            ' Removes rows idle longer than Default_Setting37 minutes ('n' is the minute unit of
            ' DateDiff). With a limit of 20, a row last seen 21 minutes ago is deleted and one
            ' seen exactly 20 minutes ago is kept. The purge runs after the upsert, so the current
            ' visitor's row has a fresh LastTime and survives.
            ValviNixCom = New OleDbCommand("Delete From [ValviNixOnline] Where DateDiff('n',LastTime,Now())>?", ValviNixCheck.ForumConfig.Conn)
            ValviNixCom.Parameters.AddWithValue("?", Default_Setting37)
            ValviNixCom.ExecuteNonQuery()

            Dim outAllOnline As Integer

            ' The total is taken after the purge, so it counts guests plus members still active.
            strSql = "Select Count(*) From [ValviNixOnline]"

            ValviNixCom = New OleDbCommand(strSql, ValviNixCheck.ForumConfig.Conn)
            outAllOnline = ValviNixCom.ExecuteScalar

            ValviNixOnlines.AllOnline = outAllOnline

            ' Only member rows have UserID above 0, so this is the signed-in count.
            strSql = "Select Count(*) From [ValviNixOnline] Where UserID>0"
            ValviNixCom = New OleDbCommand(strSql, ValviNixCheck.ForumConfig.Conn)
            ValviNixOnlines.UserOnline = ValviNixCom.ExecuteScalar

            'BBS系统状态计数器
            If ValviNixOnlines.AllOnline > MaxOnline Then
                ' The peak is updated only when the count is strictly greater than MaxOnline. With
                ' MaxOnline 50, a count of 51 is written with the current time, while a count of
                ' 50 leaves the record untouched.
                strSql = "Update [IxneTroInfo] Set MaxOnline=" & ValviNixOnlines.AllOnline & ",MaxOnlineDate=Now()"
                ValviNixCom = New OleDbCommand(strSql, ValviNixCheck.ForumConfig.Conn)
                ValviNixCom.ExecuteNonQuery()
            End If

            ValviNixCom.Dispose()

            ' The cached default info is removed and rebuilt only after the new peak is in the
            ' database, so the rebuilt copy shows it.
            If ValviNixOnlines.AllOnline > MaxOnline Then
                HttpCache.Remove("GetDefaultInfo")
                GetDefaultInfo()
            End If

            ' The fresh counts are stored under the same keys that the cache check at the start of
            ' the method reads.
            HttpCache("AllOnline") = ValviNixOnlines.AllOnline
            HttpCache("UserOnline") = ValviNixOnlines.UserOnline

        End If

        Return ValviNixOnlines
    End Function

    ''' <summary>
    ''' Lists the online rows. ForumID 0 returns every forum, and any other value filters to that
    ''' forum. Ordering by UserID Desc puts members first and guests (UserID 0) last. Within equal
    ''' IDs, rows are in ascending LastTime order.
    ''' </summary>
    Public Function ValviNixOnlines(ByVal ForumID As Integer) As ValviNixOnlines Implements IIxneTroData.ValviNixOnlines
        Dim _ValviNixOnlines As New ValviNixOnlines
        Dim _ValviNixOnline As ValviNixOnline
        Dim ValviNixCom As OleDbCommand
        Dim strSql As String

        _SQLQuery += 1
        If ForumID = 0 Then

            strSql = "Select OnlineID,UserName,UserID,UserHidden,ForumID,UserStats,UserIP,UserGroup,UserGroupID,ComeTime,LastTime,Browser From [ValviNixOnline] Order By UserID Desc,LastTime"
        Else
            strSql = "Select OnlineID,UserName,UserID,UserHidden,ForumID,UserStats,UserIP,UserGroup,UserGroupID,ComeTime,LastTime,Browser From [ValviNixOnline] Where ForumID=" & _
            ForumID & " Order By UserID Desc,LastTime"
        End If
        ValviNixCom = New OleDbCommand(strSql, ValviNixCheck.ForumConfig.Conn)
        Dim ValviNixReader As OleDbDataReader = ValviNixCom.ExecuteReader
        While ValviNixReader.Read
            _ValviNixOnline = New ValviNixOnline
            ' Each Get call must match the column's stored type: OnlineID is read as a
            ' single-precision float and UserHidden as a byte. A DBNull in any column raises an
            ' exception, because none are checked.
            _ValviNixOnline.OnlineID = ValviNixReader.GetFloat(0)
            _ValviNixOnline.UserName = ValviNixReader.GetString(1)
            _ValviNixOnline.UserID = ValviNixReader.GetInt32(2)
            _ValviNixOnline.UserHidden = ValviNixReader.GetByte(3)
            _ValviNixOnline.ForumID = ValviNixReader.GetInt32(4)
            _ValviNixOnline.UserStats = ValviNixReader.GetString(5)
            _ValviNixOnline.UserIP = ValviNixReader.GetString(6)
            _ValviNixOnline.UserGroup = ValviNixReader.GetString(7)
            _ValviNixOnline.UserGroupID = ValviNixReader.GetInt32(8)
            _ValviNixOnline.ComeTime = ValviNixReader.GetDateTime(9)
            _ValviNixOnline.LastTime = ValviNixReader.GetDateTime(10)
            _ValviNixOnline.Browser = ValviNixReader.GetString(11)
            _ValviNixOnlines.Add(_ValviNixOnline)
        End While
        ' The reader is closed before returning, because the shared connection is used by the next
        ' command that runs on it.
        ValviNixReader.Close()
        ValviNixCom.Dispose()
        Return _ValviNixOnlines
    End Function

    ''' <summary>
    ''' Returns True when a row with this exact user name exists in the given forum.
    ''' </summary>
    Public Function ValviNixUserIsOnline(ByVal UserName As String, ByVal ForumID As Integer) As Boolean Implements IIxneTroData.ValviNixUserIsOnline
        Dim ValviNixCom As OleDbCommand
        Dim strSql As String

        _SQLQuery += 1
        strSql = "Select UserName From [ValviNixOnline] Where UserName='" & Replace(UserName, "'", "''") & "' And ForumID=" & ForumID
        ValviNixCom = New OleDbCommand(strSql, ValviNixCheck.ForumConfig.Conn)
        ' Convert.ToString turns the Nothing returned for no match into an empty string. A stored
        ' empty user name therefore also reads as not online.
        UserName = Convert.ToString(ValviNixCom.ExecuteScalar())
        ValviNixCom.Dispose()

        If UserName = "" Then Return False Else Return True
    End Function

#End Region

#Region "锁定IP"

    ''' <summary>
    ''' 判断某个IP是否被锁定
    ''' </summary>
    ''' <param name="SIP">IP地址</param>
    ''' <returns>布尔值</returns>
    Function ValviNixLockIP(ByVal SIP As String) As Boolean Implements IIxneTroData.ValviNixLockIP

        Dim Ip1, Ip2, Ip3, Ip4 As String
        Dim NewIp As Double
        Dim IpExist As Boolean = False
        ' Parsing is attempted only when the first two characters are numeric. Any other address
        ' returns False without querying.
        If IsNumeric(Left(SIP, 2)) Then
            Ip1 = Left(SIP, InStr(SIP, ".", CompareMethod.Binary) - 1)
            SIP = Mid(SIP, InStr(SIP, ".", CompareMethod.Binary) + 1)
            Ip2 = Left(SIP, InStr(SIP, ".", CompareMethod.Binary) - 1)
            SIP = Mid(SIP, InStr(SIP, ".", CompareMethod.Binary) + 1)
            Ip3 = Left(SIP, InStr(SIP, ".", CompareMethod.Binary) - 1)
            Ip4 = Mid(SIP, InStr(SIP, ".", CompareMethod.Binary) + 1)
            If IsNumeric(Ip1) = False Or IsNumeric(Ip2) = False Or IsNumeric(Ip3) = False Or IsNumeric(Ip4) = False Then
                Return IpExist
            End If
            NewIp = Convert.ToInt64(Ip1) * 256 * 256 * 256 + _
                         CInt(Ip2) * 256 * 256 + _
                         CInt(Ip3) * 256 + _
                         CInt(Ip4) - 1

            Dim ValviNixCom As OleDbCommand
            _SQLQuery += 1
            ' Counts lock ranges whose Ip1..Ip2 bounds include NewIp, with both ends inclusive.
            ValviNixCom = New OleDbCommand("Select count(*) From ValviNixLockIP Where Ip1 <=" & NewIp & " And Ip2 >=" & NewIp, ValviNixCheck.ForumConfig.Conn)
            If ValviNixCom.ExecuteScalar > 0 Then
                IpExist = True
            End If
            ValviNixCom.Dispose()
        End If

        Return IpExist
    End Function

#End Region

#Region "用户登录"

    ''' <summary>
    ''' Authenticates a user and returns their UserID, or 0 on any failure. LoginType 1 looks the
    ''' user up by UserID, and any other value looks them up by UserName. On success, the user's
    ''' grade is recomputed from their topic count, and the login count, last IP and last login time
    ''' are updated. Money and experience from the passed object are added as a bonus.
    ''' </summary>
    Public Function ValviNixUserLogin(ByVal ValviNixUser As ValviNixUser, ByVal LoginType As Byte) As Integer Implements IIxneTroData.ValviNixUserLogin
        Dim UserIsLogin As Integer
        Dim ValviNixCom As OleDbCommand
        Dim strSql As String
        Dim ValviNixReader As OleDbDataReader
        Dim LeastPost As Integer
        Dim UserGradeID As Integer
        Dim UserGradePic As String
        Dim UserGroupID As Integer
        Dim UserTopicNum As Integer
        Dim UserLastLogin As Date

        ' Quotes are stripped from the host address because it is concatenated into the Update
        ' statements below without further escaping.
        ValviNixUser.UserLastIP = HttpContext.Current.Request.UserHostAddress.Replace("'", "")

        _SQLQuery += 1
        If LoginType = 1 Then
            strSql = "Select UserPassword,UserIsLocked,UserGrade,UserTopicNum,UserGroupID,UserLastLogin,UserID From [ValviNixUser] Where UserID=" & ValviNixUser.UserID
        Else
            strSql = "Select UserPassword,UserIsLocked,UserGrade,UserTopicNum,UserGroupID,UserLastLogin,UserID From [ValviNixUser] Where UserName='" & Replace(ValviNixUser.UserName, "'", "''") & "'"
        End If

        ValviNixCom = New OleDbCommand(strSql, ValviNixCheck.ForumConfig.Conn)
        ValviNixReader = ValviNixCom.ExecuteReader
        If ValviNixReader.Read Then
            ' A nonzero UserIsLocked rejects the login before the password is compared.
            If ValviNixReader.GetByte(1) > 0 Then
                UserIsLogin = -1
            ElseIf ValviNixReader.GetString(0) = ValviNixUser.UserPassword Then
                UserGradeID = ValviNixReader.GetInt32(2)
                UserTopicNum = ValviNixReader.GetInt32(3)
                UserGroupID = ValviNixReader.GetInt32(4)
                UserLastLogin = ValviNixReader.GetDateTime(5)
                ' On success, UserIsLogin holds the UserID, which also serves as the success flag
                ' for the rest of the method. Failure uses -1 or 0.
                UserIsLogin = ValviNixReader.GetInt32(6)
            Else
                UserIsLogin = -1
            End If
        Else
            UserIsLogin = 0
        End If
        ValviNixReader.Close()
        ' A LeastPost of -1 marks a grade that sits outside the post-count ladder. The branches
        ' below choose among rows by that flag, the user's group and their topic count.
        If UserIsLogin > 0 Then

            strSql = "Select LeastPost From [ValviNixUserGrade] Where UserGrade=" & UserGradeID
            ValviNixCom = New OleDbCommand(strSql, ValviNixCheck.ForumConfig.Conn)
            ValviNixReader = ValviNixCom.ExecuteReader
            If ValviNixReader.Read Then
                LeastPost = ValviNixReader.GetInt32(0)
                ValviNixReader.Close()
                If LeastPost > -1 Then
                    ' The highest ladder grade in the user's group whose LeastPost is at or below
                    ' the topic count is chosen. For example, if the group's grades start at 0,
                    ' 100 and 500, a user with 230 topics gets the grade starting at 100.
                    strSql = "Select Top 1 UserGrade,UserGradePic,LeastPost From [ValviNixUserGrade] Where UserGroupID=" & UserGroupID & " And LeastPost<=" & UserTopicNum & " And Not LeastPost=-1 Order By LeastPost Desc"
                    ValviNixCom = New OleDbCommand(strSql, ValviNixCheck.ForumConfig.Conn)
                    ValviNixReader = ValviNixCom.ExecuteReader
                    If ValviNixReader.Read Then
                        UserGradeID = ValviNixReader.GetByte(0)
                        UserGradePic = ValviNixReader.GetString(1)
                        LeastPost = ValviNixReader.GetInt32(2)
                        ValviNixReader.Close()
                    Else
                        ValviNixReader.Close()
                        ' When no ladder grade in the group fits, UserGroupID and the picture are
                        ' taken from the highest ladder grade overall. UserGradeID keeps its
                        ' previous value.
                        strSql = "Select Top 1 UserGroupID,UserGradePic From [ValviNixUserGrade] Where Not LeastPost=-1 Order By LeastPost Desc"
                        ValviNixCom = New OleDbCommand(strSql, ValviNixCheck.ForumConfig.Conn)
                        ValviNixReader = ValviNixCom.ExecuteReader
                        If ValviNixReader.Read Then
                            UserGroupID = ValviNixReader.GetInt32(0)
                            UserGradePic = ValviNixReader.GetString(1)
                        End If
                        ValviNixReader.Close()
                    End If
                Else
                    ' The current grade is off the ladder, so only the group ID and picture of the
                    ' highest ladder row are read. The grade number is left unchanged.
                    strSql = "Select UserGroupID,UserGradePic From [ValviNixUserGrade] Where Not LeastPost=-1 Order By LeastPost Desc"
                    ValviNixCom = New OleDbCommand(strSql, ValviNixCheck.ForumConfig.Conn)
                    ValviNixReader = ValviNixCom.ExecuteReader
                    If ValviNixReader.Read Then
                        UserGroupID = ValviNixReader.GetInt32(0)
                        UserGradePic = ValviNixReader.GetString(1)
                    End If
                    ValviNixReader.Close()
                End If
            Else
                ' The user's stored grade has no row in the grade table. The code tries the
                ' group's ladder first, then the group's off-ladder grade, then the highest ladder
                ' grade overall.
                ValviNixReader.Close()
                strSql = "Select UserGrade,UserGradePic From [ValviNixUserGrade] Where UserGroupID=" & UserGroupID & " And LeastPost<=" & UserTopicNum & " And Not LeastPost=-1 Order By LeastPost Desc"
                ValviNixCom = New OleDbCommand(strSql, ValviNixCheck.ForumConfig.Conn)
                ValviNixReader = ValviNixCom.ExecuteReader
                If ValviNixReader.Read Then
                    UserGradeID = ValviNixReader.GetByte(0)
                    UserGradePic = ValviNixReader.GetString(1)
                    ValviNixReader.Close()
                Else
                    ValviNixReader.Close()
                    strSql = "Select UserGroupID,UserGradePic From [ValviNixUserGrade] Where UserGroupID=" & UserGroupID & " And LeastPost=-1 Order By UserGrade Desc"
                    ValviNixCom = New OleDbCommand(strSql, ValviNixCheck.ForumConfig.Conn)
                    ValviNixReader = ValviNixCom.ExecuteReader
                    If ValviNixReader.Read Then
                        UserGroupID = ValviNixReader.GetInt32(0)
                        UserGradePic = ValviNixReader.GetString(1)
                        ValviNixReader.Close()
                    Else
                        ValviNixReader.Close()
                        strSql = " Select UserGroupID,UserGradePic From [ValviNixUserGrade] Where Not LeastPost=-1 Order By LeastPost Desc"
                        ValviNixCom = New OleDbCommand(strSql, ValviNixCheck.ForumConfig.Conn)
                        ValviNixReader = ValviNixCom.ExecuteReader
                        If ValviNixReader.Read Then
                            UserGroupID = ValviNixReader.GetInt32(0)
                            UserGradePic = ValviNixReader.GetString(1)
                        End If
                        ValviNixReader.Close()
                    End If
                End If
            End If
            ' Logins by UserID always receive the money and experience bonus. Logins by name
            ' receive it only on the first login of a calendar day.
            If LoginType = 1 Then
                strSql = "Update [ValviNixUser] Set UserLoginNum=UserLoginNum+1,UserMoney=UserMoney+" & _
                ValviNixUser.UserMoney & ",UserExperience=UserExperience+" & ValviNixUser.UserExperience & _
                ",UserLastLogin=Now(),UserLastIP='" & ValviNixUser.UserLastIP & _
                "',UserGrade=" & UserGradeID & ",UserGradePic='" & Replace(UserGradePic, "'", "''") & _
                "' Where UserID=" & UserIsLogin
            Else
                ' DateDiff "d" counts day boundaries crossed, not elapsed hours. A last login at
                ' 23:59 followed by one at 00:01 gives 1, so that login earns the bonus.
                If DateDiff("d", UserLastLogin, Now()) = 0 Then
                    strSql = "Update [ValviNixUser] Set UserLoginNum=UserLoginNum+1,UserLastLogin=Now()," & _
                    "UserLastIP='" & ValviNixUser.UserLastIP & "',UserGrade=" & UserGradeID & _
                    ",UserGradePic='" & Replace(UserGradePic, "'", "''") & "' Where UserID=" & UserIsLogin
                Else
                    strSql = "Update [ValviNixUser] Set UserLoginNum=UserLoginNum+1,UserMoney=UserMoney+" & _
                    ValviNixUser.UserMoney & ",UserExperience=UserExperience+" & ValviNixUser.UserExperience & _
                    ",UserLastLogin=Now(),UserLastIP='" & ValviNixUser.UserLastIP & _
                    "',UserGrade=" & UserGradeID & ",UserGradePic='" & Replace(UserGradePic, "'", "''") & _
                    "' Where UserID=" & UserIsLogin
                End If
            End If

            ValviNixCom = New OleDbCommand(strSql, ValviNixCheck.ForumConfig.Conn)
            ValviNixCom.ExecuteNonQuery()
        End If

        ValviNixCom.Dispose()
        ' Both the locked-or-wrong-password case (-1) and the unknown-user case (0) are reported
        ' to callers as 0.
        If UserIsLogin > 0 Then Return UserIsLogin Else Return 0
    End Function

#End Region

#Region "新用户注册"

    ''' <summary>
    ''' Returns True when the name is unused. With ChkType 1, it returns True only when neither the
    ''' name nor the email is in use. A missing row makes ExecuteScalar return Nothing, which
    ''' Convert.ToInt32 turns into 0, so the result is True.
    ''' </summary>
    Public Function ValviNixChkUserVoid(ByVal UserName As String, ByVal UserEmail As String, ByVal ChkType As Byte) As Boolean Implements IIxneTroData.ValviNixChkUserVoid
        Dim ValviNixCom As OleDbCommand
        Dim UserID As Integer
        Dim strSql As String

        _SQLQuery += 1
        If ChkType = 1 Then
            strSql = "Select UserID From [ValviNixUser] Where UserName='" & Replace(UserName, "'", "''") & "' Or UserEmail='" & Replace(UserEmail, "'", "''") & "'"
        Else
            strSql = "Select UserID From [ValviNixUser] Where UserName='" & Replace(UserName, "'", "''") & "'"
        End If

        ValviNixCom = New OleDbCommand(strSql, ValviNixCheck.ForumConfig.Conn)
        UserID = Convert.ToInt32(ValviNixCom.ExecuteScalar())
        ValviNixCom.Dispose()

        If UserID > 0 Then Return False Else Return True

    End Function

    ''' <summary>
    ''' Creates a user row with starting defaults and three friend groups, bumps the site's user
    ''' count, refreshes the cached base info, and returns the new UserID.
    ''' </summary>
    Public Function ValviNixNewUser(ByVal ValviNixUser As ValviNixUser) As Integer Implements IIxneTroData.ValviNixNewUser
        Dim ValviNixCom As OleDbCommand
        Dim UserID As Integer
        Dim ValviNixCache As Caching.Cache
        Dim strSql As String

        ValviNixUser.UserLastIP = HttpContext.Current.Request.UserHostAddress.Replace("'", "")

        _SQLQuery += 1
        ' UserIsLocked 3 puts the new user in group 5, the awaiting-verification group. Every
        ' other value puts them in group 4, regular members.
        If ValviNixUser.UserIsLocked = 3 Then

            ValviNixUser.UserGroup = "待验证会员"
            ValviNixUser.UserGroupID = 5
        Else

            ValviNixUser.UserGroupID = 4
            ValviNixUser.UserGroup = "正式会员"

        End If

        ' Starting values are set here: login count 0, UserIsOpen 1, picture level0.gif, grade 1,
        ' no VIP, and zero best, deleted and topic counts. UserInfo starts as a string of empty
        ' pipe-separated fields, and UserSms is set to 1.
        strSql = "Insert Into [ValviNixUser] " & _
        "(UserName,UserPassword,UserEmail,UserSex,UserQuestion,UserAnswer,UserRegTime,UserLastLogin," & _
        "UserLastIP,UserIsLocked,UserFace,FaceWidth,FaceHeight,UserGroup,UserGroupID,UserLoginNum," & _
        "UserIsOpen,UserGradePic,UserGradeName,UserGrade,UserIsVip,UserVIPOver,UserClassName," & _
        "UserBestTopic,UserDelTopic,UserTopicNum,UserMoney,UserExperience,UserInfo,UserSms) " & _
        "Values ('" & _
        Replace(ValviNixUser.UserName, "'", "''") & "','" & _
        Replace(ValviNixUser.UserPassword, "'", "''") & "','" & _
        Replace(ValviNixUser.UserEmail, "'", "''") & "'," & _
        ValviNixUser.UserSex & ",'" & _
        Replace(ValviNixUser.UserQuestion, "'", "''") & "','" & _
        Replace(ValviNixUser.UserAnswer, "'", "''") & "','" & _
        CStr(Now()) & "','" & _
        CStr(Now()) & "','" & _
        ValviNixUser.UserLastIP & "'," & _
        ValviNixUser.UserIsLocked & ",'" & _
        Replace(ValviNixUser.UserFace, "'", "''") & "'," & _
        ValviNixUser.FaceWidth & "," & _
        ValviNixUser.FaceHeight & ",'" & _
        ValviNixUser.UserGroup & "'," & _
        ValviNixUser.UserGroupID & ",0,1," & _
        "'level0.gif','论坛新手',1,0,'" & _
        CStr(Now()) & "','无门无派',0,0,0," & _
        ValviNixUser.UserMoney & "," & _
        ValviNixUser.UserExperience & _
        ",'||||||||||||||||||||||||||||||||||||||||||',1)"


        ValviNixCom = New OleDbCommand(strSql, ValviNixCheck.ForumConfig.Conn)
        ValviNixCom.ExecuteNonQuery()

        ' The new ID is found by name. If several rows share the name, ExecuteScalar returns the
        ' first row's UserID.
        strSql = "Select UserID From [ValviNixUser] Where UserName='" & Replace(ValviNixUser.UserName, "'", "''") & "'"
        ValviNixCom = New OleDbCommand(strSql, ValviNixCheck.ForumConfig.Conn)
        UserID = Convert.ToInt32(ValviNixCom.ExecuteScalar())

        ' Each user gets friend groups 1, 2 and 3, linked by UserName rather than by UserID.
        strSql = "Insert Into [ValviNixFriendGroup] (FGroupName,UserName,FGroupID) Values ('我的好友','" & Replace(ValviNixUser.UserName, "'", "''") & "',1)"
        ValviNixCom = New OleDbCommand(strSql, ValviNixCheck.ForumConfig.Conn)
        ValviNixCom.ExecuteNonQuery()
        strSql = "Insert Into [ValviNixFriendGroup] (FGroupName,UserName,FGroupID) Values ('陌生人','" & Replace(ValviNixUser.UserName, "'", "''") & "',2)"
        ValviNixCom = New OleDbCommand(strSql, ValviNixCheck.ForumConfig.Conn)
        ValviNixCom.ExecuteNonQuery()
        strSql = "Insert Into [ValviNixFriendGroup] (FGroupName,UserName,FGroupID) Values ('黑名单','" & Replace(ValviNixUser.UserName, "'", "''") & "',3)"
        ValviNixCom = New OleDbCommand(strSql, ValviNixCheck.ForumConfig.Conn)
        ValviNixCom.ExecuteNonQuery()

        strSql = "Update [IxneTroInfo] Set LastUser='" & Replace(ValviNixUser.UserName, "'", "''") & "',UserCount=UserCount+1"
        ValviNixCom = New OleDbCommand(strSql, ValviNixCheck.ForumConfig.Conn)
        ValviNixCom.ExecuteNonQuery()
        ValviNixCom.Dispose()

        ' The cached base info is rebuilt after UserCount changes so that the new total and latest
        ' member appear.
        ValviNixCache = HttpContext.Current.Cache
        ValviNixCache.Remove("ValviNix_BaseInfo")
        ValviNixBaseInfo()

        Return UserID
    End Function

    ''' <summary>
    ''' Stores a message with IsDel and Flag set to 0. The method returns True whenever the insert
    ''' does not throw.
    ''' </summary>
    Public Function ValviNixSendSms(ByVal ValviNixSms As ValviNixSms) As Boolean Implements IIxneTroData.ValviNixSendSms
        Dim ValviNixCom As OleDbCommand
        Dim strSql As String

        _SQLQuery += 1
        strSql = "Insert Into [ValviNixSms](Author,Incept,SmsTitle,SmsContent,SendTime,IsRead,IsSend,IsDel,Flag) " & _
                 "Values ('" & _
                 Replace(ValviNixSms.Author, "'", "''") & "','" & _
                 Replace(ValviNixSms.Incept, "'", "''") & "','" & _
                 Replace(ValviNixSms.SmsTitle, "'", "''") & "','" & _
                 Replace(ValviNixSms.SmsContent, "'", "''") & "','" & _
                 CStr(Now()) & "'," & _
                 ValviNixSms.IsRead & "," & _
                 ValviNixSms.IsSend & ",0,0)"
        ValviNixCom = New OleDbCommand(strSql, ValviNixCheck.ForumConfig.Conn)
        ValviNixCom.ExecuteNonQuery()
        ValviNixCom.Dispose()
        Return True
    End Function

#End Region

End Class
End Namespace
