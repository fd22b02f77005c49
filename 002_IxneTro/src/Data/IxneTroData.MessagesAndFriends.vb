Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.Mail
Imports System.Text
Imports System.Drawing
Imports System.Xml.XPath
Imports System.Data
Imports System.Data.SqlTypes
Imports System.Data.OleDb
Imports System.Text.RegularExpressions
Imports ValviNixEditor.Components
Imports IxneTro.Components
Imports System.Web.Caching

Namespace Data

#Region "隐私数据"
    '隐私数据
    Partial Public Class IxneTroData
        Implements IIxneTroData

#Region "短消息"
        ' 短消息列表
        Public Function ValviNixSmsList(ByVal UserName As String, ByVal Action As String, ByVal MaxList As Integer, ByVal CurrentPage As Integer, ByVal PageSize As Integer) As Components.ValviNixSmsList Implements Components.IIxneTroData.ValviNixSmsList
            Dim coll As New Components.ValviNixSmsList
            Dim SmsInfo As Components.ValviNixSms
            Dim Cmd As OleDbCommand
            Dim da As OleDbDataAdapter
            Dim dr As DataRow
            Dim ds As DataSet
            Dim sqlList, sqlCount As String
            Dim i, s As Integer
            Dim p As Integer

            ' The counter goes up once per call, even though this method runs two statements: the
            ' page query and the count query.
            _SQLQuery = _SQLQuery + 1
            ' Each action pairs a count query with a list query that uses the same filter. InBox
            ' lists sent, undeleted rows addressed to the user. OutBox lists the user's unsent
            ' rows, and IsSend lists the user's sent rows. Recycle lists IsDel=1 rows from either
            ' side. Any other value, including Nothing, falls back to the inbox.
            Select Case Action
                Case "InBox"
                    sqlCount = "Select Count(*) From [ValviNixSms] Where Incept=? And IsSend=1 And IsDel=0"
                    sqlList = "Select SmsID,Author,Incept,SmsTitle,SmsContent,SendTime,IsRead,IsSend,IsDel,Flag From [ValviNixSms]" & _
                        " Where Incept=? And IsSend=1 And IsDel=0" & _
                        " Order By SmsID Desc"
                Case "OutBox"
                    sqlCount = "Select Count(*) From [ValviNixSms] Where Author=? And IsSend=0 And IsDel=0"
                    sqlList = "Select SmsID,Author,Incept,SmsTitle,SmsContent,SendTime,IsRead,IsSend,IsDel,Flag From [ValviNixSms]" & _
                        " Where Author=? And IsSend=0 And IsDel=0" & _
                        " Order By SmsID Desc"
                Case "IsSend"
                    sqlCount = "Select Count(*) From [ValviNixSms] Where Author=? And IsSend=1 And IsDel=0"
                    sqlList = "Select SmsID,Author,Incept,SmsTitle,SmsContent,SendTime,IsRead,IsSend,IsDel,Flag From [ValviNixSms]" & _
                    " Where Author=? And IsSend=1 And IsDel=0" & _
                        " Order By SmsID Desc"
                Case "Recycle"
                    sqlCount = "Select Count(*) From [ValviNixSms] Where (Author=? Or Incept=?) And IsDel=1"
                    sqlList = "Select SmsID,Author,Incept,SmsTitle,SmsContent,SendTime,IsRead,IsSend,IsDel,Flag From [ValviNixSms]" & _
                        " Where (Author=? Or Incept=?) And IsDel=1" & _
                        " Order By SmsID Desc"
                Case Else
                    sqlCount = "Select Count(*) From [ValviNixSms] Where Incept=? And IsSend=1 And IsDel=0"
                    sqlList = "Select SmsID,Author,Incept,SmsTitle,SmsContent,SendTime,IsRead,IsSend,IsDel,Flag From [ValviNixSms]" & _
                        " Where Incept=? And IsSend=1 And IsDel=0" & _
                        " Order By SmsID Desc"
            End Select
            ' s is the zero-based row offset. CurrentPage 3 with PageSize 20 gives s = 40, so the
            ' page holds rows 41 to 60 of the SmsID Desc order. CurrentPage is expected to be at
            ' least 1.
            s = (CurrentPage - 1) * PageSize
            ds = New DataSet
            da = New OleDbDataAdapter(sqlList, ValviNixCheck.ForumConfig.Conn)
            ' UBound of the split equals the number of ? markers. One marker splits into two
            ' pieces, so UBound is 1, while Recycle's two markers give 2. OleDb binds markers by
            ' position, so every marker receives the same UserName, with Nothing sent as "".
            For p = 1 To UBound(Split(sqlList, "?"))
                da.SelectCommand.Parameters.AddWithValue("?", If(UserName, ""))
            Next
            ' Fill skips the first s rows and keeps at most PageSize. A page past the end yields
            ' an empty table and an empty collection rather than an error.
            da.Fill(ds, s, PageSize, "TempSmsList")
            da.Dispose()
            da = Nothing
            For i = 0 To ds.Tables("TempSmsList").Rows.Count - 1
                dr = ds.Tables("TempSmsList").Rows(i)
                SmsInfo = New Components.ValviNixSms
                ' Columns are read by ordinal in the Select order. CStr, CDate and the other
                ' conversions need a value in each column, so a DBNull in any of them raises an
                ' exception.
                SmsInfo.SmsID = CInt(dr(0))
                SmsInfo.Author = CStr(dr(1))
                SmsInfo.Incept = CStr(dr(2))
                SmsInfo.SmsTitle = CStr(dr(3))
                SmsInfo.SmsContent = CStr(dr(4))
                SmsInfo.SendTime = CDate(dr(5))
                SmsInfo.IsRead = CBool(dr(6))
                SmsInfo.IsSend = CBool(dr(7))
                SmsInfo.IsDel = CBool(dr(8))
                SmsInfo.Flag = CByte(dr(9))
                coll.Add(SmsInfo)
            Next
            ds.Clear()
            ds.Dispose()
            ds = Nothing
            ' The count uses the same filter and markers as the list, so SmsCount is the mailbox
            ' total, not the page size. With 45 matches and PageSize 20, page 3 holds 5 rows while
            ' SmsCount is 45.
            Cmd = New OleDbCommand(sqlCount, ValviNixCheck.ForumConfig.Conn)
            For p = 1 To UBound(Split(sqlCount, "?"))
                Cmd.Parameters.AddWithValue("?", If(UserName, ""))
            Next
            coll.SmsCount = Convert.ToInt32(Cmd.ExecuteScalar)
            Cmd.Dispose()
            Cmd = Nothing
            Return coll

        End Function

        Public Function ValviNixDelSms(ByVal SmsID As String, ByVal Action As String) As Boolean Implements Components.IIxneTroData.ValviNixDelSms
            _SQLQuery = _SQLQuery + 1
            Dim Cmd As OleDbCommand
            ' Only digits, commas and surrounding spaces pass, so "3, 7,12" is accepted while "",
            ' "3,,7" and "3;x" return False before any statement runs. That check is what lets the
            ' list be joined directly into the In clause below.
            If Not Regex.IsMatch(If(SmsID, ""), "^\s*\d+(\s*,\s*\d+)*\s*$") Then
                Return False
            End If
            ' Recycle removes the rows for good. Every other action marks them IsDel=1, which
            ' moves them into the Recycle view of ValviNixSmsList.
            If Action = "Recycle" Then
                Cmd = New OleDbCommand("Delete From [ValviNixSms] Where SmsID In (" & SmsID & ")", ValviNixCheck.ForumConfig.Conn)
                Cmd.ExecuteNonQuery()
            Else
                Cmd = New OleDbCommand("Update [ValviNixSms] Set IsDel=1 Where SmsID In (" & SmsID & ")", ValviNixCheck.ForumConfig.Conn)
                Cmd.ExecuteNonQuery()
            End If
            Cmd.Dispose()
            Return True
        End Function

        Public Function ValviNixDelAllSms(ByVal Action As String, ByVal UserName As String) As Boolean Implements Components.IIxneTroData.ValviNixDelAllSms
            _SQLQuery = _SQLQuery + 1
            Dim sql As String
            Dim Cmd As OleDbCommand
            Dim p As Integer
            ' Each branch uses the filter of the matching mailbox in ValviNixSmsList, so clearing
            ' a box touches exactly the rows that box lists. Only Recycle and unknown actions
            ' delete rows; the other branches mark them IsDel=1. The method returns True whether
            ' or not any row matched.
            Select Case Action
                Case "Recycle"
                    sql = "Delete From [ValviNixSms] Where (Author=? Or Incept=?) And IsDel=1"
                Case "InBox"
                    sql = "Update [ValviNixSms] Set IsDel=1 Where Incept=? And IsSend=1 And IsDel=0"
                Case "OutBox"
                    sql = "Update [ValviNixSms] Set IsDel=1 Where Author=? And IsSend=0 And IsDel=0"
                Case "IsSend"
                    sql = "Update [ValviNixSms] Set IsDel=1 Where Author=? And IsSend=1 And IsDel=0"
                Case Else
                    sql = "Delete From [ValviNixSms] Where (Author=? Or Incept=?) And IsDel=1"
            End Select
            Cmd = New OleDbCommand(sql, ValviNixCheck.ForumConfig.Conn)
            For p = 1 To UBound(Split(sql, "?"))
                Cmd.Parameters.AddWithValue("?", If(UserName, ""))
            Next
            Cmd.ExecuteNonQuery()
            Cmd.Dispose()
            Return True
        End Function
