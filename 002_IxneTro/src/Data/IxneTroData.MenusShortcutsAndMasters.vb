' Reads and writes admin menu rows, per-user quick-launch entries, locked IP ranges and forum
' moderator records. Every command runs on the shared ForumConfig.Conn connection, and no method
' here opens or closes it. Single-row lookups that find nothing return a new object whose ID field
' is 0 instead of Nothing, so callers test that field. Moderator changes keep two stores in step:
' the ValviNixForumMaster rows and the "|$"-joined name list in ValviNixForum.ForumMaster, which
' is read through GetSignerForum. After that list is written, the cached "ValviNixSignerForum"
' entry for the forum is removed and GetSignerForum is called again, and a promoted user's title
' is taken from the group 3 grade with the highest LeastPost.
Imports System
Imports System.Web
Imports System.Web.Caching
Imports System.Collections
Imports System.Data
Imports System.Data.OleDb
Imports IxneTro.Components
Imports IxneTro.ValviNixCheck

Namespace Data

Partial Public Class IxneTroData
    Implements IIxneTroData

#Region "在这里添加新的方法"

#Region "菜单管理操作"
    ''' <summary>
    ''' Copies the row's columns into a new ValviNixMenu. The typed getters (GetByte, GetInt16) must
    ''' match the stored column types exactly, or the reader throws InvalidCastException. A MenuID
    ''' with no row yields an object whose MenuID is 0.
    ''' </summary>
    Public Function ValviNixGetMenu(ByVal MenuID As Integer) As ValviNixMenu Implements IIxneTroData.ValviNixGetMenu
        Dim Menu As New ValviNixMenu

        Dim SQLCommand As OleDbCommand

        SQLCommand = New OleDbCommand("Select MenuID,MenuName,MenuUrl,ClassOrders,MenuOrders,MenuDepth,MenuKey,IsShow From [ValviNixMenu] Where MenuID=" & MenuID, ForumConfig.Conn)
        Dim Read As OleDbDataReader = SQLCommand.ExecuteReader()
        If Read.Read() Then
            Menu.MenuID = Read.GetInt32(0)
            Menu.MenuName = Read.GetString(1)
            Menu.MenuUrl = Read.GetString(2)
            Menu.ClassOrders = Read.GetByte(3)
            Menu.MenuOrders = Read.GetByte(4)
            Menu.MenuDepth = Read.GetByte(5)
            Menu.MenuKey = Read.GetInt16(6)
            Menu.IsShow = Read.GetByte(7)
        Else
            Menu.MenuID = 0
        End If
        ' The reader is closed before returning so the shared connection is free for the next
        ' command.
        Read.Close()

        Return Menu
    End Function

    ''' <summary>
    ''' Reads the row's ClassOrders and MenuDepth first, then decides how much to delete. An unknown
    ''' MenuID returns False and deletes nothing.
    ''' </summary>
    Public Function ValviNixDelMenu(ByVal MenuID As Integer) As Boolean Implements IIxneTroData.ValviNixDelMenu
        Dim SQLtext As String
        Dim SQLCommand As OleDbCommand
        Dim Read As OleDbDataReader
        Dim Result As Boolean

        Dim ClassOrders As Byte
        Dim MenuDepth As Byte

        SQLtext = "Select ClassOrders,MenuDepth From [ValviNixMenu] Where MenuID=" & MenuID

        SQLCommand = New OleDbCommand(SQLtext, ForumConfig.Conn)
        Read = SQLCommand.ExecuteReader()
        If Read.Read() Then
            Result = True

            ClassOrders = Read.GetByte(0)
            MenuDepth = Read.GetByte(1)
        Else
            Result = False
        End If
        Read.Close()

        If Result Then
            ' A depth-0 row heads a class, so deleting it removes every row with the same
            ' ClassOrders. For example, deleting a depth-0 row with ClassOrders 3 also removes all
            ' items filed under class 3. A deeper row removes only itself.
            If MenuDepth = 0 Then
                SQLtext = "Delete From [ValviNixMenu] Where ClassOrders=" & ClassOrders
            Else
                SQLtext = "Delete From [ValviNixMenu] Where MenuID=" & MenuID
            End If
            SQLCommand = New OleDbCommand(SQLtext, ForumConfig.Conn)
            SQLCommand.ExecuteNonQuery()
        End If
        ' SQLCommand is whichever command was created last: the delete command if a row was found,
        ' otherwise the select.
        SQLCommand.Dispose()
        Return Result
    End Function
#End Region

#Region "快速启动栏目"
    ''' <summary>
    ''' Matches on both QuickID and owner, so an entry is returned only to the user it belongs to. A
    ''' Nothing UserName is sent as an empty string. When no row matches, QuickID is 0.
    ''' </summary>
    Public Function ValviNixGetQuickLaunch(ByVal QuickID As Integer, ByVal UserName As String) As ValviNixQuickLaunch Implements IIxneTroData.ValviNixGetQuickLaunch
        Dim SQLCommand As OleDbCommand
        Dim Read As OleDbDataReader
        Dim QuickLaunch As New ValviNixQuickLaunch

        SQLCommand = New OleDbCommand("Select QuickID,QuickName,QuickUrl,QuickPic,PicWidth,PicHeight,QuickTitle From [ValviNixQuickLaunch] Where QuickID=" & QuickID & " And UserName=?", ForumConfig.Conn)
        ' OleDb binds "?" placeholders by position, not by name, so the parameter name here is
        ' only a label.
        SQLCommand.Parameters.AddWithValue("@UserName", If(UserName, ""))
        Read = SQLCommand.ExecuteReader()
        If Read.Read() Then
            QuickLaunch.QuickID = Read.GetInt32(0)
            QuickLaunch.QuickName = Read.GetString(1)
            QuickLaunch.QuickUrl = Read.GetString(2)
            QuickLaunch.QuickPic = Read.GetString(3)
            QuickLaunch.PicWidth = Read.GetByte(4)
            QuickLaunch.PicHeight = Read.GetByte(5)
            QuickLaunch.QuickTitle = Read.GetString(6)
        Else
            QuickLaunch.QuickID = 0
        End If
        Read.Close()
        SQLCommand.Dispose()
        Return QuickLaunch
    End Function

    ''' <summary>
    ''' Action 0 inserts a new entry. Any other Action value updates an existing one, but only after
    ''' confirming that the QuickID belongs to the given UserName. Returns True when a row was
    ''' inserted or updated.
    ''' </summary>
    Public Function ValviNixSaveQuickLaunch(ByVal Action As Byte, ByVal ValviNixQuick As ValviNixQuickLaunch) As Boolean Implements IIxneTroData.ValviNixSaveQuickLaunch
        Dim SQLCommand As OleDbCommand
        Dim SQLtext As String
        Dim Result As Boolean = False

        If Action = 0 Then
            ' PicWidth and PicHeight are written into the SQL text as numbers and take no
            ' placeholder. The five parameters below must be added in the same order as the five
            ' "?" marks: name, url, pic, title, user.
            SQLtext = "Insert Into [ValviNixQuickLaunch] (QuickName,QuickUrl,QuickPic,PicWidth,PicHeight,QuickTitle,UserName) Values (?,?,?," & ValviNixQuick.PicWidth & "," & ValviNixQuick.PicHeight & ",?,?)"
            SQLCommand = New OleDbCommand(SQLtext, ForumConfig.Conn)
            SQLCommand.Parameters.AddWithValue("@QuickName", If(ValviNixQuick.QuickName, ""))
            SQLCommand.Parameters.AddWithValue("@QuickUrl", If(ValviNixQuick.QuickUrl, ""))
            SQLCommand.Parameters.AddWithValue("@QuickPic", If(ValviNixQuick.QuickPic, ""))
            SQLCommand.Parameters.AddWithValue("@QuickTitle", If(ValviNixQuick.QuickTitle, ""))
            SQLCommand.Parameters.AddWithValue("@UserName", If(ValviNixQuick.UserName, ""))
            SQLCommand.ExecuteNonQuery()
            Result = True
        Else
            SQLtext = "Select QuickID From [ValviNixQuickLaunch] Where QuickID=" & ValviNixQuick.QuickID & " And UserName=?"
            SQLCommand = New OleDbCommand(SQLtext, ForumConfig.Conn)
            SQLCommand.Parameters.AddWithValue("@UserName", If(ValviNixQuick.UserName, ""))
            ' ExecuteScalar returns Nothing when no row matches, and CInt(Nothing) is 0. A foreign
            ' or missing QuickID therefore sets the passed object's QuickID to 0 and skips the
            ' update.
            ValviNixQuick.QuickID = CInt(SQLCommand.ExecuteScalar())
            If ValviNixQuick.QuickID > 0 Then
                Result = True
            End If

            If Result Then
                ' The Where clause uses only QuickID; ownership was already checked above.
                ' UserName is not part of the update, so an entry never changes owner.
                SQLtext = "Update [ValviNixQuickLaunch] Set QuickName=?,QuickUrl=?,QuickPic=?,PicWidth=" & ValviNixQuick.PicWidth & ",PicHeight=" & ValviNixQuick.PicHeight & ",QuickTitle=? Where QuickID=" & ValviNixQuick.QuickID
                SQLCommand = New OleDbCommand(SQLtext, ForumConfig.Conn)
                SQLCommand.Parameters.AddWithValue("@QuickName", If(ValviNixQuick.QuickName, ""))
                SQLCommand.Parameters.AddWithValue("@QuickUrl", If(ValviNixQuick.QuickUrl, ""))
                SQLCommand.Parameters.AddWithValue("@QuickPic", If(ValviNixQuick.QuickPic, ""))
                SQLCommand.Parameters.AddWithValue("@QuickTitle", If(ValviNixQuick.QuickTitle, ""))
                SQLCommand.ExecuteNonQuery()
            End If
        End If
        SQLCommand.Dispose()
        Return Result
    End Function

    ''' <summary>
    ''' Uses the same owner check as the save path. QuickID is replaced by the lookup result, so a
    ''' QuickID belonging to another user becomes 0 and nothing is deleted.
    ''' </summary>
    Public Function ValviNixDelQuickLaunch(ByVal QuickID As Integer, ByVal UserName As String) As Boolean Implements IIxneTroData.ValviNixDelQuickLaunch
        Dim SQLCommand As OleDbCommand
        Dim Result As Boolean = False

        SQLCommand = New OleDbCommand("Select QuickID From [ValviNixQuickLaunch] Where QuickID=" & QuickID & " And UserName=?", ForumConfig.Conn)
        SQLCommand.Parameters.AddWithValue("@UserName", If(UserName, ""))
        QuickID = CInt(SQLCommand.ExecuteScalar())
        If QuickID > 0 Then
            Result = True
        End If

        If Result Then
            SQLCommand = New OleDbCommand("Delete From [ValviNixQuickLaunch] Where QuickID=" & QuickID, ForumConfig.Conn)
            SQLCommand.ExecuteNonQuery()
        End If
        SQLCommand.Dispose()
        Return Result
    End Function
