' Admin page for quick-launch entries, guarded by the same two master checks as the other admin
' pages. The query value ActionType picks one of four paths. Add shows the entry form. Modify
' shows the same form with IsModify set. Del calls Del. Any other value lists the current user's
' entries, filtered by user name. Del checks QuickID, deletes the entry for the current user, logs
' the deletion and moves the request to the message page with a success or failure message.
Option Strict On
Imports IxneTro.ValviNixCheck
Imports System.Web

Public Class ValviNix_Quick
    Inherits System.Web.UI.Page
#Region " Web 窗体设计器生成的代码 "

    '该调用是 Web 窗体设计器所必需的。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents MyValviNixQuickList As IxneTro.Controls.ValviNixQuickList
    Protected WithEvents MyValviNixAddQuick As IxneTro.Controls.ValviNixAddQuick

    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Response.Expires = -1
        Response.ExpiresAbsolute = Now
        Response.CacheControl = "no-cache"

        MyValviNixQuickList.Visible = False
        MyValviNixAddQuick.Visible = False

        Dim ValviNixForumConfig As ForumConfig

        ValviNixForumConfig = New ForumConfig("未知")

        If ValviNixForumConfig.ValviNixUser.Master = False Or _
                ValviNixForumConfig.IIxneTroData.ValviNixChkMaster(Request.CurrentExecutionFilePath.ToString.Replace("'", "").Trim) = False Then
            Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrType=1")
        Else
            ' Case matching is exact, so a missing or unknown ActionType falls to the list view.
            Select Case Request.QueryString("ActionType")
                Case "Add"
                    MyValviNixAddQuick.Visible = True
                    MyValviNixAddQuick.ForumConfig = ValviNixForumConfig
                Case "Modify"
                    MyValviNixAddQuick.Visible = True
                    MyValviNixAddQuick.IsModify = True
                    MyValviNixAddQuick.ForumConfig = ValviNixForumConfig
                Case "Del"
                    ' Del sends the request to the message page in every outcome, so no control is
                    ' made visible on this path.
                    Call Del(ValviNixForumConfig)
                Case Else

                    MyValviNixQuickList.Visible = True
                    MyValviNixQuickList.ForumConfig = ValviNixForumConfig
                    MyValviNixQuickList.DataSource = ValviNixForumConfig.IIxneTroData.ValviNix_QuickLaunch(ValviNixForumConfig.ValviNixUser.UserName)
            End Select
        End If

        ValviNixForumConfig = Nothing
    End Sub

    ''' <summary>
    ''' boolError starts False and is set only when QuickID is empty or not an integer.
    ''' </summary>
    Private Sub Del(ByVal ValviNixForumConfig As ForumConfig)
        Dim boolError As Boolean


        ' An absent key gives Nothing, and VB's = treats Nothing as equal to "", so a missing
        ' QuickID and an empty one both count as errors.
        If Request.QueryString("QuickID") = "" Then
            boolError = True
        Else
            If ValviNixForumConfig.ValviNixIsInteger(Request.QueryString("QuickID")) = False Then
                boolError = True
            End If
        End If

        If boolError = True Then
            HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=请指定正确的参数。")
            ' Exit Sub keeps a bad QuickID from reaching the CInt conversion below.
            Exit Sub
        End If

        ' The delete gets both the numeric ID and the user name, so an entry is matched to its
        ' owner; "12" converts to 12. The log and success message follow only when the call
        ' returns True.
        If ValviNixForumConfig.IIxneTroData.ValviNixDelQuickLaunch(CInt(Request.QueryString("QuickID")), ValviNixForumConfig.ValviNixUser.UserName) = True Then

            ' The log text embeds the raw QuickID inside bold tags and records ActionType.Other,
            ' the user name and the current path.
            ValviNixForumConfig.IIxneTroData.ValviNixInsertIntoLog(0, 0, "删除论坛快捷方式<b>" & Request.QueryString("QuickID") & "</b>", ActionType.Other, ValviNixForumConfig.ValviNixUser.UserName, HttpContext.Current.Request.CurrentExecutionFilePath)

            HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=1&SucMessages=删除论坛快捷方式<b>" & Request.QueryString("QuickID") & "</b>成功！")
            Exit Sub
        Else
            ' ErrMessages carries the generic error text and the failed ID joined by a comma.
            HttpContext.Current.Server.Transfer("ValviNix_Message.aspx?MessageType=0&ErrMessages=发生未知错误。,删除论坛快捷方式<b>" & Request.QueryString("QuickID") & "</b>失败。")
        End If
    End Sub
End Class
