<%@ Control Language="C#" AutoEventWireup="false" Inherits="GenericPopup" %>
<asp:UpdatePanel ID="PopupUpdatePanel" runat="server">
    <ContentTemplate>
        <asp:Panel ID="PopupPanel" runat="server" Visible="false" EnableViewState="false">
            <h3><asp:Literal ID="litTitle" runat="server" /></h3>
            <div><asp:Literal ID="litMessage" runat="server" /></div>
            <input type="button" value="OK" onclick="this.parentNode.style.display='none';" />
        </asp:Panel>
    </ContentTemplate>
</asp:UpdatePanel>
