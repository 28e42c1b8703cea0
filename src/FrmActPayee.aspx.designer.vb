Partial Public Class FrmActPayee

    '''<summary>
    '''form1 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改前先將欄位從宣告位置移動至設計工具檔。
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''TablePass 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改前先將欄位從宣告位置移動至設計工具檔。
    '''</remarks>
    Protected WithEvents TablePass As Global.System.Web.UI.HtmlControls.HtmlTable

    '''<summary>
    '''LBPassDate 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改前先將欄位從宣告位置移動至設計工具檔。
    '''</remarks>
    Protected WithEvents LBPassDate As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''ctl_AcePassDate 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改前先將欄位從宣告位置移動至設計工具檔。
    '''</remarks>
    Protected WithEvents ctl_AcePassDate As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ctl_AcePassFlag 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改前先將欄位從宣告位置移動至設計工具檔。
    '''</remarks>
    Protected WithEvents ctl_AcePassFlag As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''ucUCActPayeeMain 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改前先將欄位從宣告位置移動至設計工具檔。
    '''</remarks>
    Protected WithEvents ucUCActPayeeMain As Global.System.Web.UI.UserControl

    '''<summary>
    '''btnAddDtl 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改前先將欄位從宣告位置移動至設計工具檔。
    '''</remarks>
    Protected WithEvents btnAddDtl As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnExcelImport 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改前先將欄位從宣告位置移動至設計工具檔。
    '''</remarks>
    Protected WithEvents btnExcelImport As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnATDImport 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改前先將欄位從宣告位置移動至設計工具檔。
    '''</remarks>
    Protected WithEvents btnATDImport As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''ucUCActPayeeDtl 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改前先將欄位從宣告位置移動至設計工具檔。
    '''</remarks>
    Protected WithEvents ucUCActPayeeDtl As Global.System.Web.UI.UserControl

    '''<summary>
    '''BtnAdd 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改前先將欄位從宣告位置移動至設計工具檔。
    '''</remarks>
    Protected WithEvents BtnAdd As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''BtnEdit 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改前先將欄位從宣告位置移動至設計工具檔。
    '''</remarks>
    Protected WithEvents BtnEdit As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''BtnDelete 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改前先將欄位從宣告位置移動至設計工具檔。
    '''</remarks>
    Protected WithEvents BtnDelete As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''BtnSave 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改前先將欄位從宣告位置移動至設計工具檔。
    '''</remarks>
    Protected WithEvents BtnSave As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''BtnCancel 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改前先將欄位從宣告位置移動至設計工具檔。
    '''</remarks>
    Protected WithEvents BtnCancel As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''BtnSearch 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改前先將欄位從宣告位置移動至設計工具檔。
    '''</remarks>
    Protected WithEvents BtnSearch As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''BtnPrint 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改前先將欄位從宣告位置移動至設計工具檔。
    '''</remarks>
    Protected WithEvents BtnPrint As Global.System.Web.UI.HtmlControls.HtmlInputButton

    '''<summary>
    '''ctl_DtlPassFlag 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改前先將欄位從宣告位置移動至設計工具檔。
    '''</remarks>
    Protected WithEvents ctl_DtlPassFlag As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''btnDetailPass 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改前先將欄位從宣告位置移動至設計工具檔。
    '''</remarks>
    Protected WithEvents btnDetailPass As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''TBSearchSql 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改前先將欄位從宣告位置移動至設計工具檔。
    '''</remarks>
    Protected WithEvents TBSearchSql As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ctl_WhereSql 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改前先將欄位從宣告位置移動至設計工具檔。
    '''</remarks>
    Protected WithEvents ctl_WhereSql As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''TBSessionID 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改前先將欄位從宣告位置移動至設計工具檔。
    '''</remarks>
    Protected WithEvents TBSessionID As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''ctl_TableName 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改前先將欄位從宣告位置移動至設計工具檔。
    '''</remarks>
    Protected WithEvents ctl_TableName As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''ctl_OrderSql 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改前先將欄位從宣告位置移動至設計工具檔。
    '''</remarks>
    Protected WithEvents ctl_OrderSql As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''TBModFlag 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改前先將欄位從宣告位置移動至設計工具檔。
    '''</remarks>
    Protected WithEvents TBModFlag As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''DataGrid1 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改前先將欄位從宣告位置移動至設計工具檔。
    '''</remarks>
    Protected WithEvents DataGrid1 As Global.System.Web.UI.WebControls.DataGrid

    '''<summary>
    '''LBRecordCnt 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改前先將欄位從宣告位置移動至設計工具檔。
    '''</remarks>
    Protected WithEvents LBRecordCnt As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''DDLSortMonth 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改前先將欄位從宣告位置移動至設計工具檔。
    '''</remarks>
    Protected WithEvents DDLSortMonth As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''DDLSortPassFlag 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改前先將欄位從宣告位置移動至設計工具檔。
    '''</remarks>
    Protected WithEvents DDLSortPassFlag As Global.System.Web.UI.WebControls.DropDownList
End Class
