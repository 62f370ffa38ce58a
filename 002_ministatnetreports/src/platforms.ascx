<%@ Control AutoEventWireup="false" Inherits="ministatnet_reports.ctlPlatforms" %>
<h2>Platforms</h2>
<asp:ImageButton id="dgon" runat="server" AlternateText="Table" />
<asp:ImageButton id="graphon" runat="server" AlternateText="Chart" />
<asp:DataGrid id="dg" runat="server" AutoGenerateColumns="False">
<Columns>
<asp:BoundColumn DataField="Platform" HeaderText="Platform" />
<asp:BoundColumn DataField="Hits" HeaderText="Hits" />
</Columns>
</asp:DataGrid>
<asp:Literal id="graph" runat="server" />
