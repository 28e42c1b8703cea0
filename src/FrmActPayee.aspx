<%@ Page Language="C#" AutoEventWireup="false" Inherits="UI.ActPayee.Web.FrmActPayee" %>
<%@ Register TagPrefix="uc" TagName="UCActPayeeMain" Src="~/UC/UCActPayeeMain.ascx" %>
<%@ Register TagPrefix="uc" TagName="UCActPayeeDtl" Src="~/UC/UCActPayeeDtl.ascx" %>
<!DOCTYPE html>
<html>
<head>
    <meta charset="utf-8" />
    <title>應付批次</title>
    <script type="text/javascript">
        function DisableAfterSubmit() {
            var objButton = document.getElementById('BtnSave');
            setTimeout(function () { objButton.disabled = true; }, 0);
        }
        // Opens page in a window instead of the clicked button's postback, and runs that postback
        // once the window closes (a link without a name gives a plain postback).
        function fnOpenWindow(page, url) {
            var objEvent = window.event, objSource = objEvent ? objEvent.currentTarget || objEvent.srcElement : null;
            if (objEvent) objEvent.preventDefault();
            var objWindow = window.open(page + '?' + url, '_blank', 'width=1000,height=700,resizable=yes,scrollbars=yes');
            var intTimer = setInterval(function () {
                if (objWindow && !objWindow.closed) return;
                clearInterval(intTimer);
                __doPostBack(objSource && objSource.name ? objSource.name : '', '');
            }, 500);
            return false;
        }
        function fnCallSearchDialog() { return fnOpenWindow('FrmSearch.aspx', ''); }
        function fnOpenActPayeeDtl(url) { return fnOpenWindow('FrmActPayeeDtlEdit.aspx', url); }
        function fnOpenExcelImport(url) { return fnOpenWindow('FrmExcelImport.aspx', url); }
    </script>
</head>
<body>
    <form id="form1" runat="server">
        <div>
            月份
            <asp:DropDownList ID="DDLSortMonth" runat="server" AutoPostBack="true">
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
            審核
            <asp:DropDownList ID="DDLSortPassFlag" runat="server" AutoPostBack="true">
                <asp:ListItem Value="0">未審核</asp:ListItem>
                <asp:ListItem Value="1">已審核</asp:ListItem>
                <asp:ListItem Value="" Selected="True">全部</asp:ListItem>
            </asp:DropDownList>
            <asp:TextBox ID="TBSearchSql" runat="server" AutoPostBack="true" Text="尋找批號" />
            筆數 <asp:Label ID="LBRecordCnt" runat="server" />
        </div>
        <asp:DataGrid ID="DataGrid1" runat="server" AutoGenerateColumns="false" AllowPaging="true" PageSize="10" AllowSorting="true">
            <SelectedItemStyle BackColor="#FFE4A0" />
            <PagerStyle Mode="NumericPages" Position="Top" />
            <Columns>
                <asp:ButtonColumn CommandName="Select" Text="選" />
                <asp:TemplateColumn HeaderText="年度" SortExpression="aceYear">
                    <ItemTemplate><asp:Label ID="ctl_AceYear" runat="server" Text='<%# Eval("aceYear") %>' /></ItemTemplate>
                </asp:TemplateColumn>
                <asp:TemplateColumn HeaderText="系統號" SortExpression="aceNo">
                    <ItemTemplate><asp:Label ID="ctl_AceNo" runat="server" Text='<%# Eval("aceNo") %>' /></ItemTemplate>
                </asp:TemplateColumn>
                <asp:BoundColumn DataField="aceWordNum" HeaderText="批號" SortExpression="aceWordNum" />
                <asp:TemplateColumn HeaderText="開始日期" SortExpression="aceSDate">
                    <ItemTemplate><asp:Label ID="ctl_AceSDate" runat="server" Text='<%# Eval("aceSDate", "{0:yyyy/MM/dd}") %>' /></ItemTemplate>
                </asp:TemplateColumn>
                <asp:BoundColumn DataField="aceKind" HeaderText="費用種類" SortExpression="aceKind" />
                <asp:BoundColumn DataField="aceMemo" HeaderText="備註" />
                <asp:BoundColumn DataField="aceDataCnt" HeaderText="資料數量" SortExpression="aceDataCnt" />
                <asp:BoundColumn DataField="aceMoney" HeaderText="應付總金額" SortExpression="aceMoney" DataFormatString="{0:0.##}" />
                <asp:BoundColumn DataField="acePassFlag" HeaderText="審核" SortExpression="acePassFlag" />
            </Columns>
        </asp:DataGrid>
        <table id="TablePass" runat="server">
            <tr>
                <td><asp:Label ID="LBPassDate" runat="server" Text="審核日期" /></td>
                <td><asp:TextBox ID="ctl_AcePassDate" runat="server" /></td>
                <td><asp:CheckBox ID="ctl_AcePassFlag" runat="server" Text="審核" /></td>
            </tr>
        </table>
        <uc:UCActPayeeMain ID="ucUCActPayeeMain" runat="server" />
        <div>
            <asp:Button ID="btnAddDtl" runat="server" Text="新增明細" />
            <asp:Button ID="btnExcelImport" runat="server" Text="Excel匯入" />
            <asp:Button ID="btnATDImport" runat="server" Text="ATD匯入" />
        </div>
        <uc:UCActPayeeDtl ID="ucUCActPayeeDtl" runat="server" />
        <div>
            <asp:Button ID="BtnAdd" runat="server" Text="新增" />
            <asp:Button ID="BtnEdit" runat="server" Text="修改" />
            <asp:Button ID="BtnDelete" runat="server" Text="刪除" />
            <asp:Button ID="BtnSave" runat="server" Text="存檔" />
            <asp:Button ID="BtnCancel" runat="server" Text="取消" />
            <asp:Button ID="BtnSearch" runat="server" Text="查詢" />
            <input type="button" id="BtnPrint" runat="server" value="列印" />
            <asp:Button ID="btnDetailPass" runat="server" Text="明細退件" />
        </div>
        <input type="hidden" id="ctl_DtlPassFlag" runat="server" />
        <input type="hidden" id="ctl_WhereSql" runat="server" />
        <input type="hidden" id="TBSessionID" runat="server" />
        <input type="hidden" id="ctl_TableName" runat="server" />
        <input type="hidden" id="ctl_OrderSql" runat="server" />
        <input type="hidden" id="TBModFlag" runat="server" />
    </form>
</body>
</html>
