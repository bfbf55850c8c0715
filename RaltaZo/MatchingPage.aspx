<%@ Page Language="C#" Inherits="RaltaZo.MatchingPage" AutoEventWireup="false" %>
<%@ Register TagPrefix="RaltaZo" TagName="Banner" Src="Banner.ascx" %>
<%@ Register TagPrefix="RaltaZo" TagName="Menu" Src="MenuControl.ascx" %>
<%@ Register TagPrefix="RaltaZo" TagName="Match" Src="MatchControl.ascx" %>
<html>
<head><title>RaltaZo: matching cars</title></head>
<body>
<form runat="server">
<RaltaZo:Banner id="Banner1" runat="server" />
<RaltaZo:Menu id="Menu1" runat="server" />
<RaltaZo:Match id="Match" runat="server" />
</form>
</body>
</html>
