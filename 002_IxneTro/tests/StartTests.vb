Imports System.Net

''' <summary>
''' The site starts on a database freshly built from the script: a page builds its ForumConfig
''' (the database through the Jet stand-in, BrilaLia.dll, the settings, the skin, the guest group).
''' </summary>
Public Class StartTests
    <Fact>
    Public Sub LogOutBuildsTheConfigAndGoesHome()
        Dim Request As HttpWebRequest = CType(WebRequest.Create(Browser.BaseUrl & "ValviNixLogOut.aspx"), HttpWebRequest)
        Request.AllowAutoRedirect = False
        Request.UserAgent = "Mozilla/5.0 (X11; Linux x86_64)"
        Using Response As HttpWebResponse = CType(Request.GetResponse(), HttpWebResponse)
            Assert.Equal(HttpStatusCode.Found, Response.StatusCode)
            Assert.EndsWith("/IxneTro.aspx", Response.Headers("Location"))
            Assert.Contains("IxneTro=ValviNixUserName=&", Response.Headers("Set-Cookie"))
        End Using
    End Sub
End Class
