Option Strict On
Option Explicit On

Partial Public Class FrmVoucherNo

    '''<summary>
    '''form1 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''若要修改位置，請將宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''ddlMonth 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''若要修改位置，請將宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents ddlMonth As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''tbAceWordNum 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''若要修改位置，請將宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents tbAceWordNum As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ddlAceKind 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''若要修改位置，請將宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents ddlAceKind As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ddlLockFlag 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''若要修改位置，請將宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents ddlLockFlag As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ddlVoucherFlag 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''若要修改位置，請將宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents ddlVoucherFlag As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''btnList 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''若要修改位置，請將宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents btnList As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnSave 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''若要修改位置，請將宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents btnSave As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''GridView1 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''若要修改位置，請將宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents GridView1 As Global.System.Web.UI.WebControls.GridView
End Class
