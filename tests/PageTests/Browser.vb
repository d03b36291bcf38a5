' Test helper: a browser over HTTP that keeps the session cookie and posts a page's form back with
' its hidden fields (__VIEWSTATE, __EVENTVALIDATION, the hid* fields) and the clicked button (Nothing: a postback without a button).
Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports System.Web

Public Class Browser
    ''' <summary>
    ''' One HttpClient per Browser with its own CookieContainer, so the session cookie set by the
    ''' site is sent on every later request from this instance, and a new Browser starts a new
    ''' session with no cookies.
    ''' </summary>
    Private ReadOnly mClient As HttpClient
    ''' <summary>
    ''' Html, Url and Response are replaced by Receive after every request; FormFields, Click and
    ''' Text read Html, and Click resolves the form's action against Url. Html can be assigned from
    ''' outside to post an older page's form again.
    ''' </summary>
    Public Html As String
    Public Url As Uri
    Public Response As HttpResponseMessage

    Public Sub New(site As Site)
        ' HttpClientHandler follows redirects by default, so a request that the site redirects
        ' ends on the final page. HostTests relies on this when opening the root lands on
        ' /login.aspx.
        Dim handler As New HttpClientHandler With {.CookieContainer = New CookieContainer()}
        ' BaseAddress lets Open take a path relative to the site, such as "login.aspx" or "", and
        ' the timeout is raised to three minutes.
        mClient = New HttpClient(handler) With {.BaseAddress = New Uri(site.BaseUrl), .Timeout = TimeSpan.FromMinutes(3)}
    End Sub

    Public Function Open(path As String) As String
        ' .Result blocks until the response arrives, so every call on Browser is synchronous.
        Return Receive(mClient.GetAsync(path).Result)
    End Function

    ''' <summary>Posts the current form as a browser does when the button is clicked; fields override the inputs.</summary>
    Public Function Click(button As String, Optional fields As Dictionary(Of String, String) = Nothing) As String
        ' Starts from the values a browser would submit for the current page, including the hidden
        ' ASP.NET state fields.
        Dim form As Dictionary(Of String, String) = FormFields()
        If fields IsNot Nothing Then
            For Each pair In fields
                ' A Nothing value drops the field, which is how a checkbox gets unchecked; any
                ' other value overrides a field or adds a new one.
                If pair.Value Is Nothing Then form.Remove(pair.Key) Else form(pair.Key) = pair.Value
            Next
        End If
        ' Only the clicked submit button is sent, as name=value, with the value read from its
        ' input tag. With button Nothing no button field is posted, which imitates a script
        ' calling submit.
        If button IsNot Nothing Then form(button) = Attribute(Regex.Match(Html, "<input[^>]*name=""" & button & """[^>]*>").Value, "value")
        ' Only the first form tag on the page is used for the action.
        Dim action As String = HttpUtility.HtmlDecode(Attribute(Regex.Match(Html, "<form[^>]*>").Value, "action"))
        ' A relative action is resolved against the address of the page that was last received.
        Return Receive(mClient.PostAsync(New Uri(Url, action), New FormUrlEncodedContent(form)).Result)
    End Function

    Private Function Receive(message As HttpResponseMessage) As String
        ' Each response overwrites the state, so the previous page is lost unless the caller keeps
        ' Html.
        Response = message
        ' RequestMessage holds the request that produced this response, so after a redirect Url is
        ' the final address and not the one requested.
        Url = message.RequestMessage.RequestUri
        Html = message.Content.ReadAsStringAsync().Result
        Return Html
    End Function

    ''' <summary>
    ''' Builds the fields a browser would submit, from regex matches over Html; attributes are only
    ''' recognised in double-quoted form.
    ''' </summary>
    Public Function FormFields() As Dictionary(Of String, String)
        Dim form As New Dictionary(Of String, String)
        For Each input As Match In Regex.Matches(Html, "<input\b[^>]*>")
            Dim name As String = Attribute(input.Value, "name")
            Dim type As String = Attribute(input.Value, "type").ToLower()
            ' Unnamed inputs are skipped, and so are disabled ones (detected by the text
            ' "disabled="). A locked field therefore comes back from Field as Nothing.
            If name.Length = 0 OrElse input.Value.Contains("disabled=") Then Continue For
            ' Submit, button and image inputs are never included here; Click adds the one that was
            ' pressed.
            If type = "submit" OrElse type = "button" OrElse type = "image" Then Continue For
            ' A checkbox or radio only counts when its tag contains "checked="; for radios sharing
            ' a name, the last checked one wins.
            If (type = "checkbox" OrElse type = "radio") AndAlso Not input.Value.Contains("checked=") Then Continue For
            ' A checked checkbox with no value attribute posts "on", for example <input
            ' type="checkbox" name="chkAllShow" checked="checked"> gives chkAllShow=on.
            form(name) = If(type = "checkbox" AndAlso Attribute(input.Value, "value").Length = 0, "on", Attribute(input.Value, "value"))
        Next
        ' Singleline lets the options span several lines; the lazy match stops at each select's
        ' own closing tag.
        For Each sel As Match In Regex.Matches(Html, "<select\b([^>]*)>(.*?)</select>", RegexOptions.Singleline)
            If sel.Groups(1).Value.Contains("disabled=") Then Continue For
            Dim options As MatchCollection = Regex.Matches(sel.Groups(2).Value, "<option\b[^>]*>")
            If options.Count = 0 Then Continue For
            ' The first option is the default. The loop then takes the last option marked
            ' selected, so with options A and B selected="selected", B is posted.
            Dim chosen As String = options(0).Value
            For Each opt As Match In options
                If opt.Value.Contains("selected=") Then chosen = opt.Value
            Next
            ' An option without a value attribute posts "", since Attribute returns "" when there
            ' is no match.
            form(Attribute(sel.Groups(1).Value, "name")) = Attribute(chosen, "value")
        Next
        For Each area As Match In Regex.Matches(Html, "<textarea\b([^>]*)>(.*?)</textarea>", RegexOptions.Singleline)
            ' Leading line breaks are stripped from the content and entities are decoded, so
            ' "&amp;" in a textarea is posted as "&".
            If Not area.Groups(1).Value.Contains("disabled=") Then form(Attribute(area.Groups(1).Value, "name")) = HttpUtility.HtmlDecode(area.Groups(2).Value.TrimStart(ControlChars.Lf, ControlChars.Cr))
        Next
        Return form
    End Function

    ''' <summary>The value of the input with this name, or Nothing.</summary>
    Public Function Field(name As String) As String
        ' Returns Nothing rather than "" for a field that is absent, disabled or unchecked, which
        ' lets tests tell "not submitted" apart from "empty".
        Dim fields As Dictionary(Of String, String) = FormFields()
        Return If(fields.ContainsKey(name), fields(name), Nothing)
    End Function

    ''' <summary>The text inside the element with this id (tags removed).</summary>
    Public Function Text(id As String) As String
        ' The back-reference \1 makes the match end at the first closing tag with the same element
        ' name. When there is no match, Groups(2) is "" and the result is "".
        Dim m As Match = Regex.Match(Html, "<(\w+)[^>]*\bid=""" & id & """[^>]*>(.*?)</\1>", RegexOptions.Singleline)
        ' Tags are removed before entities are decoded, so an encoded "&lt;b&gt;" stays in the
        ' result as the text "<b>".
        Return HttpUtility.HtmlDecode(Regex.Replace(m.Groups(2).Value, "<[^>]*>", "")).Trim()
    End Function

    Private Shared Function Attribute(tag As String, name As String) As String
        ' Only double-quoted attributes are found, and the \b keeps "name" from matching inside
        ' "classname". A missing attribute yields "" because the group of a failed match is empty.
        Return HttpUtility.HtmlDecode(Regex.Match(tag, "\b" & name & "=""([^""]*)""").Groups(1).Value)
    End Function

    ''' <summary>Signs in through login.aspx with the application of this way (1, 2 or 3) and an election.</summary>
    Public Function SignIn(way As Integer, Optional user As String = "user1", Optional entry As Integer = 1) As String
        ' Opening login.aspx first gives a fresh form with its state fields to post back.
        Open("login.aspx")
        ' Picks the option whose value ends in ",way" right before the closing quote; for way 2 a
        ' value such as "x,2" matches but "x,12" does not.
        Dim apply As String = Regex.Match(Html, "<option[^>]*value=""([^""]*," & way & ")""").Groups(1).Value
        ' Picks the option whose value starts with "entry,", for example "1,..." for election 1.
        Dim election As String = Regex.Match(Html, "<option[^>]*value=""(" & entry & ",[^""]*)""").Groups(1).Value
        Return Click("btnLogin", New Dictionary(Of String, String) From {{"txtUserID", user}, {"lstApply", apply}, {"lstEntry", election}})
    End Function
End Class
