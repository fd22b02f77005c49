' Carries out one moderation action on a forum topic or one of its posts, then charges or rewards
' the author and records what was done. The topic row is read first; it gives the title, the
' author, the name of the table holding its posts and its pin state. A post-level request then
' reads that post, and its title and author replace the topic's. The Action string picks the
' database changes. Afterwards Update_User_Point, InsertLog and, if asked, ValviNixSendSms run for
' every found target. Pinning keeps the topic's IsTop, each forum's AreaTopList and the site-wide
' TopTopicList in step, and drops and reloads their cached copies after each write.
Imports System
Imports System.Web
Imports System.Web.Mail
Imports System.Web.UI
Imports System.Data
Imports System.Data.OleDb
Imports System.Text.RegularExpressions
Imports IxneTro.Components
Imports System.Web.Caching
Imports System.Security.Cryptography
Imports System.Text
Namespace Data
	Partial Public Class IxneTroData
		Implements IIxneTroData
        ''' <summary>
        ''' Every command runs on the shared ValviNixCheck.ForumConfig.Conn, and nothing here opens
        ''' or closes it, so it must already be open when this is called. The only Return gives
        ''' True, so a caller can't tell from the result whether the topic or post was found or
        ''' whether anything changed.
        ''' </summary>
        Public Function ValviNixPostings(ByVal ValviNixPosting As IxneTro.Components.ValviNixPostings) As Boolean Implements IIxneTroData.ValviNixPostings
            ' ActionName stays Nothing for actions that never set it. PostExpression holds the
            ' post table's name once the topic is read. PostContent is set only when a post row is
            ' read.
            Dim ActionName, PostExpression, PostContent As String
            Dim IsFind As Boolean = False
            Dim nLog As New IxneTro.Components.ValviNixLog
            nLog.Author = ValviNixPosting.Operater
            nLog.PostID = ValviNixPosting.PostID
            nLog.ForumID = ValviNixPosting.ForumID
            nLog.OObject = ValviNixPosting.UserName
            ' Holds the topic's IsTop value. The TopTopic branch reads it, treating 1 as pinned in
            ' its own forum, 2 as pinned in listed forums and 3 as pinned site-wide. It also sets
            ' it to 0 after each unpin step so that later steps skip.
            Dim PostTopState As Byte
            ' ByStr ends the log text and, without its label, the message body. For example,
            ' UserMoney 5 and UserExperience -2 give the labelled form with 5 and -2 joined in.
            ' When both amounts are 0 the default sentence is kept.
            Dim ByStr As String = "没有对用户进行分值操作"
            If ValviNixPosting.UserMoney <> 0 Or ValviNixPosting.UserExperience <> 0 Then
                ByStr = "用户操作：金钱" & ValviNixPosting.UserMoney & "，经验" & ValviNixPosting.UserExperience
            End If
            ' ForumID and TopicID must match the same row. A topic asked for under the wrong forum
            ' is not found, so no action, point change, log or message happens.
            Dim SqlString As String = "Select Title,TopicAuthor,PostTable,IsTop From [ValviNixTopic] Where ForumID=" & ValviNixPosting.ForumID & " And TopicID=" & ValviNixPosting.TopicID
            Dim Comm As New OleDbCommand(SqlString, ValviNixCheck.ForumConfig.Conn)
            ' Columns are read by position, so the order in the Select list must match the
            ' GetString and GetByte calls below. GetByte means IsTop is read as a single byte.
            Dim Read As OleDbDataReader = Comm.ExecuteReader()
            Dim TopicTitle, TopicAuthor As String
            Dim PostTime As DateTime
            If Read.Read() Then
                IsFind = True
                TopicTitle = Read.GetString(0)
                TopicAuthor = Read.GetString(1)
                PostExpression = Read.GetString(2)
                PostTopState = Read.GetByte(3)
            Else
                IsFind = False
            End If
            ' The reader is closed before the connection gets another command. An OleDbConnection
            ' can't run a new command while a reader is still open on it.
            Read.Close()
            ' IsFind is overwritten here, so for a post-level action on a found topic the post
            ' lookup decides whether anything happens. The table name comes from the PostTable
            ' column read above.
            If ValviNixPosting.PostID > 0 And IsFind Then
                ' ForumID is filtered here too, so a PostID from another forum finds nothing and
                ' turns IsFind False.
                SqlString = "Select Topic,PostAuthor,PublicTime,Expression,Content From [" & PostExpression & "] Where ForumID=" & ValviNixPosting.ForumID & " And PostID=" & ValviNixPosting.PostID
                Comm = New OleDbCommand(SqlString, ValviNixCheck.ForumConfig.Conn)
                Read = Comm.ExecuteReader()
                If Read.Read() Then
                    IsFind = True
                    ' A post whose Topic is null, empty or a single space takes its title from the
                    ' first 52 characters of Content, column 4. PostContent is read from the
                    ' Expression column, index 3, and is stored as Expression in ValviNixBest.
                    If Read.IsDBNull(0) Then
                        ' Left takes at most 52 characters. Content shorter than that becomes the
                        ' title whole.
                        TopicTitle = Left(Read.GetString(4), 52)
                    Else
                        If Read.GetString(0) = "" Or Read.GetString(0) = " " Then
                            TopicTitle = Left(Read.GetString(4), 52)
                        Else
                            TopicTitle = Read.GetString(0)
                        End If
                    End If
                    TopicAuthor = Read.GetString(1)
                    ' PostTime is set only on this path. Without a post read it keeps the default
                    ' Date value, which is what IsBest then stores.
                    PostTime = Read.GetDateTime(2)
                    PostContent = Read.GetString(3)
                Else
                    IsFind = False
                End If
                Read.Close()
            End If
            ' Nothing below runs for a missing topic or post. The function still falls through to
            ' Return True.
            If IsFind Then
                ' Only IsBest and UnBest set this. It stays empty for every other action when it
                ' is passed to Update_User_Point.
                Dim MoneyAndExperienceString As String = ""
                ' Action names are matched exactly and are case-sensitive. A name no Case matches
                ' changes nothing in the tables, but the point update, the log and the message
                ' after the Select still run, with ActionName left Nothing.
                Select Case ValviNixPosting.Action
                    Case Is = "TopicMode"
                        '专题化帖子
                        nLog.LogType = 2
                        ActionName = "专题管理"
                        SqlString = "Update [ValviNixTopic] Set TopicMode=? Where ForumID=" & ValviNixPosting.ForumID & " And TopicID=" & ValviNixPosting.TopicID
                        Comm = New OleDbCommand(SqlString, ValviNixCheck.ForumConfig.Conn)
                        ' The name "@TopicMode" does not bind anything. OleDb fills ? placeholders
                        ' by position, so only the order of Add calls matters.
                        Comm.Parameters.Add("@TopicMode", ValviNixPosting.TopicMode)
                        Comm.ExecuteNonQuery()
                    Case Is = "Repair"
                        '修复帖子
                        nLog.LogType = 2
                        ActionName = "修复帖子"
                        Dim Bl As Boolean = False
                        Dim ReplyCount As Integer
                        Dim LastPostDate As DateTime
                        ' An aggregate query without Group By always returns one row, so Bl is
                        ' True whenever the query runs. Max is Null when no post has this RootID,
                        ' which is why the last post time falls back to the current time. The count
                        ' takes in the opening post, so the replies are one fewer.
                        SqlString = "Select Count(*),Max(PublicTime) From [" & PostExpression & "] Where RootID=" & ValviNixPosting.TopicID
                        Comm = New OleDbCommand(SqlString, ValviNixCheck.ForumConfig.Conn)
                        Read = Comm.ExecuteReader()
                        If Read.Read() Then
                            ' For example, a topic with an opening post and three replies counts 4
                            ' rows, which stores 3. When no row has this RootID the count is 0, so
                            ' -1 is stored.
                            ReplyCount = Read.GetInt32(0) - 1
                            If Not Read.IsDBNull(1) Then
                                LastPostDate = Read.GetDateTime(1)
                            Else
                                LastPostDate = Now()
                            End If
                            Bl = True
                        End If
                        Read.Close()
                        If Bl Then
                            ' The date is turned into text by the default Date-to-String
                            ' conversion of the running culture and quoted as a literal. Unlike
                            ' the other topic updates, this one does not filter on ForumID.
                            SqlString = "Update [ValviNixTopic] Set ReplyCount=" & ReplyCount & ",LastPostTime='" & LastPostDate & "' Where TopicID=" & ValviNixPosting.TopicID
                            Comm = New OleDbCommand(SqlString, ValviNixCheck.ForumConfig.Conn)
                            Comm.ExecuteNonQuery()
                        End If
                    Case Is = "LockTopic"
                        '锁定帖子
                        nLog.LogType = 2
                        ActionName = "锁定帖子"
                        SqlString = "Update [ValviNixTopic] Set IsLocked=1 Where ForumID=" & ValviNixPosting.ForumID & " And TopicID=" & ValviNixPosting.TopicID
                        Comm = New OleDbCommand(SqlString, ValviNixCheck.ForumConfig.Conn)
                        Comm.ExecuteNonQuery()
                    Case Is = "UnLockTopic"
                        nLog.LogType = 2
                        '解除锁定
                        ActionName = "解除锁定帖子"
                        SqlString = "Update [ValviNixTopic] Set IsLocked=0 Where ForumID=" & ValviNixPosting.ForumID & " And TopicID=" & ValviNixPosting.TopicID
                        Comm = New OleDbCommand(SqlString, ValviNixCheck.ForumConfig.Conn)
                        Comm.ExecuteNonQuery()
                    Case Is = "UpGrade"
                        '提升主题
                        nLog.LogType = 3
                        ActionName = "提升帖子"
                        ' IsTop=0 in the Where clause leaves pinned topics untouched. They are
                        ' still logged and messaged as bumped.
                        SqlString = "Update [ValviNixTopic] Set LastPostTime=Now() Where ForumID=" & ValviNixPosting.ForumID & " And IsTop=0 And TopicID=" & ValviNixPosting.TopicID
                        Comm = New OleDbCommand(SqlString, ValviNixCheck.ForumConfig.Conn)
                        Comm.ExecuteNonQuery()

                    ' DelTopic and MoveTopic keep the LogType ValviNixLog starts with. CopyPost
                    ' changes nothing in the database here; it only sets the action name.
                    Case Is = "DelTopic"
                        '删除主题
                        ActionName = "删除主题"
                        ' The topic goes with every post under it.
                        Comm = New OleDbCommand("Delete From [" & PostExpression & "] Where RootID=?", ValviNixCheck.ForumConfig.Conn)
                        ' The posts are deleted before the topic row. Both statements match on
                        ' TopicID alone, without ForumID.
                        Comm.Parameters.AddWithValue("?", ValviNixPosting.TopicID)
                        Comm.ExecuteNonQuery()
                        Comm = New OleDbCommand("Delete From [ValviNixTopic] Where TopicID=?", ValviNixCheck.ForumConfig.Conn)
                        Comm.Parameters.AddWithValue("?", ValviNixPosting.TopicID)
                        Comm.ExecuteNonQuery()

                    Case Is = "MoveTopic"
                        '移动主题
                        ActionName = "移动主题"
                        ' TopForumID carries the board chosen in the move form; the topic and its
                        ' posts go there.
                        Comm = New OleDbCommand("Update [ValviNixTopic] Set ForumID=? Where TopicID=?", ValviNixCheck.ForumConfig.Conn)
                        ' CInt needs TopForumID to hold exactly one numeric forum ID. A list such
                        ' as "3,7" or an empty value makes the conversion throw before anything is
                        ' moved.
                        Comm.Parameters.AddWithValue("?", CInt(ValviNixPosting.TopForumID))
                        Comm.Parameters.AddWithValue("?", ValviNixPosting.TopicID)
                        Comm.ExecuteNonQuery()
                        Comm = New OleDbCommand("Update [" & PostExpression & "] Set ForumID=? Where RootID=?", ValviNixCheck.ForumConfig.Conn)
                        Comm.Parameters.AddWithValue("?", CInt(ValviNixPosting.TopForumID))
                        Comm.Parameters.AddWithValue("?", ValviNixPosting.TopicID)
                        Comm.ExecuteNonQuery()
                    Case Is = "TopTopic"
                        '固定主题  
                        ActionName = "固顶操作"
                        ' TopTopic first undoes the topic's current pin in whatever store holds it
                        ' (site-wide list, own forum, or listed forums). It then applies the new
                        ' pin requested by TopTopicList, TopForumID and the Can flags. The undo
                        ' steps run in the order 3, 1, 2, and each one sets PostTopState to 0, so
                        ' at most one of them fires.
                        Dim TForumArray As String()
                        Dim ForumArray As String()
                        Dim tArray As String()
                        Dim SignerTempString As String
                        Dim TopList As String
                        Dim GetTopStr As String
                        Dim ForumCount As Integer
                        Dim SignerCount As Integer
                        Dim TopCount As Integer = 0
                        ' Every character other than a digit or comma is dropped, so "3, 7;x"
                        ' becomes "3,7". Appending "" turns a Nothing TopForumID into an empty
                        ' string first. Only this cleaned list goes inside the In (...) clauses
                        ' below.
                        Dim SafeForumIDs As String = Regex.Replace(ValviNixPosting.TopForumID & "", "[^0-9,]", "")
                        ' This is the ASP.NET application cache. Entries removed from it are
                        ' rebuilt by calling GetDefaultInfo or GetSignerForum straight after.
                        Dim MyWrite As System.Web.Caching.Cache = System.Web.HttpContext.Current.Cache
                        ' GetInfo is read once here and is not refreshed after the site-wide list
                        ' changes. Later code in this branch uses the copy taken now.
                        Dim GetInfo As IxneTro.Components.IxneTro = GetDefaultInfo()
                        ' State 3 with a request that is not site-wide means the topic leaves the
                        ' site-wide list. If the request is site-wide again, state 3 is kept and
                        ' handled further down.
                        If PostTopState = 3 And ValviNixPosting.TopTopicList = False Then
                            SqlString = "Update [ValviNixTopic] Set IsTop=0 Where ForumID=" & ValviNixPosting.ForumID & " And TopicID=" & ValviNixPosting.TopicID
                            Comm = New OleDbCommand(SqlString, ValviNixCheck.ForumConfig.Conn)
                            Comm.ExecuteNonQuery()
                            PostTopState = 0
                            ' Wrapping the list in commas lets IndexOf match whole IDs only. For
                            ' example, topic 9 matches in ",4,9,12," but not in ",19,".
                            GetTopStr = "," & GetInfo.TopTopicList & ","
                            If GetTopStr.IndexOf("," & ValviNixPosting.TopicID.ToString() & ",") > -1 Then
                                tArray = GetTopStr.Split(",")
                                GetTopStr = ""
                                ' The comma wrapping makes Split give an empty first and last
                                ' element, so the loop runs from 1 to Length-2. For example,
                                ' ",4,9,12," splits into "", "4", "9", "12", "", and removing 9
                                ' leaves "4,12".
                                For ForumCount = 1 To tArray.Length - 2
                                    If tArray(ForumCount).Trim = ValviNixPosting.TopicID.ToString() Then

                                    Else
                                        If GetTopStr = "" Then
                                            GetTopStr = tArray(ForumCount)
                                        Else
                                            GetTopStr = GetTopStr & "," & tArray(ForumCount)
                                        End If
                                    End If
                                Next
                                SqlString = "Update [IxneTroInfo] Set TopTopicList='" & GetTopStr & "'"
                                Comm = New OleDbCommand(SqlString, ValviNixCheck.ForumConfig.Conn)
                                Comm.ExecuteNonQuery()
                                ' The cached site info is dropped and reloaded at once, so the
                                ' next reader sees the rewritten TopTopicList.
                                MyWrite.Remove("GetDefaultInfo")
                                GetDefaultInfo()
                            End If

                        End If
                        ' VB's = treats Nothing as equal to "". A Nothing TopForumID therefore
                        ' counts as empty and unpins a state-1 topic.
                        If PostTopState = 1 And ValviNixPosting.TopForumID = "" Then
                            SqlString = "Update [ValviNixTopic] Set IsTop=0 Where TopicID=" & ValviNixPosting.TopicID
                            Comm = New OleDbCommand(SqlString, ValviNixCheck.ForumConfig.Conn)
                            Comm.ExecuteNonQuery()
                            PostTopState = 0
                            ' This reads the forum's AreaTopList through GetSignerForum, which may
                            ' return the cached copy. The list is only rewritten when it isn't
                            ' empty.
                            TopList = GetSignerForum(ValviNixPosting.ForumID).AreaTopList
                            If Not TopList = "" Then
                                If ("," & TopList & ",").IndexOf("," & ValviNixPosting.TopicID & ",") > -1 Then
                                    tArray = TopList.Split(",")
                                    TopList = ""
                                    ' No commas were added around this list before Split, so every
                                    ' element from 0 to Length-1 is checked.
                                    For ForumCount = 0 To tArray.Length - 1
                                        If tArray(ForumCount).Trim = ValviNixPosting.TopicID.ToString() Then

                                        Else
                                            If TopList = "" Then
                                                TopList = tArray(ForumCount)
                                            Else
                                                TopList = TopList & "," & tArray(ForumCount)
                                            End If
                                        End If
                                    Next
                                Else
                                    ' When the ID isn't in the list, the list is written back
                                    ' unchanged. The cache for the forum is still dropped and
                                    ' reloaded.
                                    TopList = TopList
                                End If
                                SqlString = "Update [ValviNixForum] Set AreaTopList='" & TopList & "' Where ForumID=" & ValviNixPosting.ForumID
                                Comm = New OleDbCommand(SqlString, ValviNixCheck.ForumConfig.Conn)
                                Comm.ExecuteNonQuery()
                                ' Each forum's cached entry is keyed by ValviNixSignerForum plus
                                ' the forum ID, for example ValviNixSignerForum7. It is dropped
                                ' after every AreaTopList write.
                                MyWrite.Remove("ValviNixSignerForum" + ValviNixPosting.ForumID.ToString())
                                GetSignerForum(ValviNixPosting.ForumID)
                            End If

                        End If
                        ' State 2 always clears IsTop and strips the topic from forum lists. Every
                        ' forum is stripped when no forums are given or when the request is
                        ' site-wide. Otherwise only the forums outside the new list are stripped,
                        ' so forums that stay listed keep their entry.
                        If PostTopState = 2 Then
                            If ValviNixPosting.TopForumID = "" Then
                                SqlString = "Update [ValviNixTopic] Set IsTop=0 Where TopicID=" & ValviNixPosting.TopicID
                                Comm = New OleDbCommand(SqlString, ValviNixCheck.ForumConfig.Conn)
                                Comm.ExecuteNonQuery()
                                PostTopState = 0
                                Dim FListRead As DataSet = New DataSet()
                                ' Like '%ID%' also matches longer IDs. Topic 5 matches a list such
                                ' as "15,25", so the comma-wrapped check below decides the real
                                ' match, and rows without one are written back unchanged.
                                SqlString = ("Select ForumID,AreaTopList From [ValviNixForum] Where AreaTopList Like '%" + (ValviNixPosting.TopicID.ToString() + "%'"))
                                Dim FAdapter As New OleDbDataAdapter(SqlString, ValviNixCheck.ForumConfig.Conn)
                                FAdapter.Fill(FListRead, "TempForumList")
                                FAdapter.Dispose()
                                For ForumCount = 0 To (FListRead.Tables("TempForumList").Rows.Count - 1)
                                    Dim dr As DataRow = FListRead.Tables("TempForumList").Rows(ForumCount)
                                    If IsDBNull(dr(1)) Then
                                        TopList = ""
                                    ElseIf dr(1) = "" Then
                                        TopList = ""
                                    Else
                                        ' Matching here is exact on whole IDs. The Trim in the
                                        ' loop also removes an entry stored with spaces around it,
                                        ' such as " 5".
                                        If (("," & dr(1) & ",").IndexOf(("," + (ValviNixPosting.TopicID.ToString() + ","))) > -1) Then
                                            ForumArray = CStr(dr(1)).Split(",")
                                            TopList = ""
                                            For SignerCount = 0 To (ForumArray.Length - 1)
                                                SignerTempString = ForumArray(SignerCount).Trim()
                                                If SignerTempString = ValviNixPosting.TopicID.ToString() Then
                                                Else
                                                    If (TopList = "") Then
                                                        TopList = ForumArray(SignerCount)
                                                    Else
                                                        TopList = (TopList + ("," + ForumArray(SignerCount)))
                                                    End If
                                                End If
                                            Next
                                        Else
                                            ' This row matched the Like pattern only through a
                                            ' longer ID. Its list is kept as read, although it is
                                            ' still rewritten and its cache reloaded.
                                            TopList = CStr(dr(1))
                                        End If
                                    End If
                                    SqlString = "Update [ValviNixForum] Set AreaTopList='" & TopList & "' Where ForumID=" & dr(0)
                                    Comm = New OleDbCommand(SqlString, ValviNixCheck.ForumConfig.Conn)
                                    Comm.ExecuteNonQuery()
                                    MyWrite.Remove("ValviNixSignerForum" & dr(0))
                                    GetSignerForum(dr(0))
                                Next
                                FListRead.Clear()
                                FListRead.Dispose()
                            Else
                                ' Moving to the site-wide pin takes the topic out of every forum
                                ' list first. The site-wide entry is then added further down,
                                ' provided CanZTopTopic is set.
                                If (ValviNixPosting.TopTopicList = True) Then
                                    SqlString = "Update [ValviNixTopic] Set IsTop=0 Where TopicID=" & ValviNixPosting.TopicID
                                    Comm = New OleDbCommand(SqlString, ValviNixCheck.ForumConfig.Conn)
                                    Comm.ExecuteNonQuery()
                                    PostTopState = 0
                                    Dim FListRead As DataSet = New DataSet()
                                    SqlString = ("Select ForumID,AreaTopList From [ValviNixForum] Where AreaTopList Like '%" + (ValviNixPosting.TopicID.ToString() + "%'"))
                                    Dim FAdapter As New OleDbDataAdapter(SqlString, ValviNixCheck.ForumConfig.Conn)
                                    FAdapter.Fill(FListRead, "TempForumList")
                                    FAdapter.Dispose()
                                    For ForumCount = 0 To (FListRead.Tables("TempForumList").Rows.Count - 1)
                                        Dim dr As DataRow = FListRead.Tables("TempForumList").Rows(ForumCount)
                                        If IsDBNull(dr(1)) Then
                                            TopList = ""
                                        ElseIf dr(1) = "" Then
                                            TopList = ""
                                        Else
                                            If (("," & dr(1) & ",").IndexOf(("," + (ValviNixPosting.TopicID.ToString() + ","))) > -1) Then
                                                ForumArray = dr(1).Split(",")
                                                TopList = ""
                                                For SignerCount = 0 To (ForumArray.Length - 1)
                                                    SignerTempString = ForumArray(SignerCount).Trim()
                                                    If SignerTempString = ValviNixPosting.TopicID.ToString() Then
                                                    Else
                                                        If (TopList = "") Then
                                                            TopList = ForumArray(SignerCount)
                                                        Else
                                                            TopList = (TopList + ("," + ForumArray(SignerCount)))
                                                        End If
                                                    End If
                                                Next
                                            Else
                                                TopList = CStr(dr(1))
                                            End If
                                        End If
                                        SqlString = "Update [ValviNixForum] Set AreaTopList='" & TopList & "' Where ForumID=" & dr(0)
                                        Comm = New OleDbCommand(SqlString, ValviNixCheck.ForumConfig.Conn)
                                        Comm.ExecuteNonQuery()
                                        MyWrite.Remove("ValviNixSignerForum" & dr(0))
                                        GetSignerForum(dr(0))
                                    Next
                                    FListRead.Clear()
                                    FListRead.Dispose()
                                Else
                                    ' In this branch the new pin goes to the forums in TopForumID.
                                    ' Here IsTop is cleared and the topic is stripped only from
                                    ' forums that aren't in that list.
                                    SqlString = "Update [ValviNixTopic] Set IsTop=0 Where TopicID=" & ValviNixPosting.TopicID
                                    Comm = New OleDbCommand(SqlString, ValviNixCheck.ForumConfig.Conn)
                                    Comm.ExecuteNonQuery()
                                    PostTopState = 0
                                    Dim FListRead As DataSet = New DataSet()
                                    ' The In list comes from SafeForumIDs. Forums named in the
                                    ' request keep any entry they already hold, and the add step
                                    ' below reuses it.
                                    SqlString = ("Select ForumID,AreaTopList From [ValviNixForum] Where (Not ForumID In (" + (SafeForumIDs + (")) And AreaTopList Like '%" + (ValviNixPosting.TopicID.ToString() + "%'"))))
                                    Dim FAdapter As New OleDbDataAdapter(SqlString, ValviNixCheck.ForumConfig.Conn)
                                    FAdapter.Fill(FListRead, "TempForumList")
                                    FAdapter.Dispose()
                                    For ForumCount = 0 To (FListRead.Tables("TempForumList").Rows.Count - 1)
                                        Dim dr As DataRow = FListRead.Tables("TempForumList").Rows(ForumCount)
                                        If IsDBNull(dr(1)) Then
                                            TopList = ""
                                        ElseIf dr(1) = "" Then
                                            TopList = ""
                                        Else
                                            If (("," & dr(1) & ",").IndexOf(("," + (ValviNixPosting.TopicID.ToString() + ","))) > -1) Then
                                                tArray = dr(1).Split(",")
                                                TopList = ""
                                                For SignerCount = 0 To (tArray.Length - 1)
                                                    SignerTempString = tArray(SignerCount).Trim()
                                                    If SignerTempString = ValviNixPosting.TopicID.ToString() Then
                                                    Else
                                                        If (TopList = "") Then
                                                            TopList = tArray(SignerCount)
                                                        Else
                                                            TopList = (TopList + ("," + tArray(SignerCount)))
                                                        End If
                                                    End If
                                                Next
                                            Else
                                                TopList = CStr(dr(1))
                                            End If
                                        End If
                                        SqlString = "Update [ValviNixForum] Set AreaTopList='" & TopList & "' Where ForumID=" & dr(0)
                                        Comm = New OleDbCommand(SqlString, ValviNixCheck.ForumConfig.Conn)
                                        Comm.ExecuteNonQuery()
                                        MyWrite.Remove("ValviNixSignerForum" & dr(0))
                                        GetSignerForum(dr(0))
                                    Next
                                    FListRead.Clear()
                                    FListRead.Dispose()
                                    ' This uses the raw TopForumID, not SafeForumIDs, so CInt of
                                    ' its first element must succeed.
                                    TForumArray = ValviNixPosting.TopForumID.Split(",")
                                    ' When the only listed forum is the topic's own, its list kept
                                    ' the ID. The later single-forum step sets IsTop=1 only when
                                    ' it appends the ID, which it won't do here, so IsTop=1 is set
                                    ' at this point.
                                    If (TForumArray.Length = 1 And CInt(TForumArray(0)) = ValviNixPosting.ForumID) Then
                                        SqlString = "Update [ValviNixTopic] Set IsTop=1 Where ForumID=" & ValviNixPosting.ForumID & " And TopicID=" & ValviNixPosting.TopicID
                                        Comm = New OleDbCommand(SqlString, ValviNixCheck.ForumConfig.Conn)
                                        Comm.ExecuteNonQuery()
                                        MyWrite.Remove("ValviNixSignerForum" + ValviNixPosting.ForumID.ToString())
                                        GetSignerForum(ValviNixPosting.ForumID)
                                    End If
                                End If
                            End If
                        End If
                        ' The site-wide pin needs both the request flag and CanZTopTopic. If
                        ' CanZTopTopic is False the request falls to the forum-list branch
                        ' instead.
                        If ValviNixPosting.TopTopicList = True And ValviNixPosting.CanZTopTopic Then
                            SqlString = "Update [ValviNixTopic] Set IsTop=3 Where TopicID=" & ValviNixPosting.TopicID
                            Comm = New OleDbCommand(SqlString, ValviNixCheck.ForumConfig.Conn)
                            Comm.ExecuteNonQuery()
                            ' IsTop=3 is written even when the ID is already in the site-wide
                            ' list. Only the list and cache writes are skipped in that case.
                            Dim TTopicList As String = GetInfo.TopTopicList
                            If ("," + GetInfo.TopTopicList + ",").IndexOf(("," + (ValviNixPosting.TopicID.ToString() + ","))) < 0 Then
                                If TTopicList = "" Then
                                    TTopicList = ValviNixPosting.TopicID.ToString()
                                Else
                                    TTopicList = TTopicList & "," & ValviNixPosting.TopicID.ToString()
                                End If
                                SqlString = "Update [IxneTroInfo] Set TopTopicList='" & TTopicList & "'"
                                Comm = New OleDbCommand(SqlString, ValviNixCheck.ForumConfig.Conn)
                                Comm.ExecuteNonQuery()
                                MyWrite.Remove("GetDefaultInfo")
                                GetDefaultInfo()
                            End If
                        Else
                            ' An empty TopForumID with no site-wide pin leaves the topic unpinned
                            ' after the undo steps, which is how unpinning is requested.
                            If Not ValviNixPosting.TopForumID = "" Then

                                TForumArray = ValviNixPosting.TopForumID.Split(",")
                                ForumCount = 0
                                ' The single-forum path needs the one listed ID to be the topic's
                                ' own forum and needs CanTopTopic. Any other list, or missing
                                ' permission, takes the multi-forum path below. VB's And evaluates
                                ' every operand, so CInt runs even when the length test fails.
                                If (TForumArray.Length = 1 And CInt(TForumArray(0)) = ValviNixPosting.ForumID And ValviNixPosting.CanTopTopic) Then
                                    SignerTempString = GetSignerForum(ValviNixPosting.ForumID).AreaTopList
                                    If SignerTempString = "" Then
                                        SignerTempString = ValviNixPosting.TopicID.ToString()
                                        ForumCount += 1
                                    Else
                                        If ("," + (SignerTempString + ",")).IndexOf("," + ValviNixPosting.TopicID.ToString() + ",") > -1 Then
                                            SignerTempString = SignerTempString
                                        Else
                                            SignerTempString = (SignerTempString + ("," + ValviNixPosting.TopicID.ToString()))
                                            ForumCount += 1
                                        End If
                                    End If
                                    SqlString = "Update [ValviNixForum] Set AreaTopList='" & SignerTempString & "' Where ForumID=" & ValviNixPosting.ForumID
                                    Comm = New OleDbCommand(SqlString, ValviNixCheck.ForumConfig.Conn)
                                    Comm.ExecuteNonQuery()
                                    SignerTempString = ""
                                    MyWrite.Remove("ValviNixSignerForum" + ValviNixPosting.ForumID.ToString())
                                    GetSignerForum(ValviNixPosting.ForumID)
                                    ' ForumCount counts only a fresh append. For example, list "4"
                                    ' and topic 9 gives "4,9" and count 1, so IsTop=1 is set; a
                                    ' list already holding 9 leaves IsTop untouched.
                                    If ForumCount > 0 Then
                                        SqlString = "Update [ValviNixTopic] Set IsTop=1 Where ForumID=" & ValviNixPosting.ForumID & " And TopicID=" & ValviNixPosting.TopicID
                                        Comm = New OleDbCommand(SqlString, ValviNixCheck.ForumConfig.Conn)
                                        Comm.ExecuteNonQuery()
                                    End If
                                Else
                                    ' Only forum IDs that exist in ValviNixForum come back, so
                                    ' unknown IDs in the request are ignored.
                                    SqlString = "Select ForumID,AreaTopList From [ValviNixForum] Where ForumID In (" & SafeForumIDs & ")"
                                    Dim MyDataSet As DataSet = New DataSet()
                                    Dim MyAdapter As OleDbDataAdapter = New OleDbDataAdapter(SqlString, ValviNixCheck.ForumConfig.Conn)
                                    MyAdapter.Fill(MyDataSet, "TempForumList")
                                    MyAdapter.Dispose()
                                    Dim MyDataRow As DataRow
                                    For ForumCount = 0 To (MyDataSet.Tables("TempForumList").Rows.Count - 1)
                                        MyDataRow = MyDataSet.Tables("TempForumList").Rows(ForumCount)
                                        ' With CanQTopTopic the topic is added to every listed
                                        ' forum. Without it, only the row for the topic's own
                                        ' forum is written, and only if CanTopTopic is set; all
                                        ' other listed forums are skipped.
                                        If ValviNixPosting.CanQTopTopic Then
                                            If IsDBNull(MyDataRow(1)) Then
                                                SignerTempString = ValviNixPosting.TopicID.ToString()
                                                TopCount += 1
                                            ElseIf MyDataRow(1) = "" Then
                                                SignerTempString = ValviNixPosting.TopicID.ToString()
                                                TopCount += 1
                                            Else
                                                ' A forum that already lists the topic still counts
                                                ' toward TopCount. Its unchanged list is written
                                                ' back.
                                                If ("," & (CStr(MyDataRow(1)) & ",")).IndexOf("," & ValviNixPosting.TopicID.ToString() & ",") > -1 Then
                                                    SignerTempString = MyDataRow(1)
                                                    TopCount += 1
                                                Else
                                                    SignerTempString = (MyDataRow(1) & ("," & ValviNixPosting.TopicID.ToString()))
                                                    TopCount += 1
                                                End If
                                            End If
                                            SqlString = "Update [ValviNixForum] Set AreaTopList='" & SignerTempString & "' Where ForumID=" & MyDataRow(0)
                                            Comm = New OleDbCommand(SqlString, ValviNixCheck.ForumConfig.Conn)
                                            Comm.ExecuteNonQuery()
                                            MyWrite.Remove("ValviNixSignerForum" & MyDataRow(0))
                                            GetSignerForum(MyDataRow(0))
                                        ElseIf (MyDataRow(0) = ValviNixPosting.ForumID And ValviNixPosting.CanTopTopic) Then
                                            If IsDBNull(MyDataRow(1)) Then
                                                SignerTempString = ValviNixPosting.TopicID.ToString()
                                                TopCount += 1
                                            ElseIf MyDataRow(1) = "" Then
                                                SignerTempString = ValviNixPosting.TopicID.ToString()
                                                TopCount += 1
                                            Else
                                                If ("," & (CStr(MyDataRow(1)) & ",")).IndexOf("," & ValviNixPosting.TopicID.ToString() & ",") > -1 Then
                                                    SignerTempString = MyDataRow(1)
                                                    TopCount += 1
                                                Else
                                                    SignerTempString = (MyDataRow(1) & ("," & ValviNixPosting.TopicID.ToString()))
                                                    TopCount += 1
                                                End If
                                            End If
                                            SqlString = "Update [ValviNixForum] Set AreaTopList='" & SignerTempString & "' Where ForumID=" & MyDataRow(0)
                                            Comm = New OleDbCommand(SqlString, ValviNixCheck.ForumConfig.Conn)
                                            Comm.ExecuteNonQuery()
                                            MyWrite.Remove("ValviNixSignerForum" & MyDataRow(0))
                                            GetSignerForum(MyDataRow(0))
                                        End If
                                        SignerTempString = ""
                                    Next
                                    ' If no listed forum ID exists in ValviNixForum, TopCount
                                    ' stays 0 and IsTop is left as the undo steps above set it.
                                    ' CanQTopTopic gives 2 even when only one forum was written.
                                    If TopCount > 0 And ValviNixPosting.CanQTopTopic Then
                                        SqlString = "Update [ValviNixTopic] Set IsTop=2 Where TopicID=" & ValviNixPosting.TopicID
                                        Comm = New OleDbCommand(SqlString, ValviNixCheck.ForumConfig.Conn)
                                        Comm.ExecuteNonQuery()
                                    ElseIf TopCount > 0 And ValviNixPosting.CanTopTopic Then
                                        SqlString = "Update [ValviNixTopic] Set IsTop=1 Where TopicID=" & ValviNixPosting.TopicID
                                        Comm = New OleDbCommand(SqlString, ValviNixCheck.ForumConfig.Conn)
                                        Comm.ExecuteNonQuery()
                                    End If
                                End If
                            End If
                        End If
                        ' Whatever branch ran, a pin action is logged with type 2.
                        GetInfo = Nothing
                        nLog.LogType = 2
                    ' AwardTopic and Punish change no table here. Any money or experience goes
                    ' through Update_User_Point below. AwardTopic leaves ActionName Nothing, which
                    ' concatenates as an empty string, so its log and message text start at the
                    ' title.
                    Case Is = "AwardTopic"
                        '奖励帖子
                        nLog.LogType = 4
                    Case Is = "Punish"
                        '奖励用户
                        ActionName = "奖励用户"
                        nLog.LogType = 4
                    ' This case changes nothing in the tables. Points, the log and the optional
                    ' message still follow as for every other action.
                    Case Is = "CopyPost"
                        '复制到收藏夹
                        ActionName = "复制帖子"
                    Case Is = "SingerLock"
                        '单帖屏蔽
                        nLog.LogType = 2
                        ActionName = "单帖屏蔽"
                        ' Post-level hiding uses IsLocked=2 in the post table, which is separate
                        ' from the topic-level IsLocked=1 in ValviNixTopic.
                        Comm = New OleDbCommand("Update [" & PostExpression & "] Set IsLocked=2 Where ForumID=" & ValviNixPosting.ForumID & " And PostID=" & ValviNixPosting.PostID, ValviNixCheck.ForumConfig.Conn)
                        Comm.ExecuteNonQuery()
                    Case Is = "NoSingerLock"
                        '解除单帖屏蔽
                        nLog.LogType = 2
                        ActionName = "解除单帖屏蔽"
                        Comm = New OleDbCommand("Update [" & PostExpression & "] Set IsLocked=0 Where ForumID=" & ValviNixPosting.ForumID & " And PostID=" & ValviNixPosting.PostID, ValviNixCheck.ForumConfig.Conn)
                        Comm.ExecuteNonQuery()
                    Case Is = "IsBest"
                        '精华帖子
                        ActionName = "精华帖子"
                        Comm = New OleDbCommand("Update [" & PostExpression & "] Set IsBest=1 Where ForumID=" & ValviNixPosting.ForumID & " And PostID=" & ValviNixPosting.PostID, ValviNixCheck.ForumConfig.Conn)
                        Comm.ExecuteNonQuery()
                        SqlString = "Update [ValviNixTopic] Set IsBest=1 Where ForumID=" & ValviNixPosting.ForumID & " And TopicID=" & ValviNixPosting.TopicID
                        Comm = New OleDbCommand(SqlString, ValviNixCheck.ForumConfig.Conn)
                        Comm.ExecuteNonQuery()
                        SqlString = "Insert Into [ValviNixBest] (PostID,RootID,ForumID,Title,Author,PublicTime,Expression) Values (" & ValviNixPosting.PostID & "," & ValviNixPosting.TopicID & "," & ValviNixPosting.ForumID & ",?,?,?,?)"
                        Comm = New OleDbCommand(SqlString, ValviNixCheck.ForumConfig.Conn)
                        Comm.Parameters.Add("@Title", OleDbType.VarWChar).Value = TopicTitle & ""
                        Comm.Parameters.Add("@Author", OleDbType.VarWChar).Value = TopicAuthor & ""
                        ' The time is stored as text produced by CStr under the running culture.
                        ' Without a post read, this is the default Date value.
                        Comm.Parameters.Add("@PublicTime", OleDbType.VarWChar).Value = CStr(PostTime)
                        Comm.Parameters.Add("@Expression", OleDbType.VarWChar).Value = PostContent & ""
                        Comm.ExecuteNonQuery()
                        ' Nothing checks whether the post is already featured. Repeating the
                        ' action inserts another ValviNixBest row and adds 1 again.
                        MoneyAndExperienceString = ",UserBestTopic=UserBestTopic+1"
                        nLog.LogType = 2
                    Case Is = "UnBest"
                        '解除精华
                        ActionName = "解除精华"
                        ' The post's flag is cleared before the check below, so that check no
                        ' longer sees this post. If the order were swapped, the post would count
                        ' itself and the topic would keep IsBest=1.
                        Comm = New OleDbCommand("Update [" & PostExpression & "] Set IsBest=0 Where ForumID=" & ValviNixPosting.ForumID & " And PostID=" & ValviNixPosting.PostID, ValviNixCheck.ForumConfig.Conn)
                        Comm.ExecuteNonQuery()
                        Comm = New OleDbCommand("Select Top 1 IsBest From [" & PostExpression & "] Where ForumID=" & ValviNixPosting.ForumID & " And RootID=" & ValviNixPosting.TopicID & " And IsBest=1", ValviNixCheck.ForumConfig.Conn)
                        ' ExecuteScalar gives Nothing when the topic has no featured rows, and
                        ' CBool(Nothing) is False, so in that case the topic flag is cleared too.
                        ' Otherwise the topic stays featured while any of its rows still
                        ' has IsBest set.
                        If Not CBool(Comm.ExecuteScalar()) Then
                            SqlString = "Update [ValviNixTopic] Set IsBest=0 Where ForumID=" & ValviNixPosting.ForumID & " And TopicID=" & ValviNixPosting.TopicID
                            Comm = New OleDbCommand(SqlString, ValviNixCheck.ForumConfig.Conn)
                            Comm.ExecuteNonQuery()
                        End If
                        Comm = New OleDbCommand("Delete From [ValviNixBest] Where PostID=" & ValviNixPosting.PostID, ValviNixCheck.ForumConfig.Conn)
                        Comm.ExecuteNonQuery()
                        MoneyAndExperienceString = ",UserBestTopic=UserBestTopic-1"
                    ' An empty Action only names the log entry as removing a reply. Nothing is
                    ' deleted here, though points, the log and the message still run.
                    Case Is = ""
                        ActionName = "删除跟帖"

                End Select
                ' The amounts go to TopicAuthor, which is the post's author for post-level
                ' actions. They are applied once per call, even when both are 0, along with any
                ' IsBest or UnBest fragment.
                Update_User_Point(ValviNixCheck.ForumConfig.Conn, ValviNixPosting.UserMoney, ValviNixPosting.UserExperience, TopicAuthor, MoneyAndExperienceString)
                ' The title and the reason are HTML-encoded before going into the log. ActionName
                ' and ByStr are inserted as they are.
                nLog.Content = ActionName & "《" & System.Web.HttpContext.Current.Server.HtmlEncode(TopicTitle) & "》，原因：" & System.Web.HttpContext.Current.Server.HtmlEncode(ValviNixPosting.SucMsg) & "，" & ByStr

                ' This replaces the UserName set at the start, so the log names the author read
                ' from the database rather than the name passed in.
                nLog.OObject = TopicAuthor
                InsertLog(ValviNixCheck.ForumConfig.Conn, nLog)
                ' The message goes from the operator to the author. Title and reason are placed
                ' into the forum link markup without encoding. Replace removes the leading labels
                ' from SucMsg and ByStr, so only the reason and the figures remain.
                If ValviNixPosting.SendSms Then
                    Dim ValviNixSms As New IxneTro.Components.ValviNixSms
                    ValviNixSms.Author = ValviNixPosting.Operater
                    ValviNixSms.Incept = TopicAuthor
                    ValviNixSms.SmsTitle = "系统消息"
                    ValviNixSms.IsSend = True
                    ValviNixSms.IsRead = False
                    ValviNixSms.SmsContent = "您发表的帖子《[url=ValviNixShowPost.aspx?ForumID=" & ValviNixPosting.ForumID & "&TopicID=" & ValviNixPosting.TopicID & "]" & TopicTitle & "[/url]》因" & Replace(ValviNixPosting.SucMsg, "原因：", "") & "而被" & ActionName & "，且进行了" & Replace(ByStr, "用户操作：", "") & "的操作"
                    ValviNixSendSms(ValviNixSms)
                End If
            End If
            ' True is returned whether or not the topic or post was found.
            Return True
        End Function

	End Class
End Namespace
