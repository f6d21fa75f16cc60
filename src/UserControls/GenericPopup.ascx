<%@ Control Language="VB" AutoEventWireup="false" Inherits="GenericPopup" %>
<asp:Panel ID="pnlPopup" runat="server" Visible="false">
    <h3><asp:Label ID="lblTitle" runat="server" /></h3>
    <p><asp:Label ID="lblMessage" runat="server" /></p>
    <asp:Button ID="btnYes" runat="server" Text="Yes" />
    <asp:Button ID="btnNo" runat="server" Text="No" />
</asp:Panel>
