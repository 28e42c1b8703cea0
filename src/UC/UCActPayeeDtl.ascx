<%@ Control Language="C#" AutoEventWireup="false" Inherits="UI.ActPayee.UC.UCActPayeeDtl" %>
<asp:GridView ID="gvDtl" runat="server" AutoGenerateColumns="false" ShowHeaderWhenEmpty="true">
    <Columns>
        <asp:TemplateField HeaderText="退件">
            <ItemTemplate>
                <asp:CheckBox ID="ctl_AcnRejectFlag" runat="server" Checked='<%# Convert.ToString(Eval("acnRejectFlag")) == "1" %>' />
                <asp:HiddenField ID="ctl_aceYear" runat="server" Value='<%# Eval("aceYear") %>' />
                <asp:HiddenField ID="ctl_aceNo" runat="server" Value='<%# Eval("aceNo") %>' />
                <asp:HiddenField ID="ctl_acdNo" runat="server" Value='<%# Eval("acdNo") %>' />
                <asp:HyperLink ID="ctl_EditLink" runat="server" NavigateUrl="#" Text="修改" />
            </ItemTemplate>
        </asp:TemplateField>
        <asp:BoundField DataField="acdNo" HeaderText="序號" />
        <asp:BoundField DataField="acnEmpCode" HeaderText="員工編號" />
        <asp:BoundField DataField="acnEmpName" HeaderText="姓名" />
        <asp:BoundField DataField="acnDepName" HeaderText="單位" />
        <asp:BoundField DataField="acnDepositor" HeaderText="戶名" />
        <asp:BoundField DataField="acnBankName" HeaderText="銀行" />
        <asp:BoundField DataField="acnDepositorNo" HeaderText="帳號" />
        <asp:BoundField DataField="acnMoney" HeaderText="金額" DataFormatString="{0:0.##}" />
        <asp:BoundField DataField="acnPayTaxMoney" HeaderText="所得稅" DataFormatString="{0:0.##}" />
        <asp:BoundField DataField="acnMemo" HeaderText="備註" />
    </Columns>
</asp:GridView>
