<%@ Control Language="C#" Inherits="RaltaZo.ProductControl" AutoEventWireup="false" %>
<h2><asp:Label id="Title" runat="server" /></h2>
<asp:Table id="TableProduct" runat="server" />
