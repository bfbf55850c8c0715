<%@ Page Language="C#" AutoEventWireup="false" %>
<%@ Register TagPrefix="RaltaZo" TagName="Banner" Src="Banner.ascx" %>
<%@ Register TagPrefix="RaltaZo" TagName="Menu" Src="MenuControl.ascx" %>
<%@ Register TagPrefix="RaltaZo" TagName="Question" Src="QuestionControl.ascx" %>
<html>
<head><title>RaltaZo: questionnaire</title></head>
<body>
<form runat="server">
<RaltaZo:Banner id="Banner1" runat="server" />
<RaltaZo:Menu id="Menu1" runat="server" />
<RaltaZo:Question id="Question" runat="server" />
</form>
</body>
</html>
