Partial Public Class Change_Password

    '''<summary>
    '''up1 control.
    '''</summary>
    Protected WithEvents up1 As Global.System.Web.UI.UpdatePanel

    '''<summary>
    '''txtUName control.
    '''</summary>
    Protected WithEvents txtUName As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtOld control.
    '''</summary>
    Protected WithEvents txtOld As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtNew control.
    '''</summary>
    Protected WithEvents txtNew As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtConfirm control.
    '''</summary>
    Protected WithEvents txtConfirm As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''btn_submit control.
    '''</summary>
    Protected WithEvents btn_submit As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnReset control.
    '''</summary>
    Protected WithEvents btnReset As Global.System.Web.UI.WebControls.Button
End Class
