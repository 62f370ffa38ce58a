' Shared helpers for the web pages: they find the site's physical root and an error log path from
' configuration, append tab-separated error lines to that log, and turn raw request values (a
' flag, a referrer URL, a search-engine referrer, the Accept-Language header) into short display
' or database strings. The functions keep no state between calls. ErrorCatch calls GetErrorPath,
' which calls GetRootPath, so logging works only while an HTTP request is being served. The
' parsers take Object so a server variable, a missing value or a DBNull can be passed straight in,
' and they return a fallback such as "Unknown", "N/A" or the caller's default instead of throwing
' on Nothing or an empty string.
Imports Microsoft.VisualBasic
Imports System.Web

Module utility
    ''' <summary>
    ''' Used by GetErrorPath to collapse the doubled separator left where the root path ends in a
    ''' backslash and the configured log path starts with one, e.g. "C:\site\" + "\logs\err.txt"
    ''' gives "C:\site\\logs\err.txt", which becomes "C:\site\logs\err.txt".
    ''' </summary>
    Public Const DOUBLEBACKSLASH As String = "\\"
    Public Const SINGLEBACKSLASH As String = "\"

    ''' <summary>
    ''' Returns the physical folder that the application root "~/" maps to; the error log path is
    ''' built on top of it.
    ''' </summary>
    Public Function GetRootPath() As String
        ' HttpContext.Current is Nothing outside a request, so calling this from a background
        ' thread or a startup routine throws instead of returning a path.
        Return Web.HttpContext.Current.Server.MapPath("~/")
    End Function

    ''' <summary>
    ''' The appSettings value is joined to the root by plain string concatenation rather than
    ''' Path.Combine, so it has to be a path relative to the application root, not one with its own
    ''' drive.
    ''' </summary>
    Public Function GetErrorPath() As String
        Dim sFinalPath As String = GetRootPath() + System.Configuration.ConfigurationSettings.AppSettings("ministatnet.errorpath")
        ' Replace acts on every "\\" pair in the joined string, not just the one at the join, so
        ' any doubled backslash inside the configured value is collapsed too.
        Return sFinalPath.Replace(DOUBLEBACKSLASH, SINGLEBACKSLASH)
    End Function

    ''' <summary>
    ''' Writes one line to the error log per call. Passing False for bLogMessage turns the call into
    ''' a no-op, so a caller can switch logging off with a single argument.
    ''' </summary>
    Public Sub ErrorCatch(ByVal sSource As String, ByVal sMsg As String, Optional ByVal bLogMessage As Boolean = True)

        ' The path is resolved before the flag is checked, so even a call that logs nothing needs
        ' a live HttpContext and reads the configuration.
        Dim sFilePath As String = GetErrorPath()

        'only log the msg if you need it.
        If bLogMessage = True Then
            ' The True argument opens the file for appending and creates it if it is missing. The
            ' file is opened before the Try, so if opening fails the exception goes to the caller
            ' and there is no writer to close.
            Dim myWriter As IO.StreamWriter = New IO.StreamWriter(sFilePath, True)
            Try
                ' Each row holds four tab-separated fields: the current local time in the
                ' culture's default DateTime format, a fixed tag, the source and the message. sMsg
                ' is a ByVal copy, so rebuilding it here does not change the caller's variable.
                sMsg = System.DateTime.Now.ToString + vbTab + "ministat" + vbTab + sSource + vbTab + sMsg
                ' WriteLine ends the row with a newline, so every call adds exactly one line to
                ' the file.
                myWriter.WriteLine(sMsg)
            Finally
                'This will log all the messges here so the caller wont have to.
                myWriter.Close()
            End Try
        End If
    End Sub


    ''' <summary>
    ''' Maps a loosely typed flag to the string "1" or "0" for a tinyint column, and maps Nothing to
    ''' DBNull.Value so a database parameter receives NULL. For example, True becomes "True", then
    ''' "true", then "1"; the integer 1 gives "1"; 2, "yes" and "" all give "0".
    ''' </summary>
    Public Function ConvertTinyInt(ByVal bool As Object) As Object

        If IsNothing(bool) = True Then Return DBNull.Value

        ' Only "true" is compared without regard to case. The 1 must be exactly "1", so " 1" or
        ' "01" fall to "0". Or evaluates both sides, which is harmless because both are plain
        ' string conversions.
        If LCase(Convert.ToString(bool)) = "true" Or Convert.ToString(bool) = "1" Then
            Return "1"
        Else
            Return "0"
        End If
    End Function

    Public Function DomainReferrer(ByVal referrer As Object) As String


        If Not IsNothing(referrer) AndAlso Convert.ToString(referrer).Length > 0 Then


            Dim sText As String = Convert.ToString(referrer)


            ' Replace removes every occurrence, not only a leading one, so the order of these four
            ' calls does not change the result.
            sText = sText.Replace("http://", "")
            sText = sText.Replace("https://", "")
            sText = sText.Replace("ftp://", "")
            sText = sText.Replace("www.", "")

            ' Split always returns at least one element, so sPieces(0) exists even when the text
            ' has no slash; in that case it is the whole remaining text.
            Dim sPieces() As String = sText.Split("/"c)
            Return sPieces(0)
        Else
            Return "Unknown"
        End If
    End Function

    ''' <summary>
    ''' Pulls the lower-cased, URL-decoded search term out of a referrer from one of the listed
    ''' search engines. It returns "N/A" for Nothing, an empty value, an unrecognised site, or a
    ''' recognised site whose URL has no query key.
    ''' </summary>
    Public Function CheckSearch(ByVal dat As Object) As String

        If IsNothing(dat) Then Return "N/A"

        ' Only a non-empty value gets here; an empty string goes to the Else and returns "N/A".
        If Not IsNothing(dat) AndAlso Convert.ToString(dat).Length > 0 Then

            Dim sSearch As String = Convert.ToString(dat)

            sSearch = sSearch.Replace("https://", "")
            sSearch = sSearch.Replace("http://", "")
            ' The host prefixes are removed only to simplify the text; the engine markers below
            ' are matched anywhere in the string, so this step does not affect which engine is
            ' found.
            sSearch = sSearch.Replace("www.", "")


            ' Twelve markers fill slots 0 to 11. The loop tests them in this order and acts on the
            ' first one found anywhere in the URL, so a URL containing both "yahoo" and "google"
            ' is handled as yahoo. Markers with a "search." prefix match only that subdomain form.
            Dim searchengine(12) As String

            searchengine(0) = "askjeeves"
            searchengine(1) = "yahoo"
            searchengine(2) = "search.msn"
            searchengine(3) = "gigablast"
            searchengine(4) = "altavista"
            searchengine(5) = "teoma"
            searchengine(6) = "alltheweb"
            searchengine(7) = "google"
            searchengine(8) = "search.netscape"
            searchengine(9) = "lycos"
            searchengine(10) = "hotbot"
            searchengine(11) = "search.aol"

            ' The upper bound 11 covers exactly the twelve markers set above.
            For i As Integer = 0 To 11
                ' InStr returns the 1-based position of the marker, or 0 if it is absent;
                ' Convert.ToBoolean turns any non-zero position into True. Text comparison ignores
                ' case as well.
                If Convert.ToBoolean(InStr(LCase(sSearch), searchengine(i), CompareMethod.Text)) Then


                    ' Splitting on "?" puts the host and path in sParts(0) and the query in later
                    ' pieces. Each Case below scans every piece that contains its key, splits it
                    ' on "&", and returns the first pair that starts with the key. If no pair
                    ' qualifies, the Select ends and the outer loop goes on to the remaining
                    ' markers.
                    Dim sParts() As String = sSearch.Split("?"c)
                    Select Case searchengine(i)
                        Case "askjeeves"

                            For a As Integer = 0 To sParts.Length - 1
                                ' The "ask" test is only a coarse filter; the value is taken only
                                ' from a pair that starts exactly with "ask=".
                                If Convert.ToBoolean(InStr(sParts(a), "ask")) Then
                                    Dim sPairs() As String = sParts(a).Split("&"c)
                                    For b As Integer = 0 To sPairs.Length - 1
                                        ' InStr = 1 demands the key at the very start of the pair,
                                        ' so a pair such as "mask=1" is not mistaken for "ask=".
                                        If InStr(sPairs(b), "ask=") = 1 Then
                                            ' The 4 is the length of "ask=".
                                            Dim sData As String = sPairs(b).Remove(0, 4)
                                            ' UrlDecode turns "+" into a space and %xx escapes
                                            ' into characters before the term is lower-cased.
                                            sData = HttpUtility.UrlDecode(sData)
                                            sData = LCase(sData)
                                            Return sData

                                        End If

                                    Next
                                End If
                            Next

                        ' Example: "search.yahoo.com/search?fr=yfp&p=Red+Car" splits into the
                        ' pairs "fr=yfp" and "p=Red+Car"; dropping the two characters of "p="
                        ' leaves "Red+Car", which returns as "red car".
                        Case "yahoo"
                            For a As Integer = 0 To sParts.Length - 1
                                If Convert.ToBoolean(InStr(sParts(a), "p=")) Then
                                    Dim sPairs() As String = sParts(a).Split("&"c)
                                    For b As Integer = 0 To sPairs.Length - 1
                                        ' Requiring position 1 stops pairs such as "fp=1" or
                                        ' "sp=x" from being read as the search term.
                                        If InStr(sPairs(b), "p=") = 1 Then
                                            Dim sData As String = sPairs(b).Remove(0, 2)
                                            sData = HttpUtility.UrlDecode(sData)
                                            sData = LCase(sData)
                                            Return sData
                                        End If

                                    Next
                                End If
                            Next
                        ' Example: "google.com/search?hl=en&q=Hello%20World" matches marker 7; the
                        ' query piece gives the pairs "hl=en" and "q=Hello%20World", and removing
                        ' "q=" and decoding returns "hello world".
                        Case "search.msn", "gigablast", "altavista", "teoma", "alltheweb", "google"

                            For a As Integer = 0 To sParts.Length - 1
                                If Convert.ToBoolean(InStr(sParts(a), "q=")) Then
                                    Dim sPairs() As String = sParts(a).Split("&"c)
                                    For b As Integer = 0 To sPairs.Length - 1
                                        If InStr(sPairs(b), "q=") = 1 Then
                                            Dim sData As String = sPairs(b).Remove(0, 2)
                                            sData = HttpUtility.UrlDecode(sData)
                                            sData = LCase(sData)
                                            Return sData
                                        End If

                                    Next
                                End If
                            Next
                        ' These engines carry the term in "query=", and the six characters of that
                        ' key are removed from the start of the matching pair.
                        Case "search.netscape", "lycos", "hotbot", "search.aol"

                            For a As Integer = 0 To sParts.Length - 1
                                If Convert.ToBoolean(InStr(sParts(a), "query=")) Then
                                    Dim sPairs() As String = sParts(a).Split("&"c)
                                    For b As Integer = 0 To sPairs.Length - 1
                                        If InStr(sPairs(b), "query=") = 1 Then
                                            Dim sData As String = sPairs(b).Remove(0, 6)
                                            sData = HttpUtility.UrlDecode(sData)
                                            sData = LCase(sData)
                                            Return sData
                                        End If

                                    Next
                                End If
                            Next

                        ' Every marker in the array has its own Case, so this branch is reached
                        ' only if a marker is added without a matching Case; it then returns at
                        ' once instead of trying later markers.
                        Case Else
                            Return "N/A"
                    End Select


                End If


            Next

            ' Reached when no marker occurs in the URL, or when every matching engine's query
            ' lacked its key pair.
            Return "N/A"
        Else
            Return "N/A"
        End If
    End Function

    ''' <summary>
    ''' Returns the value's string form, or sDefault when the value is Nothing or converts to an
    ''' empty string. Convert.ToString gives "" for DBNull.Value, so a database null also yields the
    ''' default. For example, CheckData("", "x") gives "x" and CheckData(0) gives "0".
    ''' </summary>
    Public Function CheckData(ByVal dat As Object, Optional ByVal sDefault As String = "") As String

        If IsNothing(dat) Then Return sDefault

        If Not IsNothing(dat) AndAlso Convert.ToString(dat).Length > 0 Then
            Return Convert.ToString(dat)
        Else
            Return sDefault
        End If

    End Function

    ''' <summary>
    ''' Turns an Accept-Language header into a readable language name, and returns "Unknown" for a
    ''' missing or empty header or an unlisted code.
    ''' </summary>
    Public Function GetLanguage(ByVal HTTP_ACCEPT_LANGUAGE As Object) As String

        Dim sReturn As String

        If Not IsNothing(HTTP_ACCEPT_LANGUAGE) AndAlso Convert.ToString(HTTP_ACCEPT_LANGUAGE).Length > 0 Then


            Dim sText As String = Convert.ToString(HTTP_ACCEPT_LANGUAGE)


            ' Only the first comma-separated entry is used, in lower case and without its quality
            ' weight, so "en-US;q=0.9" gives "en-us". One with a leading space matches no Case.
            Dim sPieces() As String = sText.Split(","c)

            If sPieces.Length > 0 Then

                sReturn = LCase(sPieces(0).Split(";"c)(0))

                ' Example: "en-US,en;q=0.5" gives "en-us", which becomes "English-United States".
                ' A bare "en" gives "English".
                Select Case sReturn
                    ' Select Case compares with ordinary case-sensitive equality, which is why the
                    ' code was lower-cased first. The first matching Case wins.
                    Case "af"
                        sReturn = "Afrikaans"

                    Case "af-za"
                        sReturn = "Afrikaans-South Africa"

                    Case "ar"
                        sReturn = "Arabic"

                    Case "ar-ae"
                        sReturn = "Arabic-United Arab Emirates"

                    Case "ar-ae"
                        sReturn = "Arabic-United Arab Emirates"

                    Case "ar-bh"
                        sReturn = "Arabic-Bahrain"

                    Case "ar-dz"
                        sReturn = "Arabic-Algeria"

                    Case "ar-eg"
                        sReturn = "Arabic-Egypt"

                    Case "ar-iq"
                        sReturn = "Arabic-Iraq"

                    Case "ar-jo"
                        sReturn = "Arabic-Jordan"

                    Case "ar-kw"
                        sReturn = "Arabic-Kuwait"


                    Case "ar-lb"
                        sReturn = "Arabic-Lebanon"

                    Case "ar-ly"
                        sReturn = "Arabic-Libya"

                    Case "ar-ma"
                        sReturn = "Arabic-Morocco"


                    Case "ar-om"
                        sReturn = "Arabic-Oman"

                    Case "ar-qa"
                        sReturn = "Arabic-Qatar"

                    Case "ar-sa"
                        sReturn = "Arabic-Saudi Arabia"

                    Case "ar-sy"
                        sReturn = "Arabic-Syria"

                    Case "ar-tn"
                        sReturn = "Arabic-Tunisia"

                    Case "ar-ye"
                        sReturn = "Arabic-Yemen"

                    Case "az"
                        sReturn = "Azeri"


                    Case "az-az"
                        sReturn = "Azeri-Cyrillic"

                    ' Script-qualified tags match only in their full three-part form, so
                    ' "az-Az-Latn" and "az-az-latn" both reach a Case after lower-casing, but
                    ' "az-latn" does not.
                    Case "az-az-cyrl"
                        sReturn = "Azeri (Cyrillic)-Azerbaijan"


                    Case "az-az-latn"
                        sReturn = "Azeri (Latin)-Azerbaijan"

                    Case "be"
                        sReturn = "Belarusian"


                    Case "be-by"
                        sReturn = "Belarusian-Belarus"

                    Case "bg"
                        sReturn = "Bulgarian"

                    Case "bg-bg"
                        sReturn = "Bulgarian-Bulgaria"

                    Case "ca"
                        sReturn = "Catalan"

                    Case "ca-es"
                        sReturn = "Catalan-Catalan"

                    Case "cs"
                        sReturn = "Czech"

                    Case "cs-cz"
                        sReturn = "Czech-Czech Republic"

                    Case "da"
                        sReturn = "Danish"

                    Case "da-dk"
                        sReturn = "Danish-Denmark"

                    Case "de"
                        sReturn = "German"

                    Case "de-at"
                        sReturn = "German-Austria"

                    Case "de-ch"
                        sReturn = "German-Switzerland"

                    Case "de-de"
                        sReturn = "German-Germany"

                    Case "de-li"
                        sReturn = "German-Liechtenstein"

                    Case "de-lu"
                        sReturn = "German-Luxembourg"

                    Case "div"
                        sReturn = "Dhivehi"

                    Case "div-mv"
                        sReturn = "Dhivehi-Maldives"

                    Case "el"
                        sReturn = "Greek"

                    Case "el-gr"
                        sReturn = "Greek-Greece"

                    Case "en"
                        sReturn = "English"

                    Case "en-au"
                        sReturn = "English-Australia"

                    Case "en-bz"
                        sReturn = "English-Belize"

                    Case "en-ca"
                        sReturn = "English-Canada"

                    Case "en-cb"
                        sReturn = "English-Caribbean"

                    Case "en-gb"
                        sReturn = "English-United Kingdom"

                    Case "en-ie"
                        sReturn = "English-Ireland"

                    Case "en-jm"
                        sReturn = "English-Jamaica"

                    Case "en-nz"
                        sReturn = "English-New Zealand"

                    Case "en-ph"
                        sReturn = "English-Phillippines"

                    Case "en-tt"
                        sReturn = "English-Trinidad"

                    Case "en-us"
                        sReturn = "English-United States"

                    Case "en-za"
                        sReturn = "English-South Africa"

                    Case "en-zw"
                        sReturn = "English-Zimbabwe"

                    Case "es"
                        sReturn = "Spanish"

                    Case "es-ar"
                        sReturn = "Spanish-Argentina"

                    Case "es-bo"
                        sReturn = "Spanish-Bolivia"

                    Case "es-cl"
                        sReturn = "Spanish-Chile"

                    Case "es-co"
                        sReturn = "Spanish-Colombia"

                    Case "es-cr"
                        sReturn = "Spanish-Costa Rica"

                    Case "es-do"
                        sReturn = "Spanish-Dominican Republic"

                    Case "es-ec"
                        sReturn = "Spanish-Ecuador"

                    Case "es-es"
                        sReturn = "Spanish-Spain"

                    Case "es-gt"
                        sReturn = "Spanish-Guatemala"

                    Case "es-hn"
                        sReturn = "Spanish-Honduras"

                    Case "es-mx"
                        sReturn = "Spanish-Mexico"

                    Case "es-ni"
                        sReturn = "Spanish-Nicaragua"

                    Case "es-pa"
                        sReturn = "Spanish-Panama"

                    Case "es-pe"
                        sReturn = "Spanish-Peru"

                    Case "es-pr"
                        sReturn = "Spanish-Puerto Rico"

                    Case "es-py"
                        sReturn = "Spanish-Paraguay"

                    Case "es-sv"
                        sReturn = "Spanish-El Salvador"

                    Case "es-uy"
                        sReturn = "Spanish-Uruguay"

                    Case "es-ve"
                        sReturn = "Spanish-Venezuela"

                    Case "et"
                        sReturn = "Estonian"

                    Case "et-ee"
                        sReturn = "Estonian-Estonia"

                    Case "eu"
                        sReturn = "Basque"

                    Case "eu-es"
                        sReturn = "Basque-Basque"

                    Case "fa"
                        sReturn = "Farsi"

                    Case "fa-ir"
                        sReturn = "Farsi-Iran"

                    Case "fi"
                        sReturn = "Finnish"

                    Case "fi-fi"
                        sReturn = "Finnish-Finland"

                    Case "fo"
                        sReturn = "Faroese"

                    Case "fo-fo"
                        sReturn = "Faroese-Faroe Islands"

                    Case "fr"
                        sReturn = "French"

                    Case "fr-be"
                        sReturn = "French-Belgium"

                    Case "fr-ca"
                        sReturn = "French-Canada"

                    Case "fr-ch"
                        sReturn = "French-Switzerland"

                    Case "fr-fr"
                        sReturn = "French-France"

                    Case "fr-lu"
                        sReturn = "French-Luxembourg"

                    Case "fr-mc"
                        sReturn = "French-Monaco"

                    Case "gd"
                        sReturn = "Gaelic-Scotland"

                    Case "gd-ie"
                        sReturn = "Gaelic-Ireland"

                    Case "gl"
                        sReturn = "Galician"

                    Case "gl-es"
                        sReturn = "Galician-Galician"

                    Case "gu"
                        sReturn = "Gujarati"

                    Case "gu-in"
                        sReturn = "Gujarati-India"

                    Case "he"
                        sReturn = "Hebrew"

                    Case "he-il"
                        sReturn = "Hebrew-Israel"

                    Case "hi"
                        sReturn = "Hindi"

                    Case "hi-in"
                        sReturn = "Hindi-India"

                    Case "hr"
                        sReturn = "Croatian"

                    Case "hr-hr"
                        sReturn = "Croatian-Croatia"

                    Case "hu"
                        sReturn = "Hungarian"

                    Case "hu-hu"
                        sReturn = "Hungarian-Hungary"

                    Case "hy"
                        sReturn = "Armenian"

                    Case "hy-am"
                        sReturn = "Armenian-Armenia"

                    Case "id"
                        sReturn = "Indonesian"

                    Case "id-id"
                        sReturn = "Indonesian-Indonesia"

                    Case "is"
                        sReturn = "Icelandic"

                    Case "is-is"
                        sReturn = "Icelandic-Iceland"

                    Case "it"
                        sReturn = "Italian"

                    Case "it-ch"
                        sReturn = "Italian-Switzerland"

                    Case "it-it"
                        sReturn = "Italian-Italy"

                    Case "ja"
                        sReturn = "Japanese"

                    Case "ja-jp"
                        sReturn = "Japanese-Japan"

                    Case "ka"
                        sReturn = "Georgian"

                    Case "ka-ge"
                        sReturn = "Georgian-Georgia"

                    Case "kk"
                        sReturn = "Kazakh"

                    Case "kk-kz"
                        sReturn = "Kazakh-Kazakhstan"

                    Case "kn"
                        sReturn = "Kannada"

                    Case "kn-in"
                        sReturn = "Kannada-India"

                    Case "ko"
                        sReturn = "Korean"

                    ' Equality, not prefix matching, keeps "kok" apart from "ko": a header
                    ' starting "kok-in" reaches its own Case and never falls into the Korean ones.
                    Case "kok"
                        sReturn = "Konkani"

                    Case "kok-in"
                        sReturn = "Konkani-India"

                    Case "ko-kr"
                        sReturn = "Korean-Korea"

                    Case "ky"
                        sReturn = "Kyrgyz"

                    Case "ky-kz"
                        sReturn = "Kyrgyz-Kazakhstan"

                    Case "lt"
                        sReturn = "Lithuanian"

                    Case "lt-lt"
                        sReturn = "Lithuanian-Lithuania"

                    Case "lv"
                        sReturn = "Latvian"

                    Case "lv-lv"
                        sReturn = "Latvian-Latvia"

                    Case "mk"
                        sReturn = "FYRO Macedonian"

                    Case "mk-mk"
                        sReturn = "Macedonian-FYROM"

                    Case "mn"
                        sReturn = "Mongolian"

                    Case "mn-mn"
                        sReturn = "Mongolian-Mongolia"

                    Case "mr"
                        sReturn = "Marathi"

                    Case "mr"
                        sReturn = "Marathi"

                    Case "mr-in"
                        sReturn = "Marathi-India"

                    Case "ms"
                        sReturn = "Malay"

                    Case "ms-bn"
                        sReturn = "Malay–Brunei"

                    Case "ms-bn"
                        sReturn = "Malay-Brunei"

                    Case "ms-my"
                        sReturn = "Malay-Malaysia"

                    Case "ms-my"
                        sReturn = "Malay-Malaysia"

                    Case "mt"
                        sReturn = "Maltese"

                    Case "nb-no"
                        sReturn = "Norwegian (Bokmål)-Norway"

                    Case "nl"
                        sReturn = "Dutch"

                    Case "nl-be"
                        sReturn = "Dutch-Belgium"

                    Case "nl-be"
                        sReturn = "Dutch-Belgium"

                    Case "nl-nl"
                        sReturn = "Dutch-The Netherlands"

                    Case "nl-nl"
                        sReturn = "Dutch-The Netherlands"

                    Case "nn-no"
                        sReturn = "Norwegian (Nynorsk)-Norway"

                    Case "no"
                        sReturn = "Norwegian"


                    Case "no-no"
                        sReturn = "Norwegian-Nynorsk"


                    Case "pa"
                        sReturn = "Punjabi"


                    Case "pa-in"
                        sReturn = "Punjabi-India"


                    Case "pl"
                        sReturn = "Polish"


                    Case "pl-pl"
                        sReturn = "Polish-Poland"


                    Case "pt"
                        sReturn = "Portuguese"


                    Case "pt-br"
                        sReturn = "Portuguese-Brazil"


                    Case "pt-pt"
                        sReturn = "Portuguese-Portugal"


                    Case "rm"
                        sReturn = "Raeto-Romance"


                    Case "ro"
                        sReturn = "Romanian-Romania"


                    Case "ro-mo"
                        sReturn = "Romanian-Moldova"


                    Case "ro-ro"
                        sReturn = "Romanian-Romania"


                    Case "ru"
                        sReturn = "Russian"


                    Case "ru-mo"
                        sReturn = "Russian-Moldova"

                    Case "ru-ru"
                        sReturn = "Russian-Russia"


                    Case "sa"
                        sReturn = "Sanskrit"


                    Case "sa-in"
                        sReturn = "Sanskrit-India"


                    Case "sb"
                        sReturn = "Sorbian"


                    Case "sk"
                        sReturn = "Slovak"


                    Case "sk-sk"
                        sReturn = "Slovak-Slovakia"


                    Case "sl"
                        sReturn = "Slovenian"


                    Case "sl-si"
                        sReturn = "Slovenian-Slovenia"


                    Case "sq"
                        sReturn = "Albanian"


                    Case "sq-al"
                        sReturn = "Albanian-Albania"

                    Case "sr-sp"
                        sReturn = "Serbian-Cyrillic"


                    Case "sr-sp-cyrl"
                        sReturn = "Serbian (Cyrillic)-Serbia"


                    Case "sr-sp-latn"
                        sReturn = "Serbian (Latin)-Serbia"


                    Case "sv"
                        sReturn = "Swedish"

                    Case "sv-fi"
                        sReturn = "Swedish-Finland"

                    Case "sv-se"
                        sReturn = "Swedish-Sweden"


                    Case "sw"
                        sReturn = "Swahili"


                    Case "sw-ke"
                        sReturn = "Swahili-Kenya"


                    Case "sx"
                        sReturn = "Sutu"


                    Case "syr"
                        sReturn = "Syriac"


                    Case "syr-sy"
                        sReturn = "Syriac-Syria"


                    Case "ta"
                        sReturn = "Tamil"


                    Case "ta-in"
                        sReturn = "Tamil-India"


                    Case "te"
                        sReturn = "Telugu"


                    Case "te-in"
                        sReturn = "Telugu-India"


                    Case "th"
                        sReturn = "Thai"


                    Case "th-th"
                        sReturn = "Thai-Thailand"


                    Case "tn"
                        sReturn = "Setsuana"


                    Case "tr"
                        sReturn = "Turkish"


                    Case "tr-tr"
                        sReturn = "Turkish-Turkey"


                    Case "ts"
                        sReturn = "Tsonga"


                    Case "tt"
                        sReturn = "Tatar"

                    Case "tt-ru"
                        sReturn = "Tatar-Russia"


                    Case "uk"
                        sReturn = "Ukrainian"


                    Case "uk-ua"
                        sReturn = "Ukrainian-Ukraine"


                    Case "ur"
                        sReturn = "Urdu"


                    Case "ur-pk"
                        sReturn = "Urdu-Pakistan"


                    Case "uz"
                        sReturn = "Uzbek"


                    Case "uz-uz"
                        sReturn = "Uzbek-Cyrillic"


                    Case "uz-uz-cyrl"
                        sReturn = "Uzbek (Cyrillic)-Uzbekistan"


                    Case "uz-uz-latn"
                        sReturn = "Uzbek (Latin)-Uzbekistan"


                    Case "vi"
                        sReturn = "Vietnamese"


                    Case "vi-vn"
                        sReturn = "Vietnamese-Vietnam"


                    Case "xh"
                        sReturn = "Xhosa"


                    Case "yi"
                        sReturn = "Yiddish"


                    Case "zh-chs"
                        sReturn = "Chinese (Simplified)"


                    Case "zh-cht"
                        sReturn = "Chinese (Traditional)"


                    Case "zh-cn"
                        sReturn = "Chinese-China"


                    Case "zh-hk"
                        sReturn = "Chinese-Hong Kong SAR"


                    Case "zh-mo"
                        sReturn = "Chinese-Macau SAR"


                    Case "zh-sg"
                        sReturn = "Chinese-Singapore"


                    Case "zh-tw"
                        sReturn = "Chinese-Taiwan"


                    Case "zu"
                        sReturn = "Zulu"


                    ' A tag that is not listed is not cut back to its language, so "en-in" gives
                    ' "Unknown" rather than "English".
                    Case Else
                        sReturn = "Unknown"

                End Select


            Else
                sReturn = "Unknown"

            End If
        Else
            ' A Nothing or empty header skips parsing entirely.
            sReturn = "Unknown"

        End If

        ' Every branch assigns sReturn, so this single exit always returns either a language name
        ' or "Unknown".
        Return sReturn
    End Function

End Module
