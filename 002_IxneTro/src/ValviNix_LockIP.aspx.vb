''' <summary>
''' Host of the locked-address controls: the form that locks a range and the list that unlocks.
''' </summary>
Public Class ValviNix_LockIP
    Inherits System.Web.UI.Page
    Protected WithEvents MyValviNixLockIP As IxneTro.Controls.ValviNixLockIP
    Protected WithEvents MyValviNixLockIPList As IxneTro.Controls.ValviNixLockIPList

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim ValviNixForumConfig As New ValviNixCheck.ForumConfig("未知")
        ' Non-admins are transferred to the message page before either control is set up.
        If Not (ValviNixForumConfig.ValviNixUser.Master And ValviNixForumConfig.IIxneTroData.ValviNixChkMaster(Request.CurrentExecutionFilePath)) Then
            Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrType=1")
        End If
        MyValviNixLockIP.ForumConfig = ValviNixForumConfig
        MyValviNixLockIPList.ForumConfig = ValviNixForumConfig
        ' The list is reloaded from ValviNixLockIPS on every request, so a range just locked or
        ' unlocked shows on the next load.
        MyValviNixLockIPList.DataSource = ValviNixForumConfig.IIxneTroData.ValviNixLockIPS()
    End Sub
End Class
