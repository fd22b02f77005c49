Imports System.Web 

Namespace Controls
    '=================================================================
    '定义 类 ValviNixLink,用于生成友情链接
    '=================================================================

    Public Class ValviNixLink
        Inherits System.Web.UI.Control

        ''' <summary>
        ''' Number of cells per table row; it divides both the row count and the cell width, so zero
        ''' makes the row-count Mod throw a DivideByZeroException.
        ''' </summary>
        Private _LineSize As Byte = 6
        Private _ControlName As String, _Template As String, _DataSource As Components.ValviNixLinks
        Private _ForumConfig As IxneTro.ValviNixCheck.ForumConfig
        Private LitValviNixLink As System.Web.UI.WebControls.Literal

        Public WriteOnly Property ForumConfig() As IxneTro.ValviNixCheck.ForumConfig
            Set(ByVal Value As IxneTro.ValviNixCheck.ForumConfig)
                _ForumConfig = Value
            End Set
        End Property

        Public WriteOnly Property LineSize() As Byte
            Set(ByVal Value As Byte)
                _LineSize = Value
            End Set
        End Property

        Public Property Template() As String
            Get
                Template = _Template
            End Get
            Set(ByVal Value As String)
                _Template = Value
            End Set
        End Property

        Public WriteOnly Property DataSource() As Components.ValviNixLinks
            Set(ByVal Value As Components.ValviNixLinks)
                _DataSource = Value
            End Set
        End Property

        Public WriteOnly Property ControlName() As String
            Set(ByVal Value As String)
                _ControlName = Value
            End Set
        End Property

        ''' <summary>
        ''' A postback looks up posted fields before the page's Load hands on the config; the
        ''' children wait for it, and the page reads their fields after Load.
        ''' </summary>
        Protected Overrides Sub EnsureChildControls()
            If Not _ForumConfig Is Nothing Then MyBase.EnsureChildControls()
        End Sub

        Protected Overrides Sub CreateChildControls()

            '将模板装入一个临时控件
            Dim Ctl As System.Web.UI.Control

            ' _Template is overwritten with the combined path, so the Template getter returns the
            ' full path from here on.
            _Template = _ForumConfig.ValviNixSkin.Template & _Template
            Ctl = Page.LoadControl(_Template)

            '对该控件进行初始化
            InitializeTemplate(Ctl)

            '加入到控件集合
            Me.Controls.Add(Ctl)


        End Sub

        Private Sub InitializeTemplate(ByVal Ctl As System.Web.UI.Control)

            ' The template must hold a Literal with the ID in _ControlName; all link HTML goes
            ' into its Text.
            LitValviNixLink = CType(Ctl.FindControl(_ControlName), System.Web.UI.WebControls.Literal)

            LitValviNixLink.Text = ValviNixLinkStr()

        End Sub
        Private Function ValviNixLinkStr() As String
            Dim ValviNixLinkSb As System.Text.StringBuilder, I As Integer, C As Integer, V As Integer, RowNum As Integer, Per As Integer
            ' N is not assigned before the first table and starts at 0, as VB locals do.
            Dim N As Integer, ValviNixLink As Components.ValviNixLink
            Dim ValviNixPicLinkList As New System.Collections.ArrayList()
            Dim ValviNixTextLinkList As New System.Collections.ArrayList()
            ValviNixLinkSb = New System.Text.StringBuilder()
            For I = 0 To _DataSource.Count - 1
                ValviNixLink = CType(_DataSource.Item(I), Components.ValviNixLink)
                ' Links whose IsLogo is false go to ValviNixPicLinkList and are shown as text in
                ' the first table; IsLogo links go to ValviNixTextLinkList and are shown as images
                ' in the second.
                If Not ValviNixLink.IsLogo Then ValviNixPicLinkList.Add(_DataSource.Item(I)) Else ValviNixTextLinkList.Add(_DataSource.Item(I))
            Next

            ' ------- 文字链接 --------
            If ValviNixPicLinkList.Count Mod _LineSize = 0 Then
                ' Together with the Else branch this rounds up: 12 links at six per row give 12 /
                ' 6 = 2 rows, 13 give 13 \ 6 + 1 = 3 rows, and none give 0 rows and an empty
                ' table.
                RowNum = ValviNixPicLinkList.Count / _LineSize
            Else
                RowNum = ValviNixPicLinkList.Count \ _LineSize + 1
            End If
            ' Per is an Integer, so 100 / 6 = 16.67 rounds to 17 and the cell widths can add up to
            ' slightly more or less than 100%.
            Per = 100 / _LineSize
            ValviNixLinkSb.Append("<Table Width=""100%"" Border=""0"">")
            For C = 1 To RowNum
                ValviNixLinkSb.Append("<TR>")
                For V = 1 To _LineSize
                    ValviNixLinkSb.Append("<TD align=""Center"" Width=""" & Per & "%"">")
                    ' Rows are always filled to _LineSize cells; once N passes the last link the
                    ' remaining cells stay empty, e.g. 13 links leave 5 empty cells in the third
                    ' row.
                    If N < ValviNixPicLinkList.Count Then
                        ValviNixLink = CType(ValviNixPicLinkList(N), Components.ValviNixLink)
                        ' URL, name and description are HTML-encoded; the tooltip joins name and
                        ' description with "---".
                        ValviNixLinkSb.Append("<a href=""" & HttpUtility.HtmlEncode(ValviNixLink.LinkUrl) & """ Target=""_blank"" Title=""" & HttpUtility.HtmlEncode(ValviNixLink.LinkName & "---" & ValviNixLink.LinkReadMe) & """>" & HttpUtility.HtmlEncode(ValviNixLink.LinkName) & "</a>")
                    End If
                    ValviNixLinkSb.Append("</TD>")
                    N = N + 1
                Next
                ValviNixLinkSb.Append("</TR>")
            Next
            ValviNixLinkSb.Append("</Table>")

            ' ------------ LOGO 链接 --------------
            ValviNixLinkSb.Append("<hr size=1 width=97%>")
            ' N carries on from the first table and must restart at 0 for the second list.
            N = 0
            If ValviNixTextLinkList.Count Mod _LineSize = 0 Then
                RowNum = ValviNixTextLinkList.Count / _LineSize
            Else
                RowNum = ValviNixTextLinkList.Count \ _LineSize + 1
            End If
            ValviNixLinkSb.Append("<Table Width=""100%"" Border=""0"">")
            For C = 1 To RowNum
                ValviNixLinkSb.Append("<TR>")
                For V = 1 To _LineSize
                    ValviNixLinkSb.Append("<TD align=""Center"" Width=""" & Per & "%"">")
                    If N < ValviNixTextLinkList.Count Then
                        ValviNixLink = CType(ValviNixTextLinkList(N), Components.ValviNixLink)
                        ' Images are drawn at a fixed 88 by 33 size, with the same encoded tooltip
                        ' as the text links.
                        ValviNixLinkSb.Append("<a href=""" & HttpUtility.HtmlEncode(ValviNixLink.LinkUrl) & """ Target=""_blank""><img src=""" & HttpUtility.HtmlEncode(ValviNixLink.LogoUrl) & """ Border=""0"" Height=""33"" Width=""88"" Title=""" & HttpUtility.HtmlEncode(ValviNixLink.LinkName & "---" & ValviNixLink.LinkReadMe) & """></a>")
                    End If
                    ValviNixLinkSb.Append("</TD>")
                    N = N + 1
                Next
                ValviNixLinkSb.Append("</TR>")
            Next
            ValviNixLinkSb.Append("</Table>")

            ValviNixLinkStr = ValviNixLinkSb.ToString()

        End Function


    End Class
End Namespace
