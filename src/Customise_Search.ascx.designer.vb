Option Strict On
Option Explicit On

Partial Public Class Customise_Search

    '''<summary>
    '''Report control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Report As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''divReport control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divReport As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''drdReport control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents drdReport As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''hidSelTab control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hidSelTab As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hidValidate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hidValidate As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''Display control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Display As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''divDisplay control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divDisplay As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''chklDisplay control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chklDisplay As Global.System.Web.UI.WebControls.CheckBoxList

    '''<summary>
    '''btnDisRight control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnDisRight As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnDisLeft control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnDisLeft As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnDisAllRight control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnDisAllRight As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnDisAllLeft control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnDisAllLeft As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnMoveUp control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnMoveUp As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnMoveDown control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnMoveDown As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''divSelDisplay control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divSelDisplay As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''chklSelDisplay control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chklSelDisplay As Global.System.Web.UI.WebControls.CheckBoxList

    '''<summary>
    '''Filter control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Filter As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''divFilter control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divFilter As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''ChklFilter control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ChklFilter As Global.System.Web.UI.WebControls.CheckBoxList

    '''<summary>
    '''btnConRight control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnConRight As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''hidConId control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hidConId As Global.System.Web.UI.HtmlControls.HtmlInputHidden

    '''<summary>
    '''lblCondition control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblCondition As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''divNumCond control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divNumCond As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''rdNumNull control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rdNumNull As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''rdNumNotNull control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rdNumNotNull As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''rdNumEqual control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rdNumEqual As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''rdNumNotEqual control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rdNumNotEqual As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''rdNumGreater control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rdNumGreater As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''rdNumLess control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rdNumLess As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''rdNumBetween control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rdNumBetween As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''divStrCond control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divStrCond As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''rdStrNull control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rdStrNull As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''rdStrNotNull control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rdStrNotNull As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''rdStrEqualTo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rdStrEqualTo As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''rdStrNotEqualTo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rdStrNotEqualTo As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''rdStrStart control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rdStrStart As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''rdStrNotStart control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rdStrNotStart As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''rdStrContain control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rdStrContain As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''rdStrNotContain control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rdStrNotContain As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''rdStrEnd control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rdStrEnd As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''rdStrNotEnd control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rdStrNotEnd As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''rdStrOneOf control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rdStrOneOf As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''rdStrNotOneOf control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rdStrNotOneOf As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''divText control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divText As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblCon_1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblCon_1 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtCon_1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtCon_1 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblCon_2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblCon_2 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtCon_2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtCon_2 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''divCondition control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divCondition As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''chkCondition control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkCondition As Global.System.Web.UI.WebControls.CheckBoxList

    '''<summary>
    '''divCon control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divCon As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblCon control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblCon As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtCon control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtCon As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''divBtnAdd control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divBtnAdd As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''btnAddCon control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnAddCon As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''div1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents div1 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''gvCondition control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents gvCondition As Global.System.Web.UI.WebControls.GridView

    '''<summary>
    '''divModifyQuery control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divModifyQuery As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''btnModQuery control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnModQuery As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''txtSelCon control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtSelCon As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Sort control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Sort As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''divSort control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divSort As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''ChklSort control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ChklSort As Global.System.Web.UI.WebControls.CheckBoxList

    '''<summary>
    '''btnSrtRight control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnSrtRight As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnSrtLeft control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnSrtLeft As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnSrtAllRight control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnSrtAllRight As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnSrtAllLeft control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnSrtAllLeft As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''divSelSort control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divSelSort As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''ChklSelSort control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ChklSelSort As Global.System.Web.UI.WebControls.CheckBoxList

    '''<summary>
    '''rptSelSort control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rptSelSort As Global.System.Web.UI.WebControls.Repeater

    '''<summary>
    '''btnSearch control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnSearch As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''txtReportName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtReportName As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''btnBack control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnBack As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnReset control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnReset As Global.System.Web.UI.WebControls.Button
End Class
