' Holds site-wide forum settings as public fields with no logic: several string arrays of
' defaults, single setting strings, the default table and skin ID, and the peak online count with
' its time.
Namespace Components

    Public Class IxneTro
        ' 默认信息
        Public Default_Info() As String
        Public Default_Setting() As String
        Public Default_UserSetting() As String
        Public Default_Ads() As String
        Public Default_Copyright, Default_Cookies, Default_BadWords, Default_RegWords, Default_ForumStop As String
        Public Default_UpLoad As String
        Public DefaultTable As String
        Public DefaultSkinID As Integer
        Public MaxOnline As Integer
        Public MaxOnlineDate As Date
        Public TopTopicList As String
    End Class
End Namespace
