Imports Xunit

''' <summary>
''' Part 001 turns a request's values into SQL literals: quoted, quotes doubled, or NULL.
''' </summary>
Public Class UtilityTests

    ''' <summary>
    ''' The cases expect the terms URL-decoded, lowercased and quoted with inner quotes doubled, so
    ''' "O%27Brien" gives 'o''brien'. In the lycos case the decoded "%2B" stays a literal plus,
    ''' while the "+" in the google query becomes a space. A host outside these engines, an engine's
    ''' URL without its key, empty and Nothing all give the bare NULL keyword.
    ''' </summary>
    <Theory>
    <InlineData("http://www.askjeeves.com/main/askjeeves.asp?ask=red%20shoes", "'red shoes'")>
    <InlineData("http://search.yahoo.com/search?p=O%27Brien&fr=yfp", "'o''brien'")>
    <InlineData("https://www.google.com/search?hl=en&q=Red+Shoes", "'red shoes'")>
    <InlineData("http://www.lycos.com/cgi-bin/pursuit?query=blue%2Bcar", "'blue+car'")>
    <InlineData("http://www.example.com/find?q=red", "NULL")>
    <InlineData("http://www.google.com/search?hl=en", "NULL")>
    <InlineData("", "NULL")>
    <InlineData(Nothing, "NULL")>
    Public Sub CheckSearch_ReadsTheKeyOfEachEngineFamily(ByVal url As String, ByVal expected As String)
        Assert.Equal(expected, CheckSearch(url))
    End Sub

    ''' <summary>
    ''' An empty referrer gives an empty string here, not NULL.
    ''' </summary>
    <Theory>
    <InlineData("https://www.example.com/a/b?x=1", "example.com")>
    <InlineData("", "")>
    Public Sub DomainReferrer_KeepsTheHostWithoutSchemeOrWww(ByVal referrer As String, ByVal expected As String)
        Assert.Equal(expected, DomainReferrer(referrer))
    End Sub

    ''' <summary>
    ''' Only the first tag is read, whatever weights follow it, so "de-ch;q=0.9,de" gives
    ''' German-Switzerland. An unknown pair or an empty header gives Unknown.
    ''' </summary>
    <Theory>
    <InlineData("fr-ca,fr;q=0.8", "French-Canada")>
    <InlineData("en-US,en;q=0.5", "English-United States")>
    <InlineData("de-ch;q=0.9,de", "German-Switzerland")>
    <InlineData("xx-yy", "Unknown")>
    <InlineData("", "Unknown")>
    Public Sub GetLanguage_NamesTheFirstTag(ByVal header As String, ByVal expected As String)
        Assert.Equal(expected, GetLanguage(header))
    End Sub

    <Theory>
    <InlineData("it's", "'it''s'")>
    <InlineData("", "NULL")>
    <InlineData(Nothing, "NULL")>
    Public Sub CheckData_QuotesTextOrGivesNull(ByVal value As String, ByVal expected As String)
        Assert.Equal(expected, CheckData(value))
    End Sub

    <Theory>
    <InlineData("TRUE", "1")>
    <InlineData("1", "1")>
    <InlineData("yes", "0")>
    Public Sub ConvertTinyInt_StoresTrueAsOne(ByVal value As String, ByVal expected As String)
        Assert.Equal(expected, ConvertTinyInt(value))
        ' Nothing gives DBNull.Value rather than "0", so a missing value stays distinct from a
        ' false one.
        Assert.Equal(DBNull.Value, ConvertTinyInt(Nothing))
    End Sub

End Class
