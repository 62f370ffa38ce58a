Imports System.IO
Imports System.Web
Imports Xunit

''' <summary>
''' Part 003 stores a request's values as plain text: the terms, the default, or "N/A".
''' </summary>
Public Class UtilityTests

    ''' <summary>
    ''' These are the same URLs as in part 001, but the result is the plain decoded text with no
    ''' quoting. Every case without terms gives "N/A" instead of NULL.
    ''' </summary>
    <Theory>
    <InlineData("http://www.askjeeves.com/main/askjeeves.asp?ask=red%20shoes", "red shoes")>
    <InlineData("http://search.yahoo.com/search?p=O%27Brien&fr=yfp", "o'brien")>
    <InlineData("https://www.google.com/search?hl=en&q=Red+Shoes", "red shoes")>
    <InlineData("http://www.lycos.com/cgi-bin/pursuit?query=blue%2Bcar", "blue+car")>
    <InlineData("http://www.example.com/find?q=red", "N/A")>
    <InlineData("http://www.google.com/search?hl=en", "N/A")>
    <InlineData("", "N/A")>
    <InlineData(Nothing, "N/A")>
    Public Sub CheckSearch_ReadsTheKeyOfEachEngineFamily(ByVal url As String, ByVal expected As String)
        Assert.Equal(expected, CheckSearch(url))
    End Sub

    ''' <summary>
    ''' Here an empty referrer gives "Unknown", not an empty string.
    ''' </summary>
    <Theory>
    <InlineData("https://www.example.com/a/b?x=1", "example.com")>
    <InlineData("", "Unknown")>
    Public Sub DomainReferrer_KeepsTheHostWithoutSchemeOrWww(ByVal referrer As String, ByVal expected As String)
        Assert.Equal(expected, DomainReferrer(referrer))
    End Sub

    <Theory>
    <InlineData("fr-ca,fr;q=0.8", "French-Canada")>
    <InlineData("en-US,en;q=0.5", "English-United States")>
    <InlineData("de-ch;q=0.9,de", "German-Switzerland")>
    <InlineData("xx-yy", "Unknown")>
    <InlineData("", "Unknown")>
    Public Sub GetLanguage_NamesTheFirstTag(ByVal header As String, ByVal expected As String)
        Assert.Equal(expected, GetLanguage(header))
    End Sub

    ''' <summary>
    ''' The second argument is the fallback, and it comes back for both empty and Nothing.
    ''' </summary>
    <Theory>
    <InlineData("x", "x")>
    <InlineData("", "none")>
    <InlineData(Nothing, "none")>
    Public Sub CheckData_GivesTheTextOrTheDefault(ByVal value As String, ByVal expected As String)
        Assert.Equal(expected, CheckData(value, "none"))
    End Sub

    <Theory>
    <InlineData("TRUE", "1")>
    <InlineData("1", "1")>
    <InlineData("yes", "0")>
    Public Sub ConvertTinyInt_StoresTrueAsOne(ByVal value As String, ByVal expected As String)
        Assert.Equal(expected, ConvertTinyInt(value))
        Assert.Equal(DBNull.Value, ConvertTinyInt(Nothing))
    End Sub

    ''' <summary>
    ''' Stands in for the host: an application at "/" in a new folder, a request to it, and the
    ''' setting that names the error log.
    ''' </summary>
    Private Shared Function NewRequestFolder() As String
        ' The random name gives each call its own folder. The trailing "/" lets callers build file
        ' paths by plain concatenation, as the log path below is built.
        Dim folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName()) & "/"
        Directory.CreateDirectory(folder)
        ' SimpleWorkerRequest takes the application's virtual and physical paths from these
        ' AppDomain values, so they must be set before it is created. The HttpContext then gives
        ' the code under test a current request.
        AppDomain.CurrentDomain.SetData(".appVPath", "/")
        AppDomain.CurrentDomain.SetData(".appPath", folder)
        HttpContext.Current = New HttpContext(New Hosting.SimpleWorkerRequest("default.aspx", "", New StringWriter()))
        Dim settings As Specialized.NameValueCollection = System.Configuration.ConfigurationSettings.AppSettings
        ' AppSettings is read-only once loaded. Clearing the non-public IsReadOnly flag of its
        ' base collection lets the test add a key.
        GetType(Specialized.NameObjectCollectionBase).GetProperty("IsReadOnly", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).SetValue(settings, False)
        ' The name is relative, and the test expects the file to appear in the new folder, so the
        ' log path is resolved against the application folder.
        settings("ministatnet.errorpath") = "errors.log"
        Return folder
    End Function

    <Fact>
    Public Sub ErrorCatch_AppendsOneTabSeparatedLineOnlyWhenAsked()
        Dim folder As String = NewRequestFolder()
        Dim log As String = folder & "errors.log"

        ' A False third argument must write nothing, and the file must not exist afterwards. So
        ' the first logged call is the one that creates it.
        ErrorCatch("source", "not logged", False)
        Assert.False(File.Exists(log))

        ErrorCatch("first", "message one")
        ErrorCatch("second", "message two")
        ' Two calls must leave two lines, which shows each call appends instead of overwriting.
        Dim lines() As String = File.ReadAllLines(log)
        Assert.Equal(2, lines.Length)
        Dim fields() As String = lines(1).Split(ControlChars.Tab)
        ' Each line holds a timestamp, "ministat", the source and the message, separated by tabs.
        ' Skip(1) drops the timestamp, which depends on the clock and is only checked for being
        ' parseable.
        Assert.Equal(New String() {"ministat", "second", "message two"}, fields.Skip(1).ToArray())
        Assert.True(DateTime.TryParse(fields(0), New DateTime()))
        Directory.Delete(folder, True)
    End Sub

End Class
