<%@ Page Language="C#" AutoEventWireup="false" Inherits="UI.ActPayee.Web.FrmActPayeeDtlEdit" %>
<%@ Register TagPrefix="uc" TagName="UCActPayeeDtlEdit" Src="~/UC/UCActPayeeDtlEdit.ascx" %>
<!DOCTYPE html>
<html>
<head>
    <meta charset="utf-8" />
    <title>應付明細</title>
</head>
<body>
    <form id="form1" runat="server">
        <input type="hidden" id="ctl_WhereSql" runat="server" />
        <input type="hidden" id="ctl_ParamsSessionID" runat="server" />
        <uc:UCActPayeeDtlEdit ID="UCActPayeeDtlEdit1" runat="server" />
    </form>
</body>
</html>
