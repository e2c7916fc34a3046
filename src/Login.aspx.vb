' Runs the login page. Each load creates a new user object and focuses the user-name box. Clicking
' the login button looks up the credentials. A matching user whose status type is not 2 gets
' session values for identity, role, school, location and client address, then is redirected to
' their stored form or to the home page. Otherwise the inactive or invalid message is shown.
Imports System.Data.SqlClient
Imports System.Security.Cryptography


Partial Class Login
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Recreated on every request by FormInitialization, because page instances do not persist
    ''' between postbacks.
    ''' </summary>
    Dim objUser As clsUser

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        FormInitialization()
        Page.Form.DefaultFocus = txtUserName.ClientID
    End Sub
    Private Sub FormInitialization()
        objUser = New clsUser
    End Sub
    Private Sub btnLogin_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnLogin.Click
        Dim drUser As SqlDataReader
        Dim UserName As String = ""
        Dim urlHome As String

        Try

            ' The password passes through Encrypt first, so the stored value must match Encrypt's
            ' output, not the plain text.
            drUser = objUser.getLoginDetails(txtUserName.Text, Encrypt(txtPassword.Text))
            If drUser.Read Then
                ' A status type of 2 shows the inactive message instead of signing in.
                If (drUser("USER_STATUS_TYPE_ID") <> 2) Then
                    ' A null Form_Name leaves urlHome empty, which sends the user to HomePG.aspx
                    ' below.
                    If DBNull.Value.Equals(drUser("Form_Name")) = True Then
                        urlHome = ""
                    Else
                        urlHome = drUser("Form_Name").ToString
                    End If
                    Session("User_Name") = drUser("USERNAME")
                    Session("LoginUser") = drUser("USER_LOGIN_NAME")
                    Session("UserRoleId") = drUser("USER_ROLE_ID")
                    Session("SCHOOL") = drUser("SCHOOL_MST_ID")
                    Session("UserId") = drUser("USER_ID")
                    Session("LocationId") = System.Configuration.ConfigurationManager.AppSettings("Location")

                    UserName = Request.ServerVariables("REMOTE_ADDR")
                    ' The loopback address is kept as is; any other address is replaced by
                    ' UserHostAddress.
                    If UserName <> "127.0.0.1" Then
                        UserName = Request.UserHostAddress
                    End If
                    Session("MACHINE_NAME") = UserName


                    drUser.Close()

                    If urlHome <> "" Then
                        ' False lets execution continue to the closing steps below instead of
                        ' ending the response here.
                        Response.Redirect(urlHome, False)
                    Else
                        Response.Redirect("HomePG.aspx")
                    End If
                Else
                    divInactive.Visible = True
                    divInvalid.Visible = False
                End If
            Else
                ' Shown when no row matches the name and password.
                divInvalid.Visible = True
                divInactive.Visible = False
            End If

            drUser.Close()
            drUser = Nothing
        Catch ex As Exception
            Throw
        End Try
    End Sub



End Class
