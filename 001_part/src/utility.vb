Imports Microsoft.VisualBasic
Imports System
Imports System.Data.SqlClient
Imports System.Web
Imports System.Security
Imports System.Security.Cryptography

''' <summary>
''' Turns raw request values into strings for storage or display. CheckData and CheckSearch produce
''' SQL literal text: a single-quoted value with each apostrophe doubled, or the bare word NULL.
''' ConvertTinyInt produces a "1"/"0" flag or DBNull, DomainReferrer cuts a referrer URL down to its
''' host, and GetLanguage maps the first Accept-Language tag to a readable name. The functions share
''' no state and none calls another, so they can be used in any order. Parameters are declared
''' without a type, so each function converts its argument with Convert.ToString. All but
''' ConvertTinyInt treat a missing value and an empty string alike.
''' </summary>
Module utility

    ''' <summary>
    ''' Returns Object rather than String so that a missing value can yield DBNull.Value while every
    ''' other input yields the string "1" or "0". The untyped parameter accepts a Boolean, a number
    ''' or text alike.
    ''' </summary>
    Public Function ConvertTinyInt(ByVal bool) As Object
        If IsNothing(bool) Then
            ' Only a value for which IsNothing is true gives DBNull; an empty string does not
            ' reach this branch and maps to "0" below.
            Return DBNull.Value
        ElseIf LCase(Convert.ToString(bool)) = "true" Or Convert.ToString(bool) = "1" Then
            Return "1"
        Else
            ' Everything else lands here, including False, 0, an empty string and unrecognised
            ' text.
            Return "0"
        End If
    End Function

    Public Function DomainReferrer(ByVal referrer) As String
        If Not IsNothing(referrer) AndAlso Convert.ToString(referrer).Length > 0 Then
            Dim datalist() As String
            Dim values As String = Convert.ToString(referrer)
            values = values.Replace("http://", "")
            values = values.Replace("https://", "")
            values = values.Replace("ftp://", "")
            values = values.Replace("www.", "")
            ' Only "/" ends the host, so a port stays attached ("example.com:8080"). A URL with a
            ' query but no path, such as "example.com?a=1", is returned whole. Split always yields
            ' at least one element, so index 0 exists.
            datalist = values.Split("/")
            Return (datalist(0))
        Else
            Return ("")
        End If
    End Function

    ''' <summary>
    ''' Pulls the search phrase out of a search-engine referrer and returns it as SQL literal text
    ''' in the same form CheckData produces. It returns "NULL" when the referrer is missing, empty,
    ''' contains none of the listed names, or carries no recognised key. The phrase is URL-decoded
    ''' and lowercased before its apostrophes are doubled.
    ''' </summary>
    Public Function CheckSearch(ByVal dat) As String
        If IsNothing(dat) Then
            Return ("NULL")
        ElseIf Not IsNothing(dat) AndAlso Convert.ToString(dat).Length > 0 Then
            Dim rawstr As String = Convert.ToString(dat)
            Dim searchstrs() As String
            Dim parsestrs() As String
            Dim values As String

            rawstr = rawstr.Replace("https://", "")
            rawstr = rawstr.Replace("http://", "")
            rawstr = rawstr.Replace("www.", "")

            ' Names are tried in this order, and the first one found whose query yields a phrase
            ' wins. Each name is matched as a substring of the whole lowercased text, host, path
            ' and query included, so a name appearing only in a path or query value still selects
            ' its branch.
            searchstrs = New String() {"askjeeves", "yahoo", "search.msn", "gigablast", "altavista", "teoma", "alltheweb", "google", "search.netscape", "lycos", "hotbot", "search.aol"}

            ' The bound 11 is the last index of the 12-element searchstrs and is not taken from
            ' searchstrs.Length, so it must change whenever the array does.
            For i As Integer = 0 To 11
                ' InStr returns the 1-based position or 0, and Convert.ToBoolean turns any
                ' non-zero position into True. The source is lowercased and the names are
                ' lowercase, so the compare mode makes no difference here.
                If Convert.ToBoolean(InStr(LCase(rawstr), searchstrs(i), CompareMethod.Text)) Then
                    ' Splitting on "?" puts the host and path in element 0 and the query after it,
                    ' and every element, element 0 included, is scanned below. If a matched name
                    ' yields no phrase, control leaves the Select and the For continues with later
                    ' names, so a referrer can still be handled by another branch.
                    parsestrs = rawstr.Split("?")
                    Select Case searchstrs(i)
                        Case "askjeeves"
                            For j As Integer = (0) To (parsestrs.Length - 1)
                                ' This test only looks for "ask" anywhere in a part, which the
                                ' host part itself can pass. The inner loop then demands a pair
                                ' that begins with "ask=", so the phrase comes only from that key.
                                If Convert.ToBoolean(InStr(parsestrs(j), "ask", CompareMethod.Binary)) Then
                                    values = parsestrs(j)
                                    Dim datalist() As String = values.Split("&")
                                    For k As Integer = (0) To (datalist.Length - 1)
                                        ' Requiring position 1 means the key must start the
                                        ' &-separated pair, so "task=x" does not count. The Binary
                                        ' compare makes the match case-sensitive, so "ASK=" is
                                        ' skipped.
                                        If InStr(datalist(k), "ask=", CompareMethod.Binary) = 1 Then
                                            ' Remove(0, 4) drops the four characters of "ask=" and
                                            ' leaves the raw value.
                                            values = datalist(k).Remove(0, 4)
                                            ' Decoding happens after the split on "&", so an
                                            ' encoded "%26" stays inside the phrase instead of
                                            ' ending it. An empty value such as "ask=" returns
                                            ' "''", an empty literal, not "NULL".
                                            values = HttpUtility.UrlDecode(values)
                                            values = LCase(values)
                                            Return ("'" & values.Replace("'", "''") & "'")
                                        End If
                                    Next
                                End If
                            Next
                        Case "yahoo"
                            'p=
                            For j As Integer = (0) To (parsestrs.Length - 1)
                                ' Same scheme for the "p=" key: the substring test also passes for
                                ' a part holding only "top=1", but the inner loop uses only a pair
                                ' that starts with "p=".
                                If Convert.ToBoolean(InStr(parsestrs(j), "p=", CompareMethod.Binary)) Then
                                    values = parsestrs(j)
                                    Dim datalist() As String = values.Split("&")
                                    For k As Integer = (0) To (datalist.Length - 1)
                                        If InStr(datalist(k), "p=", CompareMethod.Binary) = 1 Then
                                            ' Remove(0, 2) drops the two characters of "p=".
                                            values = datalist(k).Remove(0, 2)
                                            values = HttpUtility.UrlDecode(values)
                                            values = LCase(values)
                                            Return ("'" & values.Replace("'", "''") & "'")
                                        End If
                                    Next
                                End If
                            Next
                        ' Worked example for this branch: a matching referrer ending in
                        ' "/search?hl=en&q=Foo+Bar%27s" splits at "?" into the path and
                        ' "hl=en&q=Foo+Bar%27s". That part contains "q=", and of its pairs "hl=en"
                        ' and "q=Foo+Bar%27s" only the second starts with "q=". It decodes to "Foo
                        ' Bar's", lowercases to "foo bar's" and is returned as 'foo bar''s'.
                        Case "search.msn", "gigablast", "altavista", "teoma", "alltheweb", "google"
                            'q=
                            For j As Integer = (0) To (parsestrs.Length - 1)
                                If Convert.ToBoolean(InStr(parsestrs(j), "q=", CompareMethod.Binary)) Then
                                    values = parsestrs(j)
                                    Dim datalist() As String = values.Split("&")
                                    For k As Integer = (0) To (datalist.Length - 1)
                                        If InStr(datalist(k), "q=", CompareMethod.Binary) = 1 Then
                                            ' Remove(0, 2) strips "q=", and UrlDecode then turns
                                            ' "+" into a space and "%27" into an apostrophe.
                                            values = datalist(k).Remove(0, 2)
                                            values = HttpUtility.UrlDecode(values)
                                            values = LCase(values)
                                            ' Apostrophes are doubled after decoding, so a quote
                                            ' that arrived encoded is doubled too.
                                            Return ("'" & values.Replace("'", "''") & "'")
                                        End If
                                    Next
                                End If
                            Next
                        Case "search.netscape", "lycos", "hotbot", "search.aol"
                            'query=
                            For j As Integer = (0) To (parsestrs.Length - 1)
                                ' The substring test passes for any part containing "query=", such
                                ' as "myquery=1&query=x". The inner loop then skips "myquery=1",
                                ' which does not start with the key, and picks "query=x".
                                If Convert.ToBoolean(InStr(parsestrs(j), "query=", CompareMethod.Binary)) Then
                                    values = parsestrs(j)
                                    Dim datalist() As String = values.Split("&")
                                    For k As Integer = (0) To (datalist.Length - 1)
                                        If InStr(datalist(k), "query=", CompareMethod.Binary) = 1 Then
                                            ' Remove(0, 6) drops the six characters of "query=".
                                            values = datalist(k).Remove(0, 6)
                                            values = HttpUtility.UrlDecode(values)
                                            values = LCase(values)
                                            Return ("'" & values.Replace("'", "''") & "'")
                                        End If
                                    Next
                                End If
                            Next
                        Case Else
                            Return ("NULL")
                    End Select
                End If
            Next
            ' Reached when no listed name appears, or when every matching branch found no pair
            ' starting with its key.
            Return "NULL"
        Else
            ' Only an empty string can arrive here, since a missing value is handled by the first
            ' branch.
            Return "NULL"
        End If
    End Function

    ''' <summary>
    ''' Wraps any value as SQL literal text. A missing or empty value gives the bare word NULL, and
    ''' anything else gives its string form in single quotes with each apostrophe doubled. Example:
    ''' "O'Brien" becomes 'O''Brien', and the number 5 becomes '5'.
    ''' </summary>
    Public Function CheckData(ByVal dat) As String
        If IsNothing(dat) Then
            Return ("NULL")
        ElseIf Not IsNothing(dat) AndAlso Convert.ToString(dat).Length > 0 Then
            ' Only apostrophes are altered; case, spaces and all other characters pass through
            ' unchanged.
            Return ("'" & Convert.ToString(dat).Replace("'", "''") & "'")
        Else
            Return ("NULL")
        End If
    End Function

    ''' <summary>
    ''' Maps the first language tag of an Accept-Language header value to a readable name. It
    ''' returns "Unknown" when the header is missing or empty or the tag has no label below.
    ''' Example: "en-US,en;q=0.9" splits on "," to "en-US", has no ";" part to drop, and lowercases
    ''' to "en-us", which maps to "English-United States".
    ''' </summary>
    Public Function GetLanguage(ByVal HTTP_ACCEPT_LANGUAGE) As String
        Dim values As String

        If Not IsNothing(HTTP_ACCEPT_LANGUAGE) AndAlso Convert.ToString(HTTP_ACCEPT_LANGUAGE).Length > 0 Then
            Dim datalist() As String
            values = Convert.ToString(HTTP_ACCEPT_LANGUAGE)
            ' Only the first entry is used, whatever its quality weight, so "fr;q=0.5,de" yields
            ' "French".
            datalist = values.Split(",")
            If datalist.Length > 0 Then
                ' The ";q=..." weight is cut off and the tag lowercased, but no spaces are
                ' trimmed. So "en ;q=0.8" leaves "en " and ends as "Unknown".
                values = LCase(datalist(0).Split(";")(0))
                ' Each label is compared with the whole tag in order, and the first equal one
                ' wins. There is no fallback from a region tag to its base language, so an
                ' unlisted "en-in" gives "Unknown" rather than "English".
                Select Case values
                    Case "af"
                        values = "Afrikaans"
                    Case "af-za"
                        values = "Afrikaans-South Africa"
                    Case "ar"
                        values = "Arabic"
                    Case "ar-ae"
                        values = "Arabic-United Arab Emirates"
                    Case "ar-ae"
                        values = "Arabic-United Arab Emirates"
                    Case "ar-bh"
                        values = "Arabic-Bahrain"
                    Case "ar-dz"
                        values = "Arabic-Algeria"
                    Case "ar-eg"
                        values = "Arabic-Egypt"
                    Case "ar-iq"
                        values = "Arabic-Iraq"
                    Case "ar-jo"
                        values = "Arabic-Jordan"
                    Case "ar-kw"
                        values = "Arabic-Kuwait"
                    Case "ar-lb"
                        values = "Arabic-Lebanon"
                    Case "ar-ly"
                        values = "Arabic-Libya"
                    Case "ar-ma"
                        values = "Arabic-Morocco"
                    Case "ar-om"
                        values = "Arabic-Oman"
                    Case "ar-qa"
                        values = "Arabic-Qatar"
                    Case "ar-sa"
                        values = "Arabic-Saudi Arabia"
                    Case "ar-sy"
                        values = "Arabic-Syria"
                    Case "ar-tn"
                        values = "Arabic-Tunisia"
                    Case "ar-ye"
                        values = "Arabic-Yemen"
                    Case "az"
                        values = "Azeri"
                    Case "az-az"
                        values = "Azeri-Cyrillic"
                    ' Three-part tags match only in exactly this order of subtags; "az-cyrl-az"
                    ' would not match and gives "Unknown".
                    Case "az-az-cyrl"
                        values = "Azeri (Cyrillic)-Azerbaijan"
                    Case "az-az-latn"
                        values = "Azeri (Latin)-Azerbaijan"
                    Case "be"
                        values = "Belarusian"
                    Case "be-by"
                        values = "Belarusian-Belarus"
                    Case "bg"
                        values = "Bulgarian"
                    Case "bg-bg"
                        values = "Bulgarian-Bulgaria"
                    Case "ca"
                        values = "Catalan"
                    Case "ca-es"
                        values = "Catalan-Catalan"
                    Case "cs"
                        values = "Czech"
                    Case "cs-cz"
                        values = "Czech-Czech Republic"
                    Case "da"
                        values = "Danish"
                    Case "da-dk"
                        values = "Danish-Denmark"
                    Case "de"
                        values = "German"
                    Case "de-at"
                        values = "German-Austria"
                    Case "de-ch"
                        values = "German-Switzerland"
                    Case "de-de"
                        values = "German-Germany"
                    Case "de-li"
                        values = "German-Liechtenstein"
                    Case "de-lu"
                        values = "German-Luxembourg"
                    Case "div"
                        values = "Dhivehi"
                    Case "div-mv"
                        values = "Dhivehi-Maldives"
                    Case "el"
                        values = "Greek"
                    Case "el-gr"
                        values = "Greek-Greece"
                    Case "en"
                        values = "English"
                    Case "en-au"
                        values = "English-Australia"
                    Case "en-bz"
                        values = "English-Belize"
                    Case "en-ca"
                        values = "English-Canada"
                    Case "en-cb"
                        values = "English-Caribbean"
                    Case "en-gb"
                        values = "English-United Kingdom"
                    Case "en-ie"
                        values = "English-Ireland"
                    Case "en-jm"
                        values = "English-Jamaica"
                    Case "en-nz"
                        values = "English-New Zealand"
                    Case "en-ph"
                        values = "English-Phillippines"
                    Case "en-tt"
                        values = "English-Trinidad"
                    Case "en-us"
                        values = "English-United States"
                    Case "en-za"
                        values = "English-South Africa"
                    Case "en-zw"
                        values = "English-Zimbabwe"
                    Case "es"
                        values = "Spanish"
                    Case "es-ar"
                        values = "Spanish-Argentina"
                    Case "es-bo"
                        values = "Spanish-Bolivia"
                    Case "es-cl"
                        values = "Spanish-Chile"
                    Case "es-co"
                        values = "Spanish-Colombia"
                    Case "es-cr"
                        values = "Spanish-Costa Rica"
                    Case "es-do"
                        values = "Spanish-Dominican Republic"
                    Case "es-ec"
                        values = "Spanish-Ecuador"
                    Case "es-es"
                        values = "Spanish-Spain"
                    Case "es-gt"
                        values = "Spanish-Guatemala"
                    Case "es-hn"
                        values = "Spanish-Honduras"
                    Case "es-mx"
                        values = "Spanish-Mexico"
                    Case "es-ni"
                        values = "Spanish-Nicaragua"
                    Case "es-pa"
                        values = "Spanish-Panama"
                    Case "es-pe"
                        values = "Spanish-Peru"
                    Case "es-pr"
                        values = "Spanish-Puerto Rico"
                    Case "es-py"
                        values = "Spanish-Paraguay"
                    Case "es-sv"
                        values = "Spanish-El Salvador"
                    Case "es-uy"
                        values = "Spanish-Uruguay"
                    Case "es-ve"
                        values = "Spanish-Venezuela"
                    Case "et"
                        values = "Estonian"
                    Case "et-ee"
                        values = "Estonian-Estonia"
                    Case "eu"
                        values = "Basque"
                    Case "eu-es"
                        values = "Basque-Basque"
                    Case "fa"
                        values = "Farsi"
                    Case "fa-ir"
                        values = "Farsi-Iran"
                    Case "fi"
                        values = "Finnish"
                    Case "fi-fi"
                        values = "Finnish-Finland"
                    Case "fo"
                        values = "Faroese"
                    Case "fo-fo"
                        values = "Faroese-Faroe Islands"
                    Case "fr"
                        values = "French"
                    Case "fr-be"
                        values = "French-Belgium"
                    Case "fr-ca"
                        values = "French-Canada"
                    Case "fr-ch"
                        values = "French-Switzerland"
                    Case "fr-fr"
                        values = "French-France"
                    Case "fr-lu"
                        values = "French-Luxembourg"
                    Case "fr-mc"
                        values = "French-Monaco"
                    Case "gd"
                        values = "Gaelic-Scotland"
                    Case "gd-ie"
                        values = "Gaelic-Ireland"
                    Case "gl"
                        values = "Galician"
                    Case "gl-es"
                        values = "Galician-Galician"
                    Case "gu"
                        values = "Gujarati"
                    Case "gu-in"
                        values = "Gujarati-India"
                    Case "he"
                        values = "Hebrew"
                    Case "he-il"
                        values = "Hebrew-Israel"
                    Case "hi"
                        values = "Hindi"
                    Case "hi-in"
                        values = "Hindi-India"
                    Case "hr"
                        values = "Croatian"
                    Case "hr-hr"
                        values = "Croatian-Croatia"
                    Case "hu"
                        values = "Hungarian"
                    Case "hu-hu"
                        values = "Hungarian-Hungary"
                    Case "hy"
                        values = "Armenian"
                    Case "hy-am"
                        values = "Armenian-Armenia"
                    Case "id"
                        values = "Indonesian"
                    Case "id-id"
                        values = "Indonesian-Indonesia"
                    Case "is"
                        values = "Icelandic"
                    Case "is-is"
                        values = "Icelandic-Iceland"
                    Case "it"
                        values = "Italian"
                    Case "it-ch"
                        values = "Italian-Switzerland"
                    Case "it-it"
                        values = "Italian-Italy"
                    Case "ja"
                        values = "Japanese"
                    Case "ja-jp"
                        values = "Japanese-Japan"
                    Case "ka"
                        values = "Georgian"
                    Case "ka-ge"
                        values = "Georgian-Georgia"
                    Case "kk"
                        values = "Kazakh"
                    Case "kk-kz"
                        values = "Kazakh-Kazakhstan"
                    Case "kn"
                        values = "Kannada"
                    Case "kn-in"
                        values = "Kannada-India"
                    Case "ko"
                        values = "Korean"
                    Case "kok"
                        values = "Konkani"
                    Case "kok-in"
                        values = "Konkani-India"
                    Case "ko-kr"
                        values = "Korean-Korea"
                    Case "ky"
                        values = "Kyrgyz"
                    Case "ky-kz"
                        values = "Kyrgyz-Kazakhstan"
                    Case "lt"
                        values = "Lithuanian"
                    Case "lt-lt"
                        values = "Lithuanian-Lithuania"
                    Case "lv"
                        values = "Latvian"
                    Case "lv-lv"
                        values = "Latvian-Latvia"
                    Case "mk"
                        values = "FYRO Macedonian"
                    Case "mk-mk"
                        values = "Macedonian-FYROM"
                    Case "mn"
                        values = "Mongolian"
                    Case "mn-mn"
                        values = "Mongolian-Mongolia"
                    Case "mr"
                        values = "Marathi"
                    Case "mr"
                        values = "Marathi"
                    Case "mr-in"
                        values = "Marathi-India"
                    Case "ms"
                        values = "Malay"
                    Case "ms-bn"
                        values = "Malay–Brunei"
                    Case "ms-bn"
                        values = "Malay-Brunei"
                    Case "ms-my"
                        values = "Malay-Malaysia"
                    Case "ms-my"
                        values = "Malay-Malaysia"
                    Case "mt"
                        values = "Maltese"
                    Case "nb-no"
                        values = "Norwegian (Bokmål)-Norway"
                    Case "nl"
                        values = "Dutch"
                    Case "nl-be"
                        values = "Dutch-Belgium"
                    Case "nl-be"
                        values = "Dutch-Belgium"
                    Case "nl-nl"
                        values = "Dutch-The Netherlands"
                    Case "nl-nl"
                        values = "Dutch-The Netherlands"
                    Case "nn-no"
                        values = "Norwegian (Nynorsk)-Norway"
                    Case "no"
                        values = "Norwegian"
                    Case "no-no"
                        values = "Norwegian-Nynorsk"
                    Case "pa"
                        values = "Punjabi"
                    Case "pa-in"
                        values = "Punjabi-India"
                    Case "pl"
                        values = "Polish"
                    Case "pl-pl"
                        values = "Polish-Poland"
                    Case "pt"
                        values = "Portuguese"
                    Case "pt-br"
                        values = "Portuguese-Brazil"
                    Case "pt-pt"
                        values = "Portuguese-Portugal"
                    Case "rm"
                        values = "Raeto-Romance"
                    Case "ro"
                        values = "Romanian-Romania"
                    Case "ro-mo"
                        values = "Romanian-Moldova"
                    Case "ro-ro"
                        values = "Romanian-Romania"
                    Case "ru"
                        values = "Russian"
                    Case "ru-mo"
                        values = "Russian-Moldova"
                    Case "ru-ru"
                        values = "Russian-Russia"
                    Case "sa"
                        values = "Sanskrit"
                    Case "sa-in"
                        values = "Sanskrit-India"
                    Case "sb"
                        values = "Sorbian"
                    Case "sk"
                        values = "Slovak"
                    Case "sk-sk"
                        values = "Slovak-Slovakia"
                    Case "sl"
                        values = "Slovenian"
                    Case "sl-si"
                        values = "Slovenian-Slovenia"
                    Case "sq"
                        values = "Albanian"
                    Case "sq-al"
                        values = "Albanian-Albania"
                    Case "sr-sp"
                        values = "Serbian-Cyrillic"
                    Case "sr-sp-cyrl"
                        values = "Serbian (Cyrillic)-Serbia"
                    Case "sr-sp-latn"
                        values = "Serbian (Latin)-Serbia"
                    Case "sv"
                        values = "Swedish"
                    Case "sv-fi"
                        values = "Swedish-Finland"
                    Case "sv-se"
                        values = "Swedish-Sweden"
                    Case "sw"
                        values = "Swahili"
                    Case "sw-ke"
                        values = "Swahili-Kenya"
                    Case "sx"
                        values = "Sutu"
                    Case "syr"
                        values = "Syriac"
                    Case "syr-sy"
                        values = "Syriac-Syria"
                    Case "ta"
                        values = "Tamil"
                    Case "ta-in"
                        values = "Tamil-India"
                    Case "te"
                        values = "Telugu"
                    Case "te-in"
                        values = "Telugu-India"
                    Case "th"
                        values = "Thai"
                    Case "th-th"
                        values = "Thai-Thailand"
                    Case "tn"
                        values = "Setsuana"
                    Case "tr"
                        values = "Turkish"
                    Case "tr-tr"
                        values = "Turkish-Turkey"
                    Case "ts"
                        values = "Tsonga"
                    Case "tt"
                        values = "Tatar"
                    Case "tt-ru"
                        values = "Tatar-Russia"
                    Case "uk"
                        values = "Ukrainian"
                    Case "uk-ua"
                        values = "Ukrainian-Ukraine"
                    Case "ur"
                        values = "Urdu"
                    Case "ur-pk"
                        values = "Urdu-Pakistan"
                    Case "uz"
                        values = "Uzbek"
                    Case "uz-uz"
                        values = "Uzbek-Cyrillic"
                    Case "uz-uz-cyrl"
                        values = "Uzbek (Cyrillic)-Uzbekistan"
                    Case "uz-uz-latn"
                        values = "Uzbek (Latin)-Uzbekistan"
                    Case "vi"
                        values = "Vietnamese"
                    Case "vi-vn"
                        values = "Vietnamese-Vietnam"
                    Case "xh"
                        values = "Xhosa"
                    Case "yi"
                        values = "Yiddish"
                    Case "zh-chs"
                        values = "Chinese (Simplified)"
                    Case "zh-cht"
                        values = "Chinese (Traditional)"
                    Case "zh-cn"
                        values = "Chinese-China"
                    Case "zh-hk"
                        values = "Chinese-Hong Kong SAR"
                    Case "zh-mo"
                        values = "Chinese-Macau SAR"
                    Case "zh-sg"
                        values = "Chinese-Singapore"
                    Case "zh-tw"
                        values = "Chinese-Taiwan"
                    Case "zu"
                        values = "Zulu"
                    ' Any tag without a label ends here, including the wildcard "*" and an empty
                    ' first entry such as the one in ",en".
                    Case Else
                        values = "Unknown"
                End Select
            Else
                values = "Unknown"
            End If
        Else
            ' A missing or empty header value.
            values = "Unknown"
        End If

        ' Every branch above assigns values, so the result is always either a language name or
        ' "Unknown".
        Return values
    End Function

End Module
