Imports System.IO
Imports System.Net
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>
''' A copy of the site, served by the start script on 127.0.0.1 until disposed.
''' </summary>
Public Class SiteServer
    Implements IDisposable

    ''' <summary>
    ''' Each server gets its own copy in a random temp folder, and Dispose deletes it.
    ''' </summary>
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Public ReadOnly Address As String
    Private ReadOnly Script As Process

    Public Sub New(ByVal port As Integer, Optional ByVal dbType As String = "1")
        Copy(SiteSource, Folder)
        ' The replace only takes effect if the copied web.config holds exactly
        ' "ministatnet.DBType" value="1". Otherwise the site keeps its shipped type.
        File.WriteAllText(Path.Combine(Folder, "web.config"), File.ReadAllText(Path.Combine(Folder, "web.config")).Replace("""ministatnet.DBType"" value=""1""", """ministatnet.DBType"" value=""" & dbType & """"))
        ' The script gets the folder and the port. Its output is redirected so the first line it
        ' prints can be read as the address.
        Dim start As New ProcessStartInfo("bash", """" & Path.Combine(RepoRoot, "start.sh") & """ """ & Folder & """ " & port) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Script = Process.Start(start)
        Address = Script.StandardOutput.ReadLine()
    End Sub

    Public ReadOnly Property Database() As String
        Get
            ' The database inside the copy, so AddHit writes to the file the served site reads.
            Return Path.Combine(Folder, "App_Data", "ministatnet.db")
        End Get
    End Property

    Private Shared Sub Copy(ByVal source As String, ByVal target As String)
        Directory.CreateDirectory(target)
        For Each file As String In Directory.GetFiles(source)
            ' Databases, logs and charts are skipped, and so are obj folders. Files produced by an
            ' earlier run are not carried into the copy.
            If Not Regex.IsMatch(file, "\.(db|log|jpg)$") Then IO.File.Copy(file, Path.Combine(target, Path.GetFileName(file)))
        Next
        For Each folder As String In Directory.GetDirectories(source)
            If Path.GetFileName(folder) <> "obj" Then Copy(folder, Path.Combine(target, Path.GetFileName(folder)))
        Next
    End Sub

    ''' <summary>
    ''' Gets the page, or posts the form fields back to it; waits while the servers start.
    ''' </summary>
    Public Function Request(Optional ByVal form As Specialized.NameValueCollection = Nothing) As String
        ' One 60-second deadline covers all the retries of one request.
        Dim deadline As DateTime = DateTime.Now.AddSeconds(60)
        Do
            Try
                Using client As New WebClient()
                    If form Is Nothing Then Return client.DownloadString(Address)
                    ' With a form, UploadValues posts the fields form-encoded, and the reply bytes
                    ' are decoded as UTF-8.
                    Return Text.Encoding.UTF8.GetString(client.UploadValues(Address, form))
                End Using
            Catch ex As WebException When ex.Status = WebExceptionStatus.ConnectFailure OrElse CType(ex.Response, HttpWebResponse)?.StatusCode = HttpStatusCode.BadGateway
                ' Past the deadline, the last failure is rethrown unchanged.
                If DateTime.Now > deadline Then Throw
                Threading.Thread.Sleep(500)
            End Try
        Loop
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The script's process gets SIGTERM, and the test waits for it to exit before its folder
        ' is deleted.
        Process.Start("kill", "-TERM " & Script.Id).WaitForExit()
        Script.WaitForExit()
        Directory.Delete(Folder, True)
    End Sub
End Class

''' <summary>
''' The site, filled with three hits of site 1 and one of site 2, and the page it shows.
''' </summary>
Public Class FilledSite
    Inherits SiteServer

    ''' <summary>
    ''' The page is fetched once, so every PageTests case reads the same HTML.
    ''' </summary>
    Public ReadOnly Page As String

    Public Sub New()
        ' Port 18080. The servers started inside tests use other ports, so they can run while this
        ' fixture's server is still up.
        MyBase.New(18080)
        ' Site 1 gets three hits from two addresses, two of them today. The two identical google
        ' hits make "red shoes|2", and the German hit is one day old. The site 2 hit must appear
        ' nowhere.
        AddHit(Database, 1, "10.0.0.1", 0, "IE", "WinXP", "English-United States", "http://www.google.com/search?q=red+shoes", "red shoes", "1")
        AddHit(Database, 1, "10.0.0.1", 0, "IE", "WinXP", "English-United States", "http://www.google.com/search?q=red+shoes", "red shoes", "1")
        AddHit(Database, 1, "10.0.0.2", 1, "Firefox", "Linux", "German")
        AddHit(Database, 2, "10.0.0.9", 0, "Opera", "MacOS", "French", "http://other.example/?q=blue", "blue")
        Try
            Page = Request()
        Catch
            Dispose()
            Throw
        End Try
    End Sub
