''' <summary>
''' Host of the bulk move control ValviNix_AllMove.
''' </summary>
Public Class ValviNix_AllMove
    Inherits System.Web.UI.Page
    Protected WithEvents MyValviNix_AllMove As IxneTro.Controls.ValviNix_AllMove

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim ValviNixForumConfig As New ValviNixCheck.ForumConfig("未知")
        ' Non-admins, or a Master the path check refuses, are transferred away here. The transfer
        ' ends this page, so the move control is configured only for admins.
        If Not (ValviNixForumConfig.ValviNixUser.Master And ValviNixForumConfig.IIxneTroData.ValviNixChkMaster(Request.CurrentExecutionFilePath)) Then
            Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrType=1")
        End If
        MyValviNix_AllMove.ForumConfig = ValviNixForumConfig
    End Sub
End Class
