Imports System.Web
Namespace Controls
    '=================================================================
    '定义 类 'ValviNixFooter'
    '=================================================================
    Public Class ValviNixFooter
        Inherits System.Web.UI.UserControl
        Private _CopyRight As String, _Footer_Banner As String
        Private _TotalTime As Single
        Private _ShowTime As Boolean, _CacheCount As Integer
        Private _SQLQuery As Integer
        
        Public Property CopyRight() As String
            Get
                CopyRight = _CopyRight
            End Get
            Set(ByVal Value As String)
                ' Square brackets become angle brackets so a stored value can carry markup, e.g.
                ' "[b]Site[/b]" is kept and returned as "<b>Site</b>".
                _CopyRight = Replace(Value, "[", "<") : _CopyRight = Replace(_CopyRight, "]", ">")
            End Set
        End Property
        Public WriteOnly Property SQLQuery() As Integer
            Set(ByVal Value As Integer)
                _SQLQuery = Value
            End Set

        End Property
        Public WriteOnly Property TotalTime() As Single
            Set(ByVal Value As Single)
                _TotalTime = Value
            End Set
        End Property
        Public WriteOnly Property Footer_Banner() As String
            Set(ByVal Value As String)
                _Footer_Banner = Value
            End Set
        End Property
        Public WriteOnly Property ShowTime() As Boolean
            Set(ByVal Value As Boolean)
                _ShowTime = Value
            End Set
        End Property

        ''' <summary>
        ''' Writes the closing body and html tags itself, so this control has to be the last output
        ''' on the page.
        ''' </summary>
        Protected Overrides Sub Render(ByVal Writer As System.Web.UI.HtmlTextWriter)
            Dim objCache As System.Web.Caching.Cache = HttpContext.Current.Cache
            ' The count is taken only when the current request context has a cache; otherwise
            ' _CacheCount keeps its earlier value, zero on a new instance.
            If Not IsNothing(objCache) Then _CacheCount = Cache.Count

            Writer.Write("<table width=100% border=0 align=center><tr><td align=center>")
            ' _Footer_Banner is written without encoding, so it may hold HTML.
            Writer.Write(_Footer_Banner)
            Writer.Write("</td></tr><tr><td align=center>")
            Writer.Write("Powered by：<a href=http://www.bbs-vendor.example/NewVer.aspx>IxneTro Version 3.0.0</a> Access<br>") : Writer.Write(_CopyRight) : Writer.Write("<br>")
            ' Timing and cache count appear only when ShowTime is set, and _TotalTime is printed
            ' as given, labelled in milliseconds; the query count below is always written.
            If _ShowTime Then Writer.Write("页面执行时间：" & _TotalTime.ToString() & "毫秒，共有" & _CacheCount & "个服务器缓存对象")
            Writer.Write("<br>")
            Writer.Write("查询数据库" & _SQLQuery & "次。")
            Writer.Write("</td></tr></table></body></html>")
        End Sub
    End Class
End Namespace
