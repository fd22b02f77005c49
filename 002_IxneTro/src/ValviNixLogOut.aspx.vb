Imports IxneTro.ValviNixCheck
Imports IxneTro.Services
''' <summary>
''' Logs out by expiring the login cookie and clearing the session user, then redirects to
''' IxneTro.aspx.
''' </summary>
Public Class ValviNixLogOut
    Inherits System.Web.UI.Page

#Region " Web 窗体设计器生成的代码 "
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    '注意: 以下占位符声明是 Web 窗体设计器所必需的。
    '不要删除或移动它。
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim MyValviNixConfiguration As New ForumConfig("")
        ' The path must match the one the cookie was set with, or the browser keeps the old
        ' cookie.
        Response.Cookies("IxneTro").Path = MyValviNixConfiguration.CIxneTro.Default_Cookies
        ' A past expiry date makes the browser drop the cookie.
        Response.Cookies("IxneTro").Expires = System.DateTime.Now.AddDays(-10) 'cookies过期时间设为10天前
        Response.Cookies("IxneTro")("ValviNixUserName") = ""                      '用户名
        Response.Cookies("IxneTro")("ValviNixUserPassword") = ""                    '用户密码
        Response.Cookies("IxneTro")("ValviNixUserGroup") = ""                        '用户等级
        Response.Cookies("IxneTro")("ValviNixUserHidden") = 0                     '用户是否隐身
        Response.Cookies("IxneTro")("ValviNixUserID") = 0                          '用户ID
        Session("UserID") = Nothing
        Response.Redirect("IxneTro.aspx")
    End Sub
End Class
