' Defines the user records passed around the forum. ValviNixUser is a full profile with group,
' grade, counters and Boolean flags. ValviNixUsers is an ArrayList of users with a separately set
' UserCount. ValviNixUserSearch bundles search criteria, and ValviNixUserTopList is a smaller
' record. Almost every member is a plain stored value with no checks, so defaults apply until a
' caller assigns them: 0, False, Nothing or DateTime.MinValue. The one piece of logic is
' ValviNixUser's UserInfo group, where a single write stores a raw string and splits it into parts
' that Item and UserInfo(I) read back by position.
Imports System.Web
Imports System.Web.Caching

Namespace Components
''' <summary>
''' Every field is independent, and setting one never updates another. UserGroup and UserGroupID, or
''' UserGrade and UserGradeName, stay in step only if the caller sets both.
''' </summary>
Public Class ValviNixUser
Private _UserID As Integer
Private _UserName As String
''' <summary>
''' Stored exactly as assigned. This class applies no hashing or comparison of its own.
''' </summary>
Private _UserPassword As String
Private _UserEmail As String
''' <summary>
''' The Byte fields here (UserSex, UserIsLocked, FaceWidth, FaceHeight, UserSms) accept only 0 to
''' 255. Converting a larger value into them throws OverflowException.
''' </summary>
Private _UserSex As Byte
Private _UserQuestion As String
Private _UserAnswer As String
''' <summary>
''' An unset DateTime field holds DateTime.MinValue, so code that shows registration or login times
''' should expect that value on records never filled in.
''' </summary>
Private _UserRegTime As DateTime
Private _UserLastLogin As DateTime
Private _UserLastIP As String
Private _UserIsLocked As Byte
Private _UserFace As String
Private _FaceWidth,_FaceHeight As Byte
''' <summary>
''' The birthday is a String, not a DateTime, so no date parsing or range check happens here.
''' </summary>
Private _UserBirthday As String
Private _UserGroup As String
''' <summary>
''' Kept apart from _UserGroup, the name string. Nothing ties the two together.
''' </summary>
Private _UserGroupID As Integer
Private _UserOICQ As String
Private _UserICQ As String
Private _UserMSN As String
Private _UserSign As String
Private _HomePage  As String
Private _UserLoginNum As Integer
Private _UserTitle As String
Private _UserIsOpen As Boolean
''' <summary>
''' Integer here, but Byte on ValviNixUserGrade and ValviNixUserSearch. Values above 255 do not fit
''' those.
''' </summary>
Private _UserGrade As Integer
Private _UserGradeName As String
Private _UserGradePic As String
Private _UserIsVIP As Boolean
''' <summary>
''' Stays DateTime.MinValue when never set. This class does not compare it with UserIsVIP or with
''' the current time.
''' </summary>
Private _UserVIPOver As DateTime
Private _UserClassName As String
Private _UserBestTopic As Integer
Private _UserDelTopic As Integer
Private _UserTopicNum As Integer
''' <summary>
''' Plain Integers with no bounds checked here, so negative values are accepted as given.
''' </summary>
Private _UserMoney As Integer
Private _UserExperience As Integer
''' <summary>
''' These Boolean flags are independent, so setting one does not set or clear another. For example,
''' SuperForumMaster can be True while IsForumMaster is False.
''' </summary>
Private _IsForumMaster As Boolean
Private _IsMainForumMaster As Boolean
Private _Master As Boolean
REM 用户是否是超版
Private _SuperForumMaster As Boolean
''' <summary>
''' Plain strings here. Unlike ValviNixUserGroup, nothing splits UserGroupSetting into parts.
''' </summary>
Private _UserSetting,_UserGroupSetting As String
Private _UserCookies As Integer 
''' <summary>
''' Integer here but Byte on ValviNixOnline, so copying a value above 255 across overflows.
''' </summary>
Private _UserHidden As Integer
REM 用户在线时间
Private _LiveTime As DateTime
REM 用户发表内容时间
Private _PostTime As DateTime
REM 判断用户是否在某一论坛版面发帖
Private _ForumID As Integer
''' <summary>
''' Written only by the UserInfo(I) setter, which also writes _UserInfoStr, so the two change
''' together.
''' </summary>
Private _UserInfo() As String 
Private _UserInfoStr As String 
Private _UserSms As Byte
REM 角色是否分配
Private _FoundUserPer As Boolean =False

