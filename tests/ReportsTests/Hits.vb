Imports System.IO
Imports Mono.Data.Sqlite

' The reports read settings and the database, both global: the tests run one at a time.
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Makes databases from the shipped schema and puts hits in them.
''' </summary>
Public Module Hits

    ''' <summary>
    ''' Resolved once, when the module is first used, by climbing from the test binaries to the
    ''' folder that holds the solution file.
    ''' </summary>
    Public ReadOnly RepoRoot As String = FindRepoRoot()
    Public ReadOnly SiteSource As String = Path.Combine(RepoRoot, "002_ministatnetreports", "src")

    Private Function FindRepoRoot() As String
        Dim folder As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until File.Exists(Path.Combine(folder, "ministatnet.slnx"))
            ' BaseDirectory ends in "/", and GetDirectoryName of a path ending in "/" returns that
            ' same folder. Without TrimEnd the loop would never climb.
            folder = Path.GetDirectoryName(folder.TrimEnd("/"c))
        Loop
        Return folder
    End Function

    Public Sub CreateDatabase(ByVal file As String)
        ' The connection string has no FailIfMissing, so SQLite creates the file if it is not
        ' there.
        Using connection As New SqliteConnection("Data Source=" & file)
            connection.Open()
            Using cmd As SqliteCommand = connection.CreateCommand()
                ' The whole schema script runs as one command text, holding every statement the
                ' database needs.
                cmd.CommandText = IO.File.ReadAllText(Path.Combine(SiteSource, "App_Data", "ministatnet.sql"))
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' One hit of the given site, from the given address, daysAgo days before now.
    ''' </summary>
    Public Sub AddHit(ByVal file As String, ByVal siteKey As Integer, ByVal address As String, ByVal daysAgo As Integer,
                      Optional ByVal browser As String = "IE", Optional ByVal platform As String = "WinXP",
                      Optional ByVal language As String = "English-United States", Optional ByVal referrer As String = "",
                      Optional ByVal searchStr As String = "N/A", Optional ByVal isHttps As String = "0")
        Using connection As New SqliteConnection("Data Source=" & file)
            connection.Open()
            Using cmd As SqliteCommand = connection.CreateCommand()
                ' RawUrl is fixed. The ten "?" markers are bound by position, in the order of the
                ' array below.
                cmd.CommandText = "INSERT INTO PageHits (SiteKey, RawUrl, UrlReferrer, DomainReferrer, UserHostAddress, Platform, Language, IsHTTPS, Browser, SearchStr, DateEntered) VALUES (?, '/index.aspx', ?, ?, ?, ?, ?, ?, ?, ?, ?)"
                Dim domain As String = If(referrer = "", "", New Uri(referrer).Host.Replace("www.", ""))
                For Each value As Object In New Object() {siteKey, referrer, domain, address, platform, language, isHttps, browser, searchStr, Stamp(daysAgo)}
                    cmd.Parameters.Add(New SqliteParameter With {.Value = value})
                Next
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Public Function Stamp(ByVal daysAgo As Integer) As String
        ' Local time in a sortable form. Callers compare only its first ten characters, the date,
        ' because the time moves between calls.
        Return DateTime.Now.AddDays(-daysAgo).ToString("yyyy-MM-dd HH:mm:ss")
    End Function

End Module
