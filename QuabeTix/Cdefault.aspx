<%@ Page Language="C#" Inherits="QuabeTix.Cdefault" AutoEventWireup="false" %>
<html>
<head><title>QuabeTix</title></head>
<body>
<form runat="server">
<asp:Label id="lblInstruction" runat="server">Enter a state and a city to find shops and facts about the neighbourhood.</asp:Label><br />
<asp:Label id="lblState" runat="server">State</asp:Label>
<asp:TextBox id="txtState" runat="server" AutoPostBack="true" /><br />
<asp:Label id="lblCity" runat="server">City</asp:Label>
<asp:TextBox id="txtCity" runat="server" AutoPostBack="true" /><br />
<asp:HyperLink id="Hyperlink1" runat="server">Pizzerias</asp:HyperLink><br />
<asp:HyperLink id="HyperLink2" runat="server">Hardware stores</asp:HyperLink><br />
<asp:HyperLink id="HyperLink3" runat="server">Groceries</asp:HyperLink><br />
<asp:HyperLink id="HyperLink4" runat="server">Neighbourhood</asp:HyperLink>
</form>
</body>
</html>
