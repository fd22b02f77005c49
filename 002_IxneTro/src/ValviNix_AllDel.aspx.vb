''' <summary>
''' Host of the bulk delete control ValviNix_AllDel.
''' </summary>
Public Class ValviNix_AllDel
    Inherits System.Web.UI.Page
    Protected WithEvents MyValviNix_AllDel As IxneTro.Controls.ValviNix_AllDel

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim ValviNixForumConfig As New ValviNixCheck.ForumConfig("未知")
        ' Only a Master user whose ValviNixChkMaster check passes for this page path goes on.
        ' Anyone else is transferred to the message page, which ends this page before the control
        ' is configured.
        If Not (ValviNixForumConfig.ValviNixUser.Master And ValviNixForumConfig.IIxneTroData.ValviNixChkMaster(Request.CurrentExecutionFilePath)) Then
            Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrType=1")
        End If
        MyValviNix_AllDel.ForumConfig = ValviNixForumConfig
    End Sub
End Class
