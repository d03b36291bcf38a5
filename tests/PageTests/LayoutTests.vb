' Job 19: layout.aspx shows ten generated rows in the E_SENLAY layout, without signing in.
Imports System.Text.RegularExpressions

<Collection("Site")>
Public Class LayoutTests
    Private ReadOnly mSite As Site

    Public Sub New(site As Site)
        mSite = site
    End Sub

    <Fact>
    Public Sub ShowsTenSampleRowsInTheLayout()
        Dim browser As New Browser(mSite)
        browser.Open("layout.aspx")
        Assert.Contains("該当件数：10件", browser.Html)
        Dim grid As String = Regex.Match(browser.Html, "<table[^>]*id=""sprList"".*?</table>", RegexOptions.Singleline).Value
        Dim body As String = Regex.Match(grid, "<tbody>.*</tbody>", RegexOptions.Singleline).Value
        ' Each "<tr" in the tbody is one generated row.
        Assert.Equal(10, Regex.Matches(body, "<tr").Count)
        For Each header As String In {"カナ氏名", "性別", "年齢", "生年月日", "異動事由"}
            Assert.Contains(">" & header & "<", grid)
        Next
        ' The first row starts selected; the index a row click writes is kept over a postback.
        Assert.Equal("0", browser.Field("hidSelectedIndex"))
        ' A postback with no button, as the row-click script sends it, carrying row index 3.
        browser.Click(Nothing, New Dictionary(Of String, String) From {{"hidSelectedIndex", "3"}})
        ' Part 0 of the split is the text before the first row, so rows(4) is the fourth row,
        ' index 3.
        Dim rows As String() = Regex.Split(Regex.Match(browser.Html, "<tbody>.*</tbody>", RegexOptions.Singleline).Value, "<tr")
        Assert.StartsWith(" class=""cssSelectedRow""", rows(4))
    End Sub
End Class

''' <summary>
''' Uses its own UnreachableSite fixture outside the shared collection.
''' </summary>
Public Class LayoutErrorTests
    Implements IClassFixture(Of UnreachableSite)
    Private ReadOnly mSite As Site

    Public Sub New(site As UnreachableSite)
        mSite = site
    End Sub

    <Fact>
    Public Sub ShowsTheErrorViewWhenTheDatabaseCannotBeReached()
        Dim browser As New Browser(mSite)
        browser.Open("layout.aspx")
        Assert.DoesNotContain("id=""sprList""", browser.Html)
        ' In place of the grid, the page puts a message into lblDBErrorMsg.
        Assert.NotEmpty(browser.Text("lblDBErrorMsg"))
    End Sub
End Class
