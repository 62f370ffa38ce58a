<%@ Page AutoEventWireup="false" Inherits="ministatnet_reports.reports" %>
<%@ Register TagPrefix="ms" TagName="totals" Src="totals.ascx" %>
<%@ Register TagPrefix="ms" TagName="browsers" Src="ctlBrowsers.ascx" %>
<%@ Register TagPrefix="ms" TagName="searchstrings" Src="search-strings.ascx" %>
<%@ Register TagPrefix="ms" TagName="domainreferrers" Src="ctlDomainReferrers.ascx" %>
<%@ Register TagPrefix="ms" TagName="languages" Src="languages.ascx" %>
<%@ Register TagPrefix="ms" TagName="platforms" Src="platforms.ascx" %>
<%@ Register TagPrefix="ms" TagName="hits" Src="ctlHits.ascx" %>
<%@ Register TagPrefix="ms" TagName="recentvisitors" Src="recent-visitors.ascx" %>
<html>
<head><title>Site statistics</title></head>
<body>
<form id="reportsForm" runat="server">
<ms:totals id="myTotals" runat="server" />
<ms:browsers id="myBrowsers" runat="server" />
<ms:searchstrings id="mySearchStrings" runat="server" />
<ms:domainreferrers id="myDomainReferrers" runat="server" />
<ms:languages id="myLanguages" runat="server" />
<ms:platforms id="myPlatforms" runat="server" />
<ms:hits id="myHits" runat="server" />
<ms:recentvisitors id="myRecentVisitors" runat="server" />
</form>
</body>
</html>
