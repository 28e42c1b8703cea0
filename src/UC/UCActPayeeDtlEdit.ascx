<%@ Control Language="C#" AutoEventWireup="false" Inherits="UI.ActPayee.UC.UCActPayeeDtlEdit" %>
<table>
    <tr><td>序號</td><td><asp:Label ID="ctl_acdNo" runat="server" /></td></tr>
    <tr><td>員工編號</td><td><asp:TextBox ID="ctl_acnEmpCode" runat="server" /></td></tr>
    <tr><td>金額</td><td><asp:TextBox ID="ctl_acnMoney" runat="server" /></td></tr>
    <tr><td>所得稅</td><td><asp:TextBox ID="ctl_acnPayTaxMoney" runat="server" /></td></tr>
    <tr><td>備註</td><td><asp:TextBox ID="ctl_acnMemo" runat="server" Width="300" /></td></tr>
</table>
<asp:Button ID="btnSave" runat="server" Text="存檔" />
