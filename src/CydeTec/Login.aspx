<%@ Page Language="VB" AutoEventWireup="false" Inherits="CydeTec_Login" %>
<%-- Stand-in for the site's sign-in page, which is not part of this code: it signs in any login name, with no password --%>
<!DOCTYPE html>
<html>
<head><title>Sign in</title></head>
<body>
<form id="form1" runat="server">
    <asp:TextBox ID="txtLoginName" runat="server" />
    <asp:RequiredFieldValidator ID="rfvLoginName" runat="server" ControlToValidate="txtLoginName" ErrorMessage="Enter your login name" />
    <asp:Button ID="btnLogin" runat="server" Text="Sign in" />
</form>
</body>
</html>
