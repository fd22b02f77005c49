' Declares the data operations of a forum: reading and writing forums, topics, posts, users, short
' messages, friends and uploads; an admin block for settings, links, logs, menus, quick launches
' and counts; and a block for forum masters. Reads return entity or collection types, and a few
' return a plain String or an ArrayList. Writes return a Boolean, a numeric code or a
' ValviNixGoto, and a few are Subs with no result. The interface holds no state of its own. Any
' order needed between calls comes from the implementing class.
Imports IxneTro.Components
Imports IxneTro.Components.Admin
Namespace Components
''' <summary>
''' This is the data-access contract that IxneTroData implements. Each member there needs an
''' Implements clause with exactly this signature, so any change here must be made there too.
''' </summary>
Public Interface IIxneTroData
    Function GetDefaultInfo() As IxneTro
    ''' <summary>
    ''' The two GetAllForum overloads differ only by the NomalPath argument, so passing a String
    ''' selects the one-argument version.
    ''' </summary>
    Function GetAllForum(ByVal NomalPath As String) As ValviNixForumGroups '首页论坛列表
    Function GetAllForum() As ValviNixForumGroups '首页论坛列表
    ''' <summary>
    ''' The returned forum's ForumMaster holds moderator names joined by "|$".
    ''' ValviNix_ForumMasterDel splits it and writes it back in that same form.
    ''' </summary>
    Function GetSignerForum(ByVal ForumID As Integer) As ValviNixForum
    Function GetAllForumLastPost() As ValviNixForumGroups
    ''' <summary>
    ''' Several list methods page with CurrentPage followed by PageSize, both Integers. A caller
    ''' must follow each signature's order.
    ''' </summary>
    Function ValviNixTopicList(ByVal ForumID As Integer, ByVal CurrentPage As Integer, ByVal PageSize As Integer, ByVal StatePicPath As String, ByVal HotsReply As Integer, ByVal TopicMode As Byte, ByVal TopListStr As String) As ValviNixTopicGroups
    Function ValviNixShowPostList(ByVal ForumID As Integer, ByVal TopicID As Integer, ByVal ReplyID As Integer, ByVal PostTable As String, ByVal CurrentPage As Integer, ByVal PageSize As Integer, ByVal Forum_Setting As String, ByVal SkinType As Byte, ByVal ValviNixUser As ValviNixUser) As ValviNixShowPostGroups
    Function ValviNixGetSingerTopic(ByVal TopicID As Integer) As ValviNixTopicList
    Function ValviNixJumpForum() As ValviNixJumpForums
    Function ValviNixForumNav(ByVal ForumID As Integer) As ValviNixForumNavs
    Function ValviNixGetForumSkin(ByVal SkinID As Integer) As ValviNixForumSkin
    Function ValviNixForumSkinList() As String
    Function ValviNixGetUser(ByVal UserID As Integer, ByVal UserName As String, ByVal UserPassword As String, ByVal UserHidden As Integer, ByVal ForumID As Integer, ByVal Default_Setting37 As Integer, ByVal ReLoad As Boolean) As ValviNixUser
    Function ValviNixOnline(ByVal ValviNixUserOnline As ValviNixOnline, ByVal MaxOnline As Integer, ByVal Default_Setting37 As Integer) As ValviNixOnlines
    Function ValviNixOnlines(ByVal ForumID As Integer) As ValviNixOnlines
    Function ValviNixUserIsOnline(ByVal UserName As String, ByVal ForumID As Integer) As Boolean
    Function ValviNixLockIP(ByVal SIP As String) As Boolean
    Function ValviNixUserLogin(ByVal ValviNixUser As ValviNixUser, ByVal LoginType As Byte) As Integer
    Function ValviNixChkUserVoid(ByVal UserName As String, ByVal UserEmail As String, ByVal ChkType As Byte) As Boolean
    Function ValviNixNewUser(ByVal ValviNixUser As ValviNixUser) As Integer
    Function ValviNixSendSms(ByVal ValviNixSms As ValviNixSms) As Boolean
    Function ValviNixSaveDefaultInfo(ByVal ValviNixDefaultInfo As ValviNixDefaultInfo, ByVal ValviNixBaseInfo As ValviNixBaseInfo) As Boolean
    ''' <summary>
    ''' This is a Sub, so a caller cannot check whether the log write succeeded. LogType is an
    ''' Integer here, while ValviNix_GetLog and ValviNix_DelLogs take it as a Byte. A value written
    ''' above 255 therefore cannot be passed back to them.
    ''' </summary>
    Sub ValviNixInsertIntoLog(ByVal PostID As Integer, ByVal ForumID As Integer, ByVal Content As String, ByVal LogType As Integer, ByVal UserName As String, ByVal OObject As String)
#Region " 后台操作 "
    Function ValviNix_Login(ByVal ValviNixAdmin As ValviNixAdmin) As Boolean
    Function ValviNix_QuickLaunch(ByVal UserName As String) As ValviNixQuickLanuchs
    Function ValviNixBaseInfo() As ValviNixBaseInfo
    Function ValviNixChkMaster(ByVal MenuUrl As String) As Boolean
    Function ValviNix_Ads(ByVal IsDefault As Boolean, ByVal SaveForums As String, ByVal Default_Ads As String) As Boolean
    Function ValviNix_BardWords(ByVal BardWords As String, ByVal RegWords As String) As Boolean
    Function ValviNix_AddUserClass(ByVal UserClass As UserClass) As Boolean
    Function ValviNix_EditUserClass(ByVal UserClass As UserClass) As Boolean
    Function ValviNix_DelUserClass(ByVal UserClassID As Integer) As Boolean
    Function ValviNix_UserClasses() As UserClasses
    Function ValviNix_GetSingerUserClass(ByVal UserClassID As Integer) As UserClass
    Function ValviNix_AddLink(ByVal ValviNixLink As ValviNixLink) As Boolean
    Function ValviNix_EditLink(ByVal ValviNixLink As ValviNixLink) As Boolean
    ''' <summary>
    ''' This overload takes the whole ValviNixLinks collection instead of a single ValviNixLink.
    ''' </summary>
    Function ValviNix_EditLink(ByVal ValviNixLinks As ValviNixLinks) As Boolean
    Function ValviNix_DelLink(ByVal LinkID As Integer) As Boolean
    Function ValviNix_Links() As ValviNixLinks
    Function ValviNix_GetSingerLink(ByVal LinkID As Integer) As ValviNixLink
    ''' <summary>
    ''' Unlike ValviNixTopicList, PageSize comes before CurrentPage here. Both are Integers, so a
    ''' swapped positional call still compiles and pages wrongly.
    ''' </summary>
    Function ValviNix_GetLog(ByVal LogType As Byte, ByVal PageSize As Integer, ByVal CurrentPage As Integer) As ValviNixLogs
    ''' <summary>
    ''' The DelLogs overloads are chosen by argument type. A Byte variable holding 2 deletes by
    ''' LogType. The String "2" goes to this LogID overload instead.
    ''' </summary>
    Function ValviNix_DelLogs(ByVal LogID As String) As Boolean
    Function ValviNix_DelLogs(ByVal LogType As Byte) As Boolean
    Function ValviNix_AddForum(ByVal ValviNixForum As ValviNixForum) As Boolean
    Function ValviNix_EditForum(ByVal ValviNixForum As ValviNixForum) As Boolean
    ''' <summary>
    ''' ValviNix_GetForumOrders narrows by ClassParentID. Both Save*Orders methods take back the
    ''' same ValviNixForumGroups type that the Get* calls return.
    ''' </summary>
    Function ValviNix_GetClassOrders() As ValviNixForumGroups
    Function ValviNix_SaveClassOrders(ByVal ValviNixForumGroups As ValviNixForumGroups) As Boolean
    Function ValviNix_GetForumOrders(ByVal ClassParentID As Integer) As ValviNixForumGroups
    Function ValviNix_SaveForumOrders(ByVal ValviNixForumGroups As ValviNixForumGroups) As Boolean
    Function ValviNix_DelForum(ByVal ForumID As Integer) As Boolean
    Function ValviNix_SaveForum_Setting(ByVal ForumID As Integer, ByVal Forum_Setting As String) As Boolean
    Function ValviNixChkForumUser(ByVal UserID As Integer, ByVal ForumID As Integer) As Boolean
    Sub ValviNixUpdateOneDay()
    ''' <summary>
    ''' This Integer property is not declared ReadOnly, so the implementer must supply both a Get
    ''' and a Set.
    ''' </summary>
    Property SQLQuery() As Integer
