' Admin page that shows either a data list or the flush and post-data controls, and only to a user
' who passes both master checks. A ForumConfig built for each request supplies the user, the data
' layer and the list's data source. The query value Action picks which controls render, and users
' who fail either check are sent to the message page instead.
Option Strict On
Imports IxneTro.ValviNixCheck

Public Class ValviNix_PostData
    Inherits System.Web.UI.Page
#Region " Web 窗体设计器生成的代码 "

    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents MyValviNixDataList As IxneTro.Controls.ValviNixDataList
    Protected WithEvents MyValviNixFlush As IxneTro.Controls.ValviNixFlush
    Protected WithEvents MyValviNixPostData As IxneTro.Controls.ValviNixPostData

    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' A negative Expires, an absolute expiry of now and no-cache make the browser fetch the
        ' page again on each visit, so it shows current data.
        Response.Expires = -1
        Response.ExpiresAbsolute = Now
        Response.CacheControl = "no-cache"


        ' All three controls start hidden, so only the branch chosen below renders anything.
        MyValviNixDataList.Visible = False
        MyValviNixFlush.Visible = False
        MyValviNixPostData.Visible = False

        Dim ValviNixForumConfig As ForumConfig

        ValviNixForumConfig = New ForumConfig("未知")

        ' VB Or does not short-circuit, so ValviNixChkMaster runs even for non-master users. The
        ' path is passed with apostrophes removed and trimmed, so "/a'b.aspx " becomes "/ab.aspx".
        If ValviNixForumConfig.ValviNixUser.Master = False Or _
                ValviNixForumConfig.IIxneTroData.ValviNixChkMaster(Request.CurrentExecutionFilePath.ToString.Replace("'", "").Trim) = False Then
            Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrType=1")
        Else
            ' Select Case matches "DefaultTable" exactly. A missing or differently spelled Action
            ' falls to Case Else.
            Select Case Request.QueryString("Action")
                Case "DefaultTable"
                    MyValviNixDataList.Visible = True
                    MyValviNixDataList.ForumConfig = ValviNixForumConfig
                    MyValviNixDataList.DataSource = ValviNixForumConfig.IIxneTroData.ValviNixLists()
                Case Else
                    MyValviNixFlush.Visible = True
                    MyValviNixPostData.Visible = True
            End Select
        End If

        ValviNixForumConfig = Nothing
    End Sub

End Class
