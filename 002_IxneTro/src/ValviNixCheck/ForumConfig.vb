Imports System.Xml
Imports System.Configuration
Imports System.Web
Imports System.Web.UI.Page
Imports System.Web.Caching
Imports System.Data.OleDb
Imports System.Security.Cryptography
Imports IxneTro.Components

Namespace ValviNixCheck
''' <summary>
''' Builds the per-request forum context in its constructor, which runs these steps in order: open
''' the shared connection, resolve skin and forum from the query string or cookie, load the user or
''' a guest, apply per-forum permissions, record the visit as online, enforce IP locks, online caps
''' and opening hours, then run the daily update; the remaining public functions are string and
''' validation helpers for pages.
''' </summary>
Public Class ForumConfig

    Dim _SkinID As Integer
    Dim _ForumID As Integer

    ''' <summary>
    ''' Set by GetUserCookies from the lower-cased raw URL; GetChkForum reads IsValviNixPage so that
    ''' login and valvinix_ pages skip the online cap and opening-hour checks.
    ''' </summary>
    Dim ThisPageName As String
    Dim IsValviNixPage As Boolean

    ''' <summary>
    ''' Filled only from the IxneTro cookie in GetUserCookies; _UserID stays 0 when that cookie is
    ''' absent, and the constructor treats 0 as a guest.
    ''' </summary>
    Dim _UserID As Integer
    Dim _UserName As String = ""
    Dim _UserPassword As String = ""
    Dim _UserGroup As String
    Dim _UserHidden As Integer

    Dim _IIxneTroData As IIxneTroData
    Dim _CIxneTro As Components.IxneTro
    Dim _ValviNixUser As ValviNixUser
    Dim _ValviNixSkin As ValviNixForumSkin
    Dim _ValviNixForum As ValviNixForum
    Dim _ValviNixOnlines As ValviNixOnlines
    ''' <summary>
    ''' Shared by every instance, so all requests use one connection; the constructor replaces it
    ''' only when it is Nothing or its State is Closed.
    ''' </summary>
    Public Shared Conn As OleDbConnection
    Public ReadOnly Property SkinID() As Integer
        Get
            Return _SkinID
        End Get
    End Property
    Public ReadOnly Property ForumID() As Integer
        Get
            Return _ForumID
        End Get
    End Property
    Public ReadOnly Property ValviNixUser() As ValviNixUser
        Get
            Return _ValviNixUser
        End Get
    End Property
    Public ReadOnly Property ValviNixSkin() As ValviNixForumSkin
        Get
            Return _ValviNixSkin
        End Get
    End Property
    Public ReadOnly Property CIxneTro() As Components.IxneTro
        Get
            Return _CIxneTro
        End Get
    End Property
    Public ReadOnly Property IIxneTroData() As IIxneTroData
        Get
            Return _IIxneTroData
        End Get
    End Property
    Public ReadOnly Property ValviNixForum() As ValviNixForum
        Get
            Return _ValviNixForum
        End Get
    End Property
    Public ReadOnly Property ValviNixOnlines() As ValviNixOnlines
        Get
            Return _ValviNixOnlines
        End Get
    End Property
    ''' <summary>
    ''' UserStats is passed through to ValviNixUserOnline as the online record's status; any
    ''' ResponseError call during construction writes a message and ends the response.
    ''' </summary>
    Public Sub New(ByVal UserStats As String)
        If IsNothing(Conn) Then         'Object is nothing
            Conn = New OleDbConnection(GetConnStr)
            Conn.Open()
        Else                             'Object is not nothing
            If Conn.State = ConnectionState.Closed Then
                Conn = New OleDbConnection(GetConnStr)
                Conn.Open()
            End If
        End If
        ' Every later lookup in this class goes through _IIxneTroData, and _CIxneTro supplies the
        ' site defaults (default skin, settings array, cookie path, bad words, MaxOnline).
        _IIxneTroData = DataProvider.Instance            'Create Data Access Object
        _CIxneTro = _IIxneTroData.GetDefaultInfo            'Get Default info
        ' A SkinID in the query string takes precedence over the ValviNixSkin cookie; a non-digit
        ' query value such as "abc" or "-1" gives 0, which later selects the default skin.
        If IsNothing(System.Web.HttpContext.Current.Request.QueryString("SkinID")) Then
            If IsNothing(System.Web.HttpContext.Current.Request.Cookies("ValviNixSkin")) Then
                _SkinID = 0
            Else
                ' The cookie value goes to CInt without the digit check used for the query string.
                _SkinID = CInt(System.Web.HttpContext.Current.Request.Cookies("ValviNixSkin").Value)
            End If
        Else
            If ValviNixIsInteger(System.Web.HttpContext.Current.Request.QueryString("SkinID")) = False Then
                _SkinID = 0
            Else
                _SkinID = CInt(System.Web.HttpContext.Current.Request.QueryString("SkinID"))
            End If
        End If
        ' ForumID 0 means the site-wide context: no forum row is loaded, and GetChkForum then
        ' applies the site settings instead of the forum's.
        If IsNothing(System.Web.HttpContext.Current.Request.QueryString("ForumID")) Then
            _ForumID = 0
        Else
            If ValviNixIsInteger(System.Web.HttpContext.Current.Request.QueryString("ForumID")) = False Then
                _ForumID = 0
            Else
                _ForumID = CInt(System.Web.HttpContext.Current.Request.QueryString("ForumID"))
            End If
        End If
        If _SkinID = 0 Then               'If SkinID = 0
            _ValviNixSkin = _IIxneTroData.ValviNixGetForumSkin(CIxneTro.DefaultSkinID)
        Else
            _ValviNixSkin = _IIxneTroData.ValviNixGetForumSkin(_SkinID)
        End If
        If _ForumID > 0 Then
            _ValviNixForum = _IIxneTroData.GetSignerForum(_ForumID)
        End If

        ' Must run before the user branch below, since it fills _UserID, _UserName, _UserPassword
        ' and _UserHidden from the cookie.
        GetUserCookies()

        If _UserID > 0 Then        'If login
            _ValviNixUser = _IIxneTroData.ValviNixGetUser(_UserID, _UserName, _UserPassword, _UserHidden, _ForumID, CIxneTro.Default_Setting(37), False)
        Else
            ' Guests get a new ValviNixUser in group 6 with that group's settings, and
            ' WriteGuestSession creates their Session("UserID") array, which ValviNixUserOnline
            ' needs.
            _ValviNixUser = New ValviNixUser
            _ValviNixUser.UserGroupID = 6
            _ValviNixUser.UserGroup = "未登陆用户"
            _ValviNixUser.UserGroupSetting = _IIxneTroData.ValviNixGetUserSetting(6)
            WriteGuestSession()                       'Write Session
        End If

        If _ForumID > 0 Then
            ' CustomSetting is a comma list of IDs; wrapping it in commas makes IndexOf match
            ' whole tokens only, e.g. "1,6,12" becomes ",1,6,12," so group 6 matches ",6," while
            ' group 1 does not match inside ",12,".
            If _ValviNixForum.CustomSetting <> "" Then     'If Forum custom setting
                Dim HDPerUserGroup As String = "," & _ValviNixForum.CustomSetting & ","
                Dim UserPerSetting As String                'Get user permission setting in current forumid
                If HDPerUserGroup.IndexOf("," & _ValviNixUser.UserGroupID & ",") > -1 Then        'If current usergroup has permission
                    ' Type 2 is looked up by group ID; a non-empty result replaces the group's
                    ' default settings for this forum.
                    UserPerSetting = _IIxneTroData.GetPermission(_ForumID, _ValviNixUser.UserGroupID, 2)
                    If UserPerSetting <> "" Then              'If found permission setting
                        _ValviNixUser.FoundUserPer = True
                        _ValviNixUser.UserGroupSetting = UserPerSetting     'If found user permission setting ,use the setting
                    Else
                        _ValviNixUser.FoundUserPer = False
                    End If
                Else
                    _ValviNixUser.FoundUserPer = False
                End If
                ' A "0" token in the list turns on per-user lookup (type 3, by user ID) for
                ' logged-in users; it runs after the group lookup, so a user-level hit overrides
                ' the group one, and a user-level miss sets FoundUserPer to False while keeping
                ' whatever UserGroupSetting is already in place.
                If _ValviNixUser.UserID > 0 And HDPerUserGroup.IndexOf(",0,") > -1 Then    ' If this numbers registered user has permission 
                    UserPerSetting = _IIxneTroData.GetPermission(_ForumID, _ValviNixUser.UserID, 3)
                    If UserPerSetting <> "" Then              'If found permission setting
                        _ValviNixUser.FoundUserPer = True
                        _ValviNixUser.UserGroupSetting = UserPerSetting     'If found user permission setting ,use the setting
                    Else
                        _ValviNixUser.FoundUserPer = False
                    End If
                End If
            End If
        End If

        ValviNixUserOnline(UserStats)

        Dim ChkIP As Boolean
        If _ValviNixUser.UserID > 0 Then                      'Check ip locked or not
            ' Logged-in users read element 19 of the session array as the lock flag; guests use
            ' element 4, the value WriteGuestSession stored.
            If CType(System.Web.HttpContext.Current.Session("UserID")(19), Boolean) Then
                ResponseError("ValviNixLockIP", System.Web.HttpContext.Current.Request.UserHostAddress)
            End If
        Else
            ' Element 4 is Nothing when the array is shorter, so the lock is queried from the data
            ' layer; an empty string counts as not locked, and any other value is converted to
            ' Boolean.
            If IsNothing(System.Web.HttpContext.Current.Session("UserID")(4)) Then
                ChkIP = _IIxneTroData.ValviNixLockIP(System.Web.HttpContext.Current.Request.UserHostAddress)
            Else
                If System.Web.HttpContext.Current.Session("UserID")(4) = "" Then
                    ChkIP = False
                Else
                    ChkIP = System.Web.HttpContext.Current.Session("UserID")(4)
                End If
            End If
            If ChkIP Then
                ResponseError("ValviNixLockIP", System.Web.HttpContext.Current.Request.UserHostAddress)
            End If
        End If

        ' Runs after ValviNixUserOnline, because its online caps read _ValviNixOnlines.AllOnline.
        GetChkForum()
        Dim ValviNixBaseInfo As Components.Admin.ValviNixBaseInfo = _IIxneTroData.ValviNixBaseInfo               'Get Base Information("IxneTroInfo")
        ' Both dates are reduced to short date strings, so DateDiff counts calendar days: a stored
        ' value of yesterday 23:59 against today 00:01 gives 1, and ValviNixUpdateOneDay runs; on
        ' the same day it gives 0 and nothing runs.
        If DateDiff("d", CDate(ValviNixBaseInfo(6)).ToShortDateString, Now.ToShortDateString) > 0 Then
            _IIxneTroData.ValviNixUpdateOneDay()
        End If
        ValviNixBaseInfo = Nothing
    End Sub
    ''' <summary>
    ''' Updates the visitor's session array, then registers the visit through the data layer, which
    ''' returns the ValviNixOnlines summary stored for GetChkForum.
    ''' </summary>
    Private Sub ValviNixUserOnline(ByVal UserStats As String)
        Dim SeesionUserID() As String = New String(3) {}            'Update Session
        ' Expects Session("UserID") to already hold a String array, which WriteGuestSession
        ' provides for guests; element 1 becomes the last-seen time and element 3 the current
        ' forum.
        SeesionUserID = CType(System.Web.HttpContext.Current.Session("UserID"), String())
        If Not IsDate(SeesionUserID(1)) Then SeesionUserID(3) = Now.ToString
        SeesionUserID(1) = Now
        SeesionUserID(3) = _ForumID
        System.Web.HttpContext.Current.Session("UserID") = SeesionUserID                  'Write Session("UserID")
        Dim ValviNixOnline As New ValviNixOnline                              'Update User Online
        ValviNixOnline.UserID = _UserID
        ValviNixOnline.UserName = _UserName
        ValviNixOnline.UserGroup = _UserGroup
        ValviNixOnline.UserGroupID = _ValviNixUser.UserGroupID
        ValviNixOnline.UserHidden = _ValviNixUser.UserHidden
        ValviNixOnline.ForumID = _ForumID
        ValviNixOnline.UserStats = UserStats
        ' Val reads the leading numeric part of session element 0 (the guest stat ID, for
        ' example), giving 0 when it is not numeric.
        ValviNixOnline.OnlineID = Val(SeesionUserID(0))
        ValviNixOnline.UserIP = System.Web.HttpContext.Current.Request.UserHostAddress
        ValviNixOnline.Browser = System.Web.HttpContext.Current.Request.UserAgent
        _ValviNixOnlines = _IIxneTroData.ValviNixOnline(ValviNixOnline, _CIxneTro.MaxOnline, _CIxneTro.Default_Setting(37))
    End Sub
    ''' <summary>
    ''' Gives a guest a stable stat ID, kept in the ValviNix cookie, and stores the guest's session
    ''' array in the order ID, time, time, forum ID, IP-lock flag.
    ''' </summary>
    Private Sub WriteGuestSession()
        ' The forwarded-for header is preferred, and REMOTE_ADDR is used only when it is empty.
        Dim UserIP As String = System.Web.HttpContext.Current.Request.ServerVariables("HTTP_X_FORWARDED_FOR")
        If UserIP = "" Then
            UserIP = System.Web.HttpContext.Current.Request.ServerVariables("REMOTE_ADDR")
        End If
        Dim StatUserID, StatTimer As String                'Check Cookie,if not found want session right
        If Not (System.Web.HttpContext.Current.Request.Cookies("ValviNix") Is Nothing) Then
            StatUserID = System.Web.HttpContext.Current.Request.Cookies("ValviNix")("StatUserID").Trim
        Else
            StatUserID = UserIP.Replace(".", "")
            StatTimer = Timer.ToString.Replace(".", "")
            StatUserID = StatUserID + StatTimer
        End If
        ' The cookie is rewritten on every guest request, so its one-hour expiry slides forward
        ' while the guest stays active.
        System.Web.HttpContext.Current.Response.Cookies("ValviNix").Expires = DateAdd("s", 3600, Now)
        System.Web.HttpContext.Current.Response.Cookies("ValviNix").Path = _CIxneTro.Default_Cookies
        System.Web.HttpContext.Current.Response.Cookies("ValviNix")("StatUserID") = StatUserID
        Dim ChkIP As Boolean
        ' A lock flag already cached in element 4 is reused, so the data-layer IP lookup is
        ' skipped on later requests in the same session.
        If IsNothing(System.Web.HttpContext.Current.Session("UserID")) = False Then
            If System.Web.HttpContext.Current.Session("UserID")(4) <> "" Then
                ChkIP = CBool(System.Web.HttpContext.Current.Session("UserID")(4))
            Else
                ChkIP = _IIxneTroData.ValviNixLockIP(System.Web.HttpContext.Current.Request.UserHostAddress)
            End If
        Else
            ChkIP = _IIxneTroData.ValviNixLockIP(System.Web.HttpContext.Current.Request.UserHostAddress)
        End If
        ' Split on "$|$" turns this string back into the five-element array; the constructor later
        ' reads index 4 and ValviNixUserOnline reads index 0.
        StatUserID = StatUserID + "$|$" + CStr(Now) + "$|$" + CStr(Now) + "$|$" + CStr(_ForumID) + "$|$" + ChkIP.ToString
        System.Web.HttpContext.Current.Session("UserID") = Split(StatUserID, "$|$")
    End Sub
    ''' <summary>
    ''' Reads the login cookie, ends the response for a set of offline-download user agents, and
    ''' flags login and valvinix_ pages.
    ''' </summary>
    Private Sub GetUserCookies()
        If Not (System.Web.HttpContext.Current.Request.Cookies("IxneTro") Is Nothing) Then
            Dim IxneTroCookies As HttpCookie = System.Web.HttpContext.Current.Request.Cookies("IxneTro")
            ' Cookie values are HTML-encoded before use; the hidden flag and user ID are then
            ' converted implicitly from the encoded text to Integer.
            _UserName = System.Web.HttpContext.Current.Server.HtmlEncode(IxneTroCookies("ValviNixUserName").ToString)
            _UserPassword = System.Web.HttpContext.Current.Server.HtmlEncode(IxneTroCookies("ValviNixUserPassword").ToString)
            _UserGroup = System.Web.HttpContext.Current.Server.HtmlEncode(IxneTroCookies("ValviNixUserGroup").ToString)
            _UserHidden = System.Web.HttpContext.Current.Server.HtmlEncode(IxneTroCookies("ValviNixUserHidden"))
            _UserID = System.Web.HttpContext.Current.Server.HtmlEncode(IxneTroCookies("ValviNixUserID"))
        End If
        Dim UserAgent As String = LCase(Trim(System.Web.HttpContext.Current.Request.UserAgent))
        ' The match is on the lower-cased, trimmed agent, so "Teleport Pro" matches "teleport";
        ' the response ends right after the message is written.
        If InStr(UserAgent, "teleport") > 0 Or InStr(UserAgent, "webzip") > 0 Or InStr(UserAgent, "flashget") > 0 Or InStr(UserAgent, "offline") > 0 Then
            System.Web.HttpContext.Current.Response.Write("请不要使用FlashGet等软件下载本论坛。")
            System.Web.HttpContext.Current.Response.End()
        End If
        ThisPageName = LCase(System.Web.HttpContext.Current.Request.RawUrl)
        If InStr(ThisPageName, "hdlablogin.aspx") > 0 Or InStr(ThisPageName, "valvinix_") > 0 Then
            IsValviNixPage = True
        End If
    End Sub
    ''' <summary>
    ''' Applies the online cap and opening hours, using site settings 36, 2 and 3 when ForumID is 0
    ''' and forum fields 9, 7 and 8 otherwise; login and valvinix_ pages are exempt from both.
    ''' </summary>
    Private Sub GetChkForum()
        Dim ForumOpenTime() As String
        If _ForumID = 0 Then
            If CType(_CIxneTro.Default_Setting(36), Integer) > 0 And IsNumeric(_CIxneTro.Default_Setting(36)) Then
                ' Over the cap, a guest is always rejected, while a logged-in user passes only if
                ' the data layer already lists them as online, so users already present are not
                ' locked out.
                If _ValviNixOnlines.AllOnline > CType(_CIxneTro.Default_Setting(36), Integer) And Not IsValviNixPage Then
                    If ValviNixUser.UserID = 0 Then
                        ResponseError("MaxOnline", _CIxneTro.Default_Setting(36))
                    Else
                        If Not _IIxneTroData.ValviNixUserIsOnline(ValviNixUser.UserName, 0) Then                          'Check cuurent user is online or not
                            ResponseError("MaxOnline", _CIxneTro.Default_Setting(36))
                        End If
                    End If
                End If
            End If
            ' Setting 3 holds four hours separated by "|"; the check runs only when setting 2 is 1
            ' and there are exactly four parts, all numeric.
            ForumOpenTime = Split(_CIxneTro.Default_Setting(3), "|")
            If CType(_CIxneTro.Default_Setting(2), Integer) = 1 And UBound(ForumOpenTime) = 3 Then
                If IsNumeric(ForumOpenTime(0)) And IsNumeric(ForumOpenTime(1)) And IsNumeric(ForumOpenTime(2)) And IsNumeric(ForumOpenTime(3)) And Not IsValviNixPage Then
                    ' When either start is below its end, the request is refused if the hour is
                    ' before either start or after either end, e.g. "8|22|8|22" refuses hour 23
                    ' and allows hour 9.
                    If CType(ForumOpenTime(0), Integer) < CType(ForumOpenTime(1), Integer) Or CType(ForumOpenTime(2), Integer) < CType(ForumOpenTime(3), Integer) Then
                        If (Hour(Now) < CType(ForumOpenTime(0), Integer) Or Hour(Now) > CType(ForumOpenTime(1), Integer) Or Hour(Now) < CType(ForumOpenTime(2), Integer)) Or Hour(Now) > CType(ForumOpenTime(3), Integer) Then
                            ResponseError("ForumOpenTime", ForumOpenTime(0) + "---" + ForumOpenTime(1) + "," + ForumOpenTime(2) + "---" + ForumOpenTime(3))
                        End If
                    Else
                        ' With both starts at or above their ends (windows across midnight), And
                        ' binds tighter than Or, so a request is refused only when the hour falls
                        ' in a gap, e.g. "22|6|22|6" refuses hour 10 (below 22 and above 6) and
                        ' allows hour 23.
                        If (Hour(Now) < CType(ForumOpenTime(0), Integer) And Hour(Now) > CType(ForumOpenTime(1), Integer) Or Hour(Now) < CType(ForumOpenTime(2), Integer) And Hour(Now) > CType(ForumOpenTime(3), Integer)) Then
                            ResponseError("ForumOpenTime", ForumOpenTime(0) + "---" + ForumOpenTime(1) + "," + ForumOpenTime(2) + "---" + ForumOpenTime(3))
                        End If
                    End If
                End If
            End If
        Else
            If _ForumID > 0 Then
                If CType(_ValviNixForum(9), Integer) > 0 And IsNumeric(_ValviNixForum(9)) Then
                    If _ValviNixOnlines.AllOnline > CType(_ValviNixForum(9), Integer) And Not IsValviNixPage Then
                        ' At forum level a guest is recognised by an empty UserName rather than
                        ' UserID 0, and the online check is scoped to this forum.
                        If ValviNixUser.UserName = "" Then
                            ResponseError("MaxOnline", _ValviNixForum(9))
                        Else
                            If Not _IIxneTroData.ValviNixUserIsOnline(ValviNixUser.UserName, _ForumID) Then                          'Check cuurent user is online or not
                                ResponseError("MaxOnline", _ValviNixForum(9))
                            End If
                        End If
                    End If
                End If
                ' Forum field 8 uses commas as its separator, unlike the "|" in the site setting,
                ' and field 7 is the enable flag.
                ForumOpenTime = Split(_ValviNixForum(8), ",")
                If CType(_ValviNixForum(7), Integer) = 1 And UBound(ForumOpenTime) = 3 Then
                    If IsNumeric(ForumOpenTime(0)) And IsNumeric(ForumOpenTime(1)) And IsNumeric(ForumOpenTime(2)) And IsNumeric(ForumOpenTime(3)) And Not IsValviNixPage Then
                        If CType(ForumOpenTime(0), Integer) < CType(ForumOpenTime(1), Integer) Or CType(ForumOpenTime(2), Integer) < CType(ForumOpenTime(3), Integer) Then
                            If (Hour(Now) < CType(ForumOpenTime(0), Integer) Or Hour(Now) > CType(ForumOpenTime(1), Integer) Or Hour(Now) < CType(ForumOpenTime(2), Integer)) Or Hour(Now) > CType(ForumOpenTime(3), Integer) Then
                                ResponseError("ForumOpenTime", ForumOpenTime(0) + "---" + ForumOpenTime(1) + "," + ForumOpenTime(2) + "---" + ForumOpenTime(3))
                            End If
                        Else
                            If (Hour(Now) < CType(ForumOpenTime(0), Integer) And Hour(Now) > CType(ForumOpenTime(1), Integer) Or Hour(Now) < CType(ForumOpenTime(2), Integer) And Hour(Now) > CType(ForumOpenTime(3), Integer)) Then
                                ResponseError("ForumOpenTime", ForumOpenTime(0) + "---" + ForumOpenTime(1) + "," + ForumOpenTime(2) + "---" + ForumOpenTime(3))
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    '========================
    '函数名：ResponseError
    '使用：根据XML文件中的错误节点显示错误信息
    '时间：2005-1-20
    '参数:Node:节点名,Errmag:传回的错误信息
    '========================
    Private Sub ResponseError(ByVal Node As String, ByVal Errmsg As String)
        ' With the resolver set to Nothing, the document loads without fetching external DTDs or
        ' entities; MapPath resolves the relative path against the current request's folder.
        Dim ValviNixXml As New Xml.XmlDocument
        ValviNixXml.XmlResolver = Nothing
        ValviNixXml.Load(System.Web.HttpContext.Current.Server.MapPath("Xml/IxneTro.xml"))
        Dim xmlElem As XmlNode = CType(ValviNixXml, XmlNode).SelectSingleNode("/Errors/" & Node)
        If Not (xmlElem Is Nothing) Then
            Dim reader As New XmlNodeReader(xmlElem)
            ' The reader walks the error node and all its descendants, writing each node's Value
            ' with Errmsg appended after it.
            While (reader.Read())
                System.Web.HttpContext.Current.Response.Write(reader.Value & Errmsg)
            End While
        End If
        ' Response.End runs even when the node is missing, so every call stops the page.
        System.Web.HttpContext.Current.Response.End()
    End Sub

    '========================
    '函数名：ValviNixChkPost
    '使用：验证数据是否来自于合法页面
    '时间：2005-1-20
    '========================
    Public Function ValviNixChkPost() As Boolean
        ' Returns True only when the referrer's host equals this request's host, ignoring case; a
        ' request with no referrer returns False.
        ValviNixChkPost = False
        Dim ServerReferer, ServerHost As String '定义两个字符串
        If System.Web.HttpContext.Current.Request.UrlReferrer Is Nothing Then Return False
        ServerHost = System.Web.HttpContext.Current.Request.UrlReferrer.Host '获取来源页面所在域名
        ServerReferer = System.Web.HttpContext.Current.Request.Url.Host.ToString '获取页面所在域名
        If String.Compare(ServerHost, ServerReferer, True) <> 0 Then
            ValviNixChkPost = False
        Else
            ValviNixChkPost = True
        End If
        Return ValviNixChkPost
    End Function

    '========================
    '函数名：ValviNixIsInteger
    '使用：验证是否为数字类型
    '时间：2005-1-20
    '参数:value:任意值
    '========================
    Public Function ValviNixIsInteger(ByVal value As String) As Boolean
        ' Accepts only ASCII digits 0 to 9, so "12" is True while "-5", "1.5" and " 12" are False;
        ' a Nothing argument throws at Trim.
        If value.Trim.ToString = "" Then Return False '如果为空,返回假
        Dim i As Integer
        For i = 1 To value.Length
            If Mid(value, i, 1) > "9" Or Mid(value, i, 1) < "0" Then
                Return False
            End If
        Next
        Return True
    End Function

    '========================
    '函数名：ValviNixStrLength
    '使用：得到字符串长度
    '时间：2005-1-20
    '参数:Str 字符串
    '返回：字符串的长度
    '========================
    Public Function ValviNixStrLength(ByVal Str As String) As Integer
        If IsNothing(Str) Then
            Return 0
        Else
            ' The result equals the string's character count, the same as Str.Length, and Nothing
            ' gives 0.
            Dim strary As Array = Str.ToCharArray
            ValviNixStrLength = strary.Length
            Return ValviNixStrLength
        End If
    End Function

    '========================
    '函数名：ValviNixChkEmail
    '使用：验证email的格式
    '时间：2005-1-20
    '参数:Email为传入的email地址
    '返回值:True,符合email格式
    '========================
    Public Function ValviNixChkEmail(ByVal Email As String) As Boolean
        Dim ValviNixChkEmailTmp As String
        Dim ValviNixChkEmailNum As Integer
        Dim ValviNixChkEmailCon As Boolean
        ValviNixChkEmailCon = True
        ' Exactly one "@" is required, and each side may hold only letters, digits, "_", "-" and
        ' ".", may not be empty, and may not start or end with a dot.
        Dim CheckStr() As String = Split(Email, "@")
        If UBound(CheckStr) <> 1 Then
            ValviNixChkEmailCon = False
            GoTo HDEnd
        Else
            For Each CheckStrA As String In CheckStr
                If Len(CheckStrA) <= 0 Then
                    ValviNixChkEmailCon = False
                    GoTo HDEnd
                End If
                For ValviNixChkEmailNum = 1 To Len(CheckStrA)
                    ValviNixChkEmailTmp = LCase(Mid(CheckStrA, ValviNixChkEmailNum, 1))
                    If InStr("abcdefghijklmnopqrstuvwxyz_-.", ValviNixChkEmailTmp) <= 0 And Not IsNumeric(ValviNixChkEmailTmp) Then
                        ValviNixChkEmailCon = False
                        GoTo HDEnd
                    End If
                Next
                If Left(CheckStrA, 1) = "." Or Right(CheckStrA, 1) = "." Then
                    ValviNixChkEmailCon = False
                    GoTo HDEnd
                End If
            Next
            If InStr(CheckStr(1), ".") <= 0 Then
                ValviNixChkEmailCon = False
                GoTo HDEnd
            End If
            ' The last label of the domain must be 2 or 3 characters long, e.g. "c.com" gives Len
            ' 5 minus InStrRev 2 = 3, so it passes, while "c.info" gives 4 and fails.
            ValviNixChkEmailNum = Len(CheckStr(1)) - InStrRev(CheckStr(1), ".")
            If ValviNixChkEmailNum <> 2 And ValviNixChkEmailNum <> 3 Then
                ValviNixChkEmailCon = False
                GoTo HDEnd
            End If
            ' Consecutive dots anywhere fail the check, even though the first and last characters
            ' of each side are already checked for dots.
            If InStr(Email, "..") > 0 Then
                ValviNixChkEmailCon = False
                GoTo HDEnd
            End If
        End If

HDEnd:
        Return ValviNixChkEmailCon
    End Function

    '========================
    '函数名：ValviNixCutString
    '使用：根据指定长度截短字符串。超过指定长度的字符串自动加上'...'
    '时间：2005-1-20
    '参数:Str为字符串,Length为截取长度
    '返回值:截取后的字符串
    '========================
    Public Function ValviNixCutString(ByVal Str As String, ByVal Length As Integer) As String
        Dim ValviNixCutStringTmp As String
        ' Strings no longer than Length are returned unchanged; longer ones keep Length characters
        ' plus "...", e.g. ("abcdef", 3) gives "abc..."; a Nothing Str throws.
        If Str.Length <= Length Then
            ValviNixCutStringTmp = Str
        Else
            ValviNixCutStringTmp = Left(Str, Length) + "..."
        End If
        Return ValviNixCutStringTmp
    End Function

    '========================
    '函数名：ValviNixChkBadWords
    '使用：用*替换不良词语
    '时间：2005-1-20
    '参数:Str为需要进行处理的字符串
    '返回值:进行敏感字符替换后的内容
    '========================
    Public Function ValviNixChkBadWords(ByVal Str As String) As String
        Dim ValviNixChkBadWordsArr() As String
        If Me._CIxneTro.Default_BadWords <> "" Or Str = "" Then
            ' Default_BadWords is a "|" list; each word in turn is replaced by as many asterisks
            ' as it has characters, so with "foo|bar" the text "foobar" becomes "******".
            ValviNixChkBadWordsArr = Split(Me._CIxneTro.Default_BadWords, "|")
            Dim i As Integer
            For i = 0 To UBound(ValviNixChkBadWordsArr)
                Str = Replace(Str, ValviNixChkBadWordsArr(i), StrDup(Len(ValviNixChkBadWordsArr(i)), "*"))
            Next i
            ValviNixChkBadWords = Str
        Else
            ValviNixChkBadWords = Str
        End If
    End Function

    '========================
    '函数名：HTMLEncode
    '使用：HTML转换函数，用于对一些特殊字符进行转换
    '时间：2005-1-20
    '参数:fString为需要进行文字处理的语句
    '返回值:转换后的语句
    '========================
    Public Function HTMLEncode(ByVal fString As String) As String
        Dim ValviNixHTMLEncodeTmp As String
        If Not IsDBNull(fString) Then
            ' The angle brackets become entities first; spaces and tabs both become &nbsp;, and
            ' both quote kinds become entities.
            fString = Replace(fString, ">", "&gt;")
            fString = Replace(fString, "<", "&lt;")
            fString = Replace(fString, " ", "&nbsp;")
            fString = Replace(fString, vbTab, "&nbsp;")
            fString = Replace(fString, Chr(34), "&quot;")
            fString = Replace(fString, Chr(39), "&#39;")
            ' Carriage returns are removed before the line-feed pairs are replaced, so "a" CR LF
            ' CR LF "b" becomes "a</P><P> b"; doing the pairs before single line feeds stops a
            ' blank line from turning into two BR tags.
            fString = Replace(fString, vbCr, "")
            fString = Replace(fString, vbLf + vbLf, "</P><P> ")
            fString = Replace(fString, vbLf, "<BR> ")
            ' Bad words are masked after encoding, so a match is made against the encoded text.
            fString = ValviNixChkBadWords(fString)
            ValviNixHTMLEncodeTmp = fString
        Else
        End If
        Return ValviNixHTMLEncodeTmp
    End Function

    '========================
    '函数名：ValviNixChkStr
    '使用：验证数据表单中特殊字符串，用于SQL注入时防止非法插入
    '时间：2005-1-19
    '参数:str为需要进行文字处理的语句
    '返回值:转换后的语句
    '========================
    Public Function ValviNixChkStr(ByVal str As String) As String
        ' Blank or whitespace-only input returns Nothing; other input has each apostrophe replaced
        ' by two ’ characters, which are not apostrophes.
        If str.Trim.ToString = "" Then
        Else
            ValviNixChkStr = Replace(str, Chr(39), "’’")
            Return ValviNixChkStr
        End If
    End Function

    '========================
    '函数名：GetConnStr
    '使用：当前使用的数据库连接字符串
    '时间：2005-1-19
    '参数:无
    '返回值:连接字符串
    '========================
    Private Function GetConnStr() As String
        Dim oCache As System.Web.Caching.Cache
        Dim strDataBase As String
        Dim strConn As String

        oCache = System.Web.HttpContext.Current.Cache()
        ' The connection string is built once and cached under "ConnStr" with a dependency on
        ' Web.config, so editing that file evicts it and the next call rebuilds it from the
        ' DataBase app setting.
        If IsNothing(oCache("ConnStr")) Then
            strDataBase = System.Configuration.ConfigurationSettings.AppSettings("DataBase")
            ' The DataBase setting is a path mapped relative to the current request and opened
            ' through the Jet OLE DB provider.
            strConn = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & System.Web.HttpContext.Current.Server.MapPath(strDataBase)
            Call oCache.Insert("ConnStr", _
            strConn, New System.Web.Caching.CacheDependency(System.Web.HttpContext.Current.Server.MapPath("Web.config")))
        End If
        GetConnStr = CStr(oCache("ConnStr"))
        Return GetConnStr
    End Function


End Class
End Namespace
