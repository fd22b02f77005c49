Imports System.Text.RegularExpressions
Imports System.Web
Namespace ValviNixUBB
''' <summary>
''' Turns a forum post written with bracket tags into HTML. Fields are filled through the
''' constructor or the write-only properties. Forum_Setting must also be assigned before
''' ValviNix_UbbCode runs, because the conversion reads _Forum_Setting by index (5, 31, 33, 34). For
''' PostType 2 it also writes indices 17 to 39, so the split setting string needs at least 40 parts.
''' </summary>
Public Class ValviNixUBB
    Dim re As Regex
    Private _ForumID As Int32
    Private _aBgColor As String
    Private _UserName As String
    Private _ValviNixUserName As String
    Private _Master As Boolean
    Private _FoundUser As Boolean
    ''' <summary>
    ''' Comma-delimited list of enabled tag codes, each tested with InStr against ",n,", so every
    ''' entry needs a comma before and after it. For example ",1,35," enables images and bold. Code
    ''' 39 switches HTML encoding to the lean mode that keeps raw markup. Passing sType = 1 to
    ''' ValviNix_UbbCode ignores this list and runs every conversion.
    ''' </summary>
    Private _UBBCodes As String
    ''' <summary>
    ''' Parts of the "|$"-separated setting string, kept as strings. Indices 5, 31, 33 and 34 are
    ''' passed where an Integer is expected, so they must hold numeric text or the implicit
    ''' conversion throws. A value of 1 at 31, 33 or 34 gives every user group embedded images,
    ''' Flash or media players.
    ''' </summary>
    Private _Forum_Setting As String()
    ''' <summary>
    ''' Leaves every field at its default; _Forum_Setting stays Nothing until the Forum_Setting
    ''' property is assigned.
    ''' </summary>
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Takes no forum settings, so Forum_Setting still has to be assigned before any conversion.
    ''' </summary>
    Public Sub New(ByVal ForumID As Int32, ByVal aBgColor As String, ByVal UserName As String, ByVal ValviNixUserName As String, ByVal Master As Boolean, ByVal FoundUser As Boolean, ByVal UBBCodes As String)
        _ForumID = ForumID
        _aBgColor = aBgColor
        _UserName = UserName
        _ValviNixUserName = ValviNixUserName
        _Master = Master
        _FoundUser = FoundUser
        _UBBCodes = UBBCodes
    End Sub
    ''' <summary>
    ''' Appended as "&amp;ForumID=" to the links built for non-image uploads.
    ''' </summary>
    Public WriteOnly Property ForumID() As Int32
        Set(ByVal Value As Int32)
            _ForumID = Value
        End Set
    End Property
    ''' <summary>
    ''' Used as the CSS class name of the tables that wrap quotes, HTML and code blocks.
    ''' </summary>
    Public WriteOnly Property aBgColor() As String
        Set(ByVal Value As String)
            _aBgColor = Value
        End Set
    End Property
    ''' <summary>
    ''' Compared with the viewer name in ValviNix_UbbCode_Get, where a match grants access to
    ''' point-gated content.
    ''' </summary>
    Public WriteOnly Property UserName() As String
        Set(ByVal Value As String)
            _UserName = Value
        End Set
    End Property
    ''' <summary>
    ''' An empty value counts as not logged in: reply-only and point-gated content then stays
    ''' hidden, even when Master is True.
    ''' </summary>
    Public WriteOnly Property ValviNixUserName() As String
        Set(ByVal Value As String)
            _ValviNixUserName = Value
        End Set
    End Property
    ''' <summary>
    ''' True lets a logged-in viewer see reply-only and point-gated content without meeting the
    ''' other conditions.
    ''' </summary>
    Public WriteOnly Property Master() As Boolean
        Set(ByVal Value As Boolean)
            _Master = Value
        End Set
    End Property
    ''' <summary>
    ''' Read only by UBB_REPLYVIEW, where True reveals reply-only content to a logged-in viewer.
    ''' </summary>
    Public WriteOnly Property FoundUser() As Boolean
        Set(ByVal Value As Boolean)
            _FoundUser = Value
        End Set
    End Property
    Public WriteOnly Property UBBCodes() As String
        Set(ByVal Value As String)
            _UBBCodes = Value
        End Set
    End Property
    ''' <summary>
    ''' Split treats the whole two-character string as one delimiter, so "a|$b|$c" yields three
    ''' parts and a lone "|" or "$" stays inside its part.
    ''' </summary>
    Public WriteOnly Property Forum_Setting() As String
        Set(ByVal Value As String)
            _Forum_Setting = Split(Value, "|$")
        End Set
    End Property
    ''' <summary>
    ''' The post goes through script filtering, HTML encoding and the table-tag check, then through
    ''' each tag conversion in the fixed order below. Each step runs when its code is in _UBBCodes
    ''' or when sType is 1. PostUserGroup below 4 gets the embedded form of image and media tags
    ''' whatever the forum flags say.
    ''' </summary>
    Public Function ValviNix_UbbCode(ByVal s As String, ByVal PostUserGroup As Integer, ByVal PostType As Integer, ByVal sType As Integer) As String
        ' PostType 2 overwrites the shared settings in place, so later calls on the same instance
        ' keep these values. With 31 = 1 images are always inline. With 33 and 34 = 0, Flash and
        ' media become plain links unless PostUserGroup is below 4.
        If PostType = 2 Then
            _Forum_Setting(17) = 0
            _Forum_Setting(18) = 1
            _Forum_Setting(31) = 1
            _Forum_Setting(32) = 1
            _Forum_Setting(33) = 0
            _Forum_Setting(34) = 0
            _Forum_Setting(35) = 0
            _Forum_Setting(36) = 0
            _Forum_Setting(37) = 0
            _Forum_Setting(38) = 0
            _Forum_Setting(39) = 0
        End If
        If _ValviNixUserName = "" Then
            s = ValviNix_FilterJS(s)
        Else
            s = ValviNix_FilterJS(s)
        End If
        ' Encoding happens before any tag is converted, so markup typed by the user is escaped
        ' while the HTML built by the replacements below stays live. It also removes every CR and
        ' LF, leaving one line for the later patterns whose dot does not match a newline.
        s = HDLabiHTMLEncode(s)
        s = ValviNix_fixHTML(s)
        ' When code 39 (optionally with 40) is the only entry, the post is returned after encoding
        ' with no tag conversion. The test compares the exact trimmed string, so ",40,39," does
        ' not take this exit.
        If Trim(_UBBCodes) = ",39," Or Trim(_UBBCodes) = ",39,40," Then
            Return s
        End If
        If InStr(_UBBCodes, ",0,") > 0 Or sType = 1 Then s = ValviNix_FilterJS(s)           'FilterJs
        ' With setting 31 = 1 or PostUserGroup below 4, the URL becomes a linked inline image;
        ' otherwise it becomes a file icon plus a text link.
        If InStr(_UBBCodes, ",1,") > 0 Or sType = 1 Then s = ValviNix_UbbCode_S2(s, "\[IMG\]", "\[\/IMG\]", "IMG", "<a onfocus=this.blur() href=""$1"" target=_blank title=新窗口打开><IMG SRC=""$1"" border=0 ></a>", "<IMG SRC=""Images/Files/gif.gif"" border=0><a onfocus=this.blur() href=""$1"" target=_blank>$1</a>", PostUserGroup, _Forum_Setting(31))
        ' Upload tags share setting 31 with images.
        If InStr(_UBBCodes, ",2,") > 0 Or sType = 1 Then s = ValviNix_UbbCode_U(s, PostUserGroup, _Forum_Setting(31))
        ' The iCode pattern splits the marker parameter into width $1 and height $2, and the
        ' content becomes $3. For [QT=320,240]clip.mov[/QT] the marker is \x01QT=320,240\x02,
        ' giving width=320 height=240 and src clip.mov. Setting 34 gates these players.
        If InStr(_UBBCodes, ",3,") > 0 Or sType = 1 Then s = ValviNix_UbbCode_iS2(s, "\[DIR=(.[^\[]*)\]", "\[\/DIR\]", "DIR", "<object classid=clsid:166B1BCA-3F9C-11CF-8075-444553540000 codebase=http://download.macromedia.com/pub/shockwave/cabs/director/sw.cab#version=7,0,2,0 width=$1 height=$2><param name=src value=""$3""><embed src=""$3"" pluginspage=http://www.macromedia.com/shockwave/download/ width=$1 height=$2></embed></object>", "<a href=""$3"" target=_blank>$3</a>", PostUserGroup, _Forum_Setting(34), "=*([0-9]*),*([0-9]*)")
        If InStr(_UBBCodes, ",4,") > 0 Or sType = 1 Then s = ValviNix_UbbCode_iS2(s, "\[QT=(.[^\[]*)\]", "\[\/QT\]", "QT", "<embed src=""$3"" width=$1 height=$2 autoplay=true loop=false controller=true playeveryframe=false cache=false scale=TOFIT bgcolor=#000000 kioskmode=false targetcache=false pluginspage=http://www.apple.com/quicktime/>", "<a href=""$3"" target=_blank>$3</a>", PostUserGroup, _Forum_Setting(34), "=*([0-9]*),*([0-9]*)")
        If InStr(_UBBCodes, ",5,") > 0 Or sType = 1 Then
            ' This first pass only matches width,height markers. A marker it cannot match, such as
            ' [MP=320,240,1], is restored to brackets and re-read by the second pass. There the
            ' third group is a character class that accepts any run of its listed characters, such
            ' as 1 or true, for AUTOSTART, and the content moves to $4.
            s = ValviNix_UbbCode_iS2(s, "\[MP=(.[^\[]*)\]", "\[\/MP\]", "MP", "<object align=middle classid=CLSID:22d6f312-b0f6-11d0-94ab-0080c74c7e95 class=OBJECT id=MediaPlayer width=$1 height=$2 ><param name=ShowStatusBar value=-1><param name=Filename value=""$3""><embed type=application/x-oleobject codebase=http://activex.microsoft.com/activex/controls/mplayer/en/nsmp2inf.cab#Version=5,1,52,701 flename=mp src=""$3"" width=$1 height=$2></embed></object>", "<a href=""$3"" target=_blank>$3</a>", PostUserGroup, _Forum_Setting(34), "=*([0-9]*),*([0-9]*)")
            Dim xi
            Randomize()
            ' Rnd returns a value in [0,1), so xi runs from 0 to 998. It is drawn once per call,
            ' so every three-part MP tag in one post shares this id.
            xi = Int((999) * Rnd())
            s = ValviNix_UbbCode_iS2(s, "\[MP=(.[^\[]*)\]", "\[\/MP\]", "MP", "<object align=middle classid=CLSID:22d6f312-b0f6-11d0-94ab-0080c74c7e95 class=OBJECT id=MediaPlayer" & xi & " width=$1 height=$2 ><PARAM NAME=AUTOSTART VALUE=$3 ><param name=ShowStatusBar value=-1><param name=Filename value=""$4""><embed type=application/x-oleobject codebase=http://activex.microsoft.com/activex/controls/mplayer/en/nsmp2inf.cab#Version=5,1,52,701 flename=mp src=""$4"" width=$1 height=$2></embed></object>", "<a href=""$4"" target=_blank>$4</a>", PostUserGroup, _Forum_Setting(34), "=*([0-9]*),*([0-9]*),*([0|1|true|false]*)")
        End If
        If InStr(_UBBCodes, ",6,") > 0 Or sType = 1 Then
            s = ValviNix_UbbCode_iS2(s, "\[RM=(.[^\[]*)\]", "\[\/RM\]", "RM", "<OBJECT classid=clsid:CFCDAA03-8BE4-11cf-B84B-0020AFBBCCFA class=OBJECT id=RAOCX width=$1 height=$2><PARAM NAME=SRC VALUE=""$3""><PARAM NAME=CONSOLE VALUE=Clip1><PARAM NAME=CONTROLS VALUE=imagewindow><PARAM NAME=AUTOSTART VALUE=true></OBJECT><br><OBJECT classid=CLSID:CFCDAA03-8BE4-11CF-B84B-0020AFBBCCFA height=32 id=video2 width=$1><PARAM NAME=SRC VALUE=""$3""><PARAM NAME=AUTOSTART VALUE=-1><PARAM NAME=CONTROLS VALUE=controlpanel><PARAM NAME=CONSOLE VALUE=Clip1></OBJECT>", "<a href=""$3"" target=_blank>$3</a>", PostUserGroup, _Forum_Setting(34), "=*([0-9]*),*([0-9]*)")
            Dim xi
            Randomize()
            ' Same range as the MP id. It gives both objects of one tag the same console name, and
            ' all three-part RM tags in one post share it.
            xi = Int((999) * Rnd())
            s = ValviNix_UbbCode_iS2(s, "\[RM=(.[^\[]*)\]", "\[\/RM\]", "RM", "<OBJECT classid=clsid:CFCDAA03-8BE4-11cf-B84B-0020AFBBCCFA class=OBJECT id=RAOCX width=$1 height=$2><PARAM NAME=SRC VALUE=""$4""><PARAM NAME=CONSOLE VALUE=""Clip" & xi & """><PARAM NAME=CONTROLS VALUE=imagewindow><PARAM NAME=AUTOSTART VALUE=$3 ></OBJECT><br><OBJECT classid=CLSID:CFCDAA03-8BE4-11CF-B84B-0020AFBBCCFA height=32 id=video2 width=$1><PARAM NAME=SRC VALUE=""$4""><PARAM NAME=AUTOSTART VALUE=$3><PARAM NAME=CONTROLS VALUE=controlpanel><PARAM NAME=CONSOLE VALUE=""Clip" & xi & """></OBJECT>", "<a href=""$4"" target=_blank>$4</a>", PostUserGroup, _Forum_Setting(34), "=*([0-9]*),*([0-9]*),*([0|1|true|false]*)")
        End If
        ' Background sound is gated by the media setting 34, not by a setting of its own.
        If InStr(_UBBCodes, ",7,") > 0 Or sType = 1 Then s = ValviNix_UbbCode_S2(s, "\[sound\]", "\[\/sound\]", "sound", "<a href=""$1"" target=_blank><IMG SRC=""Images/Files/mid.gif"" border=0 alt=""背景音乐""></a><bgsound src=""$1"" loop=""-1"">", "<a href=""$1"" target=_blank>$1</a>", PostUserGroup, _Forum_Setting(34))
        If InStr(_UBBCodes, ",8,") > 0 Or sType = 1 Then
            ' The plain FLASH form always embeds at 500 by 400; the sized form below reads width
            ' and height from the marker. Both use setting 33.
            s = ValviNix_UbbCode_S2(s, "\[FLASH\]", "\[\/FLASH\]", "FLASH", "<a href=""$1"" TARGET=_blank><IMG SRC=""Images/Files/swf.gif"" border=0 alt=点击开新窗口欣赏该FLASH动画! height=16 width=16>[全屏欣赏]</a><br><OBJECT codeBase=http://download.macromedia.com/pub/shockwave/cabs/flash/swflash.cab#version=4,0,2,0 classid=clsid:D27CDB6E-AE6D-11cf-96B8-444553540000 width=500 height=400><PARAM NAME=movie VALUE=""$1""><PARAM NAME=quality VALUE=high><embed src=""$1"" quality=high pluginspage='http://www.macromedia.com/shockwave/download/index.cgi?P1_Prod_Version=ShockwaveFlash' type='application/x-shockwave-flash' width=500 height=400>$1</embed></OBJECT>", "<IMG SRC=Images/Files/swf.gif border=0><a href=""$1"" target=_blank>$1</a>（注意：Flash内容可能含有恶意代码）", PostUserGroup, _Forum_Setting(33))
            s = ValviNix_UbbCode_iS2(s, "\[FLASH=(.[^\[]*)\]", "\[\/FLASH\]", "FLASH", "<a href=""$3"" TARGET=_blank><IMG SRC=""Images/Files/swf.gif"" border=0 alt=点击开新窗口欣赏该FLASH动画! height=16 width=16>[全屏欣赏]</a>（注意：Flash内容可能含有恶意代码）<br><OBJECT codeBase=http://download.macromedia.com/pub/shockwave/cabs/flash/swflash.cab#version=4,0,2,0 classid=clsid:D27CDB6E-AE6D-11cf-96B8-444553540000 width=$1 height=$2><PARAM NAME=movie VALUE=""$3""><PARAM NAME=quality VALUE=high><embed src=""$3"" quality=high pluginspage='http://www.macromedia.com/shockwave/download/index.cgi?P1_Prod_Version=ShockwaveFlash' type='application/x-shockwave-flash' width=$1 height=$2>$3</embed></OBJECT>", "<a href=""$3"" target=_blank>$3</a>", PostUserGroup, _Forum_Setting(33), "=*([0-9]*),*([0-9]*)") 'flash
        End If
        If InStr(_UBBCodes, ",9,") > 0 Or sType = 1 Then
        End If
        If InStr(_UBBCodes, ",10,") > 0 Or sType = 1 Then
        End If
        If InStr(_UBBCodes, ",11,") > 0 Or sType = 1 Then
        End If
        If InStr(_UBBCodes, ",12,") > 0 Or sType = 1 Then
        End If
        If InStr(_UBBCodes, ",13,") > 0 Or sType = 1 Then
        End If
        ' This call narrows PostType to Byte, so a value above 255 throws an overflow.
        If InStr(_UBBCodes, ",14,") > 0 Or sType = 1 Then s = UBB_REPLYVIEW(s, PostUserGroup, PostType)
        If InStr(_UBBCodes, ",16,") > 0 Or sType = 1 Then
            ' [URL]x[/URL] uses the address as its own link text. The [URL=href]text[/URL] form
            ' below is matched directly. Neither href nor text may contain "[", otherwise the tag
            ' is left as typed.
            s = ValviNix_UbbCode_S1(s, "\[URL\]", "\[\/URL\]", "URL", "<A HREF=""$1"" TARGET=_blank>$1</A>")
            s = Regex.Replace(s, "(\[URL=(.[^\[]*)\])(.[^\[]*)(\[\/URL\])", "<A HREF=""$2"" TARGET=_blank>$3</A>", RegexOptions.IgnoreCase)
        End If
        If InStr(_UBBCodes, ",17,") > 0 Or sType = 1 Then
            s = ValviNix_UbbCode_S1(s, "\[EMAIL\]", "\[\/EMAIL\]", "EMAIL", "<img align=absmiddle src=""Images/Files/email1.gif""><A HREF=""mailto:$1"">$1</A>")
            s = ValviNix_UbbCode_iS1(s, "\[EMAIL=(.[^\[]*)\]", "\[\/EMAIL\]", "EMAIL", "<img align=absmiddle src=""Images/Files/email1.gif""><A HREF=""mailto:$1"">$2</A>", "=(.[^\[]*)")
        End If
        If InStr(_UBBCodes, ",18,") > 0 Or InStr(_UBBCodes, ",19,") > 0 Or InStr(_UBBCodes, ",20,") > 0 Or InStr(_UBBCodes, ",21,") > 0 Or InStr(_UBBCodes, ",22,") > 0 Or sType = 1 Then
            s = Regex.Replace(s, "^((http|https|ftp|rtsp|mms):(\/\/|\\\\)[A-Za-z0-9\./=\?%\-&_~`@[\]\':+!]+)", "<a target=_blank href=$1>$1</a>", RegexOptions.IgnoreCase)
            s = Regex.Replace(s, "((http|https|ftp|rtsp|mms):(\/\/|\\\\)[A-Za-z0-9\./=\?%\-&_~`@[\]\':+!]+)$", "<a target=_blank href=$1>$1</a>", RegexOptions.IgnoreCase)
            s = Regex.Replace(s, "([^>=""])((http|https|ftp|rtsp|mms):(\/\/|\\\\)[A-Za-z0-9\./=\?%\-&_~`@[\]\':+!]+)", "$1<a target=_blank href=$2>$2</a>", RegexOptions.IgnoreCase)
        End If
        If InStr(_UBBCodes, ",38,") > 0 Or sType = 1 Then s = Regex.Replace(s, "([^(http://|http:\\)])((www|cn)[.](\w)+[.]{1,}(net|com|cn|org|cc)(((\/[\~]*|\\[\~]*)(\w)+)|[.](\w)+)*(((([?](\w)+){1}[=]*))*((\w)+){1}([\&](\w)+[\=](\w)+)*)*)", "<img align=absmiddle src=Images/Files/url.gif border=0><a target=_blank href=http://$2>$2</a>", RegexOptions.IgnoreCase)
        If InStr(_UBBCodes, ",37,") > 0 Or sType = 1 Then
            ' Only PostUserGroup below 4 gets emoticon images, for example [em12] becomes
            ' Images/Emot/em12.gif; for other groups the tags are removed.
            If PostUserGroup < 4 And InStr(LCase(s), "[em") > 0 Then
                s = Regex.Replace(s, "\[em(.[^\[]*)\]", "<img src=""Images/Emot/em$1.gif"" border=0 align=middle>", RegexOptions.IgnoreCase)
            Else
                s = Regex.Replace(s, "\[em(.[^\[]*)\]", "", RegexOptions.IgnoreCase)
            End If
        End If
        ' HTML and code blocks share one table template classed by aBgColor; outside lean mode
        ' their content was already escaped and shows as text.
        If InStr(_UBBCodes, ",23,") > 0 Or sType = 1 Then s = ValviNix_UbbCode_S1(s, "\[HTML\]", "\[\/HTML\]", "HTML", "<table width=""100%"" border=""0"" cellspacing=""0"" cellpadding=""6"" class=""" & _aBgColor & """><td><b>以下内容为程序代码:</b><br>$1</td></table>") 'html
        If InStr(_UBBCodes, ",24,") > 0 Or sType = 1 Then s = ValviNix_UbbCode_S1(s, "\[code\]", "\[\/code\]", "code", "<table width=""100%"" border=""0"" cellspacing=""0"" cellpadding=""6"" class=""" & _aBgColor & """><td><b>以下内容为程序代码:</b><br>$1</td></table>") 'html
        'color
        If InStr(_UBBCodes, ",25,") > 0 Or sType = 1 Then s = ValviNix_UbbCode_C(s)
        'face
        If InStr(_UBBCodes, ",26,") > 0 Or sType = 1 Then s = ValviNix_UbbCode_F(s)
        If InStr(_UBBCodes, ",27,") > 0 Or sType = 1 Then s = ValviNix_UbbCode_Align(s)
        ' Not gated by any code: it runs whenever "center]" appears in the lowercased text.
        If InStr(LCase(s), "center]") > 0 Or sType = 1 Then s = ValviNix_UbbCode_S1(s, "\[center\]", "\[\/center\]", "center", "<div align=center>$1</div>")
        If InStr(_UBBCodes, ",28,") > 0 Or sType = 1 Then s = ValviNix_UbbCode_Q(s)
        If InStr(_UBBCodes, ",29,") > 0 Or sType = 1 Then s = ValviNix_UbbCode_S1(s, "\[fly\]", "\[\/fly\]", "fly", "<marquee width=90% behavior=alternate scrollamount=3>$1</marquee>")
        If InStr(_UBBCodes, ",30,") > 0 Or sType = 1 Then s = ValviNix_UbbCode_S1(s, "\[move\]", "\[\/move\]", "move", "<MARQUEE scrollamount=3>$1</marquee>")
        ' The parameter splits into width, color and strength, and the content is $4.
        ' [GLOW=255,red,2]hi[/GLOW] gives width:255px with glow color=red and strength=2 around
        ' hi.
        If InStr(_UBBCodes, ",31,") > 0 Or sType = 1 Then s = ValviNix_UbbCode_iS1(s, "\[SHADOW=(.[^\[]*)\]", "\[\/SHADOW\]", "SHADOW", "<div style=""width:$1px;filter:shadow(color=$2, strength=$3)"">$4</div>", "=*([0-9]*),*(#*[a-z0-9]*),*([0-9]*)")
        If InStr(_UBBCodes, ",32,") > 0 Or sType = 1 Then s = ValviNix_UbbCode_iS1(s, "\[GLOW=(.[^\[]*)\]", "\[\/GLOW\]", "GLOW", "<div style=""width:$1px;filter:glow(color=$2, strength=$3)"">$4</div>", "=*([0-9]*),*(#*[a-z0-9]*),*([0-9]*)")
        If InStr(_UBBCodes, ",33,") > 0 Or sType = 1 Then s = ValviNix_UbbCode_S(s)
        'slanttext
        If InStr(_UBBCodes, ",34,") > 0 Or sType = 1 Then s = ValviNix_UbbCode_S1(s, "\[i\]", "\[\/i\]", "i", "<i>$1</i>")
        If InStr(_UBBCodes, ",35,") > 0 Or sType = 1 Then s = ValviNix_UbbCode_S1(s, "\[b\]", "\[\/b\]", "b", "<b>$1</b>")
        If InStr(_UBBCodes, ",36,") > 0 Or sType = 1 Then s = ValviNix_UbbCode_S1(s, "\[u\]", "\[\/u\]", "u", "<u>$1</u>")
        re = Nothing
        Return s
    End Function
    ''' <summary>
    ''' Shared marker technique. Tags are first rewritten as \x01name\x02 markers and empty pairs
    ''' are dropped. Each open marker followed by content and a close marker is replaced, then
    ''' leftover markers go back to brackets. The content group is one character of any kind
    ''' followed by non-\x01 characters. So it needs at least one character, which is why empty
    ''' pairs are removed separately, and it ends at the next marker. "[B]hi[/B]" becomes
    ''' \x01b\x02hi\x01/b\x02, then &lt;b&gt;hi&lt;/b&gt;; a lone "[B]" comes back as "[b]", since
    ''' the marker carries uCodeC.
    ''' </summary>
    Private Function ValviNix_UbbCode_S1(ByVal strText As String, ByVal uCodeL As String, ByVal uCodeR As String, ByVal uCodeC As String, ByVal tCode As String) As String
        Dim txt As String = strText
        txt = Regex.Replace(txt, uCodeL, Chr(1) & uCodeC & Chr(2), RegexOptions.IgnoreCase)
        txt = Regex.Replace(txt, uCodeR, Chr(1) & "/" & uCodeC & Chr(2), RegexOptions.IgnoreCase)
        txt = Regex.Replace(txt, "\x01" + uCodeC + "\x02\x01\/" + uCodeC + "\x02", "", RegexOptions.IgnoreCase)
        txt = Regex.Replace(txt, "\x01" + uCodeC + "\x02(.[^\x01]*)\x01\/" + uCodeC + "\x02", tCode, RegexOptions.IgnoreCase)
        txt = Regex.Replace(txt, "\x02", "]")
        txt = Regex.Replace(txt, "\x01", "[")
        Return txt
    End Function
    Private Function ValviNix_UbbCode_iS1(ByVal strText As String, ByVal uCodeL As String, ByVal uCodeR As String, ByVal uCodeC As String, ByVal tCode As String, ByVal iCode As String) As String
        Dim txt As String = strText
        txt = Regex.Replace(txt, uCodeL, Chr(1) & uCodeC & "=$1" & Chr(2), RegexOptions.IgnoreCase)
        txt = Regex.Replace(txt, uCodeR, Chr(1) & "/" & uCodeC & Chr(2), RegexOptions.IgnoreCase)
        txt = Regex.Replace(txt, "\x01" + uCodeC + iCode + "\x02\x01\/" + uCodeC + "\x02", "", RegexOptions.IgnoreCase)
        txt = Regex.Replace(txt, "\x01" + uCodeC + iCode + "\x02(.[^\x01]*)\x01\/" + uCodeC + "\x02", tCode, RegexOptions.IgnoreCase)
        txt = Regex.Replace(txt, "\x02", "]")
        txt = Regex.Replace(txt, "\x01", "[")
        Return txt
    End Function
    ''' <summary>
    ''' Like ValviNix_UbbCode_S1 but with two templates: tCode1 when Flag is 1 or PostUserGroup is
    ''' below 4, tCode2 otherwise. There is no empty-pair step, so "[IMG][/IMG]" finds no content
    ''' match and comes back as typed.
    ''' </summary>
    Private Function ValviNix_UbbCode_S2(ByVal strText As String, ByVal uCodeL As String, ByVal uCodeR As String, ByVal uCodeC As String, ByVal tCode1 As String, ByVal tCode2 As String, ByVal PostUserGroup As Integer, ByVal Flag As Integer) As String
        Dim txt As String = strText
        txt = Regex.Replace(txt, uCodeL, Chr(1) & uCodeC & Chr(2), RegexOptions.IgnoreCase)
        txt = Regex.Replace(txt, uCodeR, Chr(1) & "/" & uCodeC & Chr(2), RegexOptions.IgnoreCase)
        If Flag = 1 Or PostUserGroup < 4 Then
            txt = Regex.Replace(txt, "\x01" + uCodeC + "\x02(.[^\x01]*)\x01\/" + uCodeC + "\x02", tCode1, RegexOptions.IgnoreCase)
        Else
            txt = Regex.Replace(txt, "\x01" + uCodeC + "\x02(.[^\x01]*)\x01\/" + uCodeC + "\x02", tCode2, RegexOptions.IgnoreCase)
        End If
        txt = Regex.Replace(txt, "\x02", "]")
        txt = Regex.Replace(txt, "\x01", "[")
        Return txt
    End Function
    ''' <summary>
    ''' Combines the parameter splitting of ValviNix_UbbCode_iS1 with the two templates of
    ''' ValviNix_UbbCode_S2.
    ''' </summary>
    Private Function ValviNix_UbbCode_iS2(ByVal strText As String, ByVal uCodeL As String, ByVal uCodeR As String, ByVal uCodeC As String, ByVal tCode1 As String, ByVal tCode2 As String, ByVal PostUserGroup As Integer, ByVal Flag As Integer, ByVal iCode As String) As String
        Dim txt As String = strText
        txt = Regex.Replace(txt, uCodeL, Chr(1) & uCodeC & "=$1" & Chr(2), RegexOptions.IgnoreCase)
        txt = Regex.Replace(txt, uCodeR, Chr(1) & "/" & uCodeC & Chr(2), RegexOptions.IgnoreCase)
        If Flag = 1 Or PostUserGroup < 4 Then
            txt = Regex.Replace(txt, "\x01" + uCodeC + iCode + "\x02(.[^\x01]*)\x01\/" + uCodeC + "\x02", tCode1, RegexOptions.IgnoreCase)
        Else
            txt = Regex.Replace(txt, "\x01" + uCodeC + iCode + "\x02(.[^\x01]*)\x01\/" + uCodeC + "\x02", tCode2, RegexOptions.IgnoreCase)
        End If
        txt = Regex.Replace(txt, "\x02", "]")
        txt = Regex.Replace(txt, "\x01", "[")
        Return txt
    End Function
    ''' <summary>
    ''' Only center, left and right are accepted; any other value leaves the tags as text.
    ''' </summary>
    Private Function ValviNix_UbbCode_Align(ByVal strText As String) As String
        Dim txt As String = strText
        txt = Regex.Replace(txt, "\[ALIGN=(center|left|right)\]", Chr(1) & "ALIGN=" & "$1" & Chr(2), RegexOptions.IgnoreCase)
        txt = Regex.Replace(txt, "\[\/ALIGN\]", Chr(1) & "/ALIGN" & Chr(2), RegexOptions.IgnoreCase)
        txt = Regex.Replace(txt, "\x01" + "ALIGN=" & "(center|left|right)" + "\x02\x01\/ALIGN" + "\x02", "", RegexOptions.IgnoreCase)
        txt = Regex.Replace(txt, "\x01" + "ALIGN=" & "(center|left|right)" + "\x02(.[^\x01]*)\x01\/ALIGN" & "\x02", "<div align=$1>$2</div>", RegexOptions.IgnoreCase)
        txt = Regex.Replace(txt, "\x02", "]")
        txt = Regex.Replace(txt, "\x01", "[")
        Return txt
    End Function
    ''' <summary>
    ''' Runs in two rounds. The first handles image extensions: an inline linked image when Flag is
    ''' 1 or PostUserGroup is below 4, otherwise an icon and a text link. Leftover markers go back
    ''' to brackets so the second round can take any other extension, giving the icon
    ''' Images/Files/&lt;ext&gt;.gif and a link with ForumID appended. For
    ''' [UPLOAD=zip]get.aspx?id=5[/UPLOAD] and ForumID 7, the href is get.aspx?id=5&amp;ForumID=7.
    ''' </summary>
    Private Function ValviNix_UbbCode_U(ByVal strText As String, ByVal PostUserGroup As Integer, ByVal Flag As Integer) As String
        Dim txt As String = strText
        txt = Regex.Replace(txt, "\[UPLOAD=(gif|jpg|jpeg|bmp|png)\]", Chr(1) & "UPLOAD=" & "$1" & Chr(2), RegexOptions.IgnoreCase)
        txt = Regex.Replace(txt, "\[\/UPLOAD\]", Chr(1) & "/UPLOAD" & Chr(2), RegexOptions.IgnoreCase)
        txt = Regex.Replace(txt, "\x01" + "UPLOAD=" + "(gif|jpg|jpeg|bmp|png)" + "\x02\x01\/UPLOAD" + "\x02", "", RegexOptions.IgnoreCase)
        If Flag = 1 Or PostUserGroup < 4 Then
            txt = Regex.Replace(txt, "\x01" + "UPLOAD=" + "(gif|jpg|jpeg|bmp|png)" + "\x02(.[^\x01]*)\x01\/UPLOAD" + "\x02", "<br><IMG SRC=""Images/Files/$1.gif"" border=0>此主题相关图片如下：<br><A HREF=""$2"" TARGET=_blank id=""ImgSpan""><IMG SRC=""$2"" border=0 alt=按此在新窗口浏览图片></A>", RegexOptions.IgnoreCase)
        Else
            txt = Regex.Replace(txt, "\x01" + "UPLOAD=" + "(gif|jpg|jpeg|bmp|png)" + "\x02(.[^\x01]*)\x01\/UPLOAD" + "\x02", "<br><IMG SRC=""Images/Files/$1.gif"" border=0><A HREF=""$2"" TARGET=_blank>$2</A>", RegexOptions.IgnoreCase)
        End If
        txt = Regex.Replace(txt, "\x02", "]")
        txt = Regex.Replace(txt, "\x01", "[")
        txt = Regex.Replace(txt, "\[UPLOAD=(.[^\[]*)\]", Chr(1) & "UPLOAD=" & "$1" & Chr(2), RegexOptions.IgnoreCase)
        txt = Regex.Replace(txt, "\[\/UPLOAD\]", Chr(1) & "/UPLOAD" & Chr(2), RegexOptions.IgnoreCase)
        txt = Regex.Replace(txt, "\x01" + "UPLOAD=" + "(.[^\x01]*)" + "\x02\x01\/UPLOAD" + "\x02", "", RegexOptions.IgnoreCase)
        txt = Regex.Replace(txt, "\x01" + "UPLOAD=" + "(.[^\x01]*)" + "\x02(.[^\x01]*)\x01\/UPLOAD" + "\x02", "<br><IMG SRC=""Images/Files/$1.gif"" border=0> <a href=""$2&ForumID=" & _ForumID & """ target=_blank>点击浏览该文件</a>", RegexOptions.IgnoreCase)
        txt = Regex.Replace(txt, "\x02", "]")
        txt = Regex.Replace(txt, "\x01", "[")
        Return txt
    End Function
    ''' <summary>
    ''' No IgnoreCase here, so only upper-case [SIZE=n] with n from 1 to 7 converts; [size=3] stays
    ''' as text.
    ''' </summary>
    Private Function ValviNix_UbbCode_S(ByVal strText As String) As String
        Dim txt As String = strText
        txt = Regex.Replace(txt, "\[SIZE=([1-7])\]", Chr(1) & "SIZE=" & "$1" & Chr(2))
        txt = Regex.Replace(txt, "\[\/SIZE\]", Chr(1) & "/SIZE" & Chr(2))
        txt = Regex.Replace(txt, "\x01" + "SIZE=" + "([1-7])" + "\x02\x01\/SIZE" + "\x02", "")
        txt = Regex.Replace(txt, "\x01" + "SIZE=" + "([1-7])" + "\x02(.[^\x01]*)\x01\/SIZE" & "\x02", "<font size=$1>$2</font>")
        txt = Regex.Replace(txt, "\x02", "]")
        txt = Regex.Replace(txt, "\x01", "[")
        Return txt
    End Function
    ''' <summary>
    ''' Greedy and not marker-based, so the first [QUOTE] pairs with the last [/QUOTE].
    ''' "[QUOTE]a[/QUOTE]b[QUOTE]c[/QUOTE]" becomes one table holding a[/QUOTE]b[QUOTE]c. It spans
    ''' former line breaks only because encoding already removed every line feed.
    ''' </summary>
    Private Function ValviNix_UbbCode_Q(ByVal strText As String) As String
        Dim txt As String = strText
        txt = Regex.Replace(txt, "\[QUOTE\](.*)\[\/QUOTE\]", "<table style=""width:100%"" cellpadding=5 cellspacing=1 class=tableborder1><TR><TD class=" & _aBgColor & " width=""100%"">$1</td></tr></table><br>", RegexOptions.IgnoreCase)
        Return txt
    End Function
    ''' <summary>
    ''' The color value is any text without "[", written inside quotes, so both names and #RRGGBB
    ''' values pass through.
    ''' </summary>
    Private Function ValviNix_UbbCode_C(ByVal strText As String) As String
        Dim txt As String = strText
        txt = Regex.Replace(txt, "\[COLOR=(.[^\[]*)\]", Chr(1) & "COLOR=" & "$1" & Chr(2), RegexOptions.IgnoreCase)
        txt = Regex.Replace(txt, "\[\/COLOR\]", Chr(1) & "/COLOR" & Chr(2), RegexOptions.IgnoreCase)
        txt = Regex.Replace(txt, "\x01" + "COLOR=" + "(.[^\x01]*)" + "\x02\x01\/COLOR" + "\x02", "", RegexOptions.IgnoreCase)
        txt = Regex.Replace(txt, "\x01" + "COLOR=" + "(.[^\x01]*)" + "\x02(.[^\x01]*)\x01\/COLOR" & "\x02", "<font color=""$1"">$2</font>", RegexOptions.IgnoreCase)
        txt = Regex.Replace(txt, "\x02", "]")
        txt = Regex.Replace(txt, "\x01", "[")
        Return txt
    End Function
    ''' <summary>
    ''' Same marker steps as the color tag, with the value going into the font face attribute.
    ''' </summary>
    Private Function ValviNix_UbbCode_F(ByVal strText As String) As String
        Dim txt As String = strText
        txt = Regex.Replace(txt, "\[FACE=(.[^\[]*)\]", Chr(1) & "FACE=" & "$1" & Chr(2), RegexOptions.IgnoreCase)
        txt = Regex.Replace(txt, "\[\/FACE\]", Chr(1) & "/FACE" & Chr(2), RegexOptions.IgnoreCase)
        txt = Regex.Replace(txt, "\x01" + "FACE=" + "(.[^\x01]*)" + "\x02\x01\/FACE" + "\x02", "", RegexOptions.IgnoreCase)
        txt = Regex.Replace(txt, "\x01" + "FACE=" + "(.[^\x01]*)" + "\x02(.[^\x01]*)\x01\/FACE" + "\x02", "<font face=""$1"">$2</font>", RegexOptions.IgnoreCase)
        txt = Regex.Replace(txt, "\x02", "]", RegexOptions.IgnoreCase)
        txt = Regex.Replace(txt, "\x01", "[", RegexOptions.IgnoreCase)
        Return txt
    End Function
    ''' <summary>
    ''' Point-gated content: [tag=N]text[/tag] shows tCode1 when the viewer is logged in and either
    ''' matches _UserName, has UsePoint of at least N, or is a master; otherwise tCode2. The (^.*)
    ''' and (.*) groups take the text around the marker pair, so the templates must re-emit $1 and
    ''' $6 to keep it. Because ^.* is greedy, the last marker pair is the one matched. NeedPoint is
    ''' the whole text reduced to $3, that marker's number; UsePoint 30 against [tag=50] fails the
    ''' point test.
    ''' </summary>
    Private Function ValviNix_UbbCode_Get(ByVal strText As String, ByVal PostUserGroup As Integer, ByVal PostType As Integer, ByVal uCodeL As String, ByVal uCodeR As String, ByVal uCodeC As String, ByVal tCode1 As String, ByVal tCode2 As String, ByVal UsePoint As Integer, ByVal Flag As Integer)
        Dim txt As String = strText
        Dim iUsePoint As Integer
        Dim NeedPoint As Integer
        txt = Regex.Replace(txt, uCodeL, Chr(1) & uCodeC & "=$1" & Chr(2), RegexOptions.IgnoreCase)
        txt = Regex.Replace(txt, uCodeR, Chr(1) & "/" & uCodeC & Chr(2), RegexOptions.IgnoreCase)
        txt = Regex.Replace(txt, "(\x01" + uCodeC + "=*([0-9]*)\x02)(\x01\/" & uCodeC & "\x02)", "", RegexOptions.IgnoreCase)
        If (Flag = 1 Or PostUserGroup < 4) And PostType = 1 Then
            NeedPoint = Regex.Replace(txt, "(^.*)(\x01" + uCodeC + "=*([0-9]*)\x02)(.[^\x01]*)(\x01\/" & uCodeC & "\x02)(.*)", "$3", RegexOptions.IgnoreCase)
            If IsNumeric(NeedPoint) Then
                iUsePoint = Int(NeedPoint)
            Else
                iUsePoint = 0
            End If
            If _ValviNixUserName <> "" And (_ValviNixUserName = _UserName Or UsePoint >= iUsePoint Or _Master = True) Then
                txt = Regex.Replace(txt, "(^.*)(\x01" + uCodeC + "=*([0-9]*)\x02)(.[^\x01]*)(\x01\/" & uCodeC & "\x02)(.*)", tCode1, RegexOptions.IgnoreCase)
            Else
                txt = Regex.Replace(txt, "(^.*)(\x01" + uCodeC + "=*([0-9]*)\x02)(.[^\x01]*)(\x01\/" & uCodeC & "\x02)(.*)", tCode2, RegexOptions.IgnoreCase)
            End If
        Else
            ' When the flag or group test fails or PostType is not 1, the tags are dropped and the
            ' content is shown.
            txt = Regex.Replace(txt, "(\x01" + uCodeC + "=*([0-9]*)\x02)(.[^\x01]*)(\x01\/" & uCodeC & "\x02)", "$3", RegexOptions.IgnoreCase)
        End If
        txt = Regex.Replace(txt, "\x02", "]")
        txt = Regex.Replace(txt, "\x01", "[")
        Return txt
    End Function
    ''' <summary>
    ''' Reply-only content applies when setting 5 is 1 or PostUserGroup is below 4, and PostType is
    ''' 1. A logged-in viewer with FoundUser or Master sees the content under a gray notice; anyone
    ''' else gets only a red notice. In every other case the tags are dropped and the content is
    ''' shown.
    ''' </summary>
    Private Function UBB_REPLYVIEW(ByVal strText As String, ByVal PostUserGroup As Integer, ByVal PostType As Byte)
        Dim txt As String = strText
        txt = Regex.Replace(txt, "\[REPLYVIEW\]", Chr(1) + "REPLYVIEW" + Chr(2), RegexOptions.IgnoreCase)
        txt = Regex.Replace(txt, "\[\/REPLYVIEW\]", Chr(1) & "/REPLYVIEW" & Chr(2), RegexOptions.IgnoreCase)
        txt = Regex.Replace(txt, "(\x01REPLYVIEW\x02)(\x01\/REPLYVIEW\x02)", "", RegexOptions.IgnoreCase)
        If (CInt(_Forum_Setting(5)) = 1 Or PostUserGroup < 4) And PostType = 1 Then
            If _ValviNixUserName <> "" And (_FoundUser = True Or _Master = True) Then
                txt = Regex.Replace(txt, "(\x01REPLYVIEW\x02)(.[^\x01]*)(\x01\/REPLYVIEW\x02)", "<hr noshade size=1><font color=gray>以下内容只有<B>回复</B>后才可以浏览</font><BR>$2<hr noshade size=1>", RegexOptions.IgnoreCase)
            Else
                txt = Regex.Replace(txt, "(\x01REPLYVIEW\x02)(.[^\x01]*)(\x01\/REPLYVIEW\x02)", "<hr noshade size=1><font color=red>以下内容只有<B>回复</B>后才可以浏览</font><hr noshade size=1>", RegexOptions.IgnoreCase)
            End If
        Else
            txt = Regex.Replace(txt, "(\x01REPLYVIEW\x02)(.[^\x01]*)(\x01\/REPLYVIEW\x02)", "$2", RegexOptions.IgnoreCase)
        End If
        txt = Regex.Replace(txt, "\x02", "]")
        txt = Regex.Replace(txt, "\x01", "[")
        Return txt
    End Function
    ''' <summary>
    ''' Runs only when lean mode (code 39) is on and a table tag code is listed. The whole post is
    ''' then encoded with Server.HtmlEncode so raw markup shows as text, and wrapped in a red font
    ''' with a title. It needs HttpContext.Current, which is Nothing outside a web request.
    ''' </summary>
    Private Function ValviNix_fixHTML(ByVal strText) As String
        Dim txt As String = strText
        If InStr(_UBBCodes, ",39,") > 0 And (InStr(_UBBCodes, ",table,") > 0 Or InStr(_UBBCodes, ",td,") > 0 Or InStr(_UBBCodes, ",th,") > 0 Or InStr(_UBBCodes, ",tr,") > 0) Then
            txt = HttpContext.Current.Server.HtmlEncode(txt)
            txt = "<font color=""#FF3300"" title=""含无效标记"">" + txt + "</font>"
        End If
        ValviNix_fixHTML = txt
    End Function

    ''' <summary>
    ''' Accepts any value; DBNull gives vbNullString. The entities &amp;#8220; and &amp;#8221; are
    ''' turned into plain quotes before &amp;# is wrapped, otherwise they would be broken up too.
    ''' Each listed keyword is wrapped in &lt;I&gt;...&lt;/I&gt;, so "&lt;script" becomes
    ''' "&lt;&lt;I&gt;script&lt;/I&gt;" and the keyword no longer follows "&lt;" directly. Matching
    ''' ignores case, but the inserted "on" is lower case, so "ONLOAD" comes out as
    ''' "&lt;I&gt;onLOAD&lt;/I&gt;".
    ''' </summary>
    Public Function ValviNix_FilterJS(ByVal v) As String
        If Not IsDBNull(v) Then
            Dim s As String = CStr(v)
            s = Regex.Replace(CStr(v), "(&#8220;)", """", RegexOptions.IgnoreCase)
            s = Regex.Replace(s, "(&#8221;)", """", RegexOptions.IgnoreCase)
            s = Regex.Replace(s, "(&#)", "<I>&#</I>", RegexOptions.IgnoreCase)
            s = Regex.Replace(s, "(var)", "<I>var</I>", RegexOptions.IgnoreCase)
            s = Regex.Replace(s, "(function)", "<I>function</I>", RegexOptions.IgnoreCase)
            s = Regex.Replace(s, "(meta)", "<I>meta</I>", RegexOptions.IgnoreCase)
            s = Regex.Replace(s, "(script)", "<I>script</I>", RegexOptions.IgnoreCase)
            s = Regex.Replace(s, "(js:)", "<I>js:</I>", RegexOptions.IgnoreCase)
            s = Regex.Replace(s, "(about:)", "<I>about:</I>", RegexOptions.IgnoreCase)
            s = Regex.Replace(s, "(file:)", "<I>file:</I>", RegexOptions.IgnoreCase)
            s = Regex.Replace(s, "(Document.cookie)", "<I>Documents.cookie</I>", RegexOptions.IgnoreCase)
            s = Regex.Replace(s, "(vbs:)", "<I>vbs:</I>", RegexOptions.IgnoreCase)
            s = Regex.Replace(s, "((ifr|fr)ame)", "<I>$2ame</I>", RegexOptions.IgnoreCase)
            s = Regex.Replace(s, "(on(mouse|Exit|error|click|key|load))", "<I>on$2</I>", RegexOptions.IgnoreCase)
            ValviNix_FilterJS = s
        Else
            ValviNix_FilterJS = vbNullString
        End If
    End Function
    ''' <summary>
    ''' Works in two modes. Without code 39 all markup is escaped: &gt; and &lt; first, then each
    ''' space becomes "&lt;I&gt;&lt;/I&gt;&amp;nbsp;", which must follow the bracket escaping so the
    ''' inserted tags stay live. Quotes become entities and CR is removed. A double LF becomes a
    ''' paragraph break before single LFs become &lt;BR&gt;, so "a\r\n\r\nb" gives
    ''' "a&lt;/P&gt;&lt;P&gt; b". With code 39 markup is kept and each LF becomes
    ''' "&lt;/p&gt;&lt;p&gt; ". Tabs become &amp;nbsp; in both modes.
    ''' </summary>
    Public Function HDLabiHTMLEncode(ByVal fString As String) As String
        If Not IsDBNull(fString) Then
            Dim isLean As Boolean
            Dim r As String = fString
            isLean = True
            If IsDBNull(_UBBCodes) Then
                isLean = False
            Else
                If InStr(_UBBCodes, ",39,") = 0 Or _UBBCodes = "" Then
                    isLean = False
                End If
            End If
            If isLean = False Then
                r = Replace(r, ">", "&gt;")
                r = Replace(r, "<", "&lt;")
                r = Replace(r, " ", "<I></I>&nbsp;")
                r = Replace(r, """", "&quot;")
                r = Replace(r, "'", "&#39;")
                r = Replace(r, vbCr, "")
                r = Replace(r, vbLf & vbLf, "</P><P> ")
                r = Replace(r, vbLf, "<BR> ")
            Else
                r = Replace(r, vbCr, "")
                r = Replace(r, vbLf, "</p><p> ")
            End If
            r = Replace(r, vbTab, "&nbsp;")
            HDLabiHTMLEncode = r
        End If
    End Function
End Class
End Namespace
