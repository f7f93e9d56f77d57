<%@ Control Language="VB" Inherits="Controls_ValidateAddressPopupMobile" %>
<asp:Panel ID="pnlPopup" runat="server" Visible="false" CssClass="popup">
    <h3>Verify Address</h3>
    <p>You entered:<br /><asp:Literal ID="litEntered" runat="server" /></p>
    <p>The Postal Service suggests:<br /><asp:Literal ID="litSuggested" runat="server" /></p>
    <asp:Button ID="btnSuggested" runat="server" Text="Use Suggested" CausesValidation="false" />
    <asp:Button ID="btnEntered" runat="server" Text="Keep Mine" CausesValidation="false" />
    <asp:Button ID="btnCancel" runat="server" Text="Cancel" CausesValidation="false" />
</asp:Panel>
