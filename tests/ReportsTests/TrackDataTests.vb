Imports System.Collections.Specialized
Imports System.Data
Imports System.IO
Imports System.Web
Imports ministatnet_reports
Imports ministatnet_reports.telbetix
Imports Xunit

''' <summary>
''' TrackData over a database made from the shipped schema, in an application folder with the
''' settings the site's web.config gives, as the host would set them up.
''' </summary>
Public Class TrackDataTests
    Implements IDisposable

    ''' <summary>
    ''' The trailing "/" lets Database and the .appPath value be built by concatenation.
    ''' </summary>
    Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName()) & "/"
    Private ReadOnly Database As String = Folder & "ministatnet.db"

    ''' <summary>
    ''' This is called inside each test, not in the constructor, because the database type varies
    ''' per case.
    ''' </summary>
    Private Sub StartRequest(ByVal dbType As String)
        Directory.CreateDirectory(Folder)
        CreateDatabase(Database)
        AppDomain.CurrentDomain.SetData(".appVPath", "/")
        AppDomain.CurrentDomain.SetData(".appPath", Folder)
        HttpContext.Current = New HttpContext(New Hosting.SimpleWorkerRequest("reports.aspx", "", New StringWriter()))
        Dim settings As NameValueCollection = System.Configuration.ConfigurationSettings.AppSettings
        ' AppSettings lives for the whole process, so each test clears its read-only flag and sets
        ' every key again.
        GetType(NameObjectCollectionBase).GetProperty("IsReadOnly", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).SetValue(settings, False)
        settings("ministatnet.DBType") = dbType
        settings("ministatnet.SiteKey") = "1"
        ' Together these two values form a Jet-style connection string whose Data Source is the
        ' test database's file name.
        settings("ministatnet.AccessProviderString") = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source="
        settings("ministatnet.AccessMdbSourcePath") = "ministatnet.db"
        ' OleDbConnection reads "server" and "database" as folder and name, which gives
        ' Folder/ministatnet.db, the same file as Database.
        settings("ministatnet.SqlServer") = Folder
        settings("ministatnet.SqlDatabase") = "ministatnet"
        settings("ministatnet.LogErrors") = "true"
        settings("ministatnet.errorpath") = "errors.log"
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' xUnit makes a new instance for each test and disposes it afterwards, which removes that
        ' test's database and log.
        Directory.Delete(Folder, True)
    End Sub

    <Theory>
    <InlineData("0")>
    <InlineData("1")>
    Public Sub SelectTopXAndSelectData_CountOnlyTheConfiguredSite(ByVal dbType As String)
        StartRequest(dbType)
        AddHit(Database, 1, "10.0.0.1", 0, browser:="IE")
        AddHit(Database, 1, "10.0.0.2", 0, browser:="IE")
        AddHit(Database, 1, "10.0.0.2", 1, browser:="Firefox")
        AddHit(Database, 2, "10.0.0.9", 0, browser:="Opera")
        AddHit(Database, 2, "10.0.0.9", 0, browser:="IE")

        Dim counts As New List(Of String)
        ' The reader is read by the column names Browser and Hits.
        Dim reader = New TrackData().SelectTopX("browsers")
        While reader.Read()
            counts.Add(reader("Browser").ToString() & "=" & reader("Hits").ToString())
        End While
        ' IE counts 2 rather than 3, because site 2's IE hit is excluded, and rows come highest
        ' count first.
        Assert.Equal(New String() {"IE=2", "Firefox=1"}, counts.ToArray())

        Dim ds As New DataSet
        Assert.True(New TrackData().SelectData("browsers", ds))
        ' Each row holds Hits then Browser. SQLite gives counts as 64-bit integers, so the
        ' expected values are Long: (2, "IE") and (1, "Firefox").
        Assert.Equal(New Object() {2L, "IE", 1L, "Firefox"}, ds.Tables(0).Rows.Cast(Of DataRow).SelectMany(Function(r) r.ItemArray).ToArray())
    End Sub

    <Theory>
    <InlineData("0")>
    <InlineData("1")>
    Public Sub SelectTotals_GivesHitsUniqueAndTodaysFigures(ByVal dbType As String)
        StartRequest(dbType)
        ' For site 1 this gives 3 hits from 2 addresses, and today 2 hits from 1 address. Site 2's
        ' three-day-old hit must not move "since" back.
        AddHit(Database, 1, "10.0.0.1", 2)
        AddHit(Database, 1, "10.0.0.2", 0)
        AddHit(Database, 1, "10.0.0.2", 0)
        AddHit(Database, 2, "10.0.0.9", 3)

        ' One TrackData instance is reused. OleDbCommand.Prepare throws while the connection's
        ' last reader is open, so SelectTotals must close its reader before returning.
        Dim data As New TrackData()
        Dim totals As totals = data.SelectTotals()

        Assert.Equal({"3", "2", "2", "1", Stamp(2).Substring(0, 10), Stamp(0).Substring(0, 10)},
                     {totals.hits, totals.unique, totals.today, totals.todayUnique, totals.since.Substring(0, 10), totals.todaySince.Substring(0, 10)})
        ' The connection is free for the next query.
        Assert.True(data.SelectTopX("browsers").Read())
    End Sub

    <Fact>
    Public Sub SelectTotals_ThrowsForAnInvalidDBType()
        StartRequest("2")
        ' DBType "2" is neither of the two known types, so SelectTotals throws MiniStatException.
        Assert.Throws(Of functions.MiniStatException)(Function() New TrackData().SelectTotals())
    End Sub

End Class
