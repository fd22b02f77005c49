' Lists forum log entries of one type, page by page, and lets a master delete selected entries or
' clear the entries of that type. Page_Load runs the shared master check and reads LogType from
' the query string. On a first GET it binds one page of logs; on a postback it handles the delete
' form instead. Binding fetches one page from ValviNix_GetLog and gives the split-page control the
' same page size, the record count and the current page. Deletions are logged, then end in a
' transfer to ValviNix_Message.aspx.
Imports IxneTro.ValviNixCheck
Public Class ValviNix_Event
	Inherits System.Web.UI.Page
    Protected WithEvents MyValviNix_Event As IxneTro.Controls.ValviNix_Event
    Protected WithEvents MyValviNixSplitPage As IxneTro.Controls.ValviNixSplitPage

#Region " Web 窗体设计器生成的代码 "

	'该调用是 Web 窗体设计器所必需的。
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub

	Private designerPlaceholderDeclaration As System.Object

	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: Web 窗体设计器要求该方法调用
		InitializeComponent()
	End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Response.Expires = -1
        Response.ExpiresAbsolute = Now()
        Response.CacheControl = "no-cache"
        Dim ValviNixForumConfig As New ValviNixCheck.ForumConfig("未知")
        If Not (ValviNixForumConfig.ValviNixUser.Master And ValviNixForumConfig.IIxneTroData.ValviNixChkMaster(Request.CurrentExecutionFilePath.ToString.Replace("'", "").Trim)) Then
            Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrType=1")
            Exit Sub
        End If
        ' An empty or non-integer LogType becomes 0. A value that ValviNixIsInteger accepts but
        ' that lies outside 0 to 255 makes Convert.ToByte throw an OverflowException.
        Dim LogType As Byte
        If Request.QueryString("LogType") = "" Then
            LogType = 0
        Else
            If Not ValviNixForumConfig.ValviNixIsInteger(Request.QueryString("LogType")) Then
                LogType = 0
            Else
                LogType = Convert.ToByte(Request.QueryString("LogType"))
            End If
        End If
        If Not IsPostBack Then
            Call ValviNix_Logs(ValviNixForumConfig, LogType)
        Else
            ' A postback does not rebind the list, so a post whose Submit_Del matches neither
            ' button label renders the page with no data source set.
            Call Del_ValviNix_Logs(ValviNixForumConfig, LogType)
        End If
        ValviNixForumConfig = Nothing
    End Sub
    Private Sub ValviNix_Logs(ByVal ValviNixForumConfig As ForumConfig, ByVal LogType As Byte)
        Dim CurrentPage As Int32
        ' A posted Page value wins over the query string: with Form Page=3 and ?Page=5, page 3 is
        ' shown. Blank or non-integer values fall back to page 1.
        If Request.Form("Page") = "" Then
            If Request.QueryString("Page") = "" Then
                CurrentPage = 1
            Else
                If Not ValviNixForumConfig.ValviNixIsInteger(Request.QueryString("Page")) Then
                    CurrentPage = 1
                Else
                    CurrentPage = CInt(Request.QueryString("Page"))
                End If
            End If
        Else
            If Not ValviNixForumConfig.ValviNixIsInteger(Request.Form("Page")) Then
                CurrentPage = 1
            Else
                CurrentPage = CInt(Request.Form("Page"))
            End If
        End If
        ' The same Default_Setting(32) value is the page size for the query and EveryPage for the
        ' pager, so the pager's page count matches what was fetched.
        Dim MyValviNixLogs As IxneTro.Components.ValviNixLogs = ValviNixForumConfig.IIxneTroData.ValviNix_GetLog(LogType, CInt(ValviNixForumConfig.CIxneTro.Default_Setting(32)), CurrentPage)
        MyValviNix_Event.DataSource = MyValviNixLogs
        ' LogType is carried in the pager's base URL so that page links keep the current filter.
        MyValviNixSplitPage.FileUrl = "ValviNix_Event.aspx?LogType=" & LogType.ToString
        MyValviNixSplitPage.EveryPage = CInt(ValviNixForumConfig.CIxneTro.Default_Setting(32))
        MyValviNixSplitPage.TotalRec = MyValviNixLogs.LogCount
        MyValviNixSplitPage.CurrentPage = CurrentPage
    End Sub
    Private Sub Del_ValviNix_Logs(ByVal ValviNixForumConfig As ForumConfig, ByVal LogType As Byte)
        If Request.Form("Submit_Del") = "删 除" Then
            If Request.Form("LogID") = "" Then
                Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=请指定你所要删除的日志。")
                Exit Sub
            End If
            ' After the stripping, the list must match comma-separated integers: "4, 7,12" passes
            ' unchanged, while "4 7" fails the pattern and transfers to the error page.
            Dim DelIDList As String = Request.Form("LogID").Replace("'", "").Replace(";", "").Replace("--", "").Replace(")", "")
            If Not System.Text.RegularExpressions.Regex.IsMatch(DelIDList, "^\s*\d+(\s*,\s*\d+)*\s*$") Then
                Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=请指定你所要删除的日志。")
                Exit Sub
            End If
            If ValviNixForumConfig.IIxneTroData.ValviNix_DelLogs(DelIDList) Then
                ValviNixForumConfig.IIxneTroData.ValviNixInsertIntoLog(0, 0, "删除论坛日志", 1, ValviNixForumConfig.ValviNixUser.UserName, Request.CurrentExecutionFilePath)
                Server.Transfer("ValviNix_Message.aspx?MessageType=1&SucMessages=删除论坛日志成功！")
            Else
                Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=发生未知错误。,删除论坛日志失败。")
            End If
        ElseIf Request.Form("Submit_Del") = "清空日志" Then
            ' This call is passed the Byte LogType rather than an ID list, so the clear is scoped
            ' by the log type taken from the query string.
            If ValviNixForumConfig.IIxneTroData.ValviNix_DelLogs(LogType) Then
                ValviNixForumConfig.IIxneTroData.ValviNixInsertIntoLog(0, 0, "清空论坛日志", 1, ValviNixForumConfig.ValviNixUser.UserName, Request.CurrentExecutionFilePath)
                Server.Transfer("ValviNix_Message.aspx?MessageType=1&SucMessages=清空论坛日志成功！")
            Else
                Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=发生未知错误。,清空论坛日志失败。")
            End If

        End If
    End Sub
End Class
