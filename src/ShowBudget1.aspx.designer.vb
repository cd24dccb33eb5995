Option Strict On
Option Explicit On


Partial Public Class ShowBudget1

    '''<summary>
    '''form1 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生。
    '''修改此項可將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''Table1 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生。
    '''修改此項可將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents Table1 As Global.System.Web.UI.HtmlControls.HtmlTable

    '''<summary>
    '''Val_1 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生。
    '''修改此項可將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents Val_1 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Val_2 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生。
    '''修改此項可將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents Val_2 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Per_2 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生。
    '''修改此項可將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents Per_2 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Val_3 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生。
    '''修改此項可將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents Val_3 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Per_3 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生。
    '''修改此項可將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents Per_3 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Val_15 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生。
    '''修改此項可將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents Val_15 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Per_15 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生。
    '''修改此項可將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents Per_15 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Val_4 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生。
    '''修改此項可將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents Val_4 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Per_4 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生。
    '''修改此項可將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents Per_4 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Val_5 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生。
    '''修改此項可將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents Val_5 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Per_5 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生。
    '''修改此項可將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents Per_5 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Val_6 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生。
    '''修改此項可將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents Val_6 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Per_6 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生。
    '''修改此項可將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents Per_6 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Val_7 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生。
    '''修改此項可將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents Val_7 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Per_7 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生。
    '''修改此項可將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents Per_7 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Val_8 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生。
    '''修改此項可將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents Val_8 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Per_8 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生。
    '''修改此項可將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents Per_8 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Val_9 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生。
    '''修改此項可將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents Val_9 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Per_9 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生。
    '''修改此項可將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents Per_9 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Val_10 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生。
    '''修改此項可將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents Val_10 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Per_10 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生。
    '''修改此項可將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents Per_10 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Val_11 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生。
    '''修改此項可將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents Val_11 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Per_11 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生。
    '''修改此項可將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents Per_11 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Val_12 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生。
    '''修改此項可將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents Val_12 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Per_12 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生。
    '''修改此項可將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents Per_12 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Val_13 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生。
    '''修改此項可將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents Val_13 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Per_13 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生。
    '''修改此項可將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents Per_13 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Submit1 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生。
    '''修改此項可將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents Submit1 As Global.System.Web.UI.HtmlControls.HtmlInputSubmit

    '''<summary>
    '''DDLBgtDep 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生。
    '''修改此項可將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents DDLBgtDep As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''TBEDate 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生。
    '''修改此項可將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents TBEDate As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''DDLWorkDep 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生。
    '''修改此項可將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents DDLWorkDep As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''DDLBgtSource 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生。
    '''修改此項可將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents DDLBgtSource As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''DDLPlanName 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生。
    '''修改此項可將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents DDLPlanName As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''DDLBizName 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生。
    '''修改此項可將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents DDLBizName As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''DDLAccKind 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生。
    '''修改此項可將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents DDLAccKind As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''DDLOulName 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生。
    '''修改此項可將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents DDLOulName As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''CBBgt 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生。
    '''修改此項可將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents CBBgt As Global.System.Web.UI.HtmlControls.HtmlInputCheckBox

    '''<summary>
    '''DDLVisa 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生。
    '''修改此項可將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents DDLVisa As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''DDLPay 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生。
    '''修改此項可將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents DDLPay As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''CB 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生。
    '''修改此項可將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents CB As Global.System.Web.UI.HtmlControls.HtmlInputCheckBox

    '''<summary>
    '''DDLTeamName 控制項。
    '''</summary>
    '''<remarks>
    '''自動產生。
    '''修改此項可將欄位宣告從設計工具檔案移至程式碼後置檔案。
    '''</remarks>
    Protected WithEvents DDLTeamName As Global.System.Web.UI.WebControls.DropDownList
End Class
