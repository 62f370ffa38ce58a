''' <summary>
''' Shows the SQL literals that the hit-recording helpers make of one request's values.
''' Usage: mono Example.exe "referrer URL" "Accept-Language value"
''' </summary>
Module Example

    Sub Main(ByVal args() As String)
        Dim referrer As String = args(0)
        Dim language As String = args(1)

        Console.WriteLine("search terms:     " & CheckSearch(referrer))
        Console.WriteLine("referring domain: " & DomainReferrer(referrer))
        Console.WriteLine("language:         " & GetLanguage(language))
        Console.WriteLine("stored referrer:  " & CheckData(referrer))
        Console.WriteLine("stored IsHTTPS:   " & ConvertTinyInt(referrer.StartsWith("https://")).ToString())
    End Sub

End Module
