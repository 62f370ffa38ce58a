<%@ Control AutoEventWireup="false" Inherits="ministatnet_reports.ctlHits" %>
<h2>Daily hits</h2>
<asp:ImageButton id="dgon" runat="server" AlternateText="Table" />
<asp:ImageButton id="graphon" runat="server" AlternateText="Chart" />
<asp:DataGrid id="dg" runat="server" AutoGenerateColumns="False">
<Columns>
<asp:TemplateColumn HeaderText="Day"><ItemTemplate><%# FormatDate(Eval("Day").ToString()) %></ItemTemplate></asp:TemplateColumn>
<asp:BoundColumn DataField="Visitors" HeaderText="Visitors" />
<asp:BoundColumn DataField="Hits" HeaderText="Hits" />
</Columns>
</asp:DataGrid>
<asp:Literal id="graph" runat="server" />
