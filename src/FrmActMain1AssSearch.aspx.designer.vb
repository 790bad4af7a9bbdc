Option Strict On
Option Explicit On


Partial Public Class FrmActMain1AssSearch

    '''<summary>
    '''Head1 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告從設計工具欄位至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead

    '''<summary>
    '''form1 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告從設計工具欄位至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''ctl_AcmWorkUnitNo 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告從設計工具欄位至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents ctl_AcmWorkUnitNo As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ctl_acmWordNum 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告從設計工具欄位至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents ctl_acmWordNum As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ctl_AcmMemo 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告從設計工具欄位至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents ctl_AcmMemo As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''BtnSearch 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告從設計工具欄位至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents BtnSearch As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''ctl_OrderSql 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告從設計工具欄位至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents ctl_OrderSql As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''DG_actMain1 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''修改欄位宣告從設計工具欄位至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents DG_actMain1 As Global.System.Web.UI.WebControls.DataGrid
End Class
