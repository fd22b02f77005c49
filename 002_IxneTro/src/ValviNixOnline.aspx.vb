' Builds, on every load, a client script listing who is online for the configured forum. Each
' visitor record is turned into escaped fields inside one JavaScript string literal, and site
' settings decide per field whether the real value or a placeholder is written. The script then
' sets paging variables and caption strings, calls reshow and showonlist, and is registered as a
' startup script.
Imports System.Text

Public Class ValviNixOnline
	Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

   'This call is required by the Web Form Designer.
   <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

   End Sub

	'NOTE: The following placeholder declaration is required by the Web Form Designer.
	'Do not delete or move it.
	Private designerPlaceholderDeclaration As System.Object

	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub

#End Region

	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Dim sb As New StringBuilder()
		' Records are written as name, status, arrival time, last activity time, browser and IP.
		' Each field ends with "^&%&" and each record ends with "@#^|@", so whatever parses
		' OnlineStr must split on these markers in this order.
		sb.Append("<script language=""javascript"">" & vbLf & "var OnlineStr='")

		Dim ValviNixForumConfig As New IxneTro.ValviNixCheck.ForumConfig("")

		Dim ValviNixOnline As IxneTro.Components.ValviNixOnline
		Dim ValviNixOnlines As IxneTro.Components.ValviNixOnlines = ValviNixForumConfig.IIxneTroData.ValviNixOnlines(ValviNixForumConfig.ForumID)
		Dim Di As Integer
		For Di = 0 To ValviNixOnlines.Count - 1
			ValviNixOnline = ValviNixOnlines(Di)
			sb.Append(JsStringEncode(CStr(ValviNixOnline.UserName)) & "^&%&")
			If CInt(ValviNixForumConfig.CIxneTro.Default_Setting(41)) = 1 Then
				sb.Append(JsStringEncode(CStr(ValviNixOnline.UserStats)) & "^&%&")
			Else
				sb.Append("未知^&%&")
			End If

			' Settings 42 and 39 are used directly as conditions, so any nonzero value shows the
			' real data. Settings 41 and 43 must equal exactly 1.
			If CInt(ValviNixForumConfig.CIxneTro.Default_Setting(42)) Then
				sb.Append(JsStringEncode(CStr(ValviNixOnline.ComeTime)) & "^&%&")
				sb.Append(JsStringEncode(CStr(ValviNixOnline.LastTime)) & "^&%&")
			Else
				sb.Append("保密^&%&")
				sb.Append("保密^&%&")
			End If

			If CInt(ValviNixForumConfig.CIxneTro.Default_Setting(43)) = 1 Then
				sb.Append(JsStringEncode(CStr(ValviNixOnline.Browser)) & "^&%&")
			Else
				sb.Append("保密^&%&")
			End If

			If CInt(ValviNixForumConfig.CIxneTro.Default_Setting(39)) Then
				sb.Append(JsStringEncode(CStr(ValviNixOnline.UserIP)) & "@#^|@")
			Else
				sb.Append("保密@#^|@")
			End If
		Next
		sb.Append("';" & vbLf)
		sb.Append(ControlChars.Lf)
		' Writes nine piclist entries, indexes 0 through 8, all pointing to the same image.
		For Di = 0 To 8
			sb.Append("piclist[" & Di & "]='Skins/Default/vip.gif';" & vbLf)
		Next
		' Count matches the number of records written above. ForumID and UserID are numbers and
		' are concatenated without encoding. The script assigns into piclist and Strings and calls
		' reshow and showonlist without defining them, so those must already exist on the page.
		sb.Append("nowbodarid=" & ValviNixForumConfig.ForumID & ";myid='" & ValviNixForumConfig.ValviNixUser.UserID & "';Count=" & ValviNixOnlines.Count & ";pageCount=10;PageSize=60;page=1;Selectlist=',stats,startime,lastimebk,browser';" & vbLf)
		sb.Append("Strings[Strings.length]='在线列表';Strings[Strings.length]='关闭详细列表';Strings[Strings.length]='显示详细列表';Strings[Strings.length]='隐身会员';Strings[Strings.length]='阳光会员';Strings[Strings.length]='目前位置：';Strings[Strings.length]='来访时间：';Strings[Strings.length]='活动时间：';Strings[Strings.length]='操作系统：';Strings[Strings.length]='浏 览 器：';Strings[Strings.length]='I P地 址：';Strings[Strings.length]='来源鉴定：';Strings[Strings.length]='查看资料';Strings[Strings.length]='给他留言';reshow(0);")
		sb.Append("showonlist(OnlineStr);" & vbLf)
		sb.Append("</script>")
		' ASP.NET keeps only the first startup script registered under a given key on one page.
		Page.RegisterStartupScript("OnlineStr", sb.ToString)

		ValviNixOnline = Nothing
		ValviNixOnlines = Nothing

		ValviNixForumConfig = Nothing
	End Sub

	Private Function JsStringEncode(ByVal value As String) As String
		If value Is Nothing Then Return ""
		Dim result As New StringBuilder(value.Length)
		Dim c As Char
		Dim i As Integer
		For i = 0 To value.Length - 1
			c = value.Chars(i)
			Select Case c
				Case "\"c
					result.Append("\\")
				Case "'"c
					result.Append("\'")
				Case """"c
					result.Append("\""")
				Case "<"c, ">"c, "&"c
					result.Append("\u" & AscW(c).ToString("x4"))
				Case Else
					If AscW(c) < 32 OrElse AscW(c) = &H2028 OrElse AscW(c) = &H2029 Then
						result.Append("\u" & AscW(c).ToString("x4"))
					Else
						result.Append(c)
					End If
			End Select
		Next
		Return result.ToString()
	End Function
End Class
