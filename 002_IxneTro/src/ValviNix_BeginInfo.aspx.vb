''' <summary>
''' Shows a forum master the text of one of three XML files under Xml/, picked by the FileName query
''' value, in an editable text box with a caption naming the file. It uses the same no-cache headers
''' and master check as the other admin pages. Each case loads its file into a DataSet, copies the
''' text column of the first row of its table, then clears and disposes the DataSet. Any other or
''' absent FileName falls back to RegText.xml.
''' </summary>
Public Class ValviNix_BeginInfo
	Inherits System.Web.UI.Page

    Protected WithEvents TableBeginInfo As System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents LitFileName As System.Web.UI.WebControls.Literal
    Protected WithEvents TxtContent As System.Web.UI.WebControls.TextBox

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

        ' The comparison is case-sensitive, so FileName=regtext matches no case and lands in Case
        ' Else, which loads the same file as RegText.
        Select Case Request.QueryString("FileName")
            Case "RegText"
                LitFileName.Text = "注册条款修改"
                Dim xml As New DataSet
                xml.ReadXml(Server.MapPath("Xml/RegText.xml"))
                ' The file must parse into a table named regtext with at least one row and a text
                ' column. If that table is missing, Tables returns Nothing and the access throws;
                ' if it is empty, Rows(0) throws.
                TxtContent.Text = CStr(xml.Tables("regtext").Rows(0).Item("text"))
                xml.Clear()
                xml.Dispose()
            Case "RegMailBody"
                LitFileName.Text = "注册发送邮件内容修改"
                Dim xml As New DataSet
                xml.ReadXml(Server.MapPath("Xml/RegMailBody.xml"))
                TxtContent.Text = CStr(xml.Tables("mailtext").Rows(0).Item("text"))
                xml.Clear()
                xml.Dispose()
            Case "SmsBody"
                LitFileName.Text = "注册发送短信修改"
                Dim xml As New DataSet
                xml.ReadXml(Server.MapPath("Xml/SmsBody.xml"))
                TxtContent.Text = CStr(xml.Tables("smstext").Rows(0).Item("text"))
                xml.Clear()
                xml.Dispose()
            Case Else
                LitFileName.Text = "注册条款修改"
                Dim xml As New DataSet
                xml.ReadXml(Server.MapPath("Xml/RegText.xml"))
                TxtContent.Text = CStr(xml.Tables("regtext").Rows(0).Item("text"))
                xml.Clear()
                xml.Dispose()
        End Select
        ValviNixForumConfig = Nothing
    End Sub

End Class
