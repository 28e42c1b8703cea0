<%@ Page Language="C#" AutoEventWireup="false" Inherits="UI.ActPayee.Web.FrmRemitDate" %>
<!DOCTYPE html>
<html>
<head>
    <meta charset="utf-8" />
    <title>匯款日期</title>
</head>
<body>
    <form id="form1" runat="server">
        月份
        <asp:DropDownList ID="ddlMonth" runat="server">
            <asp:ListItem Value="0">全部</asp:ListItem>
            <asp:ListItem Value="1">1月</asp:ListItem>
            <asp:ListItem Value="2">2月</asp:ListItem>
            <asp:ListItem Value="3">3月</asp:ListItem>
            <asp:ListItem Value="4">4月</asp:ListItem>
            <asp:ListItem Value="5">5月</asp:ListItem>
            <asp:ListItem Value="6">6月</asp:ListItem>
            <asp:ListItem Value="7">7月</asp:ListItem>
            <asp:ListItem Value="8">8月</asp:ListItem>
            <asp:ListItem Value="9">9月</asp:ListItem>
            <asp:ListItem Value="10">10月</asp:ListItem>
            <asp:ListItem Value="11">11月</asp:ListItem>
            <asp:ListItem Value="12">12月</asp:ListItem>
        </asp:DropDownList>
        批號 <asp:TextBox ID="tbAceWordNum" runat="server" />
        費用種類 <asp:DropDownList ID="ddlAceKind" runat="server" />
        <asp:Button ID="btnList" runat="server" Text="查詢" />
        <asp:Button ID="btnSave" runat="server" Text="存檔" />
        <asp:GridView ID="GridView1" runat="server" AutoGenerateColumns="false">
            <Columns>
                <asp:TemplateField HeaderText="選取">
                    <ItemTemplate>
                        <asp:CheckBox ID="CBdgSelect" runat="server" />
                        <asp:HiddenField ID="ctl_AcePassFlag" runat="server" Value='<%# Eval("是否審核") %>' />
                    </ItemTemplate>
                </asp:TemplateField>
                <asp:TemplateField HeaderText="年度">
                    <ItemTemplate><asp:Label ID="LBdgAceYear" runat="server" Text='<%# Eval("年度") %>' /></ItemTemplate>
                </asp:TemplateField>
                <asp:TemplateField HeaderText="批號">
                    <ItemTemplate><asp:Label ID="LBdgAceWordNum" runat="server" Text='<%# Eval("批號") %>' ToolTip='<%# Eval("系統號") %>' /></ItemTemplate>
                </asp:TemplateField>
                <asp:BoundField DataField="月份" HeaderText="月份" />
                <asp:BoundField DataField="開始日期" HeaderText="開始日期" DataFormatString="{0:yyyy/MM/dd}" />
                <asp:BoundField DataField="備註" HeaderText="備註" />
                <asp:BoundField DataField="資料數量" HeaderText="資料數量" />
                <asp:BoundField DataField="應付總金額" HeaderText="應付總金額" DataFormatString="{0:0.##}" />
                <asp:BoundField DataField="檢核旗標" HeaderText="檢核旗標" />
                <asp:TemplateField HeaderText="已開傳票">
                    <ItemTemplate><asp:Label ID="LBdgAceVoucherFlag" runat="server" Text='<%# Convert.ToString(Eval("傳票號碼")) != "" ? "是" : "否" %>' /></ItemTemplate>
                </asp:TemplateField>
                <asp:BoundField DataField="傳票號碼" HeaderText="傳票號碼" />
                <asp:TemplateField HeaderText="匯款">
                    <ItemTemplate><asp:CheckBox ID="ctl_AceTransferFlag" runat="server" Checked='<%# Convert.ToString(Eval("是否匯款")) == "1" %>' ToolTip='<%# Eval("是否匯款") %>' /></ItemTemplate>
                </asp:TemplateField>
                <asp:TemplateField HeaderText="匯款日期">
                    <ItemTemplate><asp:TextBox ID="ctl_AceTransferDate" runat="server" Text='<%# MyExtensionsTools.ExtenDate.ToMyChineseDate(Eval("匯款日期", "{0:yyyy/MM/dd}"), MyEnumTools.EnumDate.DateSplitSymbol.None) %>' /></ItemTemplate>
                </asp:TemplateField>
                <asp:BoundField DataField="是否入帳" HeaderText="入帳" />
                <asp:BoundField DataField="入帳日期" HeaderText="入帳日期" DataFormatString="{0:yyyy/MM/dd}" />
            </Columns>
        </asp:GridView>
    </form>
</body>
</html>
