Imports System.Data.OleDb
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Web


Public Class Search_utility
    Inherits System.Web.UI.Page

    Private objSearch As clsSearch


#Region "Private Sub Btn_New_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Btn_New.Click "
    Private Sub Btn_New_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Btn_New.Click
        ' Navigates to whatever page name Session("FORM_NAME") holds.
        Response.Redirect(Session("FORM_NAME"))
    End Sub
#End Region
#Region "Private Sub btn_reset_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn_reset.Click"
    Private Sub btn_reset_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn_reset.Click
        ' Reloads this page with the same FormID from the query string, dropping the posted form
        ' values.
        Response.Redirect("search_utility.aspx?FormID=" + Request.QueryString("FormID"))
    End Sub
#End Region
End Class
