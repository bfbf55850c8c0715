<%@ Page Language="C#" Inherits="RaltaZo.CDefault" AutoEventWireup="false" %>
<%@ Register TagPrefix="RaltaZo" TagName="Banner" Src="Banner.ascx" %>
<%@ Register TagPrefix="RaltaZo" TagName="Menu" Src="MenuControl.ascx" %>

<html>
<head><title>RaltaZo: home</title></head>
<body>
<form runat="server">
<RaltaZo:Banner id="Banner1" runat="server" />
<RaltaZo:Menu id="Menu1" runat="server" />
<h1>Find the car that fits you</h1>
<p>Answer a few questions about your household and your budget, and see the cars that fit all your answers.</p>
<a href="questionnairepage.aspx?root=Car">Start</a>
</form>
</body>
</html>
