' Manages forum user ranks and user groups in the OLE DB database. It saves, adds and deletes
' ranks; creates, updates and deletes groups; reads stored permission strings; counts a group's
' members; and records per-forum settings for single users. Every method builds SQL text and runs
' it on the shared ForumConfig.Conn connection, doubling single quotes in string values and
' converting numeric values with CInt or CByte. After a change, a method removes the
' "ValviNixUserGrades" or "ValviNixUserGroups" cache entry and then calls ValviNixUserGrades or
' ValviNixUserGroups, so the cached list is rebuilt before the method returns; per-forum changes
' do the same through GetSignerForum. The cache comes from HttpContext.Current, so these methods
' need an active web request.
Imports IxneTro.ValviNixCheck
Imports IxneTro.Components
Imports System.Web
Imports System.Web.Caching
Imports System.Data.OleDb

Namespace Data
Partial Public Class IxneTroData
    Implements Components.IIxneTroData


#Region "管理用户组"
    ''' <summary>
    ''' Saves many ranks at once from parallel comma-separated lists, where element i of every list
    ''' describes the same rank. For example, UserGradeID "3,5" with UserGradeName "Newbie,Regular"
    ''' gives two UPDATEs: rank 3 becomes "Newbie" and rank 5 becomes "Regular". The loop runs once
    ''' per ID, so a shorter list throws IndexOutOfRangeException partway through, after the earlier
    ''' rows are already written. A name that contains a comma is split into two elements.
    ''' </summary>
    Public Function ValviNix_SaveUserGrade(ByVal UserGradeID As String, ByVal UserGradeName As String, ByVal UserGrade As String, ByVal LeastPost As String, ByVal UserGradePic As String, ByVal UserGroupID As String) As Boolean Implements Components.IIxneTroData.ValviNix_SaveUserGrade
        Dim ValviNix_Str As String
        Dim ValviNix_Cmd As OleDbCommand
        Dim ValviNix_Cache As Cache
        Dim aUserGradeID As String()
        Dim aUserGradeName As String()
        Dim aUserGrade As String()
        Dim aLeastPost As String()
        Dim aUserGradePic As String()
        Dim aUserGroupID As String()
        Dim i As Integer

        ' VB Split on an empty string returns one empty element, so an empty UserGradeID still
        ' gives one pass, and CInt("") then throws.
        aUserGradeID = Split(UserGradeID, ",")
        aUserGradeName = Split(UserGradeName, ",")
        aUserGrade = Split(UserGrade, ",")
        aLeastPost = Split(LeastPost, ",")
        aUserGradePic = Split(UserGradePic, ",")
        aUserGroupID = Split(UserGroupID, ",")
        For i = 0 To aUserGradeID.Length - 1
            ' CInt and CByte make a non-numeric value throw InvalidCastException before this row's
            ' SQL runs; CByte also throws OverflowException for a rank number outside 0 to 255.
            ValviNix_Str = "Update [ValviNixUserGrade] Set UserGradeName='" & Replace(aUserGradeName(i), "'", "''") & "',UserGroupID=" & CInt(aUserGroupID(i)) & ",LeastPost=" & CInt(aLeastPost(i)) & ",UserGradePic='" & Replace(aUserGradePic(i), "'", "''") & "',UserGrade=" & CByte(aUserGrade(i)) & " Where UserGradeID=" & CInt(aUserGradeID(i))
            ValviNix_Cmd = New OleDbCommand(ValviNix_Str, ForumConfig.Conn)
            ValviNix_Cmd.ExecuteNonQuery()
        Next
        ValviNix_Cmd.Dispose()

        ' The cached rank list is dropped and rebuilt at once, so later reads see the edited
        ' names, pictures and thresholds.
        ValviNix_Cache = System.Web.HttpContext.Current.Cache
        ValviNix_Cache.Remove("ValviNixUserGrades")
        Call ValviNixUserGrades()
        Return True
    End Function

    ''' <summary>
    ''' Adds a rank that copies the stored permission string of its group and is numbered one above
    ''' the current highest UserGrade. For example, if the highest is 12, the new rank gets 13. The
    ''' number is written back into the passed object, so the caller can read it afterwards.
    ''' </summary>
    Public Function ValviNix_AddUserGrade(ByVal ValviNixUserGrade As Components.ValviNixUserGrade) As Boolean Implements Components.IIxneTroData.ValviNix_AddUserGrade
        Dim ValviNix_Cmd As OleDbCommand
        Dim ValviNix_Str As String
        Dim ValviNix_UserGroupSetting As String
        Dim ValviNix_Cache As Cache

        ValviNix_Str = "Select UserGroupSetting From [ValviNixUserGroup] Where UserGroupID=" & ValviNixUserGrade.UserGroupID
        ValviNix_Cmd = New OleDbCommand(ValviNix_Str, ForumConfig.Conn)
        ' A group ID with no matching row makes ExecuteScalar return Nothing.
        ValviNix_UserGroupSetting = CStr(ValviNix_Cmd.ExecuteScalar)

        ValviNix_Str = "Select Max(UserGrade) From [ValviNixUserGrade]"
        ValviNix_Cmd = New OleDbCommand(ValviNix_Str, ForumConfig.Conn)
        ' On an empty rank table, Max returns DBNull, which CByte cannot convert.
        ValviNixUserGrade.UserGrade = CByte(ValviNix_Cmd.ExecuteScalar) + 1

        ' The new rank row carries its own copy of the group setting. Later changes to the group
        ' do not update this copy; ValviNix_SavePerss action 2 edits it per rank.
        ValviNix_Str = "Insert Into [ValviNixUserGrade] (UserGradeName,UserGroupID,LeastPost,UserGradePic,UserGrade,UserGroupSetting) Values ('" & Replace(ValviNixUserGrade.UserGradeName, "'", "''") & "'," & ValviNixUserGrade.UserGroupID & "," & ValviNixUserGrade.LeastPost & ",'" & Replace(ValviNixUserGrade.UserGradePic, "'", "''") & "'," & ValviNixUserGrade.UserGrade & ",'" & Replace(ValviNix_UserGroupSetting, "'", "''") & "')"
        ValviNix_Cmd = New OleDbCommand(ValviNix_Str, ForumConfig.Conn)
        ValviNix_Cmd.ExecuteNonQuery()
        ValviNix_Cmd.Dispose()

        ValviNix_Cache = System.Web.HttpContext.Current.Cache
        ValviNix_Cache.Remove("ValviNixUserGrades")
        Call ValviNixUserGrades()
        Return True
    End Function

    ''' <summary>
    ''' Deletes a rank and returns 0. Before deleting, it moves every user holding that rank to the
    ''' ordinary rank with the next lower LeastPost. For example, with thresholds 0, 50 and 200,
    ''' deleting the 200 rank moves its users to the 50 rank. It returns 1 when the ID does not
    ''' exist, and then it changes neither the database nor the cache.
    ''' </summary>
    Public Function ValviNix_DelUserGrade(ByVal UserGradeID As Integer) As Integer Implements Components.IIxneTroData.ValviNix_DelUserGrade
        Dim ValviNix_Cmd As OleDbCommand
        Dim ValviNix_Reader As OleDbDataReader
        Dim ValviNix_Str As String
        Dim ValviNix_UserGrade As Byte
        Dim ValviNix_LeastPost As Integer
        Dim ValviNix_SourceGrade As Byte
        Dim ValviNix_SourceGradeName As String
        Dim ValviNix_SourceGradePic As String
        Dim ValviNix_Cache As Cache
        Dim ValviNix_Tag As Integer = 0

        ' Users store the rank number (UserGrade), not UserGradeID, so the number is read here to
        ' find the affected users later; LeastPost is read to find the fallback rank.
        ValviNix_Str = "Select UserGrade,LeastPost From [ValviNixUserGrade] Where UserGradeID=" & UserGradeID
        ValviNix_Cmd = New OleDbCommand(ValviNix_Str, ForumConfig.Conn)
        ValviNix_Reader = ValviNix_Cmd.ExecuteReader()
        If ValviNix_Reader.Read Then
            ValviNix_SourceGrade = ValviNix_Reader.GetByte(0)
            ValviNix_LeastPost = ValviNix_Reader.GetInt32(1)
        Else
            ValviNix_Tag = 1
        End If
        ValviNix_Reader.Close()

        If ValviNix_Tag = 0 Then
            ' The strict less-than skips the rank being deleted and any rank sharing its
            ' LeastPost; the special ranks (LeastPost -1) are left out.
            ValviNix_Str = "Select Top 1 UserGrade,UserGradeName,UserGradePic From [ValviNixUserGrade] Where LeastPost<" & ValviNix_LeastPost & " And Not LeastPost=-1 Order By LeastPost Desc"
            ValviNix_Cmd = New OleDbCommand(ValviNix_Str, ForumConfig.Conn)
            ValviNix_Reader = ValviNix_Cmd.ExecuteReader()
            If ValviNix_Reader.Read Then
                ValviNix_UserGrade = ValviNix_Reader.GetByte(0)
                ValviNix_SourceGradeName = ValviNix_Reader.GetString(1)
                ValviNix_SourceGradePic = ValviNix_Reader.GetString(2)
            End If
            ValviNix_Reader.Close()

            ' User rows keep their own copies of the rank name and picture, so all three fields
            ' are rewritten together. Users are matched by the old rank number.
            ValviNix_Str = "Update [ValviNixUser] Set UserGrade=" & ValviNix_UserGrade & ",UserGradeName='" & Replace(ValviNix_SourceGradeName, "'", "''") & "',UserGradePic='" & Replace(ValviNix_SourceGradePic, "'", "''") & "' Where UserGrade=" & ValviNix_SourceGrade
            ValviNix_Cmd = New OleDbCommand(ValviNix_Str, ForumConfig.Conn)
            ValviNix_Cmd.ExecuteNonQuery()

            ' The rank row is deleted only after its users are moved, so no user row points at the
            ' deleted rank.
            ValviNix_Str = "Delete From [ValviNixUserGrade] Where UserGradeID=" & UserGradeID
            ValviNix_Cmd = New OleDbCommand(ValviNix_Str, ForumConfig.Conn)
            ValviNix_Cmd.ExecuteNonQuery()
        End If
        ' The cache is refreshed only when a row was actually deleted.
        If ValviNix_Tag = 0 Then
            ValviNix_Cache = System.Web.HttpContext.Current.Cache
            ValviNix_Cache.Remove("ValviNixUserGrades")
            Call ValviNixUserGrades()
        End If
        Return ValviNix_Tag
    End Function

    ''' <summary>
    ''' Returns a stored permission string. Action 1 reads a group's setting by UserGroupID, and
    ''' action 2 reads a single rank's own copy by UserGradeID. No matching row returns Nothing. Any
    ''' other Action leaves ValviNix_Cmd unset, and Dispose then throws NullReferenceException.
    ''' </summary>
    Public Function ValviNix_GetUserGroupSetting(ByVal Action As Byte, ByVal Value As Integer) As String Implements Components.IIxneTroData.ValviNix_GetUserGroupSetting
        Dim ValviNix_Cmd As OleDbCommand
        Dim ValviNix_Str As String
        Dim ValviNix_Result As String

        Select Case Action
            Case 1
                ValviNix_Str = "Select UserGroupSetting From [ValviNixUserGroup] Where UserGroupID=" & Value
                ValviNix_Cmd = New OleDbCommand(ValviNix_Str, ForumConfig.Conn)
                ValviNix_Result = CStr(ValviNix_Cmd.ExecuteScalar)
            Case 2
                ValviNix_Str = "Select UserGroupSetting From [ValviNixUserGrade] Where UserGradeID=" & Value
                ValviNix_Cmd = New OleDbCommand(ValviNix_Str, ForumConfig.Conn)
                ValviNix_Result = CStr(ValviNix_Cmd.ExecuteScalar)
        End Select
        ValviNix_Cmd.Dispose()

        Return ValviNix_Result
    End Function

    ''' <summary>
    ''' Counts the users whose UserGroupID equals the argument. The result is returned by assigning
    ''' to the function name.
    ''' </summary>
    Public Function ValviNix_CountUser(ByVal UserGroupID As Integer) As Integer Implements Components.IIxneTroData.ValviNix_CountUser
        Dim ValviNix_Cmd As OleDbCommand
        Dim ValviNix_Str As String

        ValviNix_Str = "Select Count(UserID) From [ValviNixUser] Where UserGroupID=" & UserGroupID
        ValviNix_Cmd = New OleDbCommand(ValviNix_Str, ForumConfig.Conn)
        ValviNix_CountUser = CInt(ValviNix_Cmd.ExecuteScalar)
        ValviNix_Cmd.Dispose()
    End Function

    ''' <summary>
    ''' Stores a permission string. Value means the new group name for action 1, a rank ID for
    ''' action 2, "groupID" or "groupID|name" for action 3, and "userID|flag|forumID" for action 4.
    ''' ValviNix_Tag starts at 0 and is only ever set to 0, so the result is 0 whenever the method
    ''' returns. Any Action outside 1 to 4 reaches Dispose with no command.
    ''' </summary>
    Public Function ValviNix_SavePerss(ByVal Action As Byte, ByVal UserGroupSetting As String, ByVal Value As String) As Integer Implements Components.IIxneTroData.ValviNix_SavePerss
        Dim ValviNix_Tag As Integer = 0
        Dim ValviNix_Str As String
        Dim ValviNix_Cmd As OleDbCommand
        Dim ValviNix_Reader As OleDbDataReader
        Dim ValviNix_Cache As Cache = System.Web.HttpContext.Current.Cache
        Dim ValviNix_UserGroupID As Integer
        Dim ValviNix_LeastPost As Integer
        Dim ValviNix_UserGradePic As String
        Dim ValviNix_UserGrade As Byte
        Dim ValviNix_CustomSetting As String
        Dim aValue As String()
        Dim ValviNix_SpecilID As Integer

        Select Case Action
            Case 1
                ' Action 1 creates a group and then one matching rank, so the new group has a rank
                ' for its members from the start.
                ValviNix_Str = "Insert Into [ValviNixUserGroup] (UserGroupName,UserGroupSetting) Values ('" & Replace(Value, "'", "''") & "','" & Replace(UserGroupSetting, "'", "''") & "')"
                ValviNix_Cmd = New OleDbCommand(ValviNix_Str, ForumConfig.Conn)
                ValviNix_Cmd.ExecuteNonQuery()

                ' The highest UserGroupID is taken as the ID of the group just inserted.
                ValviNix_Str = "Select Top 1 UserGroupID From [ValviNixUserGroup] Order By UserGroupID Desc"
                ValviNix_Cmd = New OleDbCommand(ValviNix_Str, ForumConfig.Conn)
                ValviNix_UserGroupID = CInt(ValviNix_Cmd.ExecuteScalar)

                ' As in ValviNix_AddUserGrade, the group's rank is numbered one above the current
                ' highest.
                ValviNix_Str = "Select Max(UserGrade) From [ValviNixUserGrade]"
                ValviNix_Cmd = New OleDbCommand(ValviNix_Str, ForumConfig.Conn)
                ValviNix_UserGrade = CByte(ValviNix_Cmd.ExecuteScalar) + 1

                ' The rank with the lowest UserGrade number supplies the post threshold and
                ' picture for the new group's rank.
                ValviNix_Str = "Select Top 1 LeastPost,UserGradePic From [ValviNixUserGrade] Order By UserGrade Asc"
                ValviNix_Cmd = New OleDbCommand(ValviNix_Str, ForumConfig.Conn)
                ValviNix_Reader = ValviNix_Cmd.ExecuteReader()
                ValviNix_Reader.Read()
                ValviNix_LeastPost = ValviNix_Reader.GetInt32(0)
                ValviNix_UserGradePic = ValviNix_Reader.GetString(1)
                ValviNix_Reader.Close()

                ' The rank takes the group's name and the same setting string, so it starts with
                ' the same permissions as its group.
                ValviNix_Str = "Insert Into [ValviNixUserGrade] (UserGradeName,UserGroupID,LeastPost,UserGradePic,UserGrade,UserGroupSetting) Values ('" & Replace(Value, "'", "''") & "'," & ValviNix_UserGroupID & "," & ValviNix_LeastPost & ",'" & Replace(ValviNix_UserGradePic, "'", "''") & "'," & ValviNix_UserGrade & ",'" & Replace(UserGroupSetting, "'", "''") & "')"
                ValviNix_Cmd = New OleDbCommand(ValviNix_Str, ForumConfig.Conn)
                ValviNix_Cmd.ExecuteNonQuery()

                ValviNix_Tag = 0
                ' Both cached lists change here (a new group and a new rank), so both are rebuilt.
                ValviNix_Cache.Remove("ValviNixUserGroups")
                Call ValviNixUserGroups()
                ValviNix_Cache.Remove("ValviNixUserGrades")
                Call ValviNixUserGrades()
            Case 2
                ' Action 2 changes only this rank's copy of the setting; the group row and the
                ' group's other ranks keep theirs.
                ValviNix_Str = "Update [ValviNixUserGrade] Set UserGroupSetting='" & Replace(UserGroupSetting, "'", "''") & "' Where UserGradeID=" & CInt(Value)
                ValviNix_Cmd = New OleDbCommand(ValviNix_Str, ForumConfig.Conn)
                ValviNix_Cmd.ExecuteNonQuery()
                ValviNix_Tag = 0
                ValviNix_Cache.Remove("ValviNixUserGrades")
                Call ValviNixUserGrades()
            Case 3
                ' Value is the group ID, or "ID|name" when the name changes too.
                aValue = Split(Value, "|", 2)
                ' Action 3 always writes the setting. The name is written only when Value contains
                ' a "|".
                ValviNix_Str = "Update [ValviNixUserGroup] Set UserGroupSetting='" & Replace(UserGroupSetting, "'", "''") & "' Where UserGroupID=" & CInt(aValue(0))
                ValviNix_Cmd = New OleDbCommand(ValviNix_Str, ForumConfig.Conn)
                ValviNix_Cmd.ExecuteNonQuery()
                If aValue.Length > 1 Then
                    ' OLE DB matches "?" placeholders by position, not by name, so this single
                    ' parameter fills the only placeholder.
                    ValviNix_Cmd = New OleDbCommand("Update [ValviNixUserGroup] Set UserGroupName=? Where UserGroupID=" & CInt(aValue(0)), ForumConfig.Conn)
                    ValviNix_Cmd.Parameters.Add(New OleDbParameter("@UserGroupName", aValue(1)))
                    ValviNix_Cmd.ExecuteNonQuery()
                End If
                ValviNix_Tag = 0
                ValviNix_Cache.Remove("ValviNixUserGroups")
                Call ValviNixUserGroups()
            Case 4
                ' Action 4 expects "userID|flag|forumID". For example, "15|1|3" creates or updates
                ' user 15's row in ValviNixSpecil for forum 3 (SpecilType 2) and adds 15 to forum
                ' 3's CustomSetting list. A flag of 0 removes that row and the list entry instead.
                aValue = Split(Value, "|")
                If CByte(aValue(1)) = 0 Then
                    ' 用户
                    ValviNix_Str = "Update [ValviNixSpecil] Set Specil_Setting='" & Replace(UserGroupSetting, "'", "''") & "' Where UserID=" & CInt(aValue(0)) & " And ForumID=" & CInt(aValue(2)) & " And SpecilType=2"
                    ValviNix_Cmd = New OleDbCommand(ValviNix_Str, ForumConfig.Conn)
                    ValviNix_Cmd.ExecuteNonQuery()

                    ' CInt turns the Nothing returned for a missing row into 0, which the check
                    ' below treats as "no row".
                    ValviNix_Str = "Select SpecilID From [ValviNixSpecil] Where UserID=" & CInt(aValue(0)) & " And ForumID=" & CInt(aValue(2)) & " And SpecilType=2"
                    ValviNix_Cmd = New OleDbCommand(ValviNix_Str, ForumConfig.Conn)
                    ValviNix_SpecilID = CInt(ValviNix_Cmd.ExecuteScalar)

                    If ValviNix_SpecilID > 0 Then
                        ValviNix_Str = "Delete From [ValviNixSpecil] Where SpecilID=" & ValviNix_SpecilID
                        ValviNix_Cmd = New OleDbCommand(ValviNix_Str, ForumConfig.Conn)
                        ValviNix_Cmd.ExecuteNonQuery()

                        ' The forum's CustomSetting is a comma-separated list of user IDs, rebuilt
                        ' here without this user. For example, "7, 15,22" with user 15 becomes
                        ' "7,22". Entries are compared trimmed but kept as stored.
                        ValviNix_CustomSetting = GetSignerForum(CInt(aValue(2))).CustomSetting
                        If ValviNix_CustomSetting <> "" Then
                            Dim aCustomSetting As String() = Split(ValviNix_CustomSetting, ",")

                            ValviNix_CustomSetting = ""
                            Dim JX As Integer
                            For JX = 0 To aCustomSetting.Length - 1
                                If aCustomSetting(JX).Trim <> aValue(0) Then
                                    If ValviNix_CustomSetting = "" Then
                                        ValviNix_CustomSetting = aCustomSetting(JX)
                                    Else
                                        ValviNix_CustomSetting = ValviNix_CustomSetting & "," & aCustomSetting(JX)
                                    End If
                                End If
                            Next
                            ValviNix_Str = "Update [ValviNixForum] Set CustomSetting='" & Replace(ValviNix_CustomSetting, "'", "''") & "' Where ForumID=" & CInt(aValue(2))
                            ValviNix_Cmd = New OleDbCommand(ValviNix_Str, ForumConfig.Conn)
                            ValviNix_Cmd.ExecuteNonQuery()
                            ' The per-forum cache key is ValviNixSignerForum plus the forum ID,
                            ' e.g. ValviNixSignerForum12 for forum 12.
                            ValviNix_Cache.Remove("ValviNixSignerForum" & aValue(2))
                            ' The forum is reloaded only to put it back in the cache; the return
                            ' value is not used.
                            GetSignerForum(CInt(aValue(2)))
                        End If
                    End If
                Else
                    ValviNix_Str = "Select SpecilID From [ValviNixSpecil] Where UserID=" & CInt(aValue(0)) & " And ForumID=" & CInt(aValue(2)) & " And SpecilType=2"
                    ValviNix_Cmd = New OleDbCommand(ValviNix_Str, ForumConfig.Conn)
                    ValviNix_SpecilID = CInt(ValviNix_Cmd.ExecuteScalar)

                    If ValviNix_SpecilID > 0 Then
                        ' 已存在管理员设置
                        ValviNix_Str = "Update [ValviNixSpecil] Set Specil_Setting='" & Replace(UserGroupSetting, "'", "''") & "' Where SpecilID=" & ValviNix_SpecilID
                        ValviNix_Cmd = New OleDbCommand(ValviNix_Str, ForumConfig.Conn)
                        ValviNix_Cmd.ExecuteNonQuery()
                    Else
                        ' The user ID is added to CustomSetting only when a new row is inserted,
                        ' so saving over an existing row does not add the ID twice. For example,
                        ' "7" becomes "7,15", and an empty list becomes "15".
                        ValviNix_Str = "Insert Into [ValviNixSpecil] (UserID,ForumID,Specil_Setting,SpecilType) Values (" & CInt(aValue(0)) & "," & CInt(aValue(2)) & ",'" & Replace(UserGroupSetting, "'", "''") & "',2)"
                        ValviNix_Cmd = New OleDbCommand(ValviNix_Str, ForumConfig.Conn)
                        ValviNix_Cmd.ExecuteNonQuery()

                        ValviNix_CustomSetting = GetSignerForum(CInt(aValue(2))).CustomSetting
                        If ValviNix_CustomSetting = "" Then
                            ValviNix_CustomSetting = aValue(0)
                        Else
                            ValviNix_CustomSetting = ValviNix_CustomSetting & "," & aValue(0)
                        End If
                        ValviNix_Str = "Update [ValviNixForum] Set CustomSetting='" & Replace(ValviNix_CustomSetting, "'", "''") & "' Where ForumID=" & CInt(aValue(2))
                        ValviNix_Cmd = New OleDbCommand(ValviNix_Str, ForumConfig.Conn)
                        ValviNix_Cmd.ExecuteNonQuery()
                        ValviNix_Cache.Remove("ValviNixSignerForum" & aValue(2))
                        GetSignerForum(CInt(aValue(2)))
                    End If
                End If
                ValviNix_Tag = 0
        End Select
        ValviNix_Cmd.Dispose()
        Return ValviNix_Tag
    End Function

    ''' <summary>
    ''' Deletes a group. Its members are first moved to group 4 and given group 4's lowest-numbered
    ''' rank; then the group's ranks and finally the group row are deleted. It returns True whenever
    ''' it completes.
    ''' </summary>
    Public Function ValviNix_DelUserGroup(ByVal UserGroupID As Integer) As Boolean Implements Components.IIxneTroData.ValviNix_DelUserGroup
        Dim ValviNix_Cmd As OleDbCommand
        Dim ValviNix_DR As OleDbDataReader
        Dim ValviNix_Str As String
        Dim ValviNix_UserGrade As Byte
        Dim ValviNix_UserGradeName As String
        Dim ValviNix_UserGradePic As String
        Dim ValviNix_Cache As Cache

        ' The lowest UserGrade number within group 4 becomes the rank of every moved user.
        ValviNix_Str = "Select Top 1 UserGrade,UserGradeName,UserGradePic From [ValviNixUserGrade] Where UserGroupID=4 Order By UserGrade Asc"
        ValviNix_Cmd = New OleDbCommand(ValviNix_Str, ForumConfig.Conn)
        ValviNix_DR = ValviNix_Cmd.ExecuteReader
        ValviNix_DR.Read()
        ValviNix_UserGrade = ValviNix_DR.GetByte(0)
        ValviNix_UserGradeName = ValviNix_DR.GetString(1)
        ValviNix_UserGradePic = ValviNix_DR.GetString(2)
        ValviNix_DR.Close()


        ' Group 4's name is written as a fixed literal rather than read from ValviNixUserGroup.
        ValviNix_Str = "Update [ValviNixUser] Set UserGroupID=4,UserGroup='注册用户',UserGrade=" & ValviNix_UserGrade & ",UserGradeName='" & Replace(ValviNix_UserGradeName, "'", "''") & "',UserGradePic='" & Replace(ValviNix_UserGradePic, "'", "''") & "' Where UserGroupID=" & UserGroupID
        ValviNix_Cmd = New OleDbCommand(ValviNix_Str, ForumConfig.Conn)
        ValviNix_Cmd.ExecuteNonQuery()

        ' Ranks are deleted before the group, so no rank row is left pointing at a missing group.
        ValviNix_Str = "Delete From [ValviNixUserGrade] Where UserGroupID=" & UserGroupID
        ValviNix_Cmd = New OleDbCommand(ValviNix_Str, ForumConfig.Conn)
        ValviNix_Cmd.ExecuteNonQuery()

        ValviNix_Str = "Delete From [ValviNixUserGroup] Where UserGroupID=" & UserGroupID
        ValviNix_Cmd = New OleDbCommand(ValviNix_Str, ForumConfig.Conn)
        ValviNix_Cmd.ExecuteNonQuery()
        ValviNix_Cmd.Dispose()

        ' Both lists are rebuilt, because the delete removed a group and its ranks.
        ValviNix_Cache = System.Web.HttpContext.Current.Cache
        ValviNix_Cache.Remove("ValviNixUserGroups")
        Call ValviNixUserGroups()
        ValviNix_Cache.Remove("ValviNixUserGrades")
        Call ValviNixUserGrades()
        Return True
    End Function

    Public Function ValviNix_UpdateAll() As Boolean
        Dim ValviNix_Tag As Boolean

    End Function
#End Region

End Class
End Namespace