''' <summary>
''' Properties below whose Set has no parameter list use VB's implicit Value parameter, which takes
''' the property's own type.
''' </summary>
Public Property UserID() As Integer
Get 
    Return Me._UserID
End Get
Set 
    Me._UserID=Value
End Set 
End Property
Public Property UserName() As String
Get 
    Return Me._UserName
End Get
Set 
    Me._UserName=Value
End Set 
End Property
Public Property UserPassword() As String
Get 
    Return Me._UserPassword
End Get
Set 
    Me._UserPassword=Value
End Set 
End Property
Public Property UserEmail() As String
Get 
    Return Me._UserEmail
End Get
Set 
    Me._UserEmail=Value
End Set 
End Property
Public Property UserSex() As Byte
Get 
    Return Me._UserSex
End Get
Set 
    Me._UserSex=Value
End Set 
End Property
Public Property UserQuestion() As String
Get 
    Return Me._UserQuestion
End Get
Set 
    Me._UserQuestion=Value
End Set 
End Property
Public Property UserAnswer() As String
Get 
    Return Me._UserAnswer
End Get
Set 
    Me._UserAnswer=Value
End Set 
End Property
Public Property UserRegTime() As DateTime
Get 
    Return Me._UserRegTime
End Get
Set 
    Me._UserRegTime=Value
End Set 
End Property
Public Property UserLastLogin() As DateTime
Get 
    Return Me._UserLastLogin
End Get
Set 
    Me._UserLastLogin=Value
End Set 
End Property
Public Property UserLastIP() As String
Get 
    Return Me._UserLastIP
End Get
Set 
    Me._UserLastIP=Value
End Set 
End Property
Public Property UserIsLocked() As Byte
Get 
    Return Me._UserIsLocked
End Get
Set 
    Me._UserIsLocked=Value
End Set 
End Property
Public Property UserFace() As String
Get 
    Return Me._UserFace
End Get
Set 
    Me._UserFace=Value
End Set 
End Property
Public Property FaceWidth() As Byte
Get 
    Return Me._FaceWidth
End Get
Set 
    Me._FaceWidth=Value
End Set 
End Property
Public Property FaceHeight() As Byte
Get 
    Return Me._FaceHeight
End Get
Set 
    Me._FaceHeight=Value
End Set 
End Property
Public Property UserBirthday() As String
Get 
    Return Me._UserBirthday
End Get
Set 
    Me._UserBirthday=Value
End Set 
End Property
Public Property UserGroup() As String
Get
    Return(Me._UserGroup)
End Get
Set
    Me._UserGroup=Value
End Set
End Property
Public Property UserGroupID() As Integer
Get 
    Return Me._UserGroupID
End Get
Set 
    Me._UserGroupID=Value
End Set
End Property
Public Property UserOICQ() As String
Get 
    Return Me._UserOICQ
End Get
Set 
    Me._UserOICQ=Value
End Set 
End Property
Public Property UserICQ() As String
Get 
    Return Me._UserICQ
End Get
Set 
    Me._UserICQ=Value
End Set 
End Property
Public Property UserMSN() As String
Get 
    Return Me._UserMSN
End Get
Set 
    Me._UserMSN=Value
End Set 
End Property
Public Property UserSign() As String
Get 
    Return Me._UserSign
End Get
Set 
    Me._UserSign=Value
End Set 
End Property
Public Property HomePage() As String
Get 
    Return Me._HomePage
End Get
Set 
    Me._HomePage=Value
End Set 
End Property
Public Property UserLoginNum() As Integer
Get 
    Return Me._UserLoginNum
End Get
Set 
    Me._UserLoginNum=Value
End Set 
End Property
Public Property UserTitle() As String
Get 
    Return Me._UserTitle
End Get
Set 
    Me._UserTitle=Value
End Set 
End Property
Public Property UserIsOpen() As Boolean
Get 
    Return Me._UserIsOpen
End Get
Set 
    Me._UserIsOpen=Value
End Set 
End Property
Public Property UserGrade() As Integer
Get 
    Return Me._UserGrade
End Get
Set 
    Me._UserGrade=Value
End Set 
End Property
Public Property UserGradeName() As String
Get 
    Return Me._UserGradeName
End Get
Set 
    Me._UserGradeName=Value
End Set 
End Property
Public Property UserGradePic() As String
Get 
    Return Me._UserGradePic
End Get
Set 
    Me._UserGradePic=Value
End Set 
End Property
Public Property UserIsVIP() As Boolean
Get 
    Return Me._UserIsVIP
End Get
Set 
    Me._UserIsVIP=Value
