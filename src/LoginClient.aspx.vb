Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls



Partial Public Class LoginClient
    Inherits System.Web.UI.Page

    Private objUser As clsUser
#Region "Function"
    ''' <summary>
    ''' Runs from Page_Load on every request, postbacks included, so objUser exists before
    ''' btnLogin_Click uses it.
    ''' </summary>
    Private Sub FormInitialization()
        objUser = New clsUser
    End Sub
#End Region


    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        FormInitialization()
        ' DefaultFocus takes the client id, so the caret starts in the user-name box.
        Me.Page.Form.DefaultFocus = txtUserName.ClientID
    End Sub

    Private Sub btnLogin_Click(sender As Object, e As EventArgs) Handles btnLogin.Click

        Try

            Dim _obj As SqlDataReader
            divInvalid.Visible = False
            ' The first lookup uses the user name with the first birth-date box; the name-based
            ' lookup below runs only when this one returns no rows.
            _obj = objUser.getLoginDetailsClient(txtUserName.Text, txtBirthDate1.Text)

            If Not (_obj.HasRows) Then
                _obj.Close()
                _obj = objUser.getLoginDetailsClientWithName(Trim(txtfirstName.Text), Trim(txtLastName.Text), txtBirthDate2.Text)
            End If

            ' Only the first matching row is used: Student_Id goes into the session and
            ' Student_Mst_Id into the next page's query string.
            If (_obj.Read) Then
                Dim StudentID As String
                Dim URL As String
                Session("UserId") = _obj("Student_Id")
                StudentID = _obj("Student_Mst_Id")

                URL = "StudentClietnt.aspx?id=" + StudentID

                _obj.Close()

                Response.Redirect(URL)
            Else
                ' No row from either lookup shows the invalid-login message, and so does any
                ' exception, in the catch below.
                divInvalid.Visible = True

            End If

            _obj.Close()
            _obj = Nothing
        Catch ex As Exception
            divInvalid.Visible = True
        End Try

    End Sub
End Class
