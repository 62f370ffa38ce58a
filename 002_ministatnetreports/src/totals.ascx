<%@ Control AutoEventWireup="false" Inherits="ministatnet_reports.ctlTotals" %>
<h2>Totals</h2>
<p>Hits: <asp:Label id="hits" runat="server" /> since <asp:Label id="since" runat="server" /></p>
<p>Unique visitors: <asp:Label id="unique" runat="server" /></p>
<p>Today: <asp:Label id="today" runat="server" /> hits, <asp:Label id="todayUnique" runat="server" /> unique, since <asp:Label id="todaySince" runat="server" /></p>
