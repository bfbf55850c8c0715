<%@ Page Language="C#" Inherits="QuabeTix.Neighbourhood" AutoEventWireup="false" %>
<html>
<head><title>QuabeTix neighbourhood</title></head>
<body>
<asp:Label id="lblNeighborhoodInfo" runat="server">Neighbourhood information</asp:Label>
<asp:DataGrid id="dgrInfo" runat="server" AutoGenerateColumns="false">
<Columns>
<asp:TemplateColumn HeaderText="Population"><ItemTemplate><font color="#8C4510"><%# DataBinder.Eval(Container.DataItem, "Population") %></font></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn HeaderText="NearestBigCity"><ItemTemplate><font color="#8C4510"><%# DataBinder.Eval(Container.DataItem, "NearestBigCity") %></font></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn HeaderText="Distance"><ItemTemplate><font color="#8C4510"><%# DataBinder.Eval(Container.DataItem, "Distance") %></font></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn HeaderText="TimezoneDST"><ItemTemplate><font color="#8C4510"><%# DataBinder.Eval(Container.DataItem, "TimezoneDST") %></font></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn HeaderText="IncomePerCap"><ItemTemplate><font color="#8C4510"><%# DataBinder.Eval(Container.DataItem, "IncomePerCap") %></font></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn HeaderText="HouseholdInc"><ItemTemplate><font color="#8C4510"><%# DataBinder.Eval(Container.DataItem, "HouseholdInc") %></font></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn HeaderText="UnemploymentRate"><ItemTemplate><font color="#8C4510"><%# DataBinder.Eval(Container.DataItem, "UnemploymentRate") %></font></ItemTemplate></asp:TemplateColumn>
</Columns>
</asp:DataGrid>
<asp:Label id="lblMessage" runat="server" /><br />
<asp:HyperLink id="hlBack" runat="server" NavigateUrl="Cdefault.aspx">Back</asp:HyperLink>
</body>
</html>
