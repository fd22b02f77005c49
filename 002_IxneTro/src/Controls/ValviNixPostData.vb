' Drives a progress display when the Submit_Move button is clicked. The handler flushes the output
' rendered so far, then writes a table holding a bar image img2 and a text span txt2. It then
' writes and flushes 101 script blocks that widen the bar and update the text step by step. Each
' flush sends one step to the browser right away, so the bar grows while the request is still
' running. The template only has to supply the Submit_Move button.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports IxneTro.ValviNixCheck
Imports System.Web.HttpContext
Imports IxneTro.Utils.ManagePage

Namespace Controls

     Public Class ValviNixPostData
          Inherits Control
          Implements INamingContainer

          Private _ForumConfig As ForumConfig '论坛配置
          Private _Template As String = "Images/ValviNix/Template/ValviNixPostData.ascx" '模板路径
          ''' <summary>
          ''' Taken from the template in InitializeTemplate; if the template lacks a Submit_Move
          ''' button, AddHandler throws on Nothing.
          ''' </summary>
          Dim Submit_Move As Button '提交转移数据按钮


          Public WriteOnly Property ForumConfig() As ForumConfig
               Set(ByVal Value As ForumConfig)
                    _ForumConfig = Value
               End Set
          End Property

          Public WriteOnly Property Template() As String
               Set(ByVal Value As String)
                    _Template = Value
               End Set
          End Property

          Protected Overrides Sub CreateChildControls()

               Dim Ctl As Control = Page.LoadControl(_Template)

               InitializeTemplate(Ctl)

               controls.Add(Ctl)

          End Sub

          Private Sub InitializeTemplate(ByVal Ctl As Control)

               Submit_Move = CType(Ctl.FindControl("Submit_Move"), Button)

               AddHandler Submit_Move.Click, AddressOf Submit_Move_Click

          End Sub

          Private Sub Submit_Move_Click(ByVal sender As Object, ByVal e As EventArgs)
               ' Sends the page output buffered so far before the progress markup is written.
               Current.Response.Flush()
               Dim C1 As Integer = 100
               Current.Response.Write(ValviNixFlush())
               ' Writes C1 + 1 script blocks (i = 0 to C1), each flushed immediately.
               For i As Integer = 0 To C1
                    Current.Response.Write(Script(i, C1))
                    Current.Response.Flush()
               Next

          End Sub

          Private Function Script(ByVal i As Integer, ByVal C1 As Integer) As String

               ' Scales the step to 400 pixels, the width of the bar's table. Step 50 of 100 gives
               ' Fix(0.5 * 400) = 200, and step 100 gives the full 400.
               Dim strScript As String = "<script>document.getElementById('img2').width=" + CStr(Fix(i / C1 * 400)) + ";" & vbCrLf
               ' The percentage shows four decimals, so step 1 of 100 gives 1.0000.
               strScript &= "txt2.innerHTML=""更新完测试" + CStr(i) + "的数据，正在更新下一个帖子数据，" + (FormatNumber(i / C1 * 100, 4, TriState.True)) + """;" & vbCrLf
               ' The scripts target img2 and txt2, so the markup from ValviNixFlush() must reach
               ' the browser first.
               strScript &= "document.getElementById('img2').title=""测试" + CStr(i) + """;</script>" & vbCrLf

               Return strScript

          End Function

          Private Function ValviNixFlush() As String

               Dim strFlush As String
               ' img2 starts at width 0 and txt2 at 0, matching what step 0 of the scripts sets.
               strFlush = "<table cellpadding=""0"" cellspacing=""0"" border=""0"" width=""90%"" align=""center""><tr><td colspan=""2"" align=""center"">下面开始转移论坛帖子资料(, 预计本次共有个帖子需要更新)<table width=""400"" border=""0"" cellspacing=""1"" cellpadding=""1""><tr><td bgcolor=""000000"" align=""center""><table width=""400"" border=""0"" cellspacing=""0"" cellpadding=""1""><tr><td bgcolor=""ffffff"" height=""9""><img src=""ValviNixSkin/ValviNix/Images/Bar/bar3.gif"" width=""0"" height=""16"" id=""img2"" name=""img2"" align=""absmiddle""></td></tr></table></td></tr></table><span id=""txt2"" name=""txt2"" style=""font-size:9pt"">0</span><span style=""font-size:9pt"">%</span></td></tr></table>"

               Return strFlush

          End Function

     End Class

End Namespace
