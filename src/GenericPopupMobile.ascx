<%@ Control Language="C#" AutoEventWireup="false" Inherits="GenericPopupMobile" %>
<asp:Panel ID="pnlPopup" runat="server" Visible="false">
    <asp:Image ID="imgIcon" runat="server" />
    <h3><asp:Literal ID="litTitle" runat="server" /></h3>
    <asp:Literal ID="litMessage" runat="server" />
    <asp:Button ID="btnOK" runat="server" Text="OK" OnClick="btnOK_Click" />
    <asp:Button ID="btnCancel" runat="server" Text="Cancel" OnClick="btnCancel_Click" />
</asp:Panel>
