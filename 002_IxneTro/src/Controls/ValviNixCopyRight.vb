' Renders one fixed notice line whose only variable part, shown in bold, is the first entry of
' Default_Info on a newly built ForumConfig.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports IxneTro.ValviNixCheck
Imports System.Web.HttpContext
Imports IxneTro.Utils.ManagePage

Namespace Controls

     Public Class ValviNixCopyRight
          Inherits Control

          ''' <summary>
          ''' The lifecycle overrides only call their base implementations and add no behaviour.
          ''' </summary>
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

               controls.Add(New LiteralControl("当前论坛由<a href=http://www.BridaLor.example target=_blank>solsaren</a>授权给　<b>" & mfc.CIxneTro.Default_Info(0) & "</b>　正式使用，当前版本为IxneTro V3.0.0 Access共享版"))

               mfc = Nothing

          End Sub

     End Class

End Namespace
