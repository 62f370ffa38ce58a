<%@ Control AutoEventWireup="false" Inherits="ministatnet_reports.ctlDomainReferrers" %>
<h2>Referring domains</h2>
<asp:ImageButton id="dgon" runat="server" AlternateText="Table" />
<asp:ImageButton id="graphon" runat="server" AlternateText="Chart" />
<asp:DataGrid id="dg" runat="server" AutoGenerateColumns="False">
<Columns>
<asp:TemplateColumn HeaderText="Domain"><ItemTemplate><%# FormatLink(Eval("DomainReferrer").ToString()) %></ItemTemplate></asp:TemplateColumn>
<asp:BoundColumn DataField="Hits" HeaderText="Hits" />
</Columns>
</asp:DataGrid>
<asp:Literal id="graph" runat="server" />
