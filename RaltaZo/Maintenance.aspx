<%@ Page Language="C#" Inherits="RaltaZo.Maintenance" AutoEventWireup="false" %>
<%@ Register TagPrefix="RaltaZo" TagName="Banner" Src="Banner.ascx" %>
<%@ Register TagPrefix="RaltaZo" TagName="Menu" Src="MenuControl.ascx" %>

<html>
<head><title>RaltaZo: maintenance</title></head>
<body>
<form runat="server">
<RaltaZo:Banner id="Banner1" runat="server" />
<RaltaZo:Menu id="Menu1" runat="server" />
<h1>Sorry</h1>
<p>This part of the site is not available at the moment. Please try again later.</p>
</form>
</body>
</html>