#End Region

#Region "IP锁定操作"
    ''' <summary>
    ''' Inserts one locked range. The method returns True whenever the insert completes; a database
    ''' error surfaces as an exception, not as False.
    ''' </summary>
    Public Function ValviNixAddLockIP(ByVal ValviNixLockIP As ValviNixLockIP) As Boolean Implements IIxneTroData.ValviNixAddLockIP
        Dim SQLtext As String = "Insert Into [ValviNixLockIP] (IP1,IP2,SIP1,SIP2) Values (?,?,?,?)"
        Dim SQLCommand As New OleDbCommand(SQLtext, ForumConfig.Conn)
        SQLCommand.Parameters.AddWithValue("@IP1", ValviNixLockIP.IP1)
        SQLCommand.Parameters.AddWithValue("@IP2", ValviNixLockIP.IP2)
        SQLCommand.Parameters.AddWithValue("@SIP1", If(ValviNixLockIP.SIP1, ""))
        SQLCommand.Parameters.AddWithValue("@SIP2", If(ValviNixLockIP.SIP2, ""))
        SQLCommand.ExecuteNonQuery()
        SQLCommand.Dispose()
        Return True
    End Function

    ''' <summary>
    ''' ID is a comma-separated list. For example, "4,7,9" builds "In (?,?,?)" with parameters 4, 7
    ''' and 9, and deletes all three rows in one statement. Each piece goes through CInt, so a
    ''' non-numeric piece throws before anything is deleted.
    ''' </summary>
    Public Function ValviNixUnLockIP(ByVal ID As String) As Boolean Implements IIxneTroData.ValviNixUnLockIP
        Dim SQLCommand As OleDbCommand
        Dim IDList As String() = Split(ID, ",")
        Dim IDMarks As String = ""
        Dim i As Integer

        SQLCommand = New OleDbCommand()
        SQLCommand.Connection = ForumConfig.Conn
        For i = 0 To IDList.Length - 1
            If i > 0 Then IDMarks = IDMarks & ","
            IDMarks = IDMarks & "?"
            SQLCommand.Parameters.AddWithValue("@ID" & i, CInt(IDList(i)))
        Next
        SQLCommand.CommandText = "Delete From [ValviNixLockIP] Where ID In (" & IDMarks & ")"
        SQLCommand.ExecuteNonQuery()
        SQLCommand.Dispose()
        Return True
    End Function

    ''' <summary>
    ''' Returns every locked range in ascending ID order, or an empty list when the table is empty.
    ''' Only ID, SIP1 and SIP2 are filled; IP1 and IP2 keep their default values.
    ''' </summary>
    Public Function ValviNixLockIPS() As ArrayList Implements IIxneTroData.ValviNixLockIPS
        Dim SQLCommand As OleDbCommand
        Dim Read As OleDbDataReader
        Dim LockIP As ValviNixLockIP
        Dim IPS As New ArrayList

        SQLCommand = New OleDbCommand("Select ID,SIP1,SIP2 From [ValviNixLockIP] Order By ID Asc", ForumConfig.Conn)
        Read = SQLCommand.ExecuteReader()
        While Read.Read()
            LockIP = New ValviNixLockIP
            LockIP.ID = Read.GetInt32(0)
            LockIP.SIP1 = Read.GetString(1)
            LockIP.SIP2 = Read.GetString(2)

            IPS.Add(LockIP)
        End While
        Read.Close()

        Return IPS
    End Function
#End Region

#Region "认证区版主管理"
    ''' <summary>
    ''' Builds the admin menu string for the current session. AdminFlag holds comma-separated
    ''' numeric menu keys, and only visible rows (IsShow=1) with those keys are read.
    ''' </summary>
    Public Function ValviNixLoadMenu() As String Implements IIxneTroData.ValviNixLoadMenu
        Dim SQLCommand As OleDbCommand
        Dim Read As OleDbDataReader

        Dim i As Integer = 0
        Dim Menu As String
        Dim ClassDepth As Byte
        ' Each key is converted with CInt to build the parameter list, so every piece of AdminFlag
        ' must be numeric.
        Dim MenuKeys As String() = Split(CStr(HttpContext.Current.Session("AdminFlag")), ",")
        Dim KeyMarks As String = ""
        Dim KeyIndex As Integer

        SQLCommand = New OleDbCommand()
        SQLCommand.Connection = ForumConfig.Conn
        For KeyIndex = 0 To MenuKeys.Length - 1
            If KeyIndex > 0 Then KeyMarks = KeyMarks & ","
            KeyMarks = KeyMarks & "?"
            SQLCommand.Parameters.AddWithValue("@MenuKey" & KeyIndex, CInt(MenuKeys(KeyIndex)))
        Next
        ' Rows are ordered by class, then depth, then position. Each class's depth-0 heading
        ' therefore comes before that class's deeper items.
        SQLCommand.CommandText = "Select MenuName,MenuUrl,MenuDepth From [ValviNixMenu] Where MenuKey In (" & KeyMarks & ") And IsShow=1 Order By ClassOrders,MenuDepth,MenuOrders"
        Read = SQLCommand.ExecuteReader()
        While Read.Read()
            ' Output example: the rows (Users, depth 0), (List, depth 1, list.aspx), (Posts, depth
            ' 0) and (Review, depth 1, rev.aspx) give
            ' "Users@#List$||$list.aspx,Posts@#Review$||$rev.aspx". Headings are joined by ",",
            ' and each item is appended as "@#name$||$url".
            If i = 0 Then
                ClassDepth = Read.GetByte(2)
                If ClassDepth = 0 Then
                    Menu = Read.GetString(0)
                Else
                    Menu = Menu & "@#" & Read.GetString(0) & "$||$" & Read.GetString(1)
                End If
            Else
                ClassDepth = Read.GetByte(2)

                If ClassDepth = 0 Then
                    Menu = Menu & "," & Read.GetString(0)
                Else
                    Menu = Menu & "@#" & Read.GetString(0) & "$||$" & Read.GetString(1)
                End If
            End If
            ' i only marks whether the current row is the first one; the first heading gets no
            ' leading comma. When no rows match, Menu is never assigned and the result is Nothing.
            i = i + 1
        End While
        Read.Close()
        SQLCommand.Dispose()
        Return Menu
    End Function

    ''' <summary>
    ''' ForumID 0 lists the masters of all forums and also joins the forum table to fill ForumName.
    ''' Any other value lists one forum's masters without ForumName. Both queries are inner joins,
    ''' so a master whose user or forum row is missing is left out.
    ''' </summary>
    Public Function ValviNix_ForumMasterList(ByVal ForumID As Integer) As ValviNixForumMasters Implements IIxneTroData.ValviNix_ForumMasterList
        Dim CommandText As String
        Dim SQLCommand As OleDbCommand
        Dim Read As OleDbDataReader
        Dim ForumMaster As ValviNixForumMaster
        Dim ForumMasters As New ValviNixForumMasters

        If ForumID = 0 Then
            CommandText = "Select U.UserID,U.UserName,M.ID,M.ForumID,M.IsMainMaster,M.IsPassed,M.PassedTime,M.ReadMe,F.ForumName From [ValviNixForumMaster] M,[ValviNixUser] U,[ValviNixForum] F Where U.UserID=M.UserID And F.ForumID=M.ForumID Order By M.ID Asc"
        Else
            CommandText = "Select U.UserID,U.UserName,M.ID,M.ForumID,M.IsMainMaster,M.IsPassed,M.PassedTime,M.ReadMe From [ValviNixForumMaster] M,[ValviNixUser] U Where U.UserID=M.UserID And M.ForumID=" & ForumID & " Order By M.ID Asc"
        End If
        SQLCommand = New OleDbCommand(CommandText, ForumConfig.Conn)
        Read = SQLCommand.ExecuteReader()
        While Read.Read()
            ForumMaster = New ValviNixForumMaster
            ForumMaster.UserID = Read.GetInt32(0)
            ForumMaster.UserName = Read.GetString(1)
            ForumMaster.ID = Read.GetInt32(2)
            ForumMaster.ForumID = Read.GetInt32(3)
            ForumMaster.IsMainMaster = Read.GetBoolean(4)
            ForumMaster.IsPassed = Read.GetBoolean(5)
            ForumMaster.PassedTime = Read.GetDateTime(6)
            ForumMaster.ReadMe = Read.GetString(7)
            ' Column 8 exists only in the all-forums query, so ForumName is read only in that
            ' case.
            If ForumID = 0 Then ForumMaster.ForumName = Read.GetString(8)

            ForumMasters.Add(ForumMaster)
        End While
        Read.Close()
        SQLCommand.Dispose()

        Return ForumMasters
    End Function

    ''' <summary>
    ''' Loads one master record by its own ID, together with the user's name. ForumName is not
    ''' filled. When no row matches, the returned object has ID 0.
    ''' </summary>
    Public Function ValviNix_GetSingerMaster(ByVal ID As Integer) As ValviNixForumMaster Implements IIxneTroData.ValviNix_GetSingerMaster
        Dim SQLCommand As OleDbCommand
        Dim Read As OleDbDataReader
        Dim ForumMaster As New ValviNixForumMaster

        SQLCommand = New OleDbCommand("Select U.UserID,U.UserName,M.ID,M.ForumID,M.IsMainMaster,M.IsPassed,M.PassedTime,M.ReadMe From [ValviNixForumMaster] M,[ValviNixUser] U Where U.UserID=M.UserID And M.ID=" & ID, ForumConfig.Conn)
        Read = SQLCommand.ExecuteReader()
        If Read.Read() Then
            ForumMaster.UserID = Read.GetInt32(0)
            ForumMaster.UserName = Read.GetString(1)
            ForumMaster.ID = Read.GetInt32(2)
            ForumMaster.ForumID = Read.GetInt32(3)
            ForumMaster.IsMainMaster = Read.GetBoolean(4)
            ForumMaster.IsPassed = Read.GetBoolean(5)
            ForumMaster.PassedTime = Read.GetDateTime(6)
            ForumMaster.ReadMe = Read.GetString(7)
        Else
            ForumMaster.ID = 0
        End If
        Read.Close()
        SQLCommand.Dispose()

        Return ForumMaster
    End Function

    ''' <summary>
    ''' Actions 0 and 2 find the user by UserName and fill UserID. Action 1 finds the existing
    ''' record by ID and overwrites UserName and UserID on the passed object with the stored values.
    ''' An unknown user or record leaves Result at 0, and nothing is written.
    ''' </summary>
    Public Function ValviNix_SaveForumMaster(ByVal Action As Integer, ByVal ForumMaster As ValviNixForumMaster) As Byte Implements IIxneTroData.ValviNix_SaveForumMaster
        'ActionID：0-添加，1-编辑,2-通过验证添加
        Dim SQLCommand As OleDbCommand
        Dim Read As OleDbDataReader
        Dim Result As Byte = 0
        Dim Cache As Cache = HttpContext.Current.Cache

        'Result：0-论坛无此用户，1-论坛有此用户，2-插入成功，3-非主版主下只能添加一个论坛
        '先查询该用户是否存在
        Dim OldMaster As Boolean
        Dim SQLText As String
        Dim UserGroupID As Integer
        Dim TopicNum As Integer
        If Action = 0 Or Action = 2 Then
            SQLText = "Select UserID,UserGroupID From [ValviNixUser] Where UserName=?"
            SQLCommand = New OleDbCommand(SQLText, ForumConfig.Conn)
            SQLCommand.Parameters.AddWithValue("@UserName", If(ForumMaster.UserName, ""))
            Read = SQLCommand.ExecuteReader()
            If Read.Read() Then
                ForumMaster.UserID = Read.GetInt32(0)
                UserGroupID = Read.GetInt32(1)
                Result = 1
            Else
                Result = 0
            End If
            Read.Close()
        Else
            ' Reads the record's previous IsPassed into OldMaster. Together with the user's post
            ' count and group, this decides below whether the forum list and the user's title must
            ' change.
            SQLText = "Select M.ID,M.IsPassed,U.UserName,U.UserTopicNum,U.UserGroupID,U.UserID From [ValviNixForumMaster] M,[ValviNixUser] U Where U.UserID=M.UserID And M.ID=" & ForumMaster.ID
            SQLCommand = New OleDbCommand(SQLText, ForumConfig.Conn)
            Read = SQLCommand.ExecuteReader()
            If Read.Read() Then
                ForumMaster.ID = Read.GetInt32(0)
                OldMaster = Read.GetBoolean(1)
                ForumMaster.UserName = Read.GetString(2)
                TopicNum = Read.GetInt32(3)
                UserGroupID = Read.GetInt32(4)
                ForumMaster.UserID = Read.GetInt32(5)
                Result = 1
            Else
                Result = 0
            End If
            Read.Close()
        End If

        If Result = 1 Then

            Dim ForumMasterList As String
            Dim UserList As String()
            Dim i As Integer
            Dim UserGradeName As String
            Dim UserGradePic As String
            Dim UserGrade As Byte
            Dim UserGroupName As String
            Dim UserGroupID2 As Integer

            Select Case Action
                Case 0
                    ' IsMainMaster and IsPassed are concatenated into the SQL text as True or
                    ' False, and PassedTime is set by the database's Now(). Action 0 only inserts
                    ' the record; it never touches the forum list or the user's title, so the
                    ' result stays 1.
                    SQLText = "Insert Into [ValviNixForumMaster] (UserID,ForumID,IsMainMaster,IsPassed,PassedTime,ReadMe) Values (" & ForumMaster.UserID & "," & ForumMaster.ForumID & "," & ForumMaster.IsMainMaster & "," & ForumMaster.IsPassed & ",Now(),?)"
                    SQLCommand = New OleDbCommand(SQLText, ForumConfig.Conn)
                    SQLCommand.Parameters.AddWithValue("@ReadMe", If(ForumMaster.ReadMe, ""))
                    SQLCommand.ExecuteNonQuery()
                Case 1
                    ' Result 3 means the same user holds another master record. The update below
                    ' still runs, and Result 3 keeps a later demotion from stripping the user's
                    ' master title.
                    SQLText = "Select ID From [ValviNixForumMaster] Where UserID=" & ForumMaster.UserID & " And ID<>" & ForumMaster.ID
                    SQLCommand = New OleDbCommand(SQLText, ForumConfig.Conn)
                    Read = SQLCommand.ExecuteReader()
                    If Read.Read() Then
                        Result = 3
                    End If
                    Read.Close()

                    SQLText = "Update [ValviNixForumMaster] Set IsMainMaster=" & ForumMaster.IsMainMaster & ",IsPassed=" & ForumMaster.IsPassed & ",ReadMe=? Where ID=" & ForumMaster.ID
                    SQLCommand = New OleDbCommand(SQLText, ForumConfig.Conn)
                    SQLCommand.Parameters.AddWithValue("@ReadMe", If(ForumMaster.ReadMe, ""))
                    SQLCommand.ExecuteNonQuery()

                    ' This holds exactly when the approval flag changes. For example, old True and
                    ' new False gives True = True, so the block runs; old True and new True gives
                    ' True = False, so it is skipped.
                    If OldMaster = (Not ForumMaster.IsPassed) Then
                        '需要修改论坛版主表
                        ForumMasterList = GetSignerForum(ForumMaster.ForumID).ForumMaster
                        ' Demotion case. The grade query picks the highest grade whose LeastPost
                        ' is at most the user's post count, skipping LeastPost -1. For example,
                        ' with 120 posts and grades at 0, 100 and 500, the 100 grade comes first.
                        ' The query runs only if the title condition below holds.
                        If OldMaster And Not ForumMaster.IsPassed Then
                            SQLText = "Select G.UserGradeName,G.UserGradePic,G.UserGrade,P.UserGroupID,P.UserGroupName From [ValviNixUserGrade] G,[ValviNixUserGroup] P Where G.UserGroupID=P.UserGroupID And G.LeastPost<=" & TopicNum & " And Not G.LeastPost=-1 Order By G.LeastPost Desc,G.UserGrade Asc"
                            If ForumMasterList = ForumMaster.UserName Then
                                ForumMasterList = ""
                            Else
                                ' Rebuilds the list without every exact match of the name. For
                                ' example, "amy|$bob|$cat" with bob removed becomes "amy|$cat".
                                UserList = Split(ForumMasterList, "|$")
                                ForumMasterList = ""
                                For i = 0 To UserList.Length - 1
                                    If Not UserList(i) = ForumMaster.UserName Then
                                        If ForumMasterList = "" Then
                                            ForumMasterList = UserList(i)
                                        Else
                                            ForumMasterList = ForumMasterList & "|$" & UserList(i)
                                        End If
                                    End If
                                Next
                            End If
                        ElseIf Not OldMaster And ForumMaster.IsPassed Then
                            ' Promotion case: the user's name is appended to the list, and the
                            ' title query picks the group 3 grade with the highest LeastPost.
                            SQLText = "Select Top 1 G.UserGradeName,G.UserGradePic,G.UserGrade,P.UserGroupID,P.UserGroupName From [ValviNixUserGrade] G,[ValviNixUserGroup] P Where G.UserGroupID=P.UserGroupID And G.UserGroupID=3 Order By G.LeastPost Desc"
                            If ForumMasterList = "" Then
                                ForumMasterList = ForumMaster.UserName
                            Else
                                ForumMasterList = ForumMasterList & "|$" & ForumMaster.UserName
                            End If
                        End If
                        '需要修改用户头衔
                        If (OldMaster And UserGroupID = 3 And Not Result = 3) Or (Not OldMaster And UserGroupID > 3) Then
                            ' The title is changed only in two cases: demoting a group 3 user who
                            ' holds no other master record, or promoting a user whose group ID is
                            ' above 3. Users in groups below 3 keep their titles.
                            SQLCommand = New OleDbCommand(SQLText, ForumConfig.Conn)
                            Read = SQLCommand.ExecuteReader()
                            If Read.Read() Then
                                UserGradeName = Read.GetString(0)
                                UserGradePic = Read.GetString(1)
                                UserGrade = Read.GetByte(2)
                                UserGroupID2 = Read.GetInt32(3)
                                UserGroupName = Read.GetString(4)
                            End If
                            Read.Close()

                            SQLText = "Update [ValviNixUser] Set UserGradeName=?,UserGradePic=?,UserGroupID=" & UserGroupID2 & ",UserGroup=?,UserGrade=" & UserGrade & " Where UserName=?"
                            SQLCommand = New OleDbCommand(SQLText, ForumConfig.Conn)
                            SQLCommand.Parameters.AddWithValue("@UserGradeName", If(UserGradeName, ""))
                            SQLCommand.Parameters.AddWithValue("@UserGradePic", If(UserGradePic, ""))
                            SQLCommand.Parameters.AddWithValue("@UserGroup", If(UserGroupName, ""))
                            SQLCommand.Parameters.AddWithValue("@UserName", If(ForumMaster.UserName, ""))
                            SQLCommand.ExecuteNonQuery()
                        End If

                        ' The list is saved before the cache entry is removed. The GetSignerForum
                        ' call that follows then reads the new list, not the stale one.
                        SQLText = "Update [ValviNixForum] Set ForumMaster=? Where ForumID=" & ForumMaster.ForumID
                        SQLCommand = New OleDbCommand(SQLText, ForumConfig.Conn)
                        SQLCommand.Parameters.AddWithValue("@ForumMaster", If(ForumMasterList, ""))
                        SQLCommand.ExecuteNonQuery()
                        If Not IsNothing(Cache("ValviNixSignerForum" & ForumMaster.ForumID)) Then Cache.Remove("ValviNixSignerForum" & ForumMaster.ForumID)
                        GetSignerForum(ForumMaster.ForumID)

                        ' Result 2 replaces any earlier 3 whenever the approval flag changed, so 3
                        ' is returned only when the flag stayed the same.
                        Result = 2
                    End If
                Case 2
                    SQLText = "Insert Into [ValviNixForumMaster] (UserID,ForumID,IsMainMaster,IsPassed,PassedTime,ReadMe) Values (" & ForumMaster.UserID & "," & ForumMaster.ForumID & "," & ForumMaster.IsMainMaster & "," & ForumMaster.IsPassed & ",Now(),?)"
                    SQLCommand = New OleDbCommand(SQLText, ForumConfig.Conn)
                    SQLCommand.Parameters.AddWithValue("@ReadMe", If(ForumMaster.ReadMe, ""))
                    SQLCommand.ExecuteNonQuery()

                    ' An unapproved record is only inserted, and Result stays 1. Only an approved
                    ' one promotes the user and adds the name to the forum list.
                    If ForumMaster.IsPassed Then
                        If UserGroupID > 3 Then
                            '需要修改用户头衔
                            SQLText = "Select Top 1 G.UserGradeName,G.UserGradePic,G.UserGrade,P.UserGroupID,P.UserGroupName From [ValviNixUserGrade] G,[ValviNixUserGroup] P Where G.UserGroupID=P.UserGroupID And G.UserGroupID=3 Order By G.LeastPost Desc"
                            SQLCommand = New OleDbCommand(SQLText, ForumConfig.Conn)
                            Read = SQLCommand.ExecuteReader()
                            If Read.Read() Then
                                UserGradeName = Read.GetString(0)
                                UserGradePic = Read.GetString(1)
                                UserGrade = Read.GetByte(2)
                                UserGroupID2 = Read.GetInt32(3)
                                UserGroupName = Read.GetString(4)
                            End If
                            Read.Close()

                            SQLText = "Update [ValviNixUser] Set UserGradeName=?,UserGradePic=?,UserGroupID=" & UserGroupID2 & ",UserGroup=?,UserGrade=" & UserGrade & " Where UserName=?"
                            SQLCommand = New OleDbCommand(SQLText, ForumConfig.Conn)
                            SQLCommand.Parameters.AddWithValue("@UserGradeName", If(UserGradeName, ""))
                            SQLCommand.Parameters.AddWithValue("@UserGradePic", If(UserGradePic, ""))
                            SQLCommand.Parameters.AddWithValue("@UserGroup", If(UserGroupName, ""))
                            SQLCommand.Parameters.AddWithValue("@UserName", If(ForumMaster.UserName, ""))
                            SQLCommand.ExecuteNonQuery()
                        End If

                        ' The name is appended to the current list, with "|$" as separator unless
                        ' the list is empty.
                        ForumMasterList = GetSignerForum(ForumMaster.ForumID).ForumMaster
                        If ForumMasterList = "" Then
                            ForumMasterList = ForumMaster.UserName
                        Else
                            ForumMasterList = ForumMasterList & "|$" & ForumMaster.UserName
                        End If

                        SQLText = "Update [ValviNixForum] Set ForumMaster=? Where ForumID=" & ForumMaster.ForumID
                        SQLCommand = New OleDbCommand(SQLText, ForumConfig.Conn)
                        SQLCommand.Parameters.AddWithValue("@ForumMaster", If(ForumMasterList, ""))
                        SQLCommand.ExecuteNonQuery()
                        If Not IsNothing(Cache("ValviNixSignerForum" & ForumMaster.ForumID)) Then Cache.Remove("ValviNixSignerForum" & ForumMaster.ForumID)
                        GetSignerForum(ForumMaster.ForumID)

                        Result = 2
                    End If
            End Select
        End If
        ' Disposes only the most recently created command.
        SQLCommand.Dispose()
        Return Result
    End Function

    ''' <summary>
    ''' Approves one master record. The method returns 0 when the record or its user is missing, and
    ''' 2 when approval completes; the internal value 1 is never returned. The forum list that is
    ''' updated is the one for the ForumID argument; the record's own ForumID is not read.
    ''' </summary>
    Public Function ValviNix_ForumMasterPass(ByVal ID As Integer, ByVal ForumID As Integer) As Byte Implements IIxneTroData.ValviNix_ForumMasterPass
        '0-该版主不存在，2-已经审核通过

        Dim CommandText As String
        Dim SQLCommand As OleDbCommand
        Dim Read As OleDbDataReader
        Dim Result As Byte = 0
        Dim UserGroupID As Integer
        Dim UserGradeName As String
        Dim UserGradePic As String
        Dim UserGrade As Byte
        Dim UserGroupName As String
        Dim UserGroupID2 As Integer
        Dim UserID As Integer
        Dim UserName As String
        Dim MasterList As String
        Dim SQLText As String
        Dim Cache As Cache

        CommandText = "Select U.UserID,U.UserGroupID,U.UserName From [ValviNixUser] U,[ValviNixForumMaster] M Where U.UserID=M.UserID And M.ID=" & ID
        SQLCommand = New OleDbCommand(CommandText, ForumConfig.Conn)
        Read = SQLCommand.ExecuteReader()
        If Read.Read Then
            UserID = Read.GetInt32(0)
            UserGroupID = Read.GetInt32(1)
            UserName = Read.GetString(2)
            Result = 1
        Else
            Result = 0
        End If
        Read.Close()

        If Result = 1 Then

            ' Only users whose group ID is above 3 are moved into group 3, taking the title of the
            ' group 3 grade with the highest LeastPost.
            If UserGroupID > 3 Then
                '需要修改用户头衔
                CommandText = "Select Top 1 G.UserGradeName,G.UserGradePic,G.UserGrade,P.UserGroupID,P.UserGroupName From [ValviNixUserGrade] G,[ValviNixUserGroup] P Where G.UserGroupID=P.UserGroupID And G.UserGroupID=3 Order By G.LeastPost Desc"
                SQLCommand = New OleDbCommand(CommandText, ForumConfig.Conn)
                Read = SQLCommand.ExecuteReader()
                If Read.Read() Then
                    UserGradeName = Read.GetString(0)
                    UserGradePic = Read.GetString(1)
                    UserGrade = Read.GetByte(2)
                    UserGroupID2 = Read.GetInt32(3)
                    UserGroupName = Read.GetString(4)
                End If
                Read.Close()

                ' The title update here is keyed by UserID, taken from the joined lookup, rather
                ' than by UserName.
                CommandText = "Update [ValviNixUser] Set UserGradeName=?,UserGradePic=?,UserGroupID=" & UserGroupID2 & ",UserGroup=?,UserGrade=" & UserGrade & " Where UserID=" & UserID
                SQLCommand = New OleDbCommand(CommandText, ForumConfig.Conn)
                SQLCommand.Parameters.AddWithValue("@UserGradeName", If(UserGradeName, ""))
                SQLCommand.Parameters.AddWithValue("@UserGradePic", If(UserGradePic, ""))
                SQLCommand.Parameters.AddWithValue("@UserGroup", If(UserGroupName, ""))
                SQLCommand.ExecuteNonQuery()
            End If

            ' The steps run in this order: append the name, save the list, drop the cached forum
            ' entry and reload it, then mark the record as passed.
            MasterList = GetSignerForum(ForumID).ForumMaster
            If MasterList = "" Then
                MasterList = UserName
            Else
                MasterList = MasterList & "|$" & UserName
            End If

            CommandText = "Update [ValviNixForum] Set ForumMaster=? Where ForumID=" & ForumID
            SQLCommand = New OleDbCommand(CommandText, ForumConfig.Conn)
            SQLCommand.Parameters.AddWithValue("@ForumMaster", If(MasterList, ""))
            SQLCommand.ExecuteNonQuery()
            Cache = HttpContext.Current.Cache
            If Not IsNothing(Cache("ValviNixSignerForum" & ForumID)) Then Cache.Remove("ValviNixSignerForum" & ForumID)
            GetSignerForum(ForumID)

            ' Setting IsPassed is the last step, so a failure in any earlier step leaves the
            ' record unapproved.
            SQLText = "Update [ValviNixForumMaster] Set IsPassed=1 Where ID=" & ID
            SQLCommand = New OleDbCommand(SQLText, ForumConfig.Conn)
            SQLCommand.ExecuteNonQuery()

            Result = 2
        End If

        SQLCommand.Dispose()
        Return Result
    End Function
#End Region

#End Region

End Class
End Namespace
