''' <summary>
''' Drives the login page over HTTP against one running site, which the class fixture starts once
''' and shares across these tests. Every post goes through PostBack, which first loads the page with
''' a GET to copy its __VIEWSTATE and __EVENTVALIDATION fields into the form, then posts to the same
''' address; LogIn only adds the account, password and button fields. Redirects are not followed, so
''' tests read the target from the Location header, and a CookieContainer passed in carries the
''' session cookie between calls.
''' </summary>
Public Class LoginTests
    Implements IClassFixture(Of Site)

    Private ReadOnly Site As Site

    Public Sub New(site As Site)
        Me.Site = site
    End Sub

    ' Opens the page as a browser does, then posts it back with its view state and the given fields.
    Private Function PostBack(fields As Dictionary(Of String, String), Optional cookies As CookieContainer = Nothing, Optional query As String = "") As HttpResponseMessage
        ' Without a passed container each call gets a fresh cookie jar, so it acts as a new
        ' browser with no session.
        Dim browser As New HttpClient(New HttpClientHandler With {.AllowAutoRedirect = False, .CookieContainer = If(cookies, New CookieContainer)})
        Dim page = browser.GetStringAsync(Site.Address & query).Result
        For Each name In {"__VIEWSTATE", "__EVENTVALIDATION"}
            ' Writes into the caller's dictionary; if the page lacks the field, the unmatched
            ' group gives an empty value that is still posted.
            fields(name) = Regex.Match(page, $"id=""{name}"" value=""([^""]*)""").Groups(1).Value
        Next
        Return browser.PostAsync(Site.Address & query, New FormUrlEncodedContent(fields)).Result
    End Function

    Private Function LogIn(account As String, password As String, Optional cookies As CookieContainer = Nothing, Optional query As String = "") As HttpResponseMessage
        Return PostBack(New Dictionary(Of String, String) From {{"uxAccountNumber", account}, {"uxPassword", password}, {"btnSubmit", "Login"}}, cookies, query)
    End Function

    <Fact>
    Public Sub OpeningThePageShowsSettingsServiceTextAndQuery()
        ' erStr decodes to "Session expired & retry", which the page must show HTML-encoded as
        ' &amp;, and reason=timeout must appear after the connection details.
        Dim page = New HttpClient().GetStringAsync(Site.Address & "?erStr=Session%20expired%20%26%20retry&reason=timeout").Result
        Assert.Contains("Login to  Example Bank", page)
        Assert.Contains("Powered by the help-desk stand-in", page)
        Assert.Contains("href=""css\StyleSheet.css""", page)
        Assert.Contains(">Session expired &amp; retry<", page)
        Assert.Contains("currently connected to: branchconnectionstring<br/>branch: localhost@HelpDeskBranch<br/>ho: localhost@HelpDeskHo<br/>timeout", page)
    End Sub

    <Theory>
    <InlineData("user", "/AccountDetails.aspx")>
    <InlineData("admin", "/AdminDetails.aspx")>
    <InlineData("multi", "/ProfileSelection.aspx")>
    <InlineData("firstlogin", "/ChangePassword_FirstLogin.aspx")>
    <InlineData("nohosttype", "/Error.aspx?id=Please+configure+the+Host+Account+Type+Code")>
    Public Sub LoggingInRedirectsByUser(account As String, location As String)
        Assert.Equal(location, LogIn(account, "help123").Headers.Location.OriginalString)
    End Sub

    <Fact>
    Public Sub LoggingInFromALinkWithTwoQueryValuesRedirects()
        Assert.Equal("/AccountDetails.aspx", LogIn("user", "help123", query:="?reason=timeout&erStr=again").Headers.Location.OriginalString)
    End Sub

    <Fact>
    Public Sub LoggingInAfterAnEarlierVisitGetsANewSessionId()
        Dim cookies As New CookieContainer
        ' The failed login leaves a session cookie in the shared container, so the successful
        ' login's cookie can be compared against it.
        LogIn("user", "wrong", cookies)
        Dim earlier = cookies.GetCookies(New Uri(Site.Address))("ASP.NET_SessionId").Value
        LogIn("user", "help123", cookies)
        Dim current = cookies.GetCookies(New Uri(Site.Address))("ASP.NET_SessionId").Value
        Assert.NotEmpty(current)
        Assert.NotEqual(earlier, current)
    End Sub

    <Fact>
    Public Sub AWrongPasswordStaysOnThePageWithTheMessage()
        Dim response = LogIn("user", "wrong")
        Dim page = response.Content.ReadAsStringAsync().Result
        Assert.Equal(HttpStatusCode.OK, response.StatusCode)
        Assert.Contains(">Invalid account number or password.<", page)
        Assert.DoesNotContain("value=""user""", page)
    End Sub

    <Fact>
    Public Sub TheForgotPasswordLinkRedirects()
        ' Posting a control name as __EVENTTARGET is how a Web Forms link-style postback names its
        ' sender.
        Dim response = PostBack(New Dictionary(Of String, String) From {{"__EVENTTARGET", "uxforgetPassword"}})
        Assert.Equal("/ForgotPassword.aspx", response.Headers.Location.OriginalString)
    End Sub

    <Fact>
    Public Sub APostBackLogsItsSize()
        Dim log = Path.Combine(Site.Root, "src", "bytes_transfer.log")
        ' Counts zero lines when the log does not exist yet, so a first run also expects exactly
        ' one line.
        Dim before = If(File.Exists(log), File.ReadAllLines(log).Length, 0)
        LogIn("user", "wrong")
        Dim lines = File.ReadAllLines(log)
        Assert.Equal(before + 1, lines.Length)
        ' One new line is expected although PostBack also sent a GET, ending with a space, a
        ' number, then " : /login.aspx".
        Assert.Matches(" \d+ : /login.aspx", lines.Last())
    End Sub
End Class
