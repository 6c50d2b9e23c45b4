Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports Npgsql
Imports Xunit

' Drives the site that ./site.sh start runs on 127.0.0.1:8080, as a browser would, and reads its database.
Public Class ViewUapTests
    Implements IDisposable

    ''' <summary>
    ''' Checks the policy popup end to end over HTTP against a running site and its PostgreSQL
    ''' database. The shared cookie container carries the session that example.aspx fills through to
    ''' viewuap.aspx, so each test first opens the example page with query values and then fetches
    ''' or posts back the popup. Tests change the stored policy directly in the database, count
    ''' acceptance rows before and after a click, and rely on Dispose to put the policy back.
    ''' </summary>
    Const Site = "http://127.0.0.1:8080"
    Const ConnectionString = "Host=127.0.0.1;Database=uap;Username=uap;Password=uap"

    ''' <summary>
    ''' The cookie container keeps the session cookie between requests. Turning redirects off lets a
    ''' test read the Location header of a redirect itself.
    ''' </summary>
    Private ReadOnly Client As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer, .AllowAutoRedirect = False})
    ''' <summary>
    ''' xUnit builds a new instance for each test, so this captures the policy as it was before that
    ''' test changes it.
    ''' </summary>
    Private ReadOnly StoredPolicy As Object = Sql("SELECT UserAcceptancePolicy FROM SystemSettings")

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Writes the captured policy back after every test, so one test's policy text or empty
        ' policy does not carry into the next.
        Sql("UPDATE SystemSettings SET UserAcceptancePolicy = @p0", StoredPolicy)
    End Sub

    Private Shared Function Sql(text As String, ParamArray values() As Object) As Object
        Using conn As New NpgsqlConnection(ConnectionString), cmd As New NpgsqlCommand(text, conn)
            conn.Open()
            For i = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("p" & i, values(i))
            Next
            Return cmd.ExecuteScalar()
        End Using
    End Function

    Private Shared Function Acceptances() As Long
        Return Sql("SELECT count(*) FROM UAPAcceptances")
    End Function

    ' Opens the popup, after the example page has put the session values of the query given.
    Private Function Open(Optional query As String = "") As String
        Client.GetAsync(Site & "/example.aspx?" & query).Result.EnsureSuccessStatusCode()
        Return Client.GetStringAsync(Site & "/Module/viewuap.aspx").Result
    End Function

    ' Posts the page back as a click on the button named.
    Private Function Click(page As String, button As String) As String
        ' Collects every hidden field whose name starts with two underscores, such as view state
        ' and event validation, so the post looks like the page's own form.
        Dim fields = Regex.Matches(page, "name=""(__\w+)"" id=""\w+"" value=""([^""]*)""").Cast(Of Match) _
            .ToDictionary(Function(m) m.Groups(1).Value, Function(m) m.Groups(2).Value)
        ' ASP.NET raises the server click for the control named in __EVENTTARGET. The indexer adds
        ' the key if the page did not render it.
        fields("__EVENTTARGET") = button
        Return Client.PostAsync(Site & "/Module/viewuap.aspx", New FormUrlEncodedContent(fields)).Result.Content.ReadAsStringAsync().Result
    End Function

    <Fact>
    Public Sub ShowsSanitizedPolicyWithStylingAndAcceptCancel()
        Sql("UPDATE SystemSettings SET UserAcceptancePolicy = @p0", "<p>Keep it secret.</p><script>alert('x')</script>")
        Dim page = Open()
        Assert.Contains("<p>Keep it secret.</p>", page)
        Assert.DoesNotContain("alert('x')", page)
        Assert.Contains("<style type=""text/css"">" & Sql("SELECT CSSStyling FROM SystemSettings") & "</style>", page)
        Assert.Contains("id=""AcceptButton""", page)
        Assert.Contains("id=""CancelButton""", page)
        Assert.DoesNotContain("id=""ContinueButton""", page)
    End Sub

    <Fact>
    Public Sub MandatoryPolicyOffersOnlyContinue()
        Dim page = Open("PolicyAlertOption=Mandatory")
        Assert.Contains("id=""ContinueButton""", page)
        Assert.DoesNotContain("id=""AcceptButton""", page)
        Assert.DoesNotContain("id=""CancelButton""", page)
        Assert.Contains("Continue_Clicked();", Click(page, "ContinueButton"))
    End Sub

    <Theory>
    <InlineData("", 1)>
    <InlineData("PassiveNode=True", 0)>
    Public Sub AcceptRecordsUnlessPassiveNode(query As String, recorded As Long)
        Dim before = Acceptances()
        ' With an empty query the count grows by 1. With PassiveNode=True it grows by 0, though
        ' the accept script is still returned.
        Assert.Contains("Accept_Clicked();", Click(Open(query), "AcceptButton"))
        Assert.Equal(before + recorded, Acceptances())
    End Sub

    <Fact>
    Public Sub CancelClosesWithoutRecording()
        Dim before = Acceptances()
        Assert.Contains("Cancel_Clicked();", Click(Open(), "CancelButton"))
        Assert.Equal(before, Acceptances())
    End Sub

    <Fact>
    Public Sub NoPolicyRedirectsToRecordNotFound()
        ' An empty string fails the COALESCE filter, so the policy query returns no rows.
        Sql("UPDATE SystemSettings SET UserAcceptancePolicy = ''")
        Dim response = Client.GetAsync(Site & "/Module/viewuap.aspx").Result
        Assert.Equal("/error/recordnotfound.aspx", response.Headers.Location.OriginalString)
        Assert.Contains("not found", Client.GetStringAsync(Site & "/error/recordnotfound.aspx").Result)
    End Sub

    <Fact>
    Public Sub BrowserSizesTheWindowToThePage()
        Dim profile = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())
        ' --dump-dom prints the DOM after scripts run, so a pixel height on the iframe shows the
        ' page sized it. The random profile folder is deleted afterwards.
        Dim info As New ProcessStartInfo("chromium", "--headless --no-sandbox --disable-gpu --disable-background-networking " &
            "--disable-component-update --disable-sync --no-first-run --user-data-dir=" & profile & " --dump-dom " & Site & "/example.aspx") With {
            .RedirectStandardOutput = True, .UseShellExecute = False}
        Using browser = Process.Start(info)
            Assert.Matches("<iframe id=""popup""[^>]*height: \d+px", browser.StandardOutput.ReadToEnd())
            browser.WaitForExit()
        End Using
        IO.Directory.Delete(profile, True)
    End Sub

    <Fact>
    Public Sub TitleIsHtmlEncoded()
        Dim page = Open("PageTitle=" & Uri.EscapeDataString("Terms < & more"))
        ' "<" and "&" must come back as entities, not raw.
        Assert.Matches("<title>\s*Terms &lt; &amp; more\s*</title>", page)
    End Sub

End Class
