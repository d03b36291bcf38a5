' The started program answers through nginx and fastcgi-mono-server4 with ASP.NET's own page.
<Collection("Site")>
Public Class HostTests
    Private ReadOnly mSite As Site

    Public Sub New(site As Site)
        mSite = site
    End Sub

    <Fact>
    Public Sub StartPageIsServedByAspNet()
        Dim browser As New Browser(mSite)
        browser.Open("")
        Assert.Equal(Net.HttpStatusCode.OK, browser.Response.StatusCode)
        Assert.True(browser.Response.Headers.Contains("X-AspNet-Version"))
        Assert.EndsWith("/login.aspx", browser.Url.AbsolutePath)
        Assert.Contains("btnLogin", browser.Html)
    End Sub
End Class
