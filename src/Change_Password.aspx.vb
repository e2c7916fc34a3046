Imports System.Data.SqlClient
Public Class Change_Password
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Recreated on every request by Page_Load, so it is always set before the click handlers run.
    ''' </summary>
    Dim objUser As clsUser

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        fnInitializeConn()
        If Not IsPostBack Then
            ' Focus goes to the user name box only on the first GET, not after each postback.
            Page.Form.DefaultFocus = txtUName.ClientID
        End If


    End Sub

    Private Sub fnInitializeConn()
        objUser = New clsUser
    End Sub
    Protected Sub btn_submit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn_submit.Click
        Dim drUser As SqlDataReader
        Dim intLastUpdateFlag As Integer = 0
        Try
            ' Both passwords go through the same Encrypt, so the value written by Update is in the
            ' form this lookup queries with.
            drUser = objUser.getLoginDetails(txtUName.Text, Encrypt(txtOld.Text))
            If drUser.HasRows = True Then
                If drUser.Read Then
                    Dim objuser1 As New clsUser
                    Dim objUserDetail As New clsUser.UserDetail
                    objUserDetail.UserId = CInt(drUser("USER_ID"))
                    objUserDetail.UserLoginPassword = Encrypt(txtNew.Text)
                    ' Record modified count is bumped by one for the update, e.g. 4 becomes 5.
                    objUserDetail.Rmc = CInt(drUser("RECORD_MODIFIED_COUNT")) + 1
                    objUserDetail.ModifiedBy = CStr(Session("User_Name"))
                    objUserDetail.LocationId = CInt(Session("LocationId"))
                    objUserDetail.MachineName = CStr(Session("MACHINE_NAME"))
                    intLastUpdateFlag = objuser1.Update(objUserDetail)
                    ' Only a positive return from Update counts as success; zero or less shows the
                    ' failure message.
                    If intLastUpdateFlag > 0 Then
                        ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "ShowMsgBoxOnSuccess('Data Saved Successfully','Change_Password.aspx');", True)
                    Else
                        ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "ShowMsgBox('Data Save Failed');", True)
                    End If
                End If
            Else
                ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "ShowMsgBox('Username/Old Password is incorrect');", True)
            End If
            drUser.Close()
            drUser = Nothing
        Catch ex As Exception
            ' Any exception, including one from the credential lookup, is reported to the user as
            ' a save failure.
            ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "ShowMsgBox('Data Save Failed');", True)
        Finally
            If drUser IsNot Nothing Then drUser.Close()
        End Try
    End Sub

    Protected Sub btnReset_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnReset.Click
        ' Redirecting issues a fresh GET, so posted field values are discarded.
        Response.Redirect("Change_Password.aspx")
    End Sub
End Class
