' Renders a skin drop-down straight to the output. Render fetches the skin list as one string from
' the data provider and splits it into records on "$||$". Each record is split on "@#" into a
' display name and a numeric id. In jump mode the select navigates to JumpUrl plus the chosen id.
' Otherwise it is a plain select with the given Size and optional Multiple flag.
Imports System.Text
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports IxneTro.Utils
Imports IxneTro.Utils.ManagePage

Namespace Controls

     Public Class ValviNixSkinList
          Inherits UserControl

          Private _JumpUrl As String
          Private _DefaultText As String
          Private _Selected As String
          Private _IsJump As Boolean = False
          Private _Name As String = "MyValviNixSkinList"
          Private _Size As Integer = 1
          Private _Multiple As String
          Private _SkinID As Integer = 0

          Public WriteOnly Property JumpUrl() As String
               Set(ByVal Value As String)
                    _JumpUrl = Value
               End Set
          End Property

          Public WriteOnly Property DefaultText() As String
               Set(ByVal Value As String)
                    _DefaultText = Value
               End Set
          End Property

          Public WriteOnly Property IsJump() As Boolean
               Set(ByVal Value As Boolean)
                    _IsJump = Value
               End Set
          End Property

          Public WriteOnly Property Name() As String
               Set(ByVal Value As String)
                    _Name = Value
               End Set
          End Property

          Public WriteOnly Property Size() As Integer
               Set(ByVal Value As Integer)
                    _Size = Value
               End Set
          End Property

          Public WriteOnly Property Multiple() As Boolean
               Set(ByVal Value As Boolean)
                    ' Only True has an effect, so setting False after True leaves " Multiple" in
                    ' place.
                    If Value Then _Multiple = " Multiple"
               End Set
          End Property

          Public WriteOnly Property SkinID() As Integer
               Set(ByVal Value As Integer)
                    _SkinID = Value
               End Set
          End Property

          Protected Overrides Sub Render(ByVal Writer As HtmlTextWriter)
               Dim tempVar As New StringBuilder

               Dim IxneTroData As IxneTro.Components.IIxneTroData = IxneTro.Components.DataProvider.Instance()
               ' Each record must contain "@#" followed by a numeric id, or the indexing or CInt
               ' below throws.
               Dim IxneTroSkin() As String = Split(IxneTroData.ValviNixForumSkinList(), "$||$")

               If _IsJump Then
                    ' An option with an empty value does not navigate. The default option's value
                    ' is "0", so choosing it still goes to JumpUrl with 0 appended.
                    tempVar.Append("<select name=""" & _Name & """ onchange=""if(this.options[this.selectedIndex].value!=''){location='" & _JumpUrl & "'+this.options[this.selectedIndex].value;}"">")
               Else
                    tempVar.Append("<select name=""" & _Name & """ Size=""" & _Size & """" & _Multiple & ">")
               End If
               tempVar.Append(ControlChars.Lf)
               If _DefaultText <> "" Then
                    tempVar.Append("<option value=""0"">" & _DefaultText & "</option>")
               End If
               ' The loop stops one short of the last split element. For "A@#1$||$B@#2$||$", the
               ' split gives three elements, the last one empty, and only A and B are rendered.
               For i As Integer = 0 To UBound(IxneTroSkin) - 1
                    Dim ValviNixSkin() As String = Split(IxneTroSkin(i), "@#")
                    ' An option is marked when its id equals SkinID or the SkinID query value. The
                    ' query value is converted only when the first test fails, and a non-numeric
                    ' one marks nothing.
                    Dim QuerySkinID As String = HttpContext.Current.Request.QueryString("SkinID")
                    If _SkinID = CInt(ValviNixSkin(1)) Then
                         _Selected = " Selected"
                    ElseIf (QuerySkinID Is Nothing OrElse IsNumeric(QuerySkinID)) AndAlso CInt(ValviNixSkin(1)) = CDbl(QuerySkinID) Then
                         _Selected = " Selected"
                    End If
                    tempVar.Append("<option value=""" & ValviNixSkin(1) & """" & _Selected & ">" & ValviNixSkin(0) & "</option>")
                    tempVar.Append(ControlChars.Lf)
                    ' Reset after each option so the mark applies only to a matching option.
                    ' Several options can still be marked if more than one id matches SkinID or
                    ' the query value.
                    _Selected = ""
               Next
               tempVar.Append("</select>")

               Writer.Write(tempVar.ToString())


          End Sub

     End Class

End Namespace
