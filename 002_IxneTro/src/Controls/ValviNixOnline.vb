Imports System.Web
Imports IxneTro.Components 
Imports IxneTro.Components.DataProvider
Imports IxneTro.Components.Utils

Namespace Controls
    Public Class ValviNixOnline
        Inherits System.Web.UI.UserControl
        Private _Text As String
        Private _ForumConfig As IxneTro.ValviNixCheck.ForumConfig

        Public WriteOnly Property Text() As String
            Set(ByVal Value As String)
                _Text = Value
            End Set
        End Property

        Public WriteOnly Property ForumConfig() As IxneTro.ValviNixCheck.ForumConfig
            Set(ByVal Value As IxneTro.ValviNixCheck.ForumConfig)
                _ForumConfig = Value
            End Set
        End Property

        ''' <summary>
        ''' Output depends on ForumConfig, which must be set before rendering.
        ''' </summary>
        Protected Overrides Sub Render(ByVal Writer As System.Web.UI.HtmlTextWriter)
            ' Each {$...$} placeholder in _Text is swapped for a value from the config, e.g.
            ' "{$AllOnline$} online" becomes "42 online"; _Text must be set, and the result is
            ' written without encoding.
            Writer.Write(_Text.Replace("{$SetupTime$}", _ForumConfig.CIxneTro.Default_Setting(49)).Replace("{$AllOnline$}", _ForumConfig.ValviNixOnlines.AllOnline).Replace("{$UserOnline$}", _ForumConfig.ValviNixOnlines.UserOnline).Replace("{$GuestOnline$}", _ForumConfig.ValviNixOnlines.GuestOnline).Replace("{$MaxOnline$}", _ForumConfig.CIxneTro.MaxOnline).Replace("{$MaxOnlineDate$}", _ForumConfig.CIxneTro.MaxOnlineDate))
            ' Or evaluates both settings, so each must convert to an Integer; when either is 1 the
            ' hidden frame calls ValviNixOnline.aspx with action 1 and the current ForumID,
            ' otherwise the frame has an empty src.
            If CInt(_ForumConfig.CIxneTro.Default_Setting(44)) = 1 Or CInt(_ForumConfig.CIxneTro.Default_Setting(45)) = 1 Then
                Writer.Write("<iframe width=""0"" height=""0"" src=""ValviNixOnline.aspx?action=1&ForumID=" & _ForumConfig.ForumID & """ name=""OnlineHiddenFrame""></iframe>")
            Else
                Writer.Write("<iframe width=""0"" height=""0"" src="""" name=""OnlineHiddenFrame""></iframe>")
            End If
        End Sub


    End Class
End Namespace
