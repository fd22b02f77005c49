''' <summary>
''' Host of the link list (ValviNix_Link): lists the links, adds one, edits one (ActionType Edit
''' with LinkID) and deletes one (ActionType Del with LinkID).
''' </summary>
Public Class ValviNix_Link
    Inherits System.Web.UI.Page
    Protected WithEvents MyValviNix_Link As IxneTro.Controls.ValviNix_Link
    Protected WithEvents LinkName, LinkReadMe, LinkUrl, LogoUrl As System.Web.UI.WebControls.TextBox
    Protected WithEvents IsLogo As System.Web.UI.WebControls.CheckBox

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim ValviNixForumConfig As New ValviNixCheck.ForumConfig("未知")
        If Not (ValviNixForumConfig.ValviNixUser.Master And ValviNixForumConfig.IIxneTroData.ValviNixChkMaster(Request.CurrentExecutionFilePath)) Then
            Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrType=1")
        End If
        Dim Data As IxneTro.Components.IIxneTroData = ValviNixForumConfig.IIxneTroData
        Dim ActionType As String = Request.QueryString("ActionType")
        Dim LinkID As Integer
        ' Edit and Del need an integer LinkID in the query string; without one, the message page
        ' takes over. For an add, LinkID stays 0.
        If ActionType = "Edit" Or ActionType = "Del" Then
            If Not ValviNixForumConfig.ValviNixIsInteger(Request.QueryString("LinkID")) Then Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=请指定正确的参数。")
            LinkID = CInt(Request.QueryString("LinkID"))
        End If
        ' A delete acts on any request, posted or not. It is logged and then transferred to the
        ' success message.
        If ActionType = "Del" Then
            Data.ValviNix_DelLink(LinkID)
            Data.ValviNixInsertIntoLog(0, 0, "删除友情链接<b>" & LinkID & "</b>", 1, ValviNixForumConfig.ValviNixUser.UserName, Request.CurrentExecutionFilePath)
            Server.Transfer("ValviNix_Message.aspx?MessageType=1&SucMessages=删除友情链接<b>" & LinkID & "</b>成功！")
        ElseIf IsPostBack Then
            Dim Link As New IxneTro.Components.ValviNixLink
            Link.LinkID = LinkID
            Link.LinkName = LinkName.Text.Trim
            Link.LinkReadMe = LinkReadMe.Text.Trim
            Link.LinkUrl = LinkUrl.Text.Trim
            Link.LogoUrl = LogoUrl.Text.Trim
            Link.IsLogo = IsLogo.Checked
            If ActionType = "Edit" Then Data.ValviNix_EditLink(Link) Else Data.ValviNix_AddLink(Link)
            Data.ValviNixInsertIntoLog(0, 0, "保存友情链接<b>" & Server.HtmlEncode(Link.LinkName) & "</b>", 1, ValviNixForumConfig.ValviNixUser.UserName, Request.CurrentExecutionFilePath)
            ' The name is HTML-encoded and then URL-encoded for the query string, so A&B becomes
            ' A&amp;B and then A%26amp%3bB.
            Server.Transfer("ValviNix_Message.aspx?MessageType=1&SucMessages=保存友情链接<b>" & Server.UrlEncode(Server.HtmlEncode(Link.LinkName)) & "</b>成功！")
        ElseIf ActionType = "Edit" Then
            Dim Link As IxneTro.Components.ValviNixLink = Data.ValviNix_GetSingerLink(LinkID)
            LinkName.Text = Link.LinkName
            LinkReadMe.Text = Link.LinkReadMe
            LinkUrl.Text = Link.LinkUrl
            LogoUrl.Text = Link.LogoUrl
            IsLogo.Checked = Link.IsLogo
        End If
        ' The list is bound on every request that reaches here: a first load, or an Edit load that
        ' has just filled the boxes.
        MyValviNix_Link.DataSource = Data.ValviNix_Links()
    End Sub
End Class