End Set 
End Property
Public Property UserVIPOver() As DateTime
Get 
    Return Me._UserVIPOver
End Get
Set 
    Me._UserVIPOver=Value
End Set 
End Property
Public Property UserClassName() As String
Get 
    Return Me._UserClassName
End Get
Set 
    Me._UserClassName=Value
End Set 
End Property
Public Property UserBestTopic() As Integer
Get 
    Return Me._UserBestTopic
End Get
Set 
    Me._UserBestTopic=Value
End Set 
End Property
Public Property UserDelTopic() As Integer
Get 
    Return Me._UserDelTopic
End Get
Set 
    Me._UserDelTopic=Value
End Set 
End Property
Public Property UserTopicNum() As Integer
Get 
    Return Me._UserTopicNum
End Get
Set 
    Me._UserTopicNum=Value
End Set 
End Property
Public Property UserMoney() As Integer
Get 
    Return Me._UserMoney
End Get
Set 
    Me._UserMoney=Value
End Set 
End Property
Public Property UserExperience() As Integer
Get 
    Return Me._UserExperience
End Get
Set 
    Me._UserExperience=Value
End Set 
End Property
Public Property IsForumMaster() As Boolean
Get 
    Return Me._IsForumMaster
End Get
Set 
    Me._IsForumMaster=Value
End Set 
End Property
Public Property IsMainForumMaster() As Boolean
Get 
    Return(Me._IsMainForumMaster)
End Get
Set
    Me._IsMainForumMaster=Value
End Set 
End Property
''' <summary>
''' Another separate Boolean. It is not computed from IsForumMaster, IsMainForumMaster or
''' SuperForumMaster.
''' </summary>
Public Property Master() As Boolean
Get
    Return (Me._Master)
End Get
Set
    Me._Master=Value
End Set
End Property
Public Property SuperForumMaster() As Boolean
Get
    Return (Me._SuperForumMaster)
End Get
Set
    Me._SuperForumMaster=Value
End Set
End Property
Public Property UserSetting() As String
Get 
    Return Me._UserSetting
End Get
Set 
    Me._UserSetting=Value
End Set 
End Property
''' <summary>
''' A plain String here, whereas ValviNixUserGroup exposes the same name as an indexed, comma-split
''' property.
''' </summary>
Public Property UserGroupSetting() As String
Get 
    Return Me._UserGroupSetting
End Get
Set 
    Me._UserGroupSetting=Value
End Set 
End Property
Public Property UserCookies() As Integer
Get 
    Return Me._UserCookies
End Get
Set 
    Me._UserCookies=Value
End Set 
End Property
Public Property UserHidden() As Integer
Get 
    Return Me._UserHidden
End Get
Set 
    Me._UserHidden=Value
End Set 
End Property
Public Property LiveTime() As DateTime
Get 
    Return Me._LiveTime
End Get
Set 
    Me._LiveTime=Value
End Set 
End Property
Public Property PostTime() As DateTime
Get 
    Return Me._PostTime
End Get
Set 
    Me._PostTime=Value
End Set 
End Property
Public Property ForumID() As Integer
Get
     Return Me._ForumID
End Get
Set 
    Me._ForumID=Value
End Set 
End Property
''' <summary>
''' Both the getter and the setter take an index, but only the getter uses it. Writing
''' "12|||Bob|||x" stores the whole string and splits it into three parts. After that, UserInfo(1)
''' returns "Bob", whatever index was used for the write.
''' </summary>
Public Property UserInfo(ByVal I As Integer) As String
Get
     ' Reading before any write throws NullReferenceException, because _UserInfo is still Nothing.
     ' An index at or past the number of parts throws IndexOutOfRangeException.
     Return Me._UserInfo(I)
End Get 
Set(ByVal Value As String)
     ' The raw string is kept before splitting, so the read-only UserInfo overload can return it
     ' unchanged.
     _UserInfoStr=Value
     ' Splits on the full three-character "|||" with no limit on the number of parts (-1) and
     ' binary comparison. A single "|" does not split, so "a|b" stays one part, and adjacent
     ' delimiters yield empty parts.
     Me._UserInfo=Split(Value, "|||", -1, CompareMethod.Binary)
End Set 
End Property
''' <summary>
''' The parameterless overload returns the raw string from the last write, or Nothing if nothing has
''' been written yet.
''' </summary>
Public ReadOnly Property UserInfo() As String
Get
     Return Me._UserInfoStr
End Get 
End Property
''' <summary>
''' The default property: obj(I) reads and writes UserInfo(I).
''' </summary>
Default Public Property Item(ByVal I As Integer) As String
Get
     Return UserInfo(I)
