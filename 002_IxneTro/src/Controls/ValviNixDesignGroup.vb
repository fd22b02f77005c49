' Emits a fixed block of five table rows, each with a 20%-wide label cell and a details cell, as
' one LiteralControl. No table element is written around them, so the hosting markup must supply
' it. The lifecycle overrides only call their base implementations.
Imports System.Text
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports IxneTro.ValviNixCheck
Imports System.Web.HttpContext
Imports IxneTro.Utils.ManagePage

Namespace Controls

     Public Class ValviNixDesignGroup
          Inherits Control

          Protected Overrides Sub OnInit(ByVal e As EventArgs)

               MyBase.OnInit(e)

          End Sub 'OnInit 

          Protected Overrides Sub OnLoad(ByVal e As EventArgs)

               MyBase.OnLoad(e)

          End Sub 'OnLoad 

          Protected Overrides Sub OnPreRender(ByVal e As EventArgs)

               MyBase.OnPreRender(e)

          End Sub 'OnPreRender 

          Protected Overrides Sub CreateChildControls()

               Dim mfc As New IxneTro.ValviNixCheck.ForumConfig("未知")
               Dim strCopyRight As New StringBuilder

               ' Each row ends with a line feed, so the emitted markup stays one row per line.
               strcopyRight.Append("<TR><TD width=""20%""><U>系统设计</U></TD><TD><a href=""http://www.ixnetro.example/ValviNixShowUser.aspx?UserName=示例用户甲"">示例用户甲</a>，000-0000000，<a href=""mailto:Webmaster@BridaLor.example"">Webmaster@BridaLor.example</a></TD></TR>" & vbLf)
               strcopyRight.Append("<TR><TD width=""20%""><U>程序设计</U></TD><TD><a href=""http://www.ixnetro.example/ValviNixShowUser.aspx?UserName=示例用户甲"">示例用户甲</a>，000-0000000，<a href=""mailto:Webmaster@BridaLor.example"">Webmaster@BridaLor.example</a></TD></TR>" & vbLf)
               strcopyRight.Append("<TR><TD width=""20%""><U>美工设计</U></TD><TD><a href=""http://www.ixnetro.example/ValviNixShowUser.aspx?UserName=示例用户乙"">示例用户乙</a></TD></TR>" & vbLf)
               strcopyRight.Append("<TR><TD width=""20%""><U>商业发展</U></TD><TD>示例用户甲（000-0000000，<a href=""mailto:Webmaster@BridaLor.example"">Webmaster@BridaLor.example</a>），<a href=""http://www.ixnetro.example/ValviNixShowUser.aspx?UserName=示例用户丙"">示例用户丙</a></TD></TR>" & vbLf)
               strcopyRight.Append("<TR><TD width=""20%""><U>插件开发</U></TD><TD>热点论坛插件开发组织（IxneTro Plus Organization）</TD></TR>" & vbLf)

               ' The whole block is added as a single literal child, so none of its parts can be
               ' reached as a control.
               controls.Add(New LiteralControl(strCopyRight.ToString))

               mfc = Nothing

          End Sub

     End Class

End Namespace
