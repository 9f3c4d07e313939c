Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>Starts the site through start.sh on port 8181 before the tests and stops it after them.</summary>
Public Class Site
    Implements IDisposable

    ''' <summary>
    ''' This is four folders up from the test output folder: the folder that holds start.sh and src.
    ''' </summary>
    Public Shared ReadOnly Root As String = Path.GetFullPath(Path.Combine(AppContext.BaseDirectory, "../../../.."))
    Private ReadOnly _start As Process

    Public Sub New()
        Dim info As New ProcessStartInfo("bash", "start.sh") With {.WorkingDirectory = Root, .RedirectStandardOutput = True}
        info.Environment("PORT") = "8181"
        _start = Process.Start(info)
        Dim line As String
        Do
            line = _start.StandardOutput.ReadLine()
            ' If start.sh ends its output before printing "Serving", the site never started, and
            ' the fixture fails at once rather than waiting.
            If line Is Nothing Then Throw New InvalidOperationException("start.sh stopped")
        Loop Until line.StartsWith("Serving")
        ' The rest of the server output is drained in the background so a full pipe cannot stall
        ' the site.
        Task.Run(Function() _start.StandardOutput.ReadToEnd())
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Passing True kills the whole process tree, so the server that start.sh launched stops
        ' too.
        _start.Kill(True)
    End Sub
End Class

''' <summary>The page's jobs, used over HTTP as a browser does.</summary>
Public Class RewardStatusTests
    Implements IClassFixture(Of Site)

    ''' <summary>
    ''' This is the login of the latest SignIn. SubmissionIDs and Profile read rows for it, so they
    ''' refer to the client made last.
    ''' </summary>
    Private _name As String

    Private Shared Function Sql(ByVal text As String) As String
        Dim sqlite = Process.Start(New ProcessStartInfo("sqlite3", {Path.Combine(Site.Root, "src/App_Data/rewards.sqlite"), text}) With {.RedirectStandardOutput = True})
        ' sqlite3 prints one line per row, so several rows come back separated by line feeds and
        ' no rows give "".
        Dim output = sqlite.StandardOutput.ReadToEnd().Trim()
        sqlite.WaitForExit()
        Return output
    End Function

    ''' <summary>Signs in a new login through the sign-in stand-in; with a uid, the user row and its claims (brand, indicator, date, status) are added first.</summary>
    Private Function SignIn(ByVal uid As Integer?, ParamArray claims() As String) As HttpClient
        _name = Guid.NewGuid().ToString("N")
        ' The user row takes login _name, UserID "U" & _name and the uid, in the table's column
        ' order. Each claim string is spliced in as the brand, indicator, date and status values.
        ' Without a uid there is no user row, so the presenter finds an unknown user.
        If uid.HasValue Then Sql($"INSERT INTO Users VALUES ('{_name}', 'U{_name}', {uid});" & String.Concat(claims.Select(Function(c) $"INSERT INTO Redemptions (UserID, MichBrandID, Indicator, RedemptionDate, Status) VALUES ('U{_name}', {c});")))
        ' Redirects are not followed, so AssertRedirect sees the 302 itself. The handler's cookies
        ' keep the sign-in cookie for later requests.
        Dim client As New HttpClient(New HttpClientHandler With {.AllowAutoRedirect = False}) With {.BaseAddress = New Uri("http://127.0.0.1:8181/")}
        client.GetAsync("mobile/cydetec/Login.aspx?UserName=" & _name).Wait()
        Return client
    End Function

    Private Function SubmissionIDs() As String()
        ' IDs come back in SubmissionID order, which AssertRowCommand pairs with grid rows ctl02
        ' to ctl05.
        Return Sql($"SELECT SubmissionID FROM Redemptions WHERE UserID = 'U{_name}' ORDER BY SubmissionID").Split(vbLf)
    End Function

    Private Function Profile() As String
        ' This gives the profile as sorted name=value pairs joined by spaces, for example
        ' "CartID=0 SubmissionID=0".
        Return Sql($"SELECT group_concat(Name || '=' || Value, ' ') FROM (SELECT * FROM Profiles WHERE UserName = '{_name}' ORDER BY Name)")
    End Function

    Private Shared Function Page(ByVal client As HttpClient) As String
        Return client.GetStringAsync("rewardstatus.aspx").Result
    End Function

    Private Shared Function Body(ByVal response As HttpResponseMessage) As String
        Return response.Content.ReadAsStringAsync().Result
    End Function

    ''' <summary>Posts the page's form back with its hidden fields and the given name/value pairs.</summary>
    Private Shared Function PostBack(ByVal client As HttpClient, ByVal html As String, ParamArray fields() As String) As HttpResponseMessage
        ' The lookaheads catch the name and value of each hidden input whatever order they appear
        ' in, and values such as __VIEWSTATE are HTML-decoded. Only hidden inputs are kept, so any
        ' clicked button or event target must come in through fields.
        Dim form = Regex.Matches(html, "<input type=""hidden""(?=[^>]*name=""([^""]+)"")(?=[^>]*value=""([^""]*)"")").ToDictionary(Function(m) m.Groups(1).Value, Function(m) WebUtility.HtmlDecode(m.Groups(2).Value))
        For i = 0 To fields.Length - 1 Step 2
            ' Fields go in as name/value pairs, and a later pair overrides a hidden field of the
            ' same name.
            form(fields(i)) = fields(i + 1)
        Next
        Return client.PostAsync("rewardstatus.aspx", New FormUrlEncodedContent(form)).Result
    End Function

    Private Shared Sub AssertRedirect(ByVal response As HttpResponseMessage, ByVal location As String)
        Assert.Equal(HttpStatusCode.Found, response.StatusCode)
        ' OriginalString compares the Location exactly as the site sent it.
        Assert.Equal(location, response.Headers.Location.OriginalString)
    End Sub

    <Fact>
    Public Sub ShowsClaimsByIndicatorWithFormattedDates()
        Dim html = Page(SignIn(5, "1, 0, '', 'In progress'", "2, 1, '2026-11-02', 'Approved'", "3, 2, '1900-01-01', 'Paid'", "2, 1, 'soon', 'Approved'"))
        Assert.Contains("CydeTec Rewards - Dashboard", html)
        Dim rows = html.Split("<tr class=")
        ' The split gives the text before the first row plus four claim rows.
        Assert.Equal(5, rows.Length)
        ' Row 1 is the indicator-0 claim: it hides nothing, has two disabled controls, and shows a
        ' blank SubmissionID and date. Rows 2 and 3 each hide two items.
        Assert.DoesNotContain("display:none", rows(1))
        Assert.Equal(2, Regex.Matches(rows(1), "aspNetDisabled").Count)
        Assert.Contains("lblSubmissionID_0"">&nbsp;<", rows(1))
        Assert.Contains("<td>&nbsp;</td>", rows(1))
        For Each row In {rows(2), rows(3)}
            Assert.Equal(2, Regex.Matches(row, "display:none").Count)
        Next
        ' The date 2026-11-02 shows as 11/02/2026, while 1900-01-01 and "soon" both show as a
        ' blank cell.
        Assert.Contains("<td>11/02/2026</td>", rows(2))
        Assert.Contains("<td>&nbsp;</td>", rows(3))
        Assert.Contains("<td>&nbsp;</td>", rows(4))
    End Sub

    <Fact>
    Public Sub NotSignedInGoesToLogin()
        AssertRedirect(New HttpClient(New HttpClientHandler With {.AllowAutoRedirect = False}).GetAsync("http://127.0.0.1:8181/rewardstatus.aspx").Result, "/mobile/cydetec/Login.aspx")
    End Sub

    <Fact>
    Public Sub UnknownOrBarredUserIsSignedOutAndMinusOneLoads()
        For Each client In {SignIn(Nothing), SignIn(-2)}
            ' The first visit adds typ=001 and signs the user out, so the second visit gets the
            ' plain sign-in redirect. This holds both with no user row and with uid -2.
            AssertRedirect(client.GetAsync("rewardstatus.aspx").Result, "/mobile/cydetec/Login.aspx?typ=001")
            AssertRedirect(client.GetAsync("rewardstatus.aspx").Result, "/mobile/cydetec/Login.aspx")
        Next
        ' Uid -1, unlike -2, still loads the grid with an Edit link.
        Assert.Contains("gvRedemptions$ctl02$lbtnEdit", Page(SignIn(-1, "1, 0, '', ''")))
    End Sub

    <Fact>
    Public Sub NewClaimZeroesProfileAndGoesToStep1()
        ' The two clicks are the link and the image button; an image button posts its click point
        ' as name.x and name.y.
        For Each click In {New String() {"__EVENTTARGET", "lbtnNewRedemption"}, New String() {"ibtnNewRedemption.x", "1", "ibtnNewRedemption.y", "1"}}
            Dim client = SignIn(5)
            ' The profile holds 7 and 8 beforehand, so the assert shows that both values were
            ' reset.
            Sql($"INSERT INTO Profiles VALUES ('{_name}', 'CartID', 7), ('{_name}', 'SubmissionID', 8)")
            AssertRedirect(PostBack(client, Page(client), click), "/mobile/cydetec/step1.aspx")
            Assert.Equal("CartID=0 SubmissionID=0", Profile())
        Next
    End Sub

    ''' <summary>Clicks the link in each of four claims of brands 1, 2, 3 and 9; the profile held 7 and 8 before.</summary>
    Private Sub AssertRowCommand(ByVal link As String, ByVal saved As String, ParamArray locations() As String)
        Dim client = SignIn(5, "1, 1, '', ''", "2, 1, '', ''", "3, 1, '', ''", "9, 1, '', ''")
        Dim ids = SubmissionIDs()
        For i = 0 To 3
            Sql($"INSERT OR REPLACE INTO Profiles VALUES ('{_name}', 'CartID', 7), ('{_name}', 'SubmissionID', 8)")
            ' For i = 0 this posts gvRedemptions$ctl02$lbtnEdit for the brand-1 claim. Each pass
            ' first puts 7 and 8 back into the profile.
            AssertRedirect(PostBack(client, Page(client), "__EVENTTARGET", $"gvRedemptions$ctl0{i + 2}${link}"), locations(i))
            ' The format fills in the claim's own SubmissionID, for example "CartID=12
            ' SubmissionID=0" for Edit.
            Assert.Equal(String.Format(saved, ids(i)), Profile())
        Next
    End Sub

    <Fact>
    Public Sub EditSavesCartIDAndGoesToTheBrandsStep1()
        AssertRowCommand("lbtnEdit", "CartID={0} SubmissionID=0", "/mobile/obsalia/Step1.aspx", "/mobile/CydeTec/Step1.aspx", "/mobile/Dalvevio/Step1.aspx", "/mobile/cydetec/Step1.aspx")
    End Sub

    <Fact>
    Public Sub ViewReceiptSavesSubmissionIDAndGoesToTheBrandsReceipt()
        AssertRowCommand("lbtnViewReceipt", "CartID=0 SubmissionID={0}", "/mobile/obsalia/User/onlinereceipt.aspx?token=1", "/mobile/CydeTec/User/onlinereceipt.aspx?token=1", "/mobile/Dalvevio/User/onlinereceipt.aspx?token=1", "/mobile/Obsalia/User/onlinereceipt.aspx?token=1")
    End Sub

    <Fact>
    Public Sub DeleteAsksFirstAndOnlyOKDeletes()
        Dim client = SignIn(5, "1, 0, '', ''")
        Dim html = Page(client)
        For Each answer In {"myModalPopup$btnCancel", "myModalPopup$btnOK"}
            ' Both passes post from the first page. Cancel leaves the claim in place, so the
            ' second pass can still click Delete and answer OK.
            Dim popup = Body(PostBack(client, html, "__EVENTTARGET", "gvRedemptions$ctl02$lbtnDelete"))
            Assert.Contains("Are you sure?", popup)
            Assert.Contains("myModalPopup$btnCancel", popup)
            ' A button's name in the posted form is what makes ASP.NET treat that button as
            ' clicked; the value does not matter.
            html = Body(PostBack(client, popup, answer, "x"))
            Assert.DoesNotContain("Are you sure?", html)
        Next
        Assert.Equal("", Sql($"SELECT * FROM Redemptions WHERE UserID = 'U{_name}'"))
        Assert.DoesNotContain("lbtnDelete", html)
    End Sub

    <Fact>
    Public Sub PagerShowsTheNextPage()
        Dim client = SignIn(5, Enumerable.Range(1, 6).Select(Function(i) $"1, 1, '', 'claim {i}'").ToArray())
        ' Page$2 is the argument a GridView pager link sends. Claim 6 on page 2 without claim 5
        ' shows where page 1 ends.
        Dim html = Body(PostBack(client, Page(client), "__EVENTTARGET", "gvRedemptions", "__EVENTARGUMENT", "Page$2"))
        Assert.Contains("claim 6", html)
        Assert.DoesNotContain("claim 5", html)
        Assert.Contains("/images/mobile/downarrow.png", html)
    End Sub

    <Fact>
    Public Sub ActivateGoesToTheCardSite()
        Dim client = SignIn(5)
        For Each click In {New String() {"__EVENTTARGET", "lbtnActivate"}, New String() {"ibtnActivate.x", "1", "ibtnActivate.y", "1"}}
            ' The link and the image button both lead to the same card site.
            AssertRedirect(PostBack(client, Page(client), click), "https://www.consumercardaccess.com/main/tirereward/Home")
        Next
    End Sub

    <Fact>
    Public Sub SignOutClearsTheCookie()
        Dim client = SignIn(5)
        AssertRedirect(PostBack(client, Page(client), "btnBack", "Sign out"), "/mobile/cydetec/login.aspx")
        ' The redirect after signing out shows the authentication cookie is no longer accepted.
        AssertRedirect(client.GetAsync("rewardstatus.aspx").Result, "/mobile/cydetec/Login.aspx")
    End Sub
End Class
