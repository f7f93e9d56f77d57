<%@ Control Language="VB" Inherits="GenericPopupMobile" %>
<asp:Panel ID="pnlPopup" runat="server" Visible="false">
    <h3><asp:Literal ID="litTitle" runat="server" /></h3>
    <p><asp:Literal ID="litMessage" runat="server" /></p>
    <asp:Button ID="btnOk" runat="server" Text="OK" CausesValidation="false" />
    <asp:Button ID="btnCancel" runat="server" Text="Cancel" CausesValidation="false" />
</asp:Panel>
