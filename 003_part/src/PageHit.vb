''' <summary>
''' Holds one page hit's request details as public fields, mostly text, and gives every field a
''' default, so a new instance holds no Nothing values.
''' </summary>
Public Class PageHit
	Public IdKey As Integer = 0
	''' <summary>
	''' A new hit's site key is the text "0", not an empty string.
	''' </summary>
	Public SiteKey As String = "0"
	Public RawUrl As String = ""
	Public RequestType As String = ""
	Public UrlReferrer As String = ""
	Public DomainReferrer As String = ""
	Public UserHostAddress As String = ""
	Public Platform As String = ""
	Public ServerName As String = ""
	Public Language As String = ""
	''' <summary>
	''' The HTTPS flag and entry date are plain text that starts empty, so this class checks no
	''' format.
	''' </summary>
	Public IsHTTPS As String = ""
	Public Browser As String = ""
	Public BrowserCrawler As String = ""
	Public MajorVersion As String = ""
	Public MinorVersion As String = ""
	Public BrowserType As String = ""
	Public SearchStr As String = ""
	Public DateEntered As String = ""

	Public IgnoreFilters As Boolean = False

End Class
