Imports System.IO
Imports System.Web

''' <summary>
''' Shows what the hit-recording helpers store for one request.
''' Usage: mono Example.exe "referrer URL" "Accept-Language value"
''' </summary>
Module Example

    Sub Main(ByVal args() As String)
        Dim referrer As String = args(0)
        Dim language As String = args(1)

        ' GetRootPath reads the current request, so the example stands in for its host: an
        ' application at "/" in the current folder, and a request to it.
        AppDomain.CurrentDomain.SetData(".appVPath", "/")
        AppDomain.CurrentDomain.SetData(".appPath", Directory.GetCurrentDirectory() & "/")
        HttpContext.Current = New HttpContext(New Hosting.SimpleWorkerRequest("default.aspx", "", New StringWriter()))

        Console.WriteLine("search terms:     " & CheckSearch(referrer))
        Console.WriteLine("referring domain: " & DomainReferrer(referrer))
        Console.WriteLine("language:         " & GetLanguage(language))
        Console.WriteLine("stored referrer:  " & CheckData(referrer, "Unknown"))
        Console.WriteLine("stored IsHTTPS:   " & ConvertTinyInt(referrer.StartsWith("https://")).ToString())

        ErrorCatch("example", "referrer " & referrer)
        Console.WriteLine("logged to:        " & GetErrorPath())
    End Sub

End Module
