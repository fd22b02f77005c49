Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web

' The forum's controls keep the request's ForumConfig in Shared fields (Top, Header, NewPost, …), so
' two requests at once can render with each other's config: the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A browser for the tests: keeps its own cookies, follows redirects, and posts forms back with
''' the hidden fields (__VIEWSTATE …) of the page they came from.
''' </summary>
Public Class Browser
    Public Shared ReadOnly BaseUrl As String = If(Environment.GetEnvironmentVariable("IXNETRO_URL"), "http://127.0.0.1:8080/")
    Public ReadOnly Cookies As New CookieContainer
    Public Page As String = ""

    Public Function GetPage(ByVal Path As String) As String
        Return Send(CType(WebRequest.Create(BaseUrl & Path), HttpWebRequest), Nothing, Nothing)
    End Function

    ''' <summary>Posts the fields, with the hidden inputs of the current Page, to Path.</summary>
    Public Function Post(ByVal Path As String, ByVal ParamArray Fields() As String) As String
        Dim Body As New StringBuilder
        Dim Named As New HashSet(Of String)
        For I As Integer = 0 To Fields.Length - 1 Step 2
            Dim Name As String = FieldName(Fields(I))
            Named.Add(Name)
            Body.Append("&" & HttpUtility.UrlEncode(Name) & "=" & HttpUtility.UrlEncode(Fields(I + 1)))
        Next
        For Each M As Match In Regex.Matches(Page, "<input[^>]*type=""?hidden""?[^>]*>", RegexOptions.IgnoreCase)
            Dim Name As String = Regex.Match(M.Value, "name=""([^""]*)""").Groups(1).Value
            If Name <> "" AndAlso Not Named.Contains(Name) Then
                Body.Append("&" & HttpUtility.UrlEncode(Name) & "=" & HttpUtility.UrlEncode(HttpUtility.HtmlDecode(Regex.Match(M.Value, "value=""([^""]*)""").Groups(1).Value)))
            End If
        Next
        Return Send(CType(WebRequest.Create(BaseUrl & Path), HttpWebRequest), Encoding.UTF8.GetBytes(Body.ToString.TrimStart("&"c)), "application/x-www-form-urlencoded")
    End Function

    ''' <summary>
    ''' The posted name of a control of the current Page whose ID is Id (a server control inside a
    ''' naming container posts as "…$Id"); Id itself when there is none.
    ''' </summary>
    Public Function FieldName(ByVal Id As String) As String
        Dim M As Match = Regex.Match(Page, "name=""([^""]*[$:])?" & Regex.Escape(Id) & """")
        Return If(M.Success, M.Groups(1).Value & Id, Id)
    End Function

    Public Function Send(ByVal Request As HttpWebRequest, ByVal Body() As Byte, ByVal ContentType As String) As String
        Request.CookieContainer = Cookies
        Request.UserAgent = "Mozilla/5.0 (X11; Linux x86_64)"
        If Body IsNot Nothing Then
            Request.Method = "POST"
            Request.ContentType = ContentType
            Using Stream As Stream = Request.GetRequestStream()
                Stream.Write(Body, 0, Body.Length)
            End Using
        End If
        Dim Response As HttpWebResponse
        Try
            Response = CType(Request.GetResponse(), HttpWebResponse)
        Catch ex As WebException When ex.Response IsNot Nothing
            Response = CType(ex.Response, HttpWebResponse)
        End Try
        Using Reader As New StreamReader(Response.GetResponseStream(), Encoding.UTF8)
            Page = Reader.ReadToEnd()
        End Using
        Response.Close()
        Return Page
    End Function

    ''' <summary>
    ''' Posts the current Page's form as a browser would: its text fields, checked boxes, selected
    ''' options and text areas as shown (Post adds the hidden ones), with Changes (ID, value, …)
    ''' changed or added.
    ''' </summary>
    Public Function Submit(ByVal Path As String, ByVal ParamArray Changes() As String) As String
        Dim F As New List(Of String)
        For Each M As Match In Regex.Matches(Page, "<input([^>]*)>", RegexOptions.IgnoreCase)
            Dim Name As String = Regex.Match(M.Value, "name=""([^""]*)""").Groups(1).Value
            Dim Type As String = Regex.Match(M.Value, "type=""?(\w+)").Groups(1).Value.ToLower()
            If Name = "" OrElse {"hidden", "submit", "button", "image"}.Contains(Type) Then Continue For
            If (Type = "radio" OrElse Type = "checkbox") AndAlso Not M.Value.Contains("checked") Then Continue For
            Dim Value As String = Regex.Match(M.Value, "value=""([^""]*)""").Groups(1).Value
            F.AddRange({Name, If(Value = "" And Type = "checkbox", "on", HttpUtility.HtmlDecode(Value))})
        Next
        For Each M As Match In Regex.Matches(Page, "<select[^>]*name=""([^""]*)""[^>]*>(.*?)</select>", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
            Dim Opt As Match = Regex.Match(M.Groups(2).Value, "<option[^>]*selected[^>]*value=""([^""]*)""|<option[^>]*value=""([^""]*)""[^>]*selected", RegexOptions.IgnoreCase)
            If Not Opt.Success Then Opt = Regex.Match(M.Groups(2).Value, "<option[^>]*value=""()([^""]*)""", RegexOptions.IgnoreCase)
            If Opt.Success Then F.AddRange({M.Groups(1).Value, HttpUtility.HtmlDecode(Opt.Groups(1).Value & Opt.Groups(2).Value)})
        Next
        For Each M As Match In Regex.Matches(Page, "<textarea[^>]*name=""([^""]*)""[^>]*>(.*?)</textarea>", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
            F.AddRange({M.Groups(1).Value, HttpUtility.HtmlDecode(M.Groups(2).Value).TrimStart(ControlChars.Cr, ControlChars.Lf)})
        Next
        For I As Integer = 0 To Changes.Length - 1 Step 2
            Dim Name As String = FieldName(Changes(I))
            Dim At As Integer = F.IndexOf(Name)
            If At >= 0 AndAlso At Mod 2 = 0 Then F(At + 1) = Changes(I + 1) Else F.AddRange({Name, Changes(I + 1)})
        Next
        Return Post(Path, F.ToArray())
    End Function

    ''' <summary>Logs in on the front end through the login page.</summary>
    Public Function Login(ByVal UserName As String, ByVal Password As String) As String
        GetPage("ValviNixLogin.aspx")
        Return Post("ValviNixLogin.aspx", "UserName", UserName, "UserPassword", Password, "CookieDate", "0", "UserHidden", "2", "Submit_Login", "登录")
    End Function
End Class
