<%@ Control Language="C#" Inherits="RaltaZo.Banner" AutoEventWireup="false" %>
<table width="100%"><tr>
<td><asp:AdRotator id="AdRotator" runat="server" AdvertisementFile="Ads.xml" /></td>
<td align="right"><asp:Label id="DevelopedByText" runat="server" Visible="false">Developed by</asp:Label>
<asp:HyperLink id="DevelopedByLink" runat="server" Visible="false" NavigateUrl="CDefault.aspx">Quarilix</asp:HyperLink></td>
</tr></table>