#End Region

#Region "好友"
        '6.好友列表
        Public Function ValviNixFriendList(ByVal FGroupID As Integer, ByVal UserName As String) As Components.ValviNixFriends Implements Components.IIxneTroData.ValviNixFriendList
            Dim coll As New Components.ValviNixFriends
            Dim FriendInfo As Components.ValviNixFriend
            Dim Cmd As OleDbCommand
            Dim objReader As OleDbDataReader
            _SQLQuery = _SQLQuery + 1

            ' The inner join drops friend rows whose FriendName has no ValviNixUser row. FGroupID
            ' is an Integer, so it is joined into the text, while UserName goes through the single
            ' marker.
            Cmd = New OleDbCommand("Select F.FriendID,F.FriendName,F.UserName,F.PassedTime,F.FGroupID,F.FGroupName,U.UserEmail,U.HomePage,U.UserOICQ" & _
            " From [ValviNixFriend] F Inner Join [ValviNixUser] U On U.UserName=F.FriendName Where F.FGroupID=" & FGroupID & " And F.UserName=?", ValviNixCheck.ForumConfig.Conn)
            Cmd.Parameters.AddWithValue("?", If(UserName, ""))
            objReader = Cmd.ExecuteReader()
            Do While objReader.Read()
                FriendInfo = New Components.ValviNixFriend
                ' UserEmail is read without a null check, so it must hold a value. HomePage and
                ' UserOICQ are optional and stay at their defaults when null. GetByte requires
                ' FGroupID to be stored as a byte column.
                FriendInfo.FriendID = objReader.GetInt32(0)
                FriendInfo.FriendName = objReader.GetString(1)
                FriendInfo.UserName = objReader.GetString(2)
                FriendInfo.PassedTime = objReader.GetDateTime(3)
                FriendInfo.FGroupID = objReader.GetByte(4)
                FriendInfo.FGroupName = objReader.GetString(5)
                FriendInfo.UserEmail = objReader.GetString(6)
                If Not objReader.IsDBNull(7) Then
                    FriendInfo.HomePage = objReader.GetString(7)
                End If
                If Not objReader.IsDBNull(8) Then
                    FriendInfo.UserOICQ = objReader.GetString(8)
                End If
                coll.Add(FriendInfo)
            Loop
            objReader.Close()
            Cmd.Dispose()
            Return coll
        End Function

        '7.封装一个判断是不是好友的函数还有短消息这里也还有
        Public Function ValviNixIsFriend(ByVal UserName As String, ByVal FriendName As String) As Boolean Implements Components.IIxneTroData.ValviNixIsFriend
            _SQLQuery = _SQLQuery + 1

            Dim Cmd As OleDbCommand = New OleDbCommand("Select UserSms From [ValviNixUser] Where UserName=?", ValviNixCheck.ForumConfig.Conn)
            Cmd.Parameters.AddWithValue("?", If(UserName, ""))
            ' When no user row matches, ExecuteScalar gives Nothing and CByte turns it into 0, so
            ' the else branch runs.
            Dim SmsUser As Byte = CByte(Cmd.ExecuteScalar)
            Dim result As Integer
            ' With UserSms = 1, the result is True only when the friend row's FGroupID is 1. With
            ' any other UserSms value, the result is True unless FGroupID is 3. A missing friend
            ' row gives Nothing, which CInt turns into 0. That case therefore returns False under
            ' UserSms = 1 and True otherwise.
            If SmsUser = 1 Then
                Cmd = New OleDbCommand("Select FGroupID From [ValviNixFriend] Where UserName=? And FriendName=?", ValviNixCheck.ForumConfig.Conn)
                Cmd.Parameters.AddWithValue("?", If(UserName, ""))
                Cmd.Parameters.AddWithValue("?", If(FriendName, ""))
                If CInt(Cmd.ExecuteScalar) = 1 Then
                    result = 1
                Else
                    result = 0
                End If
            Else
                Cmd = New OleDbCommand("Select FGroupID From [ValviNixFriend] Where UserName=? And FriendName=?", ValviNixCheck.ForumConfig.Conn)
                Cmd.Parameters.AddWithValue("?", If(UserName, ""))
                Cmd.Parameters.AddWithValue("?", If(FriendName, ""))
                If CInt(Cmd.ExecuteScalar) = 3 Then
                    result = 0
                Else
                    result = 1
                End If
            End If
            Cmd.Dispose()
            If result = 1 Then
                Return True
            Else
                Return False
            End If
        End Function

