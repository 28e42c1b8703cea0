<%@ Control Language="C#" AutoEventWireup="false" Inherits="UI.ActPayee.UC.UCActPayeeMain" %>
<table>
    <tr>
        <td>年度</td><td><asp:Label ID="ctl_AceYear" runat="server" /></td>
        <td>系統號</td><td><asp:Label ID="ctl_AceNo" runat="server" /></td>
        <td>批號</td><td><asp:TextBox ID="ctl_AceWordNum" runat="server" /></td>
    </tr>
    <tr>
        <td>開始日期</td><td><asp:TextBox ID="ctl_AceSDate" runat="server" /></td>
        <td>結束日期</td><td><asp:TextBox ID="ctl_AceEDate" runat="server" /></td>
        <td>費用種類</td><td><asp:DropDownList ID="ctl_AceKind" runat="server" /></td>
    </tr>
    <tr>
        <td>備註</td><td colspan="5"><asp:TextBox ID="ctl_AceMemo" runat="server" Width="400" /></td>
    </tr>
    <tr>
        <td>資料數量</td><td><asp:Label ID="ctl_AceDataCnt" runat="server" /></td>
        <td>應付總金額</td><td><asp:Label ID="ctl_AceMoney" runat="server" /></td>
    </tr>
</table>
