' Job 1: signing in through login.aspx.
<Collection("Site")>
Public Class LoginTests
    Private ReadOnly mSite As Site

    Public Sub New(site As Site)
        mSite = site
    End Sub

    ''' <summary>
    ''' Way 1, 2 and 3 each land on their own page, which carries the end confirmation button.
    ''' </summary>
    <Theory>
    <InlineData(1, "/inspection.aspx")>
    <InlineData(2, "/personal.aspx")>
    <InlineData(3, "/sampling.aspx")>
    Public Sub SignInLandsOnThePageOfTheWay(way As Integer, page As String)
        Dim browser As New Browser(mSite)
        browser.SignIn(way, "634")
        Assert.Equal(page, browser.Url.AbsolutePath)
        Assert.Contains("id=""btnConfirmOk""", browser.Html)
    End Sub

    <Fact>
    Public Sub EmptyUserIdStaysOnLoginWithMessage()
        Dim browser As New Browser(mSite)
        browser.SignIn(1, "")
        Assert.Equal("/login.aspx", browser.Url.AbsolutePath)
        ' Without a user id, the page stays on login and shows the message in lblMessage.
        Assert.Equal("利用者IDを入力してください。", browser.Text("lblMessage"))
    End Sub

    <Fact>
    Public Sub OnlyLoggingUsersGetAnE_SENLOGRow()
        Dim browser As New Browser(mSite)
        browser.SignIn(2, "634")
        ' User 634 signs in without logging, so no row is written.
        Assert.Equal(0, mSite.Query("COMMON", "SELECT l_userid FROM E_SENLOG WHERE l_userid = '634';").Count)
        ' A new Browser brings a fresh cookie container, and so a separate sign-in session.
        browser = New Browser(mSite)
        browser.SignIn(2, "login-user")
        Dim rows As List(Of Object) = mSite.Query("COMMON", "SELECT l_erenban FROM E_SENLOG WHERE l_userid = 'login-user';")
        Assert.Single(rows)
        browser = New Browser(mSite)
        browser.SignIn(2, "login-user")
        rows = mSite.Query("COMMON", "SELECT l_erenban FROM E_SENLOG WHERE l_userid = 'login-user' ORDER BY l_erenban;")
        ' Each sign-in of a logging user adds a row with the next number, e.g. 5 then 6.
        Assert.Equal(CInt(rows(0)) + 1, CInt(rows(1)))
    End Sub
End Class