End Get
Set(ByVal Value As String)
     UserInfo(I) = Value
End Set
End Property
Public Property UserSms() As Byte
Get 
    Return Me._UserSms
End Get
Set 
    Me._UserSms=Value
End Set 
End Property

REM 角色是否分配
Public Property FoundUserPer() As boolean 
Get 
    Return Me._FoundUserPer
End Get
Set 
    Me._FoundUserPer=Value
End Set 
End Property
End Class
''' <summary>
''' UserCount is a separate stored number. Adding or removing users does not change it, so it can
''' differ from the list's Count.
''' </summary>
Public Class ValviNixUsers
Inherits ArrayList
Private _UserCount As Integer
Public Property UserCount() As Integer
Get
    Return(Me._UserCount)
End Get
Set(ByVal Value As Integer)
    Me._UserCount=Value
End Set
End Property
End Class
''' <summary>
''' Holds search criteria only. Nothing here runs a search or checks that the values fit together.
''' LoginNum, NotLoginNum, RegNum and PostNum are stored as Bytes, each alongside an Integer value:
''' LoginSearch, NotLoginSearch, RegSearch or PostSearch.
''' </summary>
Public Class ValviNixUserSearch
''' <summary>
''' An Integer with no bound checked here, so zero or negative values pass through unchanged.
''' </summary>
Private _MaxList As Integer
Private _UserName As String
''' <summary>
''' A Byte holding 0 to 255. The class does not interpret it.
''' </summary>
Private _ChkUserName As Byte
Private _UserGroupID As Integer
Private _UserGrade As Byte
Private _UserEmail,_UserIM,_UserLastIP,_UserTitle,_UserSign,_UserReal As String
Private _LoginNum As Byte
Private _LoginSearch As Integer
Private _NotLoginNum As Byte
Private _NotLoginSearch As Integer
Private _RegNum As Byte
Private _RegSearch As Integer
Private _PostNum As Byte
Private _PostSearch As Integer

Public Property MaxList() As Integer
Get
    Return(Me._MaxList)
End Get
Set(ByVal Value As Integer)
    Me._MaxList=Value
End Set
End Property
Public Property UserName() As String
Get
    Return(Me._UserName)
End Get
Set(ByVal Value As String)
    Me._UserName=Value
End Set
End Property
Public Property ChkUserName() As Byte
Get
    Return(Me._ChkUserName)
End Get
Set(ByVal Value As Byte)
    Me._ChkUserName=Value
End Set
End Property
Public Property UserGroupID() As Integer
Get
    Return(Me._UserGroupID)
End Get
Set(ByVal Value As Integer)
    Me._UserGroupID=Value
End Set
End Property
Public Property UserGrade() As Byte
Get
    Return(Me._UserGrade)
End Get
Set(ByVal Value As Byte)
    Me._UserGrade=Value
End Set
End Property
Public Property UserEmail() As String
Get
    Return(Me._UserEmail)
End Get
Set(ByVal Value As String)
    Me._UserEmail=Value
End Set
End Property
Public Property UserIM() As String
Get
    Return(Me._UserIM)
End Get
Set(ByVal Value As String)
    Me._UserIM=Value
End Set
End Property
Public Property UserLastIP() As String
Get
    Return(Me._UserLastIP)
End Get
Set(ByVal Value As String)
    Me._UserLastIP=Value
End Set
End Property
Public Property UserTitle() As String
Get
    Return(Me._UserTitle)
End Get
Set(ByVal Value As String)
    Me._UserTitle=Value
End Set
End Property
Public Property UserSign() As String
Get
    Return(Me._UserSign)
End Get
Set(ByVal Value As String)
    Me._UserSign=Value
End Set
End Property
Public Property UserReal() As String
Get
    Return(Me._UserReal)
End Get
Set(ByVal Value As String)
    Me._UserReal=Value
End Set
End Property
Public Property LoginNum() As Byte
Get
    Return(Me._LoginNum)
End Get
Set(ByVal Value As Byte)
    Me._LoginNum=Value
End Set
End Property
Public Property LoginSearch() As Integer
Get 
    Return(Me._LoginSearch)
End Get
Set(ByVal Value As Integer)
    Me._LoginSearch=Value
End Set 
End Property
Public Property NotLoginNum() As Byte
Get
    Return(Me._NotLoginNum)
End Get
Set(ByVal Value As Byte)
    Me._NotLoginNum=Value
End Set
End Property
Public Property NotLoginSearch() As Integer
Get 
    Return(Me._NotLoginSearch)
End Get
Set(ByVal Value As Integer)
    Me._NotLoginSearch=Value
End Set 
End Property
''' <summary>
''' Exposed as an Integer but stored in a Byte. CByte converts on write, so 30 is stored as 30,
''' while 300 or -1 throws OverflowException. Reads widen the Byte back to an Integer.
''' </summary>
Public Property RegNum() As Integer
Get
    Return(Me._RegNum)
End Get
Set(ByVal Value As Integer)
    Me._RegNum=CByte(Value)
End Set
End Property
Public Property RegSearch() As Integer
Get 
    Return(Me._RegSearch)
End Get
Set(ByVal Value As Integer)
    Me._RegSearch=Value
End Set 
End Property
''' <summary>
''' Unlike RegNum, PostNum is typed Byte at the property itself, so an out-of-range Integer is
''' rejected before the setter runs.
''' </summary>
Public Property PostNum() As Byte
Get
    Return(Me._PostNum)
End Get
Set(ByVal Value As Byte)
    Me._PostNum=Value
End Set
End Property
Public Property PostSearch() As Integer
Get 
    Return(Me._PostSearch)
End Get
Set(ByVal Value As Integer)
    Me._PostSearch=Value
End Set 
End Property
End Class
''' <summary>
''' A lighter record carrying a subset of ValviNixUser's fields. Nothing copies values from one to
''' the other.
''' </summary>
Public Class ValviNixUserTopList
Private _UserID As Integer
Private _UserName As String
Private _UserEmail As String
Private _HomePage As String
Private _UserOICQ As String
Private _UserRegTime As DateTime
''' <summary>
''' Only the grade name is carried, with no numeric grade beside it.
''' </summary>
Private _UserGradeName As String
Private _UserTopicNum As Integer
Private _UserMoney As Integer
''' <summary>
''' DateTime.MinValue until set, like the registration time above.
''' </summary>
Private _UserLastLogin As DateTime
Private _UserLastIP As String
''' <summary>
''' The group appears only as an ID here. There is no group name field.
''' </summary>
Private _UserGroupID As Integer

