Imports System.Data
Imports System.Data.OleDb
Imports System.Web
Imports System.Text
Imports System.Web.Caching

Namespace Data
Partial Public Class IxneTroData
Implements Components.IIxneTroData

#Region " Forum "
    ''' <summary>
    ''' Adds a board under ParentID, after the parent's subtree in its class, or, with ParentID 0,
    ''' a new class at the end. The parent and every ancestor count one more descendant in
    ''' ForumChild. The settings columns take the table's defaults.
    ''' </summary>
    Public Function ValviNix_AddForum(ByVal ValviNixForum As Components.ValviNixForum) As Boolean Implements Components.IIxneTroData.ValviNix_AddForum
        ' _SQLQuery rises once for the whole call, however many statements follow.
        _SQLQuery += 1
        Dim ooCmd As OleDbCommand
        Dim ooRead As OleDbDataReader
        Dim ParentStr As String = "0"
        Dim ForumDepth As Integer = 0
        Dim ClassOrders As Integer
        Dim ForumOrders As Integer = 0
        Dim ClassParentID As Integer = 0

        If ValviNixForum.ParentID > 0 Then
            ' The parent's tree fields are read first because the new row's depth, path, class and
            ' slot are all derived from them.
            ooCmd = New OleDbCommand("Select ParentStr,ForumDepth,ClassOrders,ForumOrders,ForumChild,ClassParentID From [ValviNixForum] Where ForumID=?", ValviNixCheck.ForumConfig.Conn)
            ooCmd.Parameters.AddWithValue("?", ValviNixForum.ParentID)
            ooRead = ooCmd.ExecuteReader()
            ' A missing parent returns False before any row has been changed.
            If Not ooRead.Read() Then
                ooRead.Close()
                Return False
            End If
            ' The parent's own ID is appended to its path. For example, parent 4 with ParentStr
            ' "0|1" gives the new row "0|1|4".
            ParentStr = ooRead.Item("ParentStr") & "|" & ValviNixForum.ParentID
            ForumDepth = ooRead.Item("ForumDepth") + 1
            ClassOrders = ooRead.Item("ClassOrders")
            ' ForumChild counts all descendants, so this slot falls just after the parent's whole
            ' subtree. For example, a parent at ForumOrders 3 with ForumChild 2 occupies 3 to 5,
            ' and the new row gets 6.
            ForumOrders = ooRead.Item("ForumOrders") + ooRead.Item("ForumChild") + 1
            ClassParentID = ooRead.Item("ClassParentID")
            ooRead.Close()
            ' Every row of the same class at or past the new slot moves up one to free it.
            ' Continuing the example, a row at 6 moves to 7.
            ooCmd = New OleDbCommand("Update [ValviNixForum] Set ForumOrders=ForumOrders+1 Where ClassOrders=? And ForumOrders>=?", ValviNixCheck.ForumConfig.Conn)
            ooCmd.Parameters.AddWithValue("?", ClassOrders)
            ooCmd.Parameters.AddWithValue("?", ForumOrders)
            ooCmd.ExecuteNonQuery()
            ' ParentStr now ends with the parent's ID, so the parent and each ancestor get one
            ' update each, and the leading "0" entry gets one as well. For example, "0|1|4"
            ' updates IDs 0, 1 and 4.
            For Each AncestorID As String In ParentStr.Split("|"c)
                ooCmd = New OleDbCommand("Update [ValviNixForum] Set ForumChild=ForumChild+1 Where ForumID=?", ValviNixCheck.ForumConfig.Conn)
                ooCmd.Parameters.AddWithValue("?", CInt(AncestorID))
                ooCmd.ExecuteNonQuery()
            Next
        Else
            ' A new class goes after the highest class number. For example, a highest ClassOrders
            ' of 5 gives the new class 6.
            ooCmd = New OleDbCommand("Select Max(ClassOrders) From [ValviNixForum]", ValviNixCheck.ForumConfig.Conn)
            ClassOrders = CInt(If(ooCmd.ExecuteScalar(), 0)) + 1
        End If

        ' The ten values below bind by position and must stay in the order of the Values list.
        ' ForumChild is the literal 0 between ForumOrders and ForumReadme.
        ooCmd = New OleDbCommand("Insert Into [ValviNixForum] (ForumName,ParentID,ForumDepth,ClassOrders,ForumOrders,ForumChild,ForumReadme,ForumPic,SkinID,ParentStr,ClassParentID) Values (?,?,?,?,?,0,?,?,?,?,?)", ValviNixCheck.ForumConfig.Conn)
        ' A name, readme or picture of Nothing is stored as an empty string.
        ooCmd.Parameters.AddWithValue("?", If(ValviNixForum.ForumName, ""))
        ooCmd.Parameters.AddWithValue("?", ValviNixForum.ParentID)
        ooCmd.Parameters.AddWithValue("?", ForumDepth)
        ooCmd.Parameters.AddWithValue("?", ClassOrders)
        ooCmd.Parameters.AddWithValue("?", ForumOrders)
        ooCmd.Parameters.AddWithValue("?", If(ValviNixForum.ForumReadme, ""))
        ooCmd.Parameters.AddWithValue("?", If(ValviNixForum.ForumPic, ""))
        ooCmd.Parameters.AddWithValue("?", ValviNixForum.SkinID)
        ooCmd.Parameters.AddWithValue("?", ParentStr)
        ooCmd.Parameters.AddWithValue("?", ClassParentID)
        ooCmd.ExecuteNonQuery()
        ' A new class heads itself: its ClassParentID is its own ForumID.
        If ValviNixForum.ParentID = 0 Then
            ' ForumID is only known after the insert, so it is copied in a second statement. The
            ' filter matches every top-level row whose ClassParentID is still 0, and the new row
            ' is one of them.
            ooCmd = New OleDbCommand("Update [ValviNixForum] Set ClassParentID=ForumID Where ClassParentID=0 And ParentID=0", ValviNixCheck.ForumConfig.Conn)
            ooCmd.ExecuteNonQuery()
        End If
        ooCmd.Dispose()

        ' These entries are only removed. Unlike ValviNix_EditForum, no getter is called here to
        ' refill them.
        Dim ValviNixCache As System.Web.Caching.Cache = HttpContext.Current.Cache
        ValviNixCache.Remove("GetAllForum")
        ValviNixCache.Remove("GetAllForumLastPost")
        ValviNixCache.Remove("ValviNixJumpForums")
        Return True
    End Function

    ''' <summary>
    ''' Saves name, readme, skin and picture, and moves the forum with its whole subtree when
    ''' ParentID changes. Returns False, writing nothing, when ForumID has no row or the target
    ''' parent is refused. The statements run without a transaction, so an exception partway leaves
    ''' the earlier updates applied.
    ''' </summary>
    Public Function ValviNix_EditForum(ByVal ValviNixForum As Components.ValviNixForum) As Boolean Implements Components.IIxneTroData.ValviNix_EditForum
        _SQLQuery += 1

        Dim SQLQuery As String
        Dim ooCmd As OleDbCommand
        Dim ooRead As OleDbDataReader
        Dim oldParentID As Integer
        Dim ToParentID As Integer
        Dim oldParentStr As String
        Dim ClassOrders As Byte
        Dim oldForumDepth As Byte
        Dim oldForumOrders As Byte
        Dim oldForumChild As Byte
        Dim oldClassOrders As Byte
        Dim oldClassParentID As Integer
        Dim ClassParentID As Integer
        ' EditSign becomes True only when the row is found, and it turns False again if the target
        ' parent is refused.
        Dim EditSign As Boolean = False
        Dim DepthLeft As Integer
        Dim OldForumID As Integer
        Dim OldParentStr2 As String
        Dim OldForumDepth2 As Byte
        Dim OldClassOrders2 As Byte
        Dim OldForumOrders2 As Byte
        Dim NowForumID As Integer
        Dim NowParentStr As String
        Dim ValviNixCache As System.Web.Caching.Cache

        ' The current position is read first because the refusal checks and every count update
        ' below need the old values.
        SQLQuery = "Select ForumID,ParentID,ForumChild,ForumDepth,ClassOrders,ForumOrders,ParentStr,ClassParentID From [ValviNixForum] Where ForumID=" & ValviNixForum.ForumID
        ooCmd = New OleDbCommand(SQLQuery, ValviNixCheck.ForumConfig.Conn)
        ooRead = ooCmd.ExecuteReader
        If ooRead.Read Then
            EditSign = True
            ValviNixForum.ForumID = ooRead.Item("ForumID")
            oldParentID = ooRead.Item("ParentID")
            oldForumChild = ooRead.Item("ForumChild")
            oldForumDepth = ooRead.Item("ForumDepth")
            ClassOrders = ooRead.Item("ClassOrders")
            oldForumOrders = ooRead.Item("ForumOrders")
            oldParentStr = ooRead.Item("ParentStr")
            ClassParentID = ooRead.Item("ClassParentID")
        End If
        ooRead.Close()

        '移动
        If EditSign Then
            ' A top-level forum heads its own class. It may not go under a forum whose ClassOrders
            ' equals its own, which is a forum of its own class. A missing target row makes
            ' ExecuteScalar return Nothing, read here as 0.
            If oldParentID = 0 Then
                SQLQuery = "Select ClassOrders From [ValviNixForum] Where ForumID=" & ValviNixForum.ParentID
                ooCmd = New OleDbCommand(SQLQuery, ValviNixCheck.ForumConfig.Conn)
                oldClassOrders = ooCmd.ExecuteScalar()
                If oldClassOrders = ClassOrders Then
                    EditSign = False
                End If
            Else
                ' Refuses a target whose ParentStr contains this forum's path. Such a target is a
                ' descendant, and moving under it would make a cycle.
                SQLQuery = "Select ForumID From [ValviNixForum] Where (ParentStr='" & oldParentStr & "|" & ValviNixForum.ForumID.ToString & "' Or ParentStr like '" & oldParentStr & "|" & ValviNixForum.ForumID.ToString & "|%') And ForumID=" & ValviNixForum.ParentID
                ooCmd = New OleDbCommand(SQLQuery, ValviNixCheck.ForumConfig.Conn)
                ' CInt of Nothing is 0, so a target outside this forum's subtree leaves EditSign
                ' True.
                If CInt(ooCmd.ExecuteScalar()) > 0 Then
                    EditSign = False
                End If
            End If
        End If
        ' A refused move also skips the basic-info update below.
        If EditSign Then
            '修改论坛基本信息
            SQLQuery = "Update [ValviNixForum] Set ForumName=?,ForumReadme=?,SkinID=" & ValviNixForum.SkinID & ",ForumPic=? Where ForumID=" & ValviNixForum.ForumID
            ' SkinID is concatenated into the SQL. The three "?" take name, readme and picture in
            ' that order.
            ooCmd = New OleDbCommand(SQLQuery, ValviNixCheck.ForumConfig.Conn)
            ooCmd.Parameters.AddWithValue("@ForumName", If(ValviNixForum.ForumName, ""))
            ooCmd.Parameters.AddWithValue("@ForumReadme", If(ValviNixForum.ForumReadme, ""))
            ooCmd.Parameters.AddWithValue("@ForumPic", If(ValviNixForum.ForumPic, ""))
            ooCmd.ExecuteNonQuery()

            ' With an unchanged parent, only the basic info is saved.
            If oldParentID <> ValviNixForum.ParentID Then
                ' Three cases follow. This one moves a child to the top level, the ElseIf moves a
                ' child under another child, and the Else moves a top-level forum under a child.
                If oldParentID <> 0 And ValviNixForum.ParentID = 0 Then
                    '表示将论坛版块从原来的版块中移动到顶级论坛（列表）

                    SQLQuery = "Select Max(ClassOrders) From [ValviNixForum]"
                    ooCmd = New OleDbCommand(SQLQuery, ValviNixCheck.ForumConfig.Conn)
                    ' For example, a highest ClassOrders of 5 makes the forum's new class 6. The
                    ' value is held in the Byte ClassOrders.
                    ClassOrders = ooCmd.ExecuteScalar()

                    ' Setting ClassParentID to the forum's own ID makes it head of a new class.
                    ' ValviNix_GetForumOrders and ValviNix_SaveClassOrders select by this key.
                    SQLQuery = "Update [ValviNixForum] Set ForumDepth=0,ForumOrders=0,ParentID=0,ParentStr='0',ClassOrders=" & ClassOrders + 1 & ",ClassParentID=" & ValviNixForum.ForumID & " Where ForumID=" & ValviNixForum.ForumID
                    ooCmd = New OleDbCommand(SQLQuery, ValviNixCheck.ForumConfig.Conn)
                    ooCmd.ExecuteNonQuery()
                    '将ForumID移动后的父论坛()的ForumChild-该论坛的ForumChild-1
                    SQLQuery = " Update [ValviNixForum] Set ForumChild=ForumChild-" & oldForumChild + 1 & " Where ForumID=" & oldParentID
                    ooCmd = New OleDbCommand(SQLQuery, ValviNixCheck.ForumConfig.Conn)
                    ooCmd.ExecuteNonQuery()
                    '正序选择所有父论坛节点ForumID的父论坛发帖标记-该论坛发帖标记-1
                    For DepthLeft = 1 To oldForumDepth
                        ' Each pass first replaces oldParentID with that row's ParentID and then
                        ' subtracts the same amount there, so the walk climbs one level per pass,
                        ' starting above the old parent.
                        SQLQuery = "Select ParentID From [ValviNixForum] Where ForumID=" & oldParentID
                        ooCmd = New OleDbCommand(SQLQuery, ValviNixCheck.ForumConfig.Conn)
                        oldParentID = ooCmd.ExecuteScalar

                        SQLQuery = "Update [ValviNixForum] Set ForumChild=ForumChild-" & oldForumChild + 1 & " Where ForumID=" & oldParentID
                        ooCmd = New OleDbCommand(SQLQuery, ValviNixCheck.ForumConfig.Conn)
                        ooCmd.ExecuteNonQuery()
                    Next
                    '将该论坛的所有后裔论坛的深度、分类序号、父论坛字符串和分类ID改为新位置
                    If oldForumChild > 0 Then
                        For DepthLeft = 1 To oldForumChild
                            ' Walks the subtree by cursor. Each pass takes the next row by
                            ' ForumOrders after the last one found. This assumes the descendants
                            ' directly follow the forum in ForumOrders and number exactly
                            ' oldForumChild.
                            SQLQuery = "Select Top 1 ForumID,ParentStr,ForumOrders From [ValviNixForum] Where ParentStr Like '%" & oldParentStr & "|%' And ForumOrders > " & oldForumOrders & " Order By ForumOrders Asc"
                            ooCmd = New OleDbCommand(SQLQuery, ValviNixCheck.ForumConfig.Conn)
                            ooRead = ooCmd.ExecuteReader()
                            ooRead.Read()
                            ' GetInt32 and GetString read without conversion, so ForumID must be
                            ' an Int32 column and ParentStr a text column.
                            OldForumID = ooRead.GetInt32(0)
                            OldParentStr2 = ooRead.GetString(1)
                            ' GetByte does not convert, so ForumOrders must be stored as a byte
                            ' column. The other Byte fields must hold values from 0 to 255, or the
                            ' assignment throws OverflowException.
                            oldForumOrders = ooRead.GetByte(2)
                            ooRead.Close()

                            ' Example: forum 7 with ParentStr "0|3" at depth 1, and child 9 with
                            ' ParentStr "0|3|7" at depth 2. The child becomes "0|7" at depth 1.
                            SQLQuery = "Update [ValviNixForum] Set ForumDepth=ForumDepth-" & oldForumDepth & ",ClassOrders=" & ClassOrders + 1 & ",ParentStr='" & Replace(OldParentStr2, oldParentStr & "|", "0|") & "',ClassParentID=" & ValviNixForum.ForumID & " Where ForumID=" & OldForumID
                            ooCmd = New OleDbCommand(SQLQuery, ValviNixCheck.ForumConfig.Conn)
                            ooCmd.ExecuteNonQuery()
                        Next
                    End If
                ElseIf oldParentID > 0 And ValviNixForum.ParentID > 0 Then
                    '表示从一个普通论坛版块移动到另外一个普通论坛
                    SQLQuery = "Select ForumID,ParentStr,ForumDepth,ClassOrders,ForumOrders,ClassParentID From [ValviNixForum] Where ForumID=" & ValviNixForum.ParentID
                    ' The target parent's position is read here, and the moved forum and its
                    ' subtree are placed relative to it.
                    ooCmd = New OleDbCommand(SQLQuery, ValviNixCheck.ForumConfig.Conn)
                    ooRead = ooCmd.ExecuteReader
                    ooRead.Read()
                    OldForumID = ooRead.Item("ForumID")
                    OldParentStr2 = ooRead.Item("ParentStr")
                    OldForumDepth2 = ooRead.Item("ForumDepth")
                    OldClassOrders2 = ooRead.Item("ClassOrders")
                    OldForumOrders2 = ooRead.Item("ForumOrders")
                    OldClassParentID = ooRead.Item("ClassParentID")
                    ooRead.Close()

                    ' Opens a gap of oldForumChild + 1 orders right after the new parent in its
                    ' class, for the forum and its descendants.
                    SQLQuery = "Update [ValviNixForum] Set ForumOrders=ForumOrders+" & oldForumChild + 1 & " Where ClassOrders=" & OldClassOrders2 & " And ForumOrders > " & OldForumOrders2
                    ' For example, with the new parent at ForumOrders 4 and a forum with 2
                    ' descendants, rows above 4 in that class move up by 3, leaving 5, 6 and 7
                    ' free.
                    ooCmd = New OleDbCommand(SQLQuery, ValviNixCheck.ForumConfig.Conn)
                    ooCmd.ExecuteNonQuery()

                    ' The forum takes the first free slot, parent ForumOrders + 1, with depth
                    ' parent + 1 and the parent's class. Its ParentStr is the parent's extended by
                    ' the parent's ID, e.g. parent 12 with "0|4" gives "0|4|12".
                    SQLQuery = "Update [ValviNixForum] Set ParentID=" & ValviNixForum.ParentID & ",ForumDepth=" & OldForumDepth2 + 1 & ",ForumOrders=" & OldForumOrders2 + 1 & ",ClassOrders=" & OldClassOrders2 & ",ParentStr='" & OldParentStr2 & "|" & OldForumID.ToString & "',ClassParentID=" & OldClassParentID & " Where ForumID=" & ValviNixForum.ForumID
                    ooCmd = New OleDbCommand(SQLQuery, ValviNixCheck.ForumConfig.Conn)
                    ooCmd.ExecuteNonQuery()

                    If oldForumChild > 0 Then
                        For DepthLeft = 1 To oldForumChild
                            ' The cursor follows the old path of this forum's descendants. It
                            ' resumes from oldForumOrders as left by the previous pass.
                            SQLQuery = " Select Top 1 ForumID,ParentStr,ForumOrders From [ValviNixForum] Where (ParentStr='" & oldParentStr & "|" & ValviNixForum.ForumID.ToString & "' Or ParentStr Like '" & oldParentStr & "|" & ValviNixForum.ForumID.ToString & "|%') And ForumOrders> " & oldForumOrders & " Order By ForumOrders Asc"
                            ooCmd = New OleDbCommand(SQLQuery, ValviNixCheck.ForumConfig.Conn)
                            ooRead = ooCmd.ExecuteReader
                            ooRead.Read()
                            NowForumID = ooRead.Item("ForumID")
                            NowParentStr = ooRead.Item("ParentStr")
                            oldForumOrders = ooRead.Item("ForumOrders")
                            ooRead.Close()

                            ' Descendants take ForumOrders parent + 1 + pass, in the order the
                            ' cursor meets them. Example: forum 7 "0|3", descendant 9 "0|3|7", new
                            ' parent 12 "0|4". The forum gets "0|4|12" and the descendant
                            ' "0|4|12|7".
                            SQLQuery = "Update [ValviNixForum] Set ForumDepth=ForumDepth+" & (CInt(OldForumDepth2) - oldForumDepth) + 1 & ",ForumOrders=" & OldForumOrders2 + 1 + DepthLeft & ",ClassOrders=" & OldClassOrders2 & ",ParentStr='" & OldParentStr2 & "|" & OldForumID.ToString & Replace(NowParentStr, oldParentStr & "|", "|") & "',ClassParentID=" & OldClassParentID & " Where ForumID=" & NowForumID
                            ' Depth shifts by the new parent's depth minus the old depth, plus 1.
                            ' For example, old depth 1 under a parent at depth 1 moves a depth-2
                            ' descendant to 3. With the parent at order 4, the descendants get 6
                            ' and 7.
                            ooCmd = New OleDbCommand(SQLQuery, ValviNixCheck.ForumConfig.Conn)
                            ooCmd.ExecuteNonQuery()
                        Next


                    End If

                    ' Both arms run the same count updates. ClassOrders here is the forum's own
                    ' class, read at the start of the method.
                    If ClassOrders = OldClassOrders2 Then
                        ' The new parent gains the forum and its descendants, e.g. 1 + 2 = 3 for a
                        ' forum with two descendants.
                        SQLQuery = "Update [ValviNixForum] Set ForumChild=ForumChild+1+" & oldForumChild & " Where ForumID=" & ValviNixForum.ParentID
                        ooCmd = New OleDbCommand(SQLQuery, ValviNixCheck.ForumConfig.Conn)
                        ooCmd.ExecuteNonQuery()

                        ' Each pass overwrites ValviNixForum.ParentID, so afterwards the caller's
                        ' object holds an ancestor ID, not the chosen parent.
                        For DepthLeft = 1 To OldForumDepth2
                            ' Each pass climbs from the current ID to its parent and adds the same
                            ' amount there, OldForumDepth2 passes in all.
                            SQLQuery = "Select ParentID From [ValviNixForum] Where ForumID=" & ValviNixForum.ParentID
                            ooCmd = New OleDbCommand(SQLQuery, ValviNixCheck.ForumConfig.Conn)
                            ValviNixForum.ParentID = ooCmd.ExecuteScalar

                            SQLQuery = "Update [ValviNixForum] Set ForumChild=ForumChild+1+" & oldForumChild & " where ForumID=" & ValviNixForum.ParentID
                            ooCmd = New OleDbCommand(SQLQuery, ValviNixCheck.ForumConfig.Conn)
                            ooCmd.ExecuteNonQuery()
                        Next

                        ' The old parent loses exactly the amount the new parent gained.
                        SQLQuery = "Update [ValviNixForum] Set ForumChild=ForumChild-1-" & oldForumChild & " Where ForumID=" & oldParentID
                        ooCmd = New OleDbCommand(SQLQuery, ValviNixCheck.ForumConfig.Conn)
                        ooCmd.ExecuteNonQuery()

                        ' Subtracts the moved subtree from every former ancestor, walking up
                        ' oldForumDepth times.
                        For DepthLeft = 1 To oldForumDepth
                            SQLQuery = "Select ParentID From [ValviNixForum] Where ForumID=" & oldParentID
                            ooCmd = New OleDbCommand(SQLQuery, ValviNixCheck.ForumConfig.Conn)
                            oldParentID = ooCmd.ExecuteScalar

                            SQLQuery = "Update [ValviNixForum] Set ForumChild=ForumChild-1-" & oldForumChild & " where ForumID=" & oldParentID
                            ooCmd = New OleDbCommand(SQLQuery, ValviNixCheck.ForumConfig.Conn)
                            ooCmd.ExecuteNonQuery()
                        Next
                    Else
                        ' This arm runs the same sequence as the one above: add to the new parent
                        ' and its ancestors, then subtract from the old parent and its ancestors.
                        SQLQuery = "Update [ValviNixForum] Set ForumChild=ForumChild+1+" & oldForumChild & " Where ForumID=" & ValviNixForum.ParentID
                        ooCmd = New OleDbCommand(SQLQuery, ValviNixCheck.ForumConfig.Conn)
                        ooCmd.ExecuteNonQuery()

                        For DepthLeft = 1 To OldForumDepth2
                            SQLQuery = "Select ParentID From [ValviNixForum] Where ForumID=" & ValviNixForum.ParentID
                            ooCmd = New OleDbCommand(SQLQuery, ValviNixCheck.ForumConfig.Conn)
                            ValviNixForum.ParentID = ooCmd.ExecuteScalar

                            SQLQuery = "Update [ValviNixForum] Set ForumChild=ForumChild+1+" & oldForumChild & " where ForumID=" & ValviNixForum.ParentID
                            ooCmd = New OleDbCommand(SQLQuery, ValviNixCheck.ForumConfig.Conn)
                            ooCmd.ExecuteNonQuery()
                        Next

                        SQLQuery = "Update [ValviNixForum] Set ForumChild=ForumChild-1-" & oldForumChild & " Where ForumID=" & oldParentID
                        ooCmd = New OleDbCommand(SQLQuery, ValviNixCheck.ForumConfig.Conn)
                        ooCmd.ExecuteNonQuery()

                        For DepthLeft = 1 To oldForumDepth
                            SQLQuery = "Select ParentID From [ValviNixForum] Where ForumID=" & oldParentID
                            ooCmd = New OleDbCommand(SQLQuery, ValviNixCheck.ForumConfig.Conn)
                            oldParentID = ooCmd.ExecuteScalar

                            SQLQuery = "Update [ValviNixForum] Set ForumChild=ForumChild-1-" & oldForumChild & " where ForumID=" & oldParentID
                            ooCmd = New OleDbCommand(SQLQuery, ValviNixCheck.ForumConfig.Conn)
                            ooCmd.ExecuteNonQuery()
                        Next

                    End If
                Else
                    '表示从顶级论坛移动到普通论坛
                    SQLQuery = " Select ForumID,ParentStr,ForumDepth,ClassOrders,ForumOrders,ClassParentID From [ValviNixForum] Where ForumID=" & ValviNixForum.ParentID
                    ' The target parent's position is read here. There is no old parent to update,
                    ' because the forum was at the top level.
                    ooCmd = New OleDbCommand(SQLQuery, ValviNixCheck.ForumConfig.Conn)
                    ooRead = ooCmd.ExecuteReader
                    ooRead.Read()
                    OldForumID = ooRead.Item("ForumID")
                    OldParentStr2 = ooRead.Item("ParentStr")
                    OldForumDepth2 = ooRead.Item("ForumDepth")
                    OldClassOrders2 = ooRead.Item("ClassOrders")
                    OldForumOrders2 = ooRead.Item("ForumOrders")
                    OldClassParentID = ooRead.Item("ClassParentID")
                    ooRead.Close()

                    ' Unlike the branch above, the + 1 is added inside the SQL, not computed here.
                    SQLQuery = "Update [ValviNixForum] Set ForumOrders=ForumOrders+" & oldForumChild & " + 1 Where ClassOrders=" & OldClassOrders2 & " And ForumOrders > " & OldForumOrders2
                    ' For example, with the new parent at ForumOrders 4 and a forum with 3
                    ' descendants, rows above 4 shift by 3 + 1 = 4.
                    ooCmd = New OleDbCommand(SQLQuery, ValviNixCheck.ForumConfig.Conn)
                    ooCmd.ExecuteNonQuery()


                    ' The database evaluates OldForumDepth2 + 1 and OldForumOrders2 + 1. For
                    ' example, depth 1 and order 4 give 2 and 5.
                    SQLQuery = "Update [ValviNixForum] Set ParentID=" & ValviNixForum.ParentID & ",ForumDepth=" & OldForumDepth2 & " + 1,ForumOrders=" & OldForumOrders2 & " + 1,ClassOrders=" & OldClassOrders2 & ",ParentStr='" & OldParentStr2 & "|" & OldForumID.ToString & "',ClassParentID=" & OldClassParentID & " Where ForumID=" & ValviNixForum.ForumID
                    ooCmd = New OleDbCommand(SQLQuery, ValviNixCheck.ForumConfig.Conn)
                    ooCmd.ExecuteNonQuery()

                    If oldForumChild > 0 Then
                        For DepthLeft = 1 To oldForumChild
                            ' Descendants of a top-level forum carry its ForumID as ClassParentID,
                            ' so they are found by that key instead of by ParentStr.
                            SQLQuery = "Select Top 1 ForumID,ParentStr,ForumOrders From [ValviNixForum] Where ClassParentID=" & ValviNixForum.ForumID & " And ForumOrders > " & oldForumOrders & " Order By ForumOrders Asc"
                            ooCmd = New OleDbCommand(SQLQuery, ValviNixCheck.ForumConfig.Conn)
                            ooRead = ooCmd.ExecuteReader
                            ooRead.Read()
                            NowForumID = ooRead.Item("ForumID")
                            NowParentStr = ooRead.Item("ParentStr")
                            oldForumOrders = ooRead.Item("ForumOrders")
                            ooRead.Close()

                            ' Example: top-level forum 7 with ParentStr "0", child 9 "0|7", new
                            ' parent 12 "0|4". The child becomes "0|4|12|7".
                            SQLQuery = "Update [ValviNixForum] Set ForumDepth=ForumDepth+" & (CInt(OldForumDepth2) - oldForumDepth) + 1 & ",ForumOrders=" & OldForumOrders2 + 1 + DepthLeft & ",ClassOrders=" & OldClassOrders2 & ",ParentStr='" & OldParentStr2 & "|" & OldForumID.ToString & Replace(NowParentStr, oldParentStr & "|", "|", 1, 1) & "',ClassParentID=" & OldClassParentID & " Where ForumID=" & NowForumID
                            ' Replace with start 1 and count 1 changes only the first match. With
                            ' oldParentStr "0", "0|7" becomes "|7", which is appended after
                            ' "0|4|12". Depth rises by the new parent's depth + 1, e.g. from 1 to
                            ' 3.
                            ooCmd = New OleDbCommand(SQLQuery, ValviNixCheck.ForumConfig.Conn)
                            ooCmd.ExecuteNonQuery()
                        Next
                    End If

                    ' Only additions follow, since a forum that was at the top level had no
                    ' ancestors whose counts would shrink.
                    SQLQuery = "Update [ValviNixForum] Set ForumChild=ForumChild+1+" & oldForumChild & " Where ForumID=" & ValviNixForum.ParentID
                    ooCmd = New OleDbCommand(SQLQuery, ValviNixCheck.ForumConfig.Conn)
                    ooCmd.ExecuteNonQuery()

                    For DepthLeft = 1 To OldForumDepth2
                        SQLQuery = "Select ParentID From [ValviNixForum] Where ForumID=" & ValviNixForum.ParentID
                        ooCmd = New OleDbCommand(SQLQuery, ValviNixCheck.ForumConfig.Conn)
                        ValviNixForum.ParentID = ooCmd.ExecuteScalar

                        SQLQuery = "Update [ValviNixForum] Set ForumChild=ForumChild+1+" & oldForumChild & " where ForumID=" & ValviNixForum.ParentID
                        ooCmd = New OleDbCommand(SQLQuery, ValviNixCheck.ForumConfig.Conn)
                        ooCmd.ExecuteNonQuery()
                    Next
                End If
            End If

            '清空相关缓存
            ValviNixCache = HttpContext.Current.Cache
            ' The jump list, this forum's entry and the last-post entry are refilled right after
            ' their removal. "GetAllForum" is only removed.
            ValviNixCache.Remove("GetAllForum")
            ValviNixCache.Remove("GetAllForumLastPost")
            ValviNixCache.Remove("ValviNixJumpForums")
            Me.ValviNixJumpForum()
            ValviNixCache.Remove("ValviNixSignerForum" & ValviNixForum.ForumID.ToString)
            ' ForumID is unchanged by any move, while ValviNixForum.ParentID may now hold an
            ' ancestor ID, so only ForumID is used for the cache key.
            Me.GetSignerForum(ValviNixForum.ForumID)
            GetAllForumLastPost()

        End If

        ' Every path assigns ooCmd at the first select, so this Dispose runs even when the edit
        ' was refused.
        ooCmd.Dispose()
        ' True means the row existed and the edit was applied, with or without a move.
        Return EditSign

    End Function

    ''' <summary>
    ''' Lists top-level rows in ClassOrders order. ClassParentID is returned because
    ''' ValviNix_SaveClassOrders uses it as the key.
    ''' </summary>
    Public Function ValviNix_GetClassOrders() As Components.ValviNixForumGroups Implements Components.IIxneTroData.ValviNix_GetClassOrders
        Dim ValviNixForum As Components.ValviNixForum
        Dim ValviNixForumGroups As New Components.ValviNixForumGroups
        _SQLQuery += 1
        ' ForumID is not selected. Each item is identified by ClassParentID and listed in
        ' ClassOrders order.
        Dim ooCmd As New OleDbCommand("Select ForumName,ClassParentID,ClassOrders From [ValviNixForum] Where ParentID=0 Order By ClassOrders Asc", ValviNixCheck.ForumConfig.Conn)
        Dim ooRead As OleDbDataReader = ooCmd.ExecuteReader
        While ooRead.Read
            ValviNixForum = New Components.ValviNixForum
            ValviNixForum.ForumName = ooRead.Item("ForumName")
            ValviNixForum.ClassOrders = ooRead.Item("ClassOrders")
            ValviNixForum.ClassParentID = ooRead.Item("ClassParentID")
            ValviNixForumGroups.Add(ValviNixForum)
        End While
        ooRead.Close()
        ooCmd.Dispose()

        Return ValviNixForumGroups
    End Function

    ''' <summary>
    ''' Writes each item's ClassOrders to every row sharing its ClassParentID, so a class moves
    ''' together with all its forums. Always returns True.
    ''' </summary>
    Public Function ValviNix_SaveClassOrders(ByVal ValviNixForumGroups As Components.ValviNixForumGroups) As Boolean Implements Components.IIxneTroData.ValviNix_SaveClassOrders
        _SQLQuery += 1
        Dim ooCmd As OleDbCommand
        Dim i As Integer
        Dim ValviNixForum As Components.ValviNixForum
        Dim ValviNixCache As System.Web.Caching.Cache
        ' The collection must be non-empty. Otherwise ooCmd stays Nothing and the Dispose below
        ' throws NullReferenceException.
        For i = 0 To ValviNixForumGroups.Count - 1
            ValviNixForum = ValviNixForumGroups.Item(i)
            ' Only the last command is disposed after the loop.
            ooCmd = New OleDbCommand("Update [ValviNixForum] Set ClassOrders=" & ValviNixForum.ClassOrders & " Where ClassParentID=" & ValviNixForum.ClassParentID, ValviNixCheck.ForumConfig.Conn)
            ' For example, an item with ClassOrders 2 and ClassParentID 7 sets ClassOrders 2 on
            ' every row of class 7. Nothing here renumbers the other classes.
            ooCmd.ExecuteNonQuery()
        Next
        ooCmd.Dispose()

        '清空相关缓存
        ValviNixCache = HttpContext.Current.Cache
        ValviNixCache.Remove("GetAllForum")
        ValviNixCache.Remove("GetAllForumLastPost")
        ValviNixCache.Remove("ValviNixJumpForums")
        ' The jump list and the last-post entry are rebuilt at once, while "GetAllForum" is only
        ' removed.
        Me.ValviNixJumpForum()
        Me.GetAllForumLastPost()

        Return True
    End Function

    ''' <summary>
    ''' Returns every row of one class in ForumOrders order, which is tree display order. This
    ''' includes the top-level row when its ClassParentID equals its own ForumID, as the move to top
    ''' level sets it.
    ''' </summary>
    Public Function ValviNix_GetForumOrders(ByVal ClassParentID As Integer) As Components.ValviNixForumGroups Implements Components.IIxneTroData.ValviNix_GetForumOrders
        Dim ValviNixForum As Components.ValviNixForum
        Dim ValviNixForumGroups As New Components.ValviNixForumGroups
        _SQLQuery += 1
        ' ClassParentID is concatenated as an Integer. ForumDepth and ForumChild come with each
        ' row, so a caller can indent rows and see how many following rows make up each subtree.
        Dim ooCmd As New OleDbCommand("Select ForumID,ForumName,ForumOrders,ForumDepth,ForumChild,ParentID From [ValviNixForum] Where ClassParentID=" & ClassParentID & " Order By ForumOrders Asc", ValviNixCheck.ForumConfig.Conn)
        Dim ooRead As OleDbDataReader = ooCmd.ExecuteReader
        While ooRead.Read
            ValviNixForum = New Components.ValviNixForum
            ValviNixForum.ForumID = ooRead.Item("ForumID")
            ValviNixForum.ForumName = ooRead.Item("ForumName")
            ValviNixForum.ForumOrders = ooRead.Item("ForumOrders")
            ValviNixForum.ForumDepth = ooRead.Item("ForumDepth")
            ValviNixForum.ForumChild = ooRead.Item("ForumChild")
            ValviNixForum.ParentID = ooRead.Item("ParentID")
            ValviNixForumGroups.Add(ValviNixForum)
        End While
        ooRead.Close()
        ooCmd.Dispose()

        Return ValviNixForumGroups
    End Function

#End Region

End Class
End Namespace
