Option Strict On
Option Explicit On

Partial Public Class FrmActMain1Ass

    '''<summary>
    '''form1 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''  若要進行修改，請將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''ctl_acmWordNum 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''  若要進行修改，請將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents ctl_acmWordNum As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''ctl_AcmYear 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''  若要進行修改，請將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents ctl_AcmYear As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ctl_AcmNo 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''  若要進行修改，請將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents ctl_AcmNo As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ctl_AcmNo1 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''  若要進行修改，請將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents ctl_AcmNo1 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ctl_AssNo 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''  若要進行修改，請將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents ctl_AssNo As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ctl_AcmMoney 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''  若要進行修改，請將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents ctl_AcmMoney As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ctl_AssWorkUnitNo 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''  若要進行修改，請將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents ctl_AssWorkUnitNo As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ctl_AssWorkUserNo 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''  若要進行修改，請將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents ctl_AssWorkUserNo As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ctl_AssMoney 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''  若要進行修改，請將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents ctl_AssMoney As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ctl_AssMemo 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''  若要進行修改，請將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents ctl_AssMemo As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''BtnAdd 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''  若要進行修改，請將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents BtnAdd As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''BtnEdit 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''  若要進行修改，請將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents BtnEdit As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''BtnDelete 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''  若要進行修改，請將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents BtnDelete As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''BtnSave 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''  若要進行修改，請將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents BtnSave As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''BtnCancel 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''  若要進行修改，請將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents BtnCancel As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''BtnSearch 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''  若要進行修改，請將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents BtnSearch As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''BtnPrint 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''  若要進行修改，請將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents BtnPrint As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''TBSearchSql 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''  若要進行修改，請將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents TBSearchSql As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ctl_WhereSql 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''  若要進行修改，請將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents ctl_WhereSql As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''ctl_OrderSql 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''  若要進行修改，請將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents ctl_OrderSql As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''DG_actMain1Ass 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生的欄位。
    '''  若要進行修改，請將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents DG_actMain1Ass As Global.System.Web.UI.WebControls.DataGrid
End Class
