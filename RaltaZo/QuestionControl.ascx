<%@ Control Language="C#" Inherits="RaltaZo.QuestionControl" AutoEventWireup="false" %>
<h2><asp:Label id="Title" runat="server" /></h2>
<asp:Label id="MessageLabel" runat="server" />
<asp:Label id="LabelRetry" runat="server" Visible="false" CssClass="Retry" />
<asp:Table id="TableValidationSummary" runat="server" />
<asp:Table id="TableQuestion" runat="server" />
