<%@ Page Language="C#" AutoEventWireup="false" Inherits="UI.ActPayee.Web.FrmSearch" %>
<!DOCTYPE html>
<html>
<head>
    <meta charset="utf-8" />
    <title>查詢</title>
    <script type="text/javascript">
        // Hands the opener's ctl_WhereSql the filled fields as "aceWordNum=…&aceMemo=…" (values
        // URL-encoded) and closes; the opener looks each value up with Like, as a parameter.
        function fnSearch() {
            var colWhere = [];
            [['txtAceWordNum', 'aceWordNum'], ['txtAceMemo', 'aceMemo']].forEach(function (field) {
                var strValue = document.getElementById(field[0]).value.trim();
                if (strValue) colWhere.push(field[1] + '=' + encodeURIComponent(strValue));
            });
            opener.document.getElementById('ctl_WhereSql').value = colWhere.join('&');
            window.close();
        }
    </script>
</head>
<body>
    <form id="form1" runat="server">
        批號 <input type="text" id="txtAceWordNum" />
        備註 <input type="text" id="txtAceMemo" />
        <input type="button" value="查詢" onclick="fnSearch();" />
    </form>
</body>
</html>
