<%@ Page Language="C#" AutoEventWireup="false" Inherits="mobile_CydeTec_rewardstatus" %>
<%@ Register Src="~/GenericPopupMobile.ascx" TagPrefix="uc" TagName="GenericPopupMobile" %>
<%@ Register Assembly="App" Namespace="AjaxControlToolkit" TagPrefix="ajaxToolkit" %>
<!DOCTYPE html>
<html>
<head runat="server"><title></title></head>
<body>
<form id="form1" runat="server">
    <asp:ScriptManager ID="ScriptManager1" runat="server" />
    <asp:LinkButton ID="lbtnNewRedemption" runat="server" Text="Start a new claim" OnClick="lbtnNewRedemption_Click" />
    <asp:ImageButton ID="ibtnNewRedemption" runat="server" ImageUrl="/images/mobile/newclaim.png" AlternateText="New claim" OnClick="ibtnNewRedemption_Click" />
    <asp:UpdatePanel ID="UpdatePanel1" runat="server">
        <ContentTemplate>
            <ajaxToolkit:Accordion ID="accRedemptions" runat="server">
                <ajaxToolkit:AccordionPane ID="AccordionPane1" runat="server">
                    <asp:LinkButton ID="lbtnStatus" runat="server" Text="Claim status" />
                    <asp:LinkButton ID="LinkButton2" runat="server" Text="My claims" />
                    <asp:ImageButton ID="ibtnStatus" runat="server" ImageUrl="/images/mobile/uparrow.png" AlternateText="Status" />
                    <asp:GridView ID="gvRedemptions" runat="server" AutoGenerateColumns="false" AllowPaging="true" PageSize="5">
                        <Columns>
                            <asp:TemplateField HeaderText="Claim">
                                <ItemTemplate>
                                    <asp:HiddenField ID="hdMichBrandID" runat="server" Value='<%# Eval("MichBrandID") %>' />
                                    <asp:Label ID="lblSubmissionID" runat="server" Text='<%# Eval("SubmissionID") %>' />
                                    <asp:LinkButton ID="lbtnViewReceipt" runat="server" Text="View receipt" CommandName="ViewReceipt" CommandArgument='<%# Eval("SubmissionID") %>' />
                                </ItemTemplate>
                            </asp:TemplateField>
                            <asp:TemplateField HeaderText="Date">
                                <ItemTemplate><%# FormatDate(Eval("RedemptionDate")) %></ItemTemplate>
                            </asp:TemplateField>
                            <asp:TemplateField HeaderText="Status">
                                <ItemTemplate>
                                    <%# Eval("Status") %>
                                    <asp:LinkButton ID="lbtnViewReceipt2" runat="server" Text="Receipt" CommandName="ViewReceipt" CommandArgument='<%# Eval("SubmissionID") %>' />
                                    <div id="dvAction" runat="server" style="display:none">
                                        <asp:LinkButton ID="lbtnEdit" runat="server" Text="Finish claim" CommandName="EditRedemption" CommandArgument='<%# Eval("SubmissionID") %>' />
                                    </div>
                                    <div id="dvAction2" runat="server" style="display:none">
                                        <asp:LinkButton ID="lbtnDelete" runat="server" Text="Delete" CommandName="DeleteRedemption" CommandArgument='<%# Eval("SubmissionID") %>' />
                                    </div>
                                </ItemTemplate>
                            </asp:TemplateField>
                        </Columns>
                    </asp:GridView>
                </ajaxToolkit:AccordionPane>
            </ajaxToolkit:Accordion>
            <uc:GenericPopupMobile ID="myModalPopup" runat="server" />
        </ContentTemplate>
    </asp:UpdatePanel>
    <asp:UpdateProgress ID="UpdateProgress1" runat="server" AssociatedUpdatePanelID="UpdatePanel1">
        <ProgressTemplate>Loading...</ProgressTemplate>
    </asp:UpdateProgress>
    <asp:LinkButton ID="lbtnActivate" runat="server" Text="Activate your reward card" OnClick="lbtnActivate_Click" />
    <asp:ImageButton ID="ibtnActivate" runat="server" ImageUrl="/images/mobile/activate.png" AlternateText="Activate" OnClick="ibtnActivate_Click" />
    <asp:Button ID="btnBack" runat="server" Text="Sign out" OnClick="btnBack_Click" />
</form>
</body>
</html>