#End Region

#Region "版块 提示"
        Public Function ValviNixLists() As Components.ValviNixLists Implements Components.IIxneTroData.ValviNixLists
            Dim objCache As Cache
            objCache = HttpContext.Current.Cache
            ' The entry is inserted with an absolute one-year expiry and no dependency. Edits to
            ' ValviNixList only show once the "ValviNixLists" key is removed from the cache.
            If IsNothing(objCache.Item("ValviNixLists")) Then
                Dim coll As New Components.ValviNixLists
                Dim ListInfo As Components.ValviNixList
                Dim Cmd As OleDbCommand
                Dim objReader As OleDbDataReader
                _SQLQuery = _SQLQuery + 1
                Cmd = New OleDbCommand("Select ListID,ValviNixName,ValviNixReadMe,PostCount,IsDefault From [ValviNixList] Order By ListID Asc", ValviNixCheck.ForumConfig.Conn)
                objReader = Cmd.ExecuteReader()
                Do While objReader.Read()
                    ListInfo = New Components.ValviNixList
                    ListInfo.ListID = objReader.GetInt32(0)
                    ListInfo.ValviNixName = objReader.GetString(1)
                    ListInfo.ValviNixReadMe = objReader.GetString(2)
                    ListInfo.PostCount = objReader.GetInt32(3)
                    ListInfo.IsDefault = objReader.GetByte(4)
                    coll.Add(ListInfo)
                Loop
                objReader.Close()
                Cmd.Dispose()
                objCache.Insert("ValviNixLists", coll, Nothing, DateTime.Now.AddYears(1), System.Web.Caching.Cache.NoSlidingExpiration)
            End If
            ' The result is read back from the cache rather than taken from coll, so callers on
            ' the cached path and on the fresh path get the same instance.
            Return CType(objCache("ValviNixLists"), Components.ValviNixLists)
        End Function

