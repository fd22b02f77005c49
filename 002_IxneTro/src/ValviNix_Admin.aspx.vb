''' <summary>
''' Host of the admin controls: the admin list, adding or editing an admin (ActionType Add, Edit
''' with AdminID) and an admin's menu rights (ActionType Press with AdminID).
''' </summary>
Public Class ValviNix_Admin
    Inherits System.Web.UI.Page
    Protected WithEvents MyValviNixAdminList As IxneTro.Controls.ValviNixAdminList
    Protected WithEvents MyValviNixAdmin As IxneTro.Controls.ValviNixAdmin
    Protected WithEvents MyValviNixAdminPress As IxneTro.Controls.ValviNixAdminPress

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim ValviNixForumConfig As New ValviNixCheck.ForumConfig("未知")
        If Not (ValviNixForumConfig.ValviNixUser.Master And ValviNixForumConfig.IIxneTroData.ValviNixChkMaster(Request.CurrentExecutionFilePath)) Then
            Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrType=1")
        End If
        Dim ActionType As String = Request.QueryString("ActionType")
        MyValviNixAdmin.Visible = ActionType = "Add" Or ActionType = "Edit"
        MyValviNixAdmin.IsAdd = ActionType = "Add"
        MyValviNixAdmin.ForumConfig = ValviNixForumConfig
        MyValviNixAdminPress.Visible = ActionType = "Press"
        MyValviNixAdminPress.ForumConfig = ValviNixForumConfig
        MyValviNixAdminList.Visible = Not (MyValviNixAdmin.Visible Or MyValviNixAdminPress.Visible)
        If MyValviNixAdminList.Visible Then MyValviNixAdminList.DataSource = ValviNixForumConfig.IIxneTroData.ValviNix_AdminList()
    End Sub
End Class