#End Region
    ''' <summary>
    ''' The SavePost overloads differ only by the extra ValviNixVote. Both report through a
    ''' ValviNixGoto instead of a Boolean.
    ''' </summary>
    Function ValviNixSavePost(ByVal ValviNixPost As ValviNixPost) As ValviNixGoto
    Function ValviNixSavePost(ByVal ValviNixPost As ValviNixPost, ByVal ValviNixVote As ValviNixVote) As ValviNixGoto
    Function ValviNixUserModify(ByVal UserName As String) As ValviNixUser
    Function ValviNixSaveUserModify(ByVal ValviNixUser As ValviNixUser, ByVal IsAdmin As Boolean) As Boolean
    Function ValviNixUserTopList(ByVal Orders As Byte, ByVal CurrentPage As Integer, ByVal PageSize As Integer) As ValviNixUsers
    Function ValviNixGetUserSetting(ByVal UserGroupID As Integer) As String
    Function ValviNixSmsList(ByVal UserName As String, ByVal Action As String, ByVal MaxList As Integer, ByVal CurrentPage As Integer, ByVal PageSize As Integer) As ValviNixSmsList
    Function ValviNixFriendList(ByVal FGroupID As Integer, ByVal UserName As String) As ValviNixFriends
    Function ValviNixIsFriend(ByVal UserName As String, ByVal FriendName As String) As Boolean
    Function ValviNixDelSms(ByVal SmsID As String, ByVal Action As String) As Boolean
    Function ValviNixDelAllSms(ByVal Action As String, ByVal UserName As String) As Boolean
    Function ValviNixLists() As ValviNixLists
    Function ValviNixSearchList(ByVal ValviNixSearch As ValviNixSearch) As ValviNixTopicGroups
    Function ValviNixReplyPost(ByVal TopicID As Integer, ByVal ReplyID As Integer, ByVal Action As String, ByVal ValviNixUser As ValviNixUser, ByVal IsHtml As Byte) As ValviNixPost
    Function ValviNixSaveReply(ByVal ValviNixPost As ValviNixPost) As ValviNixGoto
    Function ValviNixVoteList(ByVal VoteID As Integer) As ValviNixVote
    Function ValviNixGetEditPost(ByVal TopicID As Integer, ByVal PostID As Integer) As ValviNixPost
    Function ValviNixSaveEdit(ByVal ValviNixPost As ValviNixPost) As ValviNixGoto
    Function ValviNixPostings(ByVal ValviNixPosting As ValviNixPostings) As Boolean
    Function ValviNixUserGroups() As ValviNixUserGroups
    Function ValviNixUserGrades() As ValviNixUserGrades
    Function ValviNixUserResult(ByVal SearchType As Byte, ByVal CurrentPage As Integer, ByVal PageSize As Integer) As ValviNixUsers
    ''' <summary>
    ''' This overload searches by a ValviNixUserSearch instead of a SearchType byte.
    ''' </summary>
    Function ValviNixUserResult(ByVal ValviNixUserSearch As ValviNixUserSearch, ByVal CurrentPage As Integer, ByVal PageSize As Integer) As ValviNixUsers
    Function UserPermission(ByVal ForumID As Integer, ByVal UserID As Integer, ByVal SpecilType As Byte) As Boolean
    Function ValviNixFixUserData(ByVal UserName As String) As Boolean
    ''' <summary>
    ''' UserID is a String here, while other members take UserID as an Integer.
    ''' </summary>
    Function ValviNixUserAction(ByVal UserAction As Byte, ByVal UserID As String, ByVal UserGroupID As Integer, ByVal UserMoney As Integer, ByVal UserExperience As Integer) As Boolean
    Function ValviNix_UserWealth(ByVal IsDefault As Boolean, ByVal SaveForums As String, ByVal Default_UserSetting As String) As Boolean
    Function ValviNix_AdminList() As ValviNixAdmins
    Function ValviNix_GetSingerAdmin(ByVal AdminID As Integer) As ValviNixAdmin
    Function ValviNix_SaveAdmin(ByVal ValviNixAdmin As ValviNixAdmin) As Boolean
    Function ValviNix_DelAdmin(ByVal AdminID As Integer) As Boolean
    Function ValviNix_AddAdmin(ByVal ValviNixAdmin As ValviNixAdmin) As Boolean
    Function ValviNix_AllDel(ByVal Action As Byte, ByVal ForumID As Integer, ByVal Value As String, ByVal UserMoney As Integer, ByVal UserExperience As Integer) As Integer
    Function ValviNix_AllMove(ByVal Action As Byte, ByVal OldForumID As Integer, ByVal NewForumID As Integer, ByVal Value As String) As Integer
    Function ValviNix_AddValviNix(ByVal ValviNixList As ValviNixList) As Boolean
    Function ValviNix_SetValviNixDefault(ByVal ValviNixName As String) As Boolean
    ''' <summary>
    ''' Every grade field is passed as a String here, whereas ValviNix_AddUserGrade takes a whole
    ''' ValviNixUserGrade.
    ''' </summary>
    Function ValviNix_SaveUserGrade(ByVal UserGradeID As String, ByVal UserGradeName As String, ByVal UserGrade As String, ByVal LeastPost As String, ByVal UserGradePic As String, ByVal UserGroupID As String) As Boolean
    Function ValviNix_AddUserGrade(ByVal ValviNixUserGrade As ValviNixUserGrade) As Boolean
    ''' <summary>
    ''' Deleting a grade returns an Integer, while ValviNix_DelUserGroup returns a Boolean. Callers
    ''' must test the two results differently.
    ''' </summary>
    Function ValviNix_DelUserGrade(ByVal UserGradeID As Integer) As Integer
    Function ValviNix_GetUserGroupSetting(ByVal Action As Byte, ByVal Value As Integer) As String
    Function ValviNix_CountUser(ByVal UserGroupID As Integer) As Integer
    Function ValviNix_SavePerss(ByVal Action As Byte, ByVal UserGroupSetting As String, ByVal Value As String) As Integer
    Function ValviNix_DelUserGroup(ByVal UserGroupID As Integer) As Boolean
    Function ValviNix_UpdateForum(ByVal ForumID As Integer, ByVal ForumCount As Integer, ByVal NomalPath As String) As Boolean
    ''' <summary>
    ''' ValviNix_UpdateUserPost, ValviNix_UpdateUserGrade, ValviNix_UpdateUserMoney,
    ''' ValviNix_UpdatePost and ValviNix_UpdateUBB each take an ID range as BeginID and EndID and
    ''' return an Integer. ValviNix_UpdateCount instead takes an Action and a ForumID.
    ''' </summary>
    Function ValviNix_UpdateUserPost(ByVal BeginID As Integer, ByVal EndID As Integer) As Integer
    Function ValviNix_UpdateCount(ByVal Action As Byte, ByVal ForumID As Integer) As Integer
    Function ValviNix_UpdateUserGrade(ByVal BeginID As Integer, ByVal EndID As Integer) As Integer
    Function ValviNix_UpdateUserMoney(ByVal BeginID As Integer, ByVal EndID As Integer) As Integer
    Function ValviNix_UpdatePost(ByVal BeginID As Integer, ByVal EndID As Integer) As Integer
    Function ValviNix_UpdateUBB(ByVal BeginID As Integer, ByVal EndID As Integer) As Integer
    Function ValviNixMenuList(ByVal ClassOrders As Byte) As ValviNixMenus
    Function ValviNixMenuClassList() As ValviNixMenus
    Function ValviNixAddMenu(ByVal Action As Byte, ByVal ValviNixMenu As ValviNixMenu) As Boolean
    Function ValviNixGetMenu(ByVal MenuID As Integer) As ValviNixMenu
    Function ValviNixDelMenu(ByVal MenuID As Integer) As Boolean
    Function ValviNixGetQuickLaunch(ByVal QuickID As Integer, ByVal UserName As String) As ValviNixQuickLaunch
    Function ValviNixSaveQuickLaunch(ByVal Action As Byte, ByVal ValviNixQuick As ValviNixQuickLaunch) As Boolean
    Function ValviNixDelQuickLaunch(ByVal QuickID As Integer, ByVal UserName As String) As Boolean
    Function ValviNixAddLockIP(ByVal ValviNixLockIP As ValviNixLockIP) As Boolean
    Function ValviNixUnLockIP(ByVal ID As String) As Boolean
    ''' <summary>
    ''' ArrayList is untyped, so callers must cast each item to the element type the implementation
    ''' stores.
    ''' </summary>
    Function ValviNixLockIPS() As ArrayList
    Function ValviNixLoadMenu() As String
    Function ValviNix_SaveAdminPress(ByVal AdminID As Integer, ByVal AdminFlag As String) As Boolean
#Region " 论坛认证 "
    Function ValviNix_ForumMasterList(ByVal ForumID As Integer) As ValviNixForumMasters
    Function ValviNix_GetSingerMaster(ByVal ID As Integer) As ValviNixForumMaster
    ''' <summary>
    ''' The forum-master members return a Byte status. ValviNix_ForumMasterDel, for example, returns
    ''' 2 after removing a row and 0 when ID matches no row.
    ''' </summary>
    Function ValviNix_SaveForumMaster(ByVal Action As Integer, ByVal ForumMaster As ValviNixForumMaster) As Byte
    Function ValviNix_ForumMasterPass(ByVal ID As Integer, ByVal ForumID As Integer) As Byte
    Function ValviNix_ForumMasterDel(ByVal ID As Integer, ByVal ForumID As Integer) As Byte
#End Region
    ''' <summary>
    ''' The returned Integer is the newest FileID stored under the upload's UserName.
    ''' ValviNixGetUpFile can take that value.
    ''' </summary>
    Function ValviNixSaveUpLoad(ByVal ValviNixUpFile As ValviNixUpFile) As Integer
    ''' <summary>
    ''' The FileName of upload row FileID, or Nothing when there is no such row.
    ''' </summary>
    Function ValviNixGetUpFile(ByVal FileID As Integer) As ValviNixUpFile

    ''' <summary>
    ''' This method takes the same three arguments as UserPermission but returns a String. VB cannot
    ''' overload on return type alone, so the two need distinct names.
    ''' </summary>
    Function GetPermission(ByVal ForumID As Integer, ByVal UserID As Integer, ByVal SpecilType As Byte) As String '用户权限判断
End Interface
End Namespace
