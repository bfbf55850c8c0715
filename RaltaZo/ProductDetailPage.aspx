<%@ Page Language="C#" Inherits="RaltaZo.ProductDetailPage" AutoEventWireup="false" %>
<%@ Register TagPrefix="RaltaZo" TagName="Banner" Src="Banner.ascx" %>
<%@ Register TagPrefix="RaltaZo" TagName="Menu" Src="MenuControl.ascx" %>
<%@ Register TagPrefix="RaltaZo" TagName="Product" Src="ProductControl.ascx" %>
<html>
<head><title>RaltaZo: car details</title></head>
<body>
<form runat="server">
<RaltaZo:Banner id="Banner1" runat="server" />
<RaltaZo:Menu id="Menu1" runat="server" />
<RaltaZo:Product id="Product" runat="server" />
</form>
</body>
</html>
