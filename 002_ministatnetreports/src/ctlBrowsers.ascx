<%@ Control AutoEventWireup="false" Inherits="ministatnet_reports.ctlBrowsers" %>
<h2>Browsers</h2>
<asp:ImageButton id="dgon" runat="server" AlternateText="Table" />
<asp:ImageButton id="graphon" runat="server" AlternateText="Chart" />
<asp:DataGrid id="dg" runat="server" AutoGenerateColumns="False">
<Columns>
<asp:BoundColumn DataField="Browser" HeaderText="Browser" />
<asp:BoundColumn DataField="Hits" HeaderText="Hits" />
</Columns>
</asp:DataGrid>
<asp:Literal id="graph" runat="server" />
