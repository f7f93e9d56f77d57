<%@ Page Language="VB" Inherits="mobile_CydeTec_step1cont" %>
<%@ Register TagPrefix="uc" TagName="GenericPopupMobile" Src="~/Controls/GenericPopupMobile.ascx" %>
<%@ Register TagPrefix="uc" TagName="ValidateAddressPopupMobile" Src="~/Controls/ValidateAddressPopupMobile.ascx" %>
<%@ Register TagPrefix="ajaxToolkit" Namespace="AjaxControlToolkit" Assembly="App" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <meta name="viewport" content="width=device-width, initial-scale=1" />
    <style>
        .baseControl { display: block; margin: 4px 0; }
        .requiredCSS { border: 1px solid #c00; }
        .popup { position: fixed; top: 15%; left: 5%; right: 5%; padding: 1em; background: #fff; border: 2px solid #333; }
    </style>
</head>
<body>
<form id="form1" runat="server">
    <h2>Mailing Address</h2>
    <asp:TextBox ID="txtAddress" runat="server" CssClass="baseControl" />
    <ajaxToolkit:TextBoxWatermarkExtender ID="tbwAddress" runat="server" TargetControlID="txtAddress" WatermarkText="Street Address" />
    <asp:RequiredFieldValidator ID="rfvAddress" runat="server" ControlToValidate="txtAddress" ErrorMessage="Address is required." Display="Dynamic" />
    <ajaxToolkit:ValidatorCalloutExtender ID="vceAddress" runat="server" TargetControlID="rfvAddress" />
    <asp:RegularExpressionValidator ID="RegExpValAddress" runat="server" ControlToValidate="txtAddress" ValidationExpression="[\w\s.,#'/-]+" ErrorMessage="Address contains invalid characters." Display="Dynamic" />
    <ajaxToolkit:ValidatorCalloutExtender ID="ValidatorCalloutExtender25" runat="server" TargetControlID="RegExpValAddress" />
    <asp:TextBox ID="txtAptNumber" runat="server" CssClass="baseControl" />
    <ajaxToolkit:TextBoxWatermarkExtender ID="tbwAptNumber" runat="server" TargetControlID="txtAptNumber" WatermarkText="Apt/Suite" />
    <asp:TextBox ID="txtCity" runat="server" CssClass="baseControl" />
    <ajaxToolkit:TextBoxWatermarkExtender ID="tbwCity" runat="server" TargetControlID="txtCity" WatermarkText="City" />
    <asp:RequiredFieldValidator ID="rfvCity" runat="server" ControlToValidate="txtCity" ErrorMessage="City is required." Display="Dynamic" />
    <ajaxToolkit:ValidatorCalloutExtender ID="vceCity" runat="server" TargetControlID="rfvCity" />
    <asp:RegularExpressionValidator ID="RegExpValCity" runat="server" ControlToValidate="txtCity" ValidationExpression="[a-zA-Z\s.'-]+" ErrorMessage="City contains invalid characters." Display="Dynamic" />
    <ajaxToolkit:ValidatorCalloutExtender ID="ValidatorCalloutExtender12" runat="server" TargetControlID="RegExpValCity" />
    <asp:DropDownList ID="ddlState" runat="server">
        <asp:ListItem Value="">State</asp:ListItem>
        <asp:ListItem>AL</asp:ListItem><asp:ListItem>AK</asp:ListItem><asp:ListItem>AZ</asp:ListItem><asp:ListItem>AR</asp:ListItem><asp:ListItem>CA</asp:ListItem><asp:ListItem>CO</asp:ListItem><asp:ListItem>CT</asp:ListItem><asp:ListItem>DE</asp:ListItem><asp:ListItem>DC</asp:ListItem>
        <asp:ListItem>FL</asp:ListItem><asp:ListItem>GA</asp:ListItem><asp:ListItem>HI</asp:ListItem><asp:ListItem>ID</asp:ListItem><asp:ListItem>IL</asp:ListItem><asp:ListItem>IN</asp:ListItem><asp:ListItem>IA</asp:ListItem><asp:ListItem>KS</asp:ListItem><asp:ListItem>KY</asp:ListItem>
        <asp:ListItem>LA</asp:ListItem><asp:ListItem>ME</asp:ListItem><asp:ListItem>MD</asp:ListItem><asp:ListItem>MA</asp:ListItem><asp:ListItem>MI</asp:ListItem><asp:ListItem>MN</asp:ListItem><asp:ListItem>MS</asp:ListItem><asp:ListItem>MO</asp:ListItem><asp:ListItem>MT</asp:ListItem>
        <asp:ListItem>NE</asp:ListItem><asp:ListItem>NV</asp:ListItem><asp:ListItem>NH</asp:ListItem><asp:ListItem>NJ</asp:ListItem><asp:ListItem>NM</asp:ListItem><asp:ListItem>NY</asp:ListItem><asp:ListItem>NC</asp:ListItem><asp:ListItem>ND</asp:ListItem><asp:ListItem>OH</asp:ListItem>
        <asp:ListItem>OK</asp:ListItem><asp:ListItem>OR</asp:ListItem><asp:ListItem>PA</asp:ListItem><asp:ListItem>RI</asp:ListItem><asp:ListItem>SC</asp:ListItem><asp:ListItem>SD</asp:ListItem><asp:ListItem>TN</asp:ListItem><asp:ListItem>TX</asp:ListItem><asp:ListItem>UT</asp:ListItem>
        <asp:ListItem>VT</asp:ListItem><asp:ListItem>VA</asp:ListItem><asp:ListItem>WA</asp:ListItem><asp:ListItem>WV</asp:ListItem><asp:ListItem>WI</asp:ListItem><asp:ListItem>WY</asp:ListItem>
    </asp:DropDownList>
    <asp:RequiredFieldValidator ID="rfvState" runat="server" ControlToValidate="ddlState" ErrorMessage="State is required." Display="Dynamic" />
    <ajaxToolkit:ValidatorCalloutExtender ID="vceState" runat="server" TargetControlID="rfvState" />
    <asp:TextBox ID="txtZipCode" runat="server" CssClass="baseControl" />
    <ajaxToolkit:TextBoxWatermarkExtender ID="tbwZipCode" runat="server" TargetControlID="txtZipCode" WatermarkText="ZIP Code" />
    <asp:RequiredFieldValidator ID="rfvZipCode" runat="server" ControlToValidate="txtZipCode" ErrorMessage="ZIP Code is required." Display="Dynamic" />
    <ajaxToolkit:ValidatorCalloutExtender ID="vceZipCode" runat="server" TargetControlID="rfvZipCode" />
    <asp:RegularExpressionValidator ID="rfvZipCodePart2" runat="server" ControlToValidate="txtZipCode" ValidationExpression="\d{5}(-\d{4})?" ErrorMessage="ZIP Code must be 5 digits or ZIP+4." Display="Dynamic" />
    <ajaxToolkit:ValidatorCalloutExtender ID="ValidatorCalloutExtender18" runat="server" TargetControlID="rfvZipCodePart2" />
    <h2>Phone</h2>
    <asp:TextBox ID="txtArea" runat="server" MaxLength="3" Width="3em" />
    <asp:TextBox ID="txtPrefix" runat="server" MaxLength="3" Width="3em" />
    <asp:TextBox ID="txtExtension" runat="server" MaxLength="4" Width="4em" />
    <ajaxToolkit:TextBoxWatermarkExtender ID="TextBoxWatermarkExtender7" runat="server" TargetControlID="txtArea" WatermarkText="###" />
    <ajaxToolkit:TextBoxWatermarkExtender ID="TextBoxWatermarkExtender8" runat="server" TargetControlID="txtPrefix" WatermarkText="###" />
    <ajaxToolkit:TextBoxWatermarkExtender ID="TextBoxWatermarkExtender9" runat="server" TargetControlID="txtExtension" WatermarkText="####" />
    <asp:RequiredFieldValidator ID="rfvArea" runat="server" ControlToValidate="txtArea" ErrorMessage="Area code is required." Display="Dynamic" />
    <ajaxToolkit:ValidatorCalloutExtender ID="vceArea" runat="server" TargetControlID="rfvArea" />
    <asp:RegularExpressionValidator ID="rfvCheckArea" runat="server" ControlToValidate="txtArea" ValidationExpression="\d{3}" ErrorMessage="Area code must be 3 digits." Display="Dynamic" />
    <ajaxToolkit:ValidatorCalloutExtender ID="ValidatorCalloutExtender22" runat="server" TargetControlID="rfvCheckArea" />
    <asp:RequiredFieldValidator ID="rfvPrefix" runat="server" ControlToValidate="txtPrefix" ErrorMessage="Phone prefix is required." Display="Dynamic" />
    <ajaxToolkit:ValidatorCalloutExtender ID="vcePrefix" runat="server" TargetControlID="rfvPrefix" />
    <asp:RegularExpressionValidator ID="rfcCheckPrefix" runat="server" ControlToValidate="txtPrefix" ValidationExpression="\d{3}" ErrorMessage="Phone prefix must be 3 digits." Display="Dynamic" />
    <ajaxToolkit:ValidatorCalloutExtender ID="ValidatorCalloutExtender23" runat="server" TargetControlID="rfcCheckPrefix" />
    <asp:RequiredFieldValidator ID="rfvExtension" runat="server" ControlToValidate="txtExtension" ErrorMessage="Phone line number is required." Display="Dynamic" />
    <ajaxToolkit:ValidatorCalloutExtender ID="ValidatorCalloutExtender1" runat="server" TargetControlID="rfvExtension" />
    <asp:RegularExpressionValidator ID="rfcCheckExtension" runat="server" ControlToValidate="txtExtension" ValidationExpression="\d{4}" ErrorMessage="Phone line number must be 4 digits." Display="Dynamic" />
    <ajaxToolkit:ValidatorCalloutExtender ID="ValidatorCalloutExtender24" runat="server" TargetControlID="rfcCheckExtension" />
    <p>
        <asp:Button ID="btnBack" runat="server" Text="Back" OnClick="btnBack_Click" CausesValidation="false" />
        <asp:Button ID="btnNext" runat="server" Text="Next" OnClick="btnNext_Click" CausesValidation="false" />
    </p>
    <uc:GenericPopupMobile ID="ModalPopup" runat="server" />
    <uc:ValidateAddressPopupMobile ID="mpeAddrValidate" runat="server" />
</form>
</body>
</html>
