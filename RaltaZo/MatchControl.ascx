<%@ Control Language="C#" Inherits="RaltaZo.MatchControl" AutoEventWireup="false" %>
<h2><asp:Label id="Title" runat="server" /></h2>
<asp:Label id="MessageLabel" runat="server" />
<asp:DataList id="Resultset" runat="server">
<ItemTemplate>
<b><%# DataBinder.Eval(Container.DataItem, "Name") %></b><br />
Price: <%# DataBinder.Eval(Container.DataItem, "Price") %><br />
<a href='ProductDetailPage.aspx?root=<%# GetRoot() %>&amp;id=<%# DataBinder.Eval(Container.DataItem, "ItemCode") %>'>Details</a>
</ItemTemplate>
</asp:DataList>
