<%@ Control AutoEventWireup="false" Inherits="ministatnet_reports.ctlSearchStrings" %>
<h2>Search strings</h2>
<asp:ImageButton id="dgon" runat="server" AlternateText="Table" />
<asp:ImageButton id="graphon" runat="server" AlternateText="Chart" />
<asp:DataGrid id="dg" runat="server" AutoGenerateColumns="False">
<Columns>
<asp:TemplateColumn HeaderText="Search string"><ItemTemplate><%# URLDecode(Eval("SearchStr").ToString()) %></ItemTemplate></asp:TemplateColumn>
<asp:BoundColumn DataField="Hits" HeaderText="Hits" />
</Columns>
</asp:DataGrid>
<asp:Literal id="graph" runat="server" />