Public Property UserID() As Integer
Get
    Return(Me._UserID)
End Get
Set(ByVal Value As Integer)
    Me._UserID=Value
End Set
End Property
Public Property UserName() As String
Get
    Return(Me._UserName)
End Get
Set(ByVal Value As String)
    Me._UserName=Value
End Set
End Property
Public Property UserEmail() As String
Get
    Return(Me._UserEmail)
End Get
Set(ByVal Value As String)
    Me._UserEmail=Value
End Set
End Property
Public Property HomePage() As String
Get
    Return(Me._HomePage)
End Get
Set(ByVal Value As String)
    Me._HomePage=Value
End Set
End Property
Public Property UserOICQ() As String
Get
    Return(Me._UserOICQ)
End Get
Set(ByVal Value As String)
    Me._UserOICQ=Value
End Set
End Property
Public Property UserRegTime() As DateTime
Get
    Return(Me._UserRegTime)
End Get
Set(ByVal Value As DateTime)
    Me._UserRegTime=Value
End Set
End Property
Public Property UserGradeName() As String
Get
    Return(Me._UserGradeName)
End Get
Set(ByVal Value As String)
    Me._UserGradeName=Value
End Set
End Property
Public Property UserTopicNum() As Integer
Get
    Return(Me._UserTopicNum)
End Get
Set(ByVal Value As Integer)
    Me._UserTopicNum=Value
End Set
End Property
Public Property UserMoney() As Integer
Get
    Return(Me._UserMoney)
End Get
Set(ByVal Value As Integer)
    Me._UserMoney=Value
End Set
End Property
Public Property UserLastLogin() As DateTime
Get
    Return(Me._UserLastLogin)
End Get
Set(ByVal Value As DateTime)
    Me._UserLastLogin=Value
End Set
End Property
Public Property UserLastIP() As String
Get
    Return(Me._UserLastIP)
End Get
Set(ByVal Value As String)
    Me._UserLastIP=Value
End Set
End Property
Public Property UserGroupID() As Integer
Get
    Return(Me._UserGroupID)
End Get
Set(ByVal Value As Integer)
    Me._UserGroupID=Value
End Set
End Property
End Class
End Namespace