End Class

''' <summary>
''' The class fixture gives all these tests one shared FilledSite and disposes it after the last
''' one.
''' </summary>
Public Class PageTests
    Implements IClassFixture(Of FilledSite)

    Private ReadOnly Site As FilledSite

    Public Sub New(ByVal site As FilledSite)
        Me.Site = site
    End Sub

    ''' <summary>
    ''' The rows of one grid as "cell|cell" lines, its header first.
    ''' </summary>
    Private Shared Function Grid(ByVal page As String, ByVal id As String) As String()
        ' The lazy match runs from the grid's id attribute to the first "</table>" after it,
        ' across lines. Rows must be bare "<tr>" tags with "<td>" cells, so
        ' "<tr><td>IE</td><td>2</td></tr>" gives "IE|2".
        Dim table As String = Regex.Match(page, "id=""" & id & """.*?</table>", RegexOptions.Singleline).Value
        Return Regex.Matches(table, "<tr>(.*?)</tr>", RegexOptions.Singleline).Cast(Of Match).Select(
            Function(row) String.Join("|", Regex.Matches(row.Groups(1).Value, "<td>(.*?)</td>", RegexOptions.Singleline).Cast(Of Match).Select(Function(c) c.Groups(1).Value.Trim()))).ToArray()
    End Function

    Private Function Label(ByVal id As String) As String
        ' A label's value is the text between the span's opening tag and "</span>".
        Return Regex.Match(Site.Page, "id=""myTotals_" & id & """>(.*?)</span>").Groups(1).Value
    End Function

    <Fact>
    Public Sub Totals()
        ' Site 1 has 3 hits from 2 addresses. Today it has 2 hits from 1 address, 10.0.0.1.
        Assert.Equal({"3", "2", "2", "1"}, {Label("hits"), Label("unique"), Label("today"), Label("todayUnique")})
        ' "since" is the oldest hit, the one from a day ago. Only the dates are compared.
        Assert.Equal(Stamp(1).Substring(0, 10), Label("since").Substring(0, 10))
    End Sub

    <Fact>
    Public Sub Browsers()
        ' IE comes before Firefox because it has more hits. Opera, site 2's only browser, is
        ' absent.
        Assert.Equal({"Browser|Hits", "IE|2", "Firefox|1"}, Grid(Site.Page, "myBrowsers_dg"))
    End Sub

    <Fact>
    Public Sub SearchStrings()
        ' The German hit's "N/A" and site 2's "blue" must both be left out.
        Assert.Equal({"Search string|Hits", "red shoes|2"}, Grid(Site.Page, "mySearchStrings_dg"))
    End Sub

    <Fact>
    Public Sub DomainReferrersWithTheirLinks()
        Assert.Equal({"Domain|Hits", "<a href=""http://google.com"" target=""_blank"" >google.com</a>|2", "Unknown|1"}, Grid(Site.Page, "myDomainReferrers_dg"))
    End Sub

    <Fact>
    Public Sub Languages()
        Assert.Equal({"Language|Hits", "English-United States|2", "German|1"}, Grid(Site.Page, "myLanguages_dg"))
    End Sub

    <Fact>
    Public Sub Platforms()
        Assert.Equal({"Platform|Hits", "WinXP|2", "Linux|1"}, Grid(Site.Page, "myPlatforms_dg"))
    End Sub

    <Fact>
    Public Sub DailyHitsWithDayNamesAndChart()
        Dim today As String = Stamp(0).Substring(0, 10), yesterday As String = Stamp(1).Substring(0, 10)
        Dim dayName = Function(d As String) If(DateTime.Parse(d).DayOfWeek = DayOfWeek.Sunday, "<strong>" & DateTime.Parse(d).ToString("dddd") & "</strong>", DateTime.Parse(d).ToString("dddd"))
        ' Each row shows the weekday name, in <strong> on Sundays, then "-" and the date. Visitors
        ' counts distinct addresses and Hits counts every hit, so today reads 1 visitor and 2
        ' hits.
        Assert.Equal({"Day|Visitors|Hits", dayName(today) & "-" & today & "|1|2", dayName(yesterday) & "-" & yesterday & "|1|1"}, Grid(Site.Page, "myHits_dg"))
        ' Copy skips .jpg files, so this chart must have been drawn by the page request.
        Assert.True(File.Exists(Path.Combine(Site.Folder, "graphs", "hits.jpg")))
    End Sub

    <Fact>
    Public Sub RecentVisitors()
        Dim items() As String = Grid(Site.Page, "myRecentVisitors_dl")
        ' There is one item for each site 1 hit and no header row. The newest hits come first, so
        ' the one-day-old German hit is last.
        Assert.Equal(3, items.Length)
        Assert.Contains("referrer: <a href=""http://www.google.com/search?q=red+shoes"" target=""_blank"" >", items(0))
        Assert.Contains("https: True", items(0))
        Assert.Contains("search: red shoes", items(0))
        Assert.Contains("referrer: Unknown", items(2))
        Assert.Contains("https: False", items(2))
    End Sub

    <Fact>
    Public Sub GraphButtonShowsTheChartInPlaceOfTheGrid()
        Dim form As New Specialized.NameValueCollection
        ' The page's hidden "__" fields are sent back so the postback is accepted. The pattern
        ' expects name, id and value in that order.
        For Each field As Match In Regex.Matches(Site.Page, "name=""(__\w+)"" id=""\w+"" value=""([^""]*)""")
            form(field.Groups(1).Value) = field.Groups(2).Value
        Next
        ' An image button reports its click as ".x" and ".y" coordinates under its posted name,
        ' and any coordinates will do.
        form("myBrowsers$graphon.x") = "5"
        form("myBrowsers$graphon.y") = "5"

        Dim page As String = Site.Request(form)

        Assert.Contains("<img src='graphs/browsers.jpg' border='0'>", page)
        ' After the postback the browsers grid is replaced by its chart, while the languages grid
        ' is unchanged.
        Assert.DoesNotContain("id=""myBrowsers_dg""", page)
        Assert.Equal({"Language|Hits", "English-United States|2", "German|1"}, Grid(page, "myLanguages_dg"))
    End Sub

    <Fact>
    Public Sub SqlServerProceduresThroughTheStandIn()
        ' With DBType "0" the site uses stored procedures. Through the OleDb classes these become
        ' an update of TEMP_SITE with the site key and a select from the view, so only site 1's
        ' Firefox hit may show.
        Using server As New SiteServer(18090, "0")
            AddHit(server.Database, 1, "10.0.0.1", 0, browser:="Firefox")
            AddHit(server.Database, 2, "10.0.0.9", 0, browser:="IE")
            Assert.Equal({"Browser|Hits", "Firefox|1"}, Grid(server.Request(), "myBrowsers_dg"))
        End Using
    End Sub

    <Fact>
    Public Sub MissingDatabaseIsLoggedWhileThePageAnswers()
        Using server As New SiteServer(18092)
            ' The database is deleted after the server has started. OleDbConnection opens with
            ' FailIfMissing=True, so every query fails instead of creating an empty file.
            File.Delete(server.Database)
            Dim log As String = Path.Combine(server.Folder, "App_Data", "errors.log")
            ' This earlier line shows that the log is appended to, not replaced.
            File.WriteAllText(log, "earlier" & Environment.NewLine)

            ' The page must still render its sections even though every query fails.
            Assert.Contains("<h2>Recent visitors</h2>", server.Request())

            Dim lines() As String = File.ReadAllLines(log)
            Assert.Equal("earlier", lines(0))
            ' Each failure is logged with its method name between tabs, and the totals query is
            ' logged exactly once. No null-reference message may follow from the missing results.
            Assert.Contains(lines, Function(line) line.Contains(vbTab & "UpdateAccessSiteKey()" & vbTab))
            Assert.Single(lines, Function(line) line.Contains(vbTab & "SelectTotalsAccess()" & vbTab))
            Assert.Contains(lines, Function(line) line.Contains(vbTab & "PieChart()" & vbTab))
            Assert.DoesNotContain(lines, Function(line) line.Contains("Object reference"))
        End Using
    End Sub

End Class
