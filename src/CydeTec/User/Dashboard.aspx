<%@ Page Language="VB" AutoEventWireup="false" Inherits="CydeTec_User_Dashboard" %>
<%@ Register TagPrefix="uc" TagName="GenericPopup" Src="~/UserControls/GenericPopup.ascx" %>
<!DOCTYPE html>
<html>
<head runat="server"><title></title></head>
<body>
<form id="form1" runat="server">
    <asp:ScriptManager ID="ScriptManager1" runat="server" />
    <asp:LinkButton ID="btnUserSettings" runat="server" Text="User Settings" />
    <p><asp:Label ID="lblUserInfo" runat="server" /></p>
    <asp:ImageButton ID="btnSubmitNew" runat="server" ImageUrl="~/images/button.png" AlternateText="Submit New" />
    <asp:ImageButton ID="btnContactUs" runat="server" ImageUrl="~/images/button.png" AlternateText="Contact Us" />
    <asp:ImageButton ID="btnFindADealer" runat="server" ImageUrl="~/images/button.png" AlternateText="Find a Dealer" />
    <asp:UpdatePanel ID="UpdatePanel1" runat="server">
        <ContentTemplate>
            <asp:GridView ID="gvDashboard" runat="server" AutoGenerateColumns="false" DataKeyNames="ClientID" AllowPaging="true" PageSize="5">
                <Columns>
                    <asp:TemplateField HeaderText="Submission ID"><ItemTemplate><asp:Label ID="lblSubmissionID" runat="server" /></ItemTemplate></asp:TemplateField>
                    <asp:TemplateField HeaderText="Purchase Date"><ItemTemplate><asp:Label ID="lblPurchaseDate" runat="server" /></ItemTemplate></asp:TemplateField>
                    <asp:TemplateField HeaderText="Submission Date"><ItemTemplate><asp:Label ID="lblSubmissionDate" runat="server" /></ItemTemplate></asp:TemplateField>
                    <asp:TemplateField>
                        <ItemTemplate>
                            <asp:ImageButton ID="btnEdit" runat="server" CommandName="EditRedemption" ImageUrl="~/images/button.png" AlternateText="Edit" />
                            <asp:ImageButton ID="btnDelete" runat="server" CommandName="DeleteRedemption" ImageUrl="~/images/button.png" AlternateText="Delete" />
                            <asp:LinkButton ID="btnViewReceipt" runat="server" CommandName="ViewReceipt" Text="View Receipt" />
                        </ItemTemplate>
                    </asp:TemplateField>
                </Columns>
            </asp:GridView>
            <uc:GenericPopup ID="myModalPopup" runat="server" />
        </ContentTemplate>
    </asp:UpdatePanel>
    <asp:UpdateProgress ID="UpdateProgress1" runat="server"><ProgressTemplate>Loading...</ProgressTemplate></asp:UpdateProgress>
</form>
</body>
</html>
