<%@ Control AutoEventWireup="false" Inherits="ministatnet_reports.ctlRecentVisitors" %>
<h2>Recent visitors</h2>
<asp:DataList id="dl" runat="server">
<ItemTemplate>
<%# Eval("DateEntered") %> <%# Eval("UserHostAddress") %> <%# Eval("RawUrl") %>
<%# Eval("Browser") %> <%# Eval("Platform") %> <%# Eval("Language") %>
referrer: <%# FormatLink(Eval("UrlReferrer").ToString()) %>
https: <%# FormatBool(Eval("IsHTTPS").ToString()) %>
search: <%# FormatSearchString(Eval("SearchStr").ToString()) %>
</ItemTemplate>
</asp:DataList>
