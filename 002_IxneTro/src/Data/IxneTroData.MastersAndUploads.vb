' Implements, on the shared IxneTroData class, forum-master removal and the recording and fetching
' of uploads. All of it runs through OleDb commands on the connection held in
' ValviNixCheck.ForumConfig.Conn. ValviNix_ForumMasterDel deletes one ForumMaster row, may regrade
' the user, strips the user's name from the forum's ForumMaster string read through
' GetSignerForum, and clears the matching HttpContext cache entry. ValviNixSaveUpLoad inserts an
' upload row and returns the newest FileID for that UserName, which ValviNixGetUpFile accepts to
' read the stored FileName back. Each reader is closed before the next command runs on the same
' connection.
Imports System.Web
Imports IxneTro.Components
Namespace Data
Partial Public Class IxneTroData
    Implements IIxneTroData
#Region " 认证表单 "
    ''' <summary>
    ''' Returns 2 when a ForumMaster row with this ID existed and was removed, and 0 otherwise.
    ''' ReturnBytes only steers internal steps, with 3 meaning the user still holds another master
    ''' row.
    ''' </summary>
    Public Function ValviNix_ForumMasterDel(ByVal ID As Integer, ByVal ForumID As Integer) As Byte Implements IIxneTroData.ValviNix_ForumMasterDel
        Dim ValviNixDataCommand As OleDb.OleDbCommand
        Dim objDataReader As OleDb.OleDbDataReader
        Dim UserGroupID, ReturnValue As Integer
        Dim ChkName As String
        Dim TopNum As Integer
        Dim ReturnBytes As Byte = 0
        Dim Sql As String = "Select U.UserID,U.UserGroupID,U.UserName,U.UserTopicNum From [ValviNixUser] U,[ValviNixForumMaster] M Where U.UserID=M.UserID And M.ID=" & ID
        ValviNixDataCommand = New OleDb.OleDbCommand(Sql, ValviNixCheck.ForumConfig.Conn)
        objDataReader = ValviNixDataCommand.ExecuteReader
        If objDataReader.Read Then
            ' ReturnValue holds the user's UserID from column 0, not the method's result.
            ReturnValue = objDataReader.GetInt32(0)
            UserGroupID = objDataReader.GetInt32(1)
            ChkName = objDataReader.GetString(2)
            TopNum = objDataReader.GetInt32(3)
            ReturnBytes = 1
        Else
            ReturnBytes = 0
        End If
        ' The reader is closed before the delete because an ADO.NET connection will not run
        ' another command while a reader on it is open.
        objDataReader.Close()
        If ReturnBytes = 1 Then '有记录
            Sql = "Delete From [ValviNixForumMaster] Where ID=" & ID
            ValviNixDataCommand = New OleDb.OleDbCommand(Sql, ValviNixCheck.ForumConfig.Conn)
            ValviNixDataCommand.ExecuteNonQuery()

            ' Any ForumMaster row still left for the same UserID sets ReturnBytes to 3, which
            ' skips the regrade below.
            Sql = "Select UserID From [ValviNixForumMaster] Where UserID=" & ReturnValue
            ValviNixDataCommand = New OleDb.OleDbCommand(Sql, ValviNixCheck.ForumConfig.Conn)
            objDataReader = ValviNixDataCommand.ExecuteReader
            If objDataReader.Read Then
                ReturnBytes = 3
            End If
            objDataReader.Close()
            ' Only a user in group 3 with no remaining master rows is moved back to a post-based
            ' grade. Users in any other group keep their group.
            If UserGroupID = 3 And Not ReturnBytes = 3 Then
                Dim ValviNixGradeName As String = ""
                Dim ValviNixGradePic As String = ""
                Dim ValviNixGrade, ValviNixUserGroupID As Integer
                Dim ValviNixUserGroup As String = ""

                ' Picks the highest LeastPost threshold the topic count reaches and ignores rows
                ' with LeastPost -1. For example, TopNum 120 with thresholds 0, 100 and 500
                ' selects the 100 row. On equal thresholds, the lower UserGrade wins.
                Sql = "Select G.UserGradeName,G.UserGradePic,G.UserGrade,P.UserGroupID,P.UserGroupName From [ValviNixUserGrade] G,[ValviNixUserGroup] P Where G.UserGroupID=P.UserGroupID And G.LeastPost<=" & TopNum & " And Not G.LeastPost=-1 Order By G.LeastPost Desc,G.UserGrade Asc"
                ValviNixDataCommand = New OleDb.OleDbCommand(Sql, ValviNixCheck.ForumConfig.Conn)
                objDataReader = ValviNixDataCommand.ExecuteReader
                ' If no grade matches, the update below still runs and writes empty names with
                ' group and grade 0.
                If objDataReader.Read Then
                    ValviNixGradeName = objDataReader.GetString(0)
                    ValviNixGradePic = objDataReader.GetString(1)
                    ' GetByte requires UserGrade to be stored as a byte column, while the other
                    ' numeric columns are read with GetInt32.
                    ValviNixGrade = objDataReader.GetByte(2)
                    ValviNixUserGroupID = objDataReader.GetInt32(3)
                    ValviNixUserGroup = objDataReader.GetString(4)
                End If
                objDataReader.Close()

                Sql = "Update [ValviNixUser] Set UserGradeName=?,UserGradePic=?,UserGroupID=" & ValviNixUserGroupID & ",UserGroup=?,UserGrade=" & ValviNixGrade & " Where UserID=" & ReturnValue '更新会员信息
                ValviNixDataCommand = New OleDb.OleDbCommand(Sql, ValviNixCheck.ForumConfig.Conn)
                ' OleDb binds ? placeholders by position, so these three Adds must stay in the
                ' SQL's order: UserGradeName, UserGradePic, UserGroup.
                ValviNixDataCommand.Parameters.Add(New OleDb.OleDbParameter("@UserGradeName", ValviNixGradeName))
                ValviNixDataCommand.Parameters.Add(New OleDb.OleDbParameter("@UserGradePic", ValviNixGradePic))
                ValviNixDataCommand.Parameters.Add(New OleDb.OleDbParameter("@UserGroup", ValviNixUserGroup))
                ValviNixDataCommand.ExecuteNonQuery()

                '得到分版资料
            End If
            Dim SignerForumStr As String = GetSignerForum(ForumID).ForumMaster
            ' A forum whose master list is exactly ChkName ends up with an empty list.
            If SignerForumStr = ChkName Then
                SignerForumStr = ""
            Else
                Dim ForumMasterArray As String()
                Dim MasterI As Integer
                ' Rebuilds the list without any entry equal to ChkName. For example, "a|$b|$c"
                ' minus "b" gives "a|$c".
                ForumMasterArray = Split(SignerForumStr, "|$")
                SignerForumStr = ""
                For MasterI = 0 To ForumMasterArray.Length - 1
                    If Not ForumMasterArray(MasterI) = ChkName Then
                        If SignerForumStr = "" Then
                            SignerForumStr = ForumMasterArray(MasterI)
                        Else
                            SignerForumStr = SignerForumStr & "|$" & ForumMasterArray(MasterI)
                        End If
                    End If
                Next
            End If
            Sql = "Update [ValviNixForum] Set ForumMaster=? Where ForumID=" & ForumID
            ValviNixDataCommand = New OleDb.OleDbCommand(Sql, ValviNixCheck.ForumConfig.Conn)
            ValviNixDataCommand.Parameters.Add(New OleDb.OleDbParameter("@ForumMaster", SignerForumStr & ""))
            ValviNixDataCommand.ExecuteNonQuery()

            Dim ObjectCache As Web.Caching.Cache = HttpContext.Current.Cache
            ' After the update, the entry under "ValviNixSignerForum" plus ForumID may still hold
            ' the old master string, so it is removed. HttpContext.Current must be non-null here,
            ' so this runs only inside a web request.
            If Not IsNothing(ObjectCache("ValviNixSignerForum" & ForumID)) Then
                ObjectCache.Remove("ValviNixSignerForum" & ForumID)
            End If
            ' GetSignerForum is called again after the removal, and its result is discarded.
            GetSignerForum(ForumID)

            Return 2
        Else
            Return 0
        End If
    End Function
#End Region
    ''' <summary>
    ''' Inserts the upload row, then returns the highest FileID carrying the same UserName and takes
    ''' it as the row just written.
    ''' </summary>
    Public Function ValviNixSaveUpLoad(ByVal ValviNixUpFile As ValviNixUpFile) As Integer Implements IIxneTroData.ValviNixSaveUpLoad
        Dim ValviNixDataCommand As OleDb.OleDbCommand
        Dim ReturnValue As Integer
        Dim ValviNixUpFileSql As String
        ' Only FileType 1 stores ViewName. Other types omit both that column and its parameter.
        If ValviNixUpFile.FileType = 1 Then
            ValviNixUpFileSql = "Insert Into [ValviNixUpFile] (ForumID,UserName,FileName,FileType,FileSize,FileFlag,ViewName,FileExt) Values (" & ValviNixUpFile.ForumID & ",?,?," & ValviNixUpFile.FileType & "," & ValviNixUpFile.FileSize & "," & ValviNixUpFile.FileFlag & ",?,?)"
            ValviNixDataCommand = New OleDb.OleDbCommand(ValviNixUpFileSql, ValviNixCheck.ForumConfig.Conn)
            ' Appending "" turns a Nothing property into an empty string. The Adds follow the ?
            ' order UserName, FileName, ViewName, FileExt.
            ValviNixDataCommand.Parameters.Add(New OleDb.OleDbParameter("@UserName", ValviNixUpFile.UserName & ""))
            ValviNixDataCommand.Parameters.Add(New OleDb.OleDbParameter("@FileName", ValviNixUpFile.FileName & ""))
            ValviNixDataCommand.Parameters.Add(New OleDb.OleDbParameter("@ViewName", ValviNixUpFile.ViewName & ""))
            ValviNixDataCommand.Parameters.Add(New OleDb.OleDbParameter("@FileExt", ValviNixUpFile.FileExt & ""))
            ValviNixDataCommand.ExecuteNonQuery()
        Else
            ValviNixUpFileSql = "Insert Into [ValviNixUpFile] (ForumID,UserName,FileName,FileType,FileSize,FileFlag,FileExt) Values (" & ValviNixUpFile.ForumID & ",?,?," & ValviNixUpFile.FileType & "," & ValviNixUpFile.FileSize & "," & ValviNixUpFile.FileFlag & ",?)"
            ValviNixDataCommand = New OleDb.OleDbCommand(ValviNixUpFileSql, ValviNixCheck.ForumConfig.Conn)
            ValviNixDataCommand.Parameters.Add(New OleDb.OleDbParameter("@UserName", ValviNixUpFile.UserName & ""))
            ValviNixDataCommand.Parameters.Add(New OleDb.OleDbParameter("@FileName", ValviNixUpFile.FileName & ""))
            ValviNixDataCommand.Parameters.Add(New OleDb.OleDbParameter("@FileExt", ValviNixUpFile.FileExt & ""))
            ValviNixDataCommand.ExecuteNonQuery()
        End If
        ValviNixUpFileSql = "Select Top 1 FileID From [ValviNixUpFile] Where UserName=? Order By FileID Desc"
        ValviNixDataCommand = New OleDb.OleDbCommand(ValviNixUpFileSql, ValviNixCheck.ForumConfig.Conn)
        ValviNixDataCommand.Parameters.Add(New OleDb.OleDbParameter("@UserName", ValviNixUpFile.UserName & ""))
        ' CInt of a Nothing scalar gives 0 when no row matches.
        ReturnValue = CInt(ValviNixDataCommand.ExecuteScalar)
        ValviNixDataCommand.Dispose()

        Return ReturnValue
    End Function
    ''' <summary>
    ''' The FileName of upload row FileID, or Nothing when there is no such row.
    ''' </summary>
    Public Function ValviNixGetUpFile(ByVal FileID As Integer) As ValviNixUpFile Implements IIxneTroData.ValviNixGetUpFile
        Dim ValviNixUpFile As ValviNixUpFile = Nothing
        Dim ValviNixDataCommand As New OleDb.OleDbCommand("Select FileName From [ValviNixUpFile] Where FileID=?", ValviNixCheck.ForumConfig.Conn)
        ValviNixDataCommand.Parameters.Add(New OleDb.OleDbParameter("@FileID", FileID))
        Dim ValviNixDataRead As OleDb.OleDbDataReader = ValviNixDataCommand.ExecuteReader()
        If ValviNixDataRead.Read() Then
            ' Only FileName is filled in, and the other properties keep what New ValviNixUpFile
            ' gives them. GetString requires FileName to be non-null in the row.
            ValviNixUpFile = New ValviNixUpFile
            ValviNixUpFile.FileName = ValviNixDataRead.GetString(0)
        End If
        ValviNixDataRead.Close()
        ValviNixDataCommand.Dispose()
        Return ValviNixUpFile
    End Function
End Class
End Namespace
