<%@ Control Language="C#" Inherits="RaltaZo.MenuControl" AutoEventWireup="false" %>
<div class="Menu">
<asp:Image id="fill_left" runat="server" ImageUrl="Images/fill_left.jpg" />
<a href="CDefault.aspx">Home</a> | <a href="questionnairepage.aspx?root=Car">Find a car</a>
<asp:Image id="fill_right" runat="server" ImageUrl="Images/fill_right.jpg" />
</div>
