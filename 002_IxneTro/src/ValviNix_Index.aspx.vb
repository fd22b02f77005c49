''' <summary>
''' The admin frame: a frame set of the menu frame and Main; with Frame=Menu, the menu frame itself
''' (the shortcut bar and the admin pages this admin may open, from ValviNixLoadMenu).
''' </summary>
Public Class ValviNix_Index
    Inherits System.Web.UI.Page
    Protected WithEvents PlaFrames, PlaMenu As System.Web.UI.WebControls.PlaceHolder
    Protected WithEvents LitMenu As System.Web.UI.WebControls.Literal

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim ValviNixForumConfig As New ValviNixCheck.ForumConfig("未知")
        If Not (ValviNixForumConfig.ValviNixUser.Master And ValviNixForumConfig.IIxneTroData.ValviNixChkMaster(Request.CurrentExecutionFilePath)) Then
            Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrType=1")
        End If
        PlaMenu.Visible = Request.QueryString("Frame") = "Menu"
        PlaFrames.Visible = Not PlaMenu.Visible
        For Each MenuClass As String In Split(ValviNixForumConfig.IIxneTroData.ValviNixLoadMenu(), ",")
            For Each MenuItem As String In Split(MenuClass, "@#")
                Dim Link() As String = Split(MenuItem, "$||$")
                LitMenu.Text &= If(Link.Length = 1, "<p><b>" & MenuItem & "</b>", "<br><a href=""" & Link(1) & """ target=""Main"">" & Link(0) & "</a>")
            Next
        Next
    End Sub
End Class