#End Region

#Region "默认全部息县"
        Public Function GetDefaultInfo() As Components.IxneTro Implements Components.IIxneTroData.GetDefaultInfo
            Dim objCache As Cache
            objCache = HttpContext.Current.Cache
            ' The moderation code updates TopTopicList in IxneTroInfo, removes this
            ' "GetDefaultInfo" key and then calls this method again. That sequence is the only way
            ' a changed row reaches the cached copy before the one-year expiry.
            If IsNothing(objCache.Item("GetDefaultInfo")) Then
                Dim IxneTroInfo As New Components.IxneTro
                Dim Cmd As OleDbCommand
                Dim objReader As OleDbDataReader
                _SQLQuery = _SQLQuery + 1
                ' Top 1 means the loop body runs at most once. If the table is empty, an IxneTro
                ' with default fields is cached and returned.
                Cmd = New OleDbCommand("Select Top 1 Default_Info,Default_Setting,Default_UserSetting,Default_Ads,Default_Copyright,Default_Cookies,Default_BadWords,Default_RegWords,Default_ForumStop,Default_UpLoad,DefaultTable,DefaultSkinID,MaxOnline,MaxOnlineDate,TopTopicList From IxneTroInfo", ValviNixCheck.ForumConfig.Conn)
                objReader = Cmd.ExecuteReader()
                Do While objReader.Read()
                    ' The comma lists become arrays, so "a,b,,c" gives four entries, one of them
                    ' empty. Default_Ads is split on the two-character text "|$" as a literal
                    ' delimiter, so "x|$y" gives "x" and "y".
                    IxneTroInfo.Default_Info = Split(objReader.GetString(0), ",")
                    IxneTroInfo.Default_Setting = Split(objReader.GetString(1), ",")
                    IxneTroInfo.Default_Ads = Split(objReader.GetString(3), "|$")
                    IxneTroInfo.Default_UserSetting = Split(objReader.GetString(2), ",")
                    IxneTroInfo.Default_Copyright = objReader.GetString(4)
                    IxneTroInfo.Default_Cookies = objReader.GetString(5)
                    IxneTroInfo.Default_BadWords = objReader.GetString(6)
                    IxneTroInfo.Default_RegWords = objReader.GetString(7)
                    IxneTroInfo.Default_ForumStop = objReader.GetString(8)
                    IxneTroInfo.Default_UpLoad = objReader.GetString(9)
                    IxneTroInfo.DefaultTable = objReader.GetString(10)
                    IxneTroInfo.DefaultSkinID = objReader.GetInt32(11)
                    IxneTroInfo.MaxOnline = objReader.GetInt32(12)
                    IxneTroInfo.MaxOnlineDate = objReader.GetDateTime(13)
                    ' A null TopTopicList leaves the field as Nothing. Callers that wrap it in
                    ' commas then get ",,", because & treats Nothing as an empty string.
                    If Not objReader.IsDBNull(14) Then
                        IxneTroInfo.TopTopicList = objReader.GetString(14)
                    End If
                Loop
                objReader.Close()
                Cmd.Dispose()
                objCache.Insert("GetDefaultInfo", IxneTroInfo, Nothing, DateTime.Now.AddYears(1), System.Web.Caching.Cache.NoSlidingExpiration)
            End If
            Return CType(objCache("GetDefaultInfo"), Components.IxneTro)
        End Function

#End Region
    End Class
#End Region

End Namespace
