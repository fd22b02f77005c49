' Renders a select of user class names straight to the output. Options come from
' ValviNix_UserClasses in the list's order, each using the class name as both value and text. The
' option equal to SelectText is marked. An optional leading option uses DefaultText the same way.
Imports System.Text
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports IxneTro.ValviNixCheck
Imports IxneTro.Utils
Imports IxneTro.Utils.ManagePage

Namespace Controls

     Public Class ValviNixUserClass
          Inherits UserControl

          Private _SelectText As String
          Private _DefaultText As String

          Public WriteOnly Property SelectText() As String
               Set(ByVal Value As String)
                    _SelectText = Value
               End Set
          End Property

          Public WriteOnly Property DefaultText() As String
               Set(ByVal Value As String)
                    _DefaultText = Value
               End Set
          End Property

          Protected Overrides Sub Render(ByVal Writer As HtmlTextWriter)
               Dim Selected As String
               Dim tempVar As New StringBuilder

               Dim IxneTroData As IxneTro.Components.IIxneTroData = IxneTro.Components.DataProvider.Instance()
               Dim UserClasses As IxneTro.Components.UserClasses = IxneTroData.ValviNix_UserClasses(), UserClass As IxneTro.Components.UserClass

               ' The select takes its name from the control's own ID, so a control without an ID
               ' renders a select with an empty name.
               tempVar.Append("<select name=""" & MyBase.ID & """>")
               tempVar.Append(ControlChars.Lf)
               If _DefaultText <> "" Then
                    tempVar.Append("<option value=""" & _DefaultText & """>" & _DefaultText & "</option>")
               End If
               For i As Integer = 0 To UserClasses.Count - 1
                    UserClass = CType(UserClasses(i), IxneTro.Components.UserClass)
                    If _SelectText = UserClass.UserClassName Then
                         ' Selected starts as Nothing, which concatenates as an empty string. It
                         ' is cleared after each option, so only a name equal to SelectText
                         ' carries the mark.
                         Selected = " Selected"
                    End If
                    tempVar.Append("<option value=""" & UserClass.UserClassName & """" & Selected & ">" & UserClass.UserClassName & "</option>")
                    tempVar.Append(ControlChars.Lf)
                    Selected = ""
               Next
               tempVar.Append("</select>")

               Writer.Write(tempVar.ToString())

               UserClass = Nothing
               UserClasses = Nothing
               tempVar = Nothing
               IxneTroData = Nothing

          End Sub

     End Class

End Namespace
