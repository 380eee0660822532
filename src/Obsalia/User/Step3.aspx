<%@ Page Language="C#" AutoEventWireup="false" Inherits="Obsalia_User_Step3" %>
<%@ Register Assembly="AjaxControlToolkit" Namespace="AjaxControlToolkit" TagPrefix="ajaxToolkit" %>
<%@ Register Src="~/Controls/GenericPopup.ascx" TagName="GenericPopup" TagPrefix="uc" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <title>Terms and Conditions</title>
</head>
<body>
    <form id="form1" runat="server">
        <asp:ScriptManager ID="ScriptManager1" runat="server" />
        <h1><asp:Image ID="Image1" runat="server" AlternateText="Terms and Conditions" /></h1>
        <p>Choose how you send your proof of purchase.</p>

        <h2><asp:Image ID="Image2" runat="server" AlternateText="Online" />
            <asp:CheckBox ID="CheckBox1" runat="server" Text="Online" /></h2>
        <ajaxToolkit:MutuallyExclusiveCheckBoxExtender ID="MutuallyExclusiveCheckBoxExtender1" runat="server" TargetControlID="CheckBox1" Key="SubmitMethod" />
        <asp:UpdatePanel ID="UpdatePanel1" runat="server">
            <Triggers>
                <asp:PostBackTrigger ControlID="btnUpload" />
                <asp:PostBackTrigger ControlID="lnkUpload1" />
                <asp:PostBackTrigger ControlID="lnkUpload2" />
                <asp:PostBackTrigger ControlID="lnkUpload3" />
            </Triggers>
            <ContentTemplate>
                <p><asp:FileUpload ID="FileUpload1" runat="server" />
                    <asp:LinkButton ID="lnkUpload1" runat="server" Text="Document 1" OnClick="accessFile" Visible="false" />
                    <asp:ImageButton ID="btnDeleteUpload1" runat="server" AlternateText="Delete" Visible="false" />
                    <asp:Label ID="UploadStatusLabel1" runat="server" /></p>
                <p><asp:FileUpload ID="FileUpload2" runat="server" />
                    <asp:LinkButton ID="lnkUpload2" runat="server" Text="Document 2" OnClick="accessFile" Visible="false" />
                    <asp:ImageButton ID="btnDeleteUpload2" runat="server" AlternateText="Delete" Visible="false" />
                    <asp:Label ID="UploadStatusLabel2" runat="server" /></p>
                <p><asp:FileUpload ID="FileUpload3" runat="server" />
                    <asp:LinkButton ID="lnkUpload3" runat="server" Text="Document 3" OnClick="accessFile" Visible="false" />
                    <asp:ImageButton ID="btnDeleteUpload3" runat="server" AlternateText="Delete" Visible="false" />
                    <asp:Label ID="UploadStatusLabel3" runat="server" /></p>
                <p><asp:Label ID="lblUploadStatuus" runat="server" />
                    <asp:Button ID="btnUpload" runat="server" Text="Upload" /></p>
            </ContentTemplate>
        </asp:UpdatePanel>
        <asp:UpdateProgress ID="UpdateProgress1" runat="server" AssociatedUpdatePanelID="UpdatePanel1">
            <ProgressTemplate>Please wait...</ProgressTemplate>
        </asp:UpdateProgress>

        <h2><asp:Image ID="Image3" runat="server" AlternateText="Fax" />
            <asp:CheckBox ID="CheckBox2" runat="server" Text="Fax" /></h2>
        <ajaxToolkit:MutuallyExclusiveCheckBoxExtender ID="MutuallyExclusiveCheckBoxExtender2" runat="server" TargetControlID="CheckBox2" Key="SubmitMethod" />
        <h2><asp:Image ID="Image4" runat="server" AlternateText="Mail" />
            <asp:CheckBox ID="CheckBox3" runat="server" Text="Mail" /></h2>
        <ajaxToolkit:MutuallyExclusiveCheckBoxExtender ID="MutuallyExclusiveCheckBoxExtender3" runat="server" TargetControlID="CheckBox3" Key="SubmitMethod" />

        <asp:Panel ID="Panel1" runat="server">Terms and Conditions (show / hide)</asp:Panel>
        <asp:Panel ID="CollapsePanel" runat="server">
            <asp:Label ID="lblInternetText" runat="server" />
        </asp:Panel>
        <ajaxToolkit:CollapsiblePanelExtender ID="cpe" runat="server" TargetControlID="CollapsePanel" ExpandControlID="Panel1" CollapseControlID="Panel1" Collapsed="false" />
        <p><asp:HyperLink ID="lnkPrinterFriendly" runat="server" Text="Printer friendly version" Target="_blank" /></p>

        <asp:UpdatePanel ID="UpdatePanel2" runat="server">
            <ContentTemplate>
                <p><asp:CheckBox ID="ck_Accept" runat="server" AutoPostBack="true" Text="I accept the terms and conditions" /></p>
                <p><asp:Button ID="btnSubmit" runat="server" Text="Submit" Enabled="false" CssClass="michButton-Off" /></p>
            </ContentTemplate>
        </asp:UpdatePanel>
        <asp:UpdateProgress ID="UpdateProgress2" runat="server" AssociatedUpdatePanelID="UpdatePanel2">
            <ProgressTemplate>Please wait...</ProgressTemplate>
        </asp:UpdateProgress>

        <uc:GenericPopup ID="ModalPopup" runat="server" />
    </form>
</body>
</html>
