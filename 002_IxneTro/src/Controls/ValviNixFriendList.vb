' Renders a drop-down of the current user's friends, fetched from the data layer through the forum
' configuration on every render. When insertion is on, it also emits a script: picking a friend
' adds that name to a client-side input named by InsertControl, whose value stays a
' comma-separated list. ForumConfig must be set before the control renders.
Imports Microsoft.VisualBasic
Imports System
Imports System.Web
Imports System.Web.UI
Imports IxneTro.ValviNixCheck
Imports IxneTro.Components
Imports System.Text


Namespace Controls
    Public Class ValviNixFriendList
        Inherits System.Web.UI.UserControl
        Private _DefaultText As String = "选择"
        ''' <summary>
        ''' Client element id that the emitted DoTitle script reads and writes through
        ''' document.getElementById.
        ''' </summary>
        Private _InsertControl As String
        Private _IsInsert As Boolean = True
        Private _ForumConfig As ValviNixCheck.ForumConfig

        Public WriteOnly Property DefaultText() As String
            Set(ByVal Value As String)
                _DefaultText = Value
            End Set
        End Property
        Public WriteOnly Property InsertControl() As String
            Set(ByVal Value As String)
                _InsertControl = Value
            End Set
        End Property
        Public WriteOnly Property IsInsert() As Boolean
            Set(ByVal Value As Boolean)
                _IsInsert = Value
            End Set
        End Property
        Public WriteOnly Property ForumConfig() As ValviNixCheck.ForumConfig
            Set(ByVal Value As ValviNixCheck.ForumConfig)
                _ForumConfig = Value
            End Set
        End Property

        Protected Overloads Overrides Sub Render(ByVal Writer As System.Web.UI.HtmlTextWriter)
            Dim ValviNixFriend As ValviNixFriend
            Dim ValviNixFriends As Components.ValviNixFriends
            ' The user name is taken from ValviNixUser in the config, and the list is fetched on
            ' every render.
            ValviNixFriends = _ForumConfig.IIxneTroData.ValviNixFriendList(1, _ForumConfig.ValviNixUser.UserName)
            Dim strbuilder As New StringBuilder
            Dim i As Integer

            ' With IsInsert False the output is a plain select, with no script and no onchange
            ' handler.
            If _IsInsert Then
                strbuilder.Append(ClientScript)
                strbuilder.Append("<select onchange=""DoTitle('" & _InsertControl & "',this.options[this.selectedIndex].value)"">")
            Else
                strbuilder.Append("<select>")
            End If
            strbuilder.Append("<option value="""">" + _DefaultText + "</option>")

            For i = 0 To ValviNixFriends.Count - 1
                ValviNixFriend = CType(ValviNixFriends.Item(i), ValviNixFriend)
                ' Friend names are HTML-encoded for both the option value and its caption, while
                ' the default caption above is written as given.
                strbuilder.Append("<option value=""" & HttpUtility.HtmlEncode(ValviNixFriend.FriendName) & """>" & HttpUtility.HtmlEncode(ValviNixFriend.FriendName) & "</option>")
            Next

            strbuilder.Append("</select>")
            Writer.Write(strbuilder.ToString)
        End Sub

        ''' <summary>
        ''' DoTitle sets an empty target to the chosen name. Otherwise it splits the target on
        ''' commas and returns unchanged when an entry has the same length as the name and occurs in
        ''' it, which means the two are equal. For example, "amy" plus "bob" gives "amy,bob", and
        ''' picking "amy" again leaves it as is. Focus then goes back to the target.
        ''' </summary>
        Private Function ClientScript() As String
            Dim str As String = "<script language=""javascript"">" & _
                                "function DoTitle(obj,addTitle) {  var revisedTitle;  var currentTitle = document.getElementById(obj).value;" & _
                                "if(currentTitle==" & """" & "" & """" & ") revisedTitle = addTitle; else { var arr = currentTitle.split(" & """" & "," & """" & "); for (var i=0; i < arr.length; i++) { if( addTitle.indexOf(arr[i]) >=0 && arr[i].length==addTitle.length ) return; }revisedTitle = currentTitle+" & """" & "," & """" & "+addTitle;}" & _
                                "document.getElementById(obj).value=revisedTitle;  document.getElementById(obj).focus(); return;} " & _
                                "</script>"
            Return str
        End Function
    End Class
End Namespace
