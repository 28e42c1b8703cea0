<%@ Page Language="C#" AutoEventWireup="false" Inherits="UI.ActPayee.Web.FrmExcelImport" %>
<!DOCTYPE html>
<html>
<head>
    <meta charset="utf-8" />
    <title>Excel匯入</title>
</head>
<body>
    <form id="form1" runat="server" enctype="multipart/form-data">
        <input type="hidden" id="TBRawDataGUIDKey" runat="server" />
        <input type="hidden" id="TBSessionKey" runat="server" />
        <input type="hidden" id="TBSessionID" runat="server" />
        <table id="Table1" runat="server">
            <tr><td colspan="2"><asp:Label ID="lbUnitTitle" runat="server" Text="Excel匯入應付明細" /></td></tr>
            <tr><td>計畫</td><td><asp:DropDownList ID="DDLPlanName" runat="server" /></td></tr>
            <tr><td>用途別</td><td><asp:DropDownList ID="ctl_AcvOutlayCode" runat="server" /></td></tr>
            <tr><td>費用種類</td><td><asp:DropDownList ID="ctl_acnSubKind" runat="server" /></td></tr>
            <tr><td>人員種類</td><td><asp:DropDownList ID="ctl_acnPayKind" runat="server" /></td></tr>
            <tr>
                <td>格式</td>
                <td>
                    <asp:DropDownList ID="DDLExcelVersion" runat="server">
                        <asp:ListItem Value="1">版本一 (金額、所得稅、備註、員工編號)</asp:ListItem>
                        <asp:ListItem Value="2">版本二</asp:ListItem>
                    </asp:DropDownList>
                </td>
            </tr>
            <tr>
                <td>檔案</td>
                <td>
                    <asp:FileUpload ID="fuFile" runat="server" />
                    <asp:Button ID="btnUpload" runat="server" Text="上傳" />
                    <asp:CheckBox ID="ctl_DelSelectData" runat="server" Text="刪除已選取資料" />
                </td>
            </tr>
            <tr>
                <td>工作表</td>
                <td><asp:DropDownList ID="ddl_WorkSheet" runat="server" /> <asp:Label ID="lbFilePath" runat="server" /> <asp:Label ID="Message" runat="server" /></td>
            </tr>
        </table>
        <table id="Table2" runat="server">
            <tr>
                <td>
                    未選取
                    <asp:GridView ID="GridView1" runat="server" AutoGenerateColumns="false">
                    <Columns>
                        <asp:TemplateField HeaderText="選取">
                            <ItemTemplate>
                                <asp:CheckBox ID="ctl_Select" runat="server" />
                                <asp:HiddenField ID="ctl_AutoDataNo" runat="server" Value='<%# Eval("AutoDataNo") %>' />
                                <asp:HiddenField ID="ctl_aceYear" runat="server" Value='<%# Eval("aceYear") %>' />
                                <asp:HiddenField ID="ctl_aceNo" runat="server" Value='<%# Eval("aceNo") %>' />
                                <asp:HiddenField ID="ctl_acdNo" runat="server" Value='<%# Eval("acdNo") %>' />
                            </ItemTemplate>
                        </asp:TemplateField>
                        <asp:BoundField DataField="acdNo" HeaderText="序號" />
                        <asp:TemplateField HeaderText="員工編號">
                            <ItemTemplate><asp:Label ID="ctl_acnEmpCode" runat="server" Text='<%# Eval("acnEmpCode") %>' /></ItemTemplate>
                        </asp:TemplateField>
                        <asp:BoundField DataField="acnEmpName" HeaderText="姓名" />
                        <asp:BoundField DataField="acnBankName" HeaderText="銀行" />
                        <asp:TemplateField HeaderText="帳號">
                            <ItemTemplate><asp:Label ID="ctl_AcnDepositorNo" runat="server" Text='<%# Eval("acnDepositorNo") %>' /></ItemTemplate>
                        </asp:TemplateField>
                        <asp:BoundField DataField="acnMoney" HeaderText="金額" DataFormatString="{0:0.##}" />
                        <asp:BoundField DataField="acnPayTaxMoney" HeaderText="所得稅" DataFormatString="{0:0.##}" />
                        <asp:BoundField DataField="acvPlanName" HeaderText="計畫" />
                        <asp:BoundField DataField="acvOutlayName" HeaderText="用途別" />
                        <asp:BoundField DataField="acnSubKindName" HeaderText="費用種類" />
                        <asp:BoundField DataField="acnPayKindName" HeaderText="人員種類" />
                        <asp:BoundField DataField="acnMemo" HeaderText="備註" />
                    </Columns>
                    </asp:GridView>
                </td>
            </tr>
            <tr>
                <td>
                    <asp:Button ID="Selected" runat="server" Text="選取 ↓" />
                    <asp:Button ID="SelectedAll" runat="server" Text="全部選取 ⇊" />
                    <asp:Button ID="Remove" runat="server" Text="移除 ↑" />
                    <asp:Button ID="ReMoveAll" runat="server" Text="全部移除 ⇈" />
                    <asp:Button ID="BtnSave" runat="server" Text="確定" />
                </td>
            </tr>
            <tr>
                <td>
                    已選取
                    <asp:GridView ID="GridView2" runat="server" AutoGenerateColumns="false">
                    <Columns>
                        <asp:TemplateField HeaderText="選取">
                            <ItemTemplate>
                                <asp:CheckBox ID="ctl_Select" runat="server" />
                                <asp:HiddenField ID="ctl_AutoDataNo" runat="server" Value='<%# Eval("AutoDataNo") %>' />
                                <asp:HiddenField ID="ctl_aceYear" runat="server" Value='<%# Eval("aceYear") %>' />
                                <asp:HiddenField ID="ctl_aceNo" runat="server" Value='<%# Eval("aceNo") %>' />
                                <asp:HiddenField ID="ctl_acdNo" runat="server" Value='<%# Eval("acdNo") %>' />
                            </ItemTemplate>
                        </asp:TemplateField>
                        <asp:BoundField DataField="acdNo" HeaderText="序號" />
                        <asp:TemplateField HeaderText="員工編號">
                            <ItemTemplate><asp:Label ID="ctl_acnEmpCode" runat="server" Text='<%# Eval("acnEmpCode") %>' /></ItemTemplate>
                        </asp:TemplateField>
                        <asp:BoundField DataField="acnEmpName" HeaderText="姓名" />
                        <asp:BoundField DataField="acnBankName" HeaderText="銀行" />
                        <asp:TemplateField HeaderText="帳號">
                            <ItemTemplate><asp:Label ID="ctl_AcnDepositorNo" runat="server" Text='<%# Eval("acnDepositorNo") %>' /></ItemTemplate>
                        </asp:TemplateField>
                        <asp:BoundField DataField="acnMoney" HeaderText="金額" DataFormatString="{0:0.##}" />
                        <asp:BoundField DataField="acnPayTaxMoney" HeaderText="所得稅" DataFormatString="{0:0.##}" />
                        <asp:BoundField DataField="acvPlanName" HeaderText="計畫" />
                        <asp:BoundField DataField="acvOutlayName" HeaderText="用途別" />
                        <asp:BoundField DataField="acnSubKindName" HeaderText="費用種類" />
                        <asp:BoundField DataField="acnPayKindName" HeaderText="人員種類" />
                        <asp:BoundField DataField="acnMemo" HeaderText="備註" />
                    </Columns>
                    </asp:GridView>
                </td>
            </tr>
        </table>
    </form>
</body>
</html>
