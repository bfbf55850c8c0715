<%@ Page Language="C#" Inherits="QuabeTix.Locations" AutoEventWireup="false" %>
<html>
<head><title>QuabeTix locations</title></head>
<body>
<asp:Label id="lblHeader" runat="server">Locations: </asp:Label><br />
<asp:Label id="Label1" runat="server">Addresses in the city you chose:</asp:Label>
<asp:DataGrid id="dgrHits" runat="server" AutoGenerateColumns="false">
<Columns>
<asp:TemplateColumn HeaderText="Category"><ItemTemplate><font color="#8C4510"><%# DataBinder.Eval(Container.DataItem, "Category") %></font></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn HeaderText="Name"><ItemTemplate><font color="#8C4510"><%# DataBinder.Eval(Container.DataItem, "Name") %></font></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn HeaderText="Address"><ItemTemplate><font color="#8C4510"><%# DataBinder.Eval(Container.DataItem, "Address") %></font></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn HeaderText="Zip"><ItemTemplate><font color="#8C4510"><%# DataBinder.Eval(Container.DataItem, "Zip") %></font></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn HeaderText="City"><ItemTemplate><font color="#8C4510"><%# DataBinder.Eval(Container.DataItem, "City") %></font></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn HeaderText="State"><ItemTemplate><font color="#8C4510"><%# DataBinder.Eval(Container.DataItem, "State") %></font></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn HeaderText="Phone"><ItemTemplate><font color="#8C4510"><%# DataBinder.Eval(Container.DataItem, "Phone") %></font></ItemTemplate></asp:TemplateColumn>
</Columns>
</asp:DataGrid>
<asp:Label id="txtInfo" runat="server" /><br />
<asp:HyperLink id="hlBack" runat="server" NavigateUrl="Cdefault.aspx">Back</asp:HyperLink>
</body>
</html>
