Option Strict On
Option Explicit On


Partial Public Class FrmActPayeeDtlEdit

    '''<summary>
    '''form1 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改移動欄位宣告 (從設計工具)，
    '''改為程式碼檔中的宣告。
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''ctl_WhereSql 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改移動欄位宣告 (從設計工具)，
    '''改為程式碼檔中的宣告。
    '''</remarks>
    Protected WithEvents ctl_WhereSql As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''ctl_ParamsSessionID 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改移動欄位宣告 (從設計工具)，
    '''改為程式碼檔中的宣告。
    '''</remarks>
    Protected WithEvents ctl_ParamsSessionID As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''UCActPayeeDtlEdit1 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改移動欄位宣告 (從設計工具)，
    '''改為程式碼檔中的宣告。
    '''</remarks>
    Protected WithEvents UCActPayeeDtlEdit1 As Global.System.Web.UI.UserControl
End Class
