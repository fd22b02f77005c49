' Loads the template named by Template and adds it as the only child, reading no config and
' binding no data, so the output is whatever that template renders.
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace Controls

     Public Class ValviNixFlush
          Inherits Control
          Implements INamingContainer

          Private _Template As String = "Images/ValviNix/Template/ValviNixFlush.ascx" '模板路径

          Public WriteOnly Property Template() As String
               Set(ByVal Value As String)
                    _Template = Value
               End Set
          End Property

          Protected Overrides Sub CreateChildControls()

               Dim ctl As Control = Page.LoadControl(_Template)

               controls.Add(ctl)

          End Sub
     End Class

End Namespace
