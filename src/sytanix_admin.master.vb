' Builds the signed-in user's top navigation menu for the admin master page and sends requests
' without a session user to the login page. Page_Init redirects to login.aspx when
' Session("UserId") is missing, before anything else runs. Page_Load then creates a clsUser and,
' on the first request only, calls CreateMenu. CreateMenu looks up the user's roles, stores them
' in session, reads the permitted screens and turns each row into a RadMenu1 entry under a heading
' chosen by its Sub_Module code. The sign-out link ends the session and returns to the login page.
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports Telerik.Web.UI

Partial Public Class SYTANIXAdmin
    Inherits System.Web.UI.MasterPage
    ''' <summary>
    ''' Created afresh on every request by InitializeConn and used by CreateMenu for the role and
    ''' screen lookups.
    ''' </summary>
    Dim objUser As clsUser

    ''' <summary>
    ''' InitializeConn must run before CreateMenu, since CreateMenu calls through objUser.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        InitializeConn()
        ' On postback CreateMenu is not called, so changes to a user's screens appear only on a
        ' later non-postback request.
        If (Not Page.IsPostBack) Then

            CreateMenu()

        End If

    End Sub
    Private Sub InitializeConn()

        objUser = New clsUser


    End Sub

    ''' <summary>
    ''' Rows are placed by Sub_Module: 1000 General, 2000 Education, 3000 Transaction, 4000 Reports,
    ''' 9000 Utility, and any other code is skipped. The first row of a module adds its heading, and
    ''' every later row of that module goes under the last heading added. The reader must therefore
    ''' return rows grouped by Sub_Module, because interleaved modules would put items under the
    ''' wrong heading. Headings appear in the order their modules first occur.
    ''' </summary>
    Private Sub CreateMenu()
        Dim dtrSysFunction As SqlDataReader = Nothing
        Dim strUserRole As String
        Dim y As Integer = 0
        Dim Counter As Integer
        Dim I As Integer = 0
        Dim ReportCount As Integer = 0
        Dim EduCount As Integer = 0
        Dim TransCount As Integer = 0
        Dim UtilityCount As Integer = 0
        Dim GrpId As Integer = 0

        Dim Menu As New MenuItem
        Dim EduMenu As New MenuItem
        Dim IdentifyMenu As New MenuItem
        Dim EntryMenu As New MenuItem
        Dim TransactionMenu As New MenuItem
        Dim UtilityMenu As New MenuItem

        ' GrpId holds the group of the last item added under General, Education or Utility.
        ' Transaction and Reports neither read nor change it.
        GrpId = -1
        Try


            Counter = 0
            strUserRole = CType(Me.Session("UserId"), String)

            ' The role string comes from the numeric UserId and is kept in session. If the session
            ' value cannot convert to Long, the cast throws and the Catch below logs it, leaving
            ' the menu empty.
            strUserRole = objUser.getUserRoles(CType(Me.Session("UserId"), Long))


            Me.Session("UserRoleId") = strUserRole


            ' getUserScreen returns an open SqlDataReader that must be closed. The Finally block
            ' closes it if the loop fails partway.
            dtrSysFunction = objUser.getUserScreen(CType(Me.Session("UserRoleId"), String))


            Do While dtrSysFunction.Read
                If CType(dtrSysFunction("Sub_Module"), Integer) = 1000 Then
                    'General
                    y = y + 1
                    ' On the first General row the item is attached to Items(0), the first
                    ' top-level item. That is the General heading only when General rows come
                    ' before every other module.
                    If (y = 1) Then
                        GrpId = CType(dtrSysFunction("group_id"), Integer)
                        Dim RadMenu As New RadMenuItem
                        RadMenu.Text = "General"
                        RadMenu.AccessKey = "G"
                        ' The Integer 100 converts to the Width Unit as a 100-pixel width.
                        RadMenu.Width = CType("100", Integer)

                        RadMenu1.Items.Add(RadMenu)

                        Dim rimOthers As New RadMenuItem
                        rimOthers.NavigateUrl = dtrSysFunction("Form_Name").ToString()
                        rimOthers.Text = dtrSysFunction("Screen_Name").ToString()
                        Dim name4 As String = dtrSysFunction("Screen_Name").ToString()
                        ' The access key is the first character of Screen_Name. An empty
                        ' Screen_Name makes Substring throw, which stops the menu build at that
                        ' row.
                        Dim AccessKey4 As Char = name4.Substring(0, 1)
                        rimOthers.AccessKey = AccessKey4
                        RadMenu1.Items(0).Items.Add(rimOthers)

                    Else

                        ' A change of group_id inserts a separator before the item. For example,
                        ' group_ids 1, 1, 2 give item, item, separator, item.
                        If (GrpId <> CType(dtrSysFunction("group_id"), Integer)) Then
                            'Add the separator
                            GrpId = CType(dtrSysFunction("group_id"), Integer)
                            Dim rimSep As New RadMenuItem
                            rimSep.IsSeparator = True
                            RadMenu1.Items(RadMenu1.Items.Count - 1).Items.Add(rimSep)
                        End If
                        Dim rimOthers As New RadMenuItem
                        rimOthers.NavigateUrl = dtrSysFunction("Form_Name").ToString()
                        rimOthers.Text = dtrSysFunction("Screen_Name").ToString()
                        Dim name4 As String = dtrSysFunction("Screen_Name").ToString()
                        Dim AccessKey4 As Char = name4.Substring(0, 1)
                        rimOthers.AccessKey = AccessKey4

                        RadMenu1.Items(RadMenu1.Items.Count - 1).Items.Add(rimOthers)
                    End If
                End If

                If CType(dtrSysFunction("Sub_Module"), Integer) = 2000 Then
                    EduCount = EduCount + 1
                    If (EduCount = 1) Then
                        ' Resetting GrpId at the first row of a module makes the next row compare
                        ' against this row's group, not one left over from an earlier module.
                        GrpId = CType(dtrSysFunction("group_id"), Integer)
                        Dim EduRadMenu As New RadMenuItem
                        EduRadMenu.Text = "Education"
                        EduRadMenu.AccessKey = "E"
                        EduRadMenu.Width = CType("100", Integer)

                        RadMenu1.Items.Add(EduRadMenu)

                        Dim rimTable As New RadMenuItem
                        rimTable.NavigateUrl = dtrSysFunction("Form_Name").ToString()
                        rimTable.Text = dtrSysFunction("Screen_Name").ToString()
                        Dim nameEnquir As String = dtrSysFunction("Screen_Name").ToString()
                        ' Substring(0, 2) gives two characters, but the conversion to Char keeps
                        ' only the first, so the key is still the first letter. A Screen_Name
                        ' shorter than two characters throws here.
                        Dim AccessKey As Char = nameEnquir.Substring(0, 2)
                        rimTable.AccessKey = AccessKey


                        RadMenu1.Items(RadMenu1.Items.Count - 1).Items.Add(rimTable)


                    Else
                        If (GrpId <> CType(dtrSysFunction("group_id"), Integer)) Then
                            'Add the separator
                            GrpId = CType(dtrSysFunction("group_id"), Integer)
                            Dim rimSep As New RadMenuItem
                            rimSep.IsSeparator = True
                            RadMenu1.Items(RadMenu1.Items.Count - 1).Items.Add(rimSep)
                        End If
                        Dim rimTable As New RadMenuItem
                        rimTable.NavigateUrl = dtrSysFunction("Form_Name").ToString()
                        rimTable.Text = dtrSysFunction("Screen_Name").ToString()
                        Dim nameEnquir As String = dtrSysFunction("Screen_Name").ToString()
                        Dim AccessKey As Char = nameEnquir.Substring(0, 2)
                        rimTable.AccessKey = AccessKey

                        RadMenu1.Items(RadMenu1.Items.Count - 1).Items.Add(rimTable)

                    End If

                End If

                If CType(dtrSysFunction("Sub_Module"), Integer) = 3000 Then

                    TransCount = TransCount + 1
                    ' Transaction items ignore group_id, so they are never split by separators.
                    If (TransCount = 1) Then
                        Dim RadMenu2 As New RadMenuItem
                        RadMenu2.Text = "Transaction"
                        RadMenu2.AccessKey = "T"
                        RadMenu2.Width = CType("100", Integer)

                        RadMenu1.Items.Add(RadMenu2)

                        Dim rimTeacherAddition As New RadMenuItem
                        rimTeacherAddition.NavigateUrl = dtrSysFunction("Form_Name").ToString()
                        rimTeacherAddition.Text = dtrSysFunction("Screen_Name").ToString()
                        Dim nameTranss As String = dtrSysFunction("Screen_Name").ToString()
                        Dim AccessKey2 As Char = nameTranss.Substring(0, 1)
                        rimTeacherAddition.AccessKey = AccessKey2


                        RadMenu1.Items(RadMenu1.Items.Count - 1).Items.Add(rimTeacherAddition)
                    Else

                        Dim rimTeacherAddition As New RadMenuItem
                        rimTeacherAddition.NavigateUrl = dtrSysFunction("Form_Name").ToString()
                        rimTeacherAddition.Text = dtrSysFunction("Screen_Name").ToString()
                        Dim nameTranss As String = dtrSysFunction("Screen_Name").ToString()
                        Dim AccessKey2 As Char = nameTranss.Substring(0, 1)
                        rimTeacherAddition.AccessKey = AccessKey2


                        RadMenu1.Items(RadMenu1.Items.Count - 1).Items.Add(rimTeacherAddition)
                    End If

                End If
                If CType(dtrSysFunction("Sub_Module"), Integer) = 4000 Then

                    ReportCount = ReportCount + 1
                    ' Reports behaves like Transaction: the heading is added with key R, and later
                    ' rows go under the last heading without separators.
                    If (ReportCount = 1) Then
                        Dim RadMenu As New RadMenuItem
                        RadMenu.Text = "Reports"
                        RadMenu.AccessKey = "R"
                        RadMenu.Width = CType("100", Integer)

                        RadMenu1.Items.Add(RadMenu)

                        Dim rimOthers As New RadMenuItem
                        rimOthers.NavigateUrl = dtrSysFunction("Form_Name").ToString()
                        rimOthers.Text = dtrSysFunction("Screen_Name").ToString()
                        Dim name4 As String = dtrSysFunction("Screen_Name").ToString()
                        Dim AccessKey4 As Char = name4.Substring(0, 1)
                        rimOthers.AccessKey = AccessKey4


                        RadMenu1.Items(RadMenu1.Items.Count - 1).Items.Add(rimOthers)
                    Else

                        Dim rimOthers As New RadMenuItem
                        rimOthers.NavigateUrl = dtrSysFunction("Form_Name").ToString()
                        rimOthers.Text = dtrSysFunction("Screen_Name").ToString()
                        Dim name4 As String = dtrSysFunction("Screen_Name").ToString()
                        Dim AccessKey4 As Char = name4.Substring(0, 1)
                        rimOthers.AccessKey = AccessKey4


                        RadMenu1.Items(RadMenu1.Items.Count - 1).Items.Add(rimOthers)
                    End If

                End If
                If CType(dtrSysFunction("Sub_Module"), Integer) = 9000 Then
                    'Utility
                    UtilityCount = UtilityCount + 1
                    ' Utility follows the General pattern with key Y, including separators when
                    ' group_id changes between consecutive Utility rows.
                    If (UtilityCount = 1) Then
                        GrpId = CType(dtrSysFunction("group_id"), Integer)
                        Dim UtilityRadMenu As New RadMenuItem
                        UtilityRadMenu.Text = "Utility"
                        UtilityRadMenu.AccessKey = "Y"
                        UtilityRadMenu.Width = CType("100", Integer)

                        RadMenu1.Items.Add(UtilityRadMenu)

                        Dim rimTable As New RadMenuItem
                        rimTable.NavigateUrl = dtrSysFunction("Form_Name").ToString()
                        rimTable.Text = dtrSysFunction("Screen_Name").ToString()
                        Dim nameEnquir As String = dtrSysFunction("Screen_Name").ToString()
                        Dim AccessKey As Char = nameEnquir.Substring(0, 1)
                        rimTable.AccessKey = AccessKey


                        RadMenu1.Items(RadMenu1.Items.Count - 1).Items.Add(rimTable)


                    Else
                        If (GrpId <> CType(dtrSysFunction("group_id"), Integer)) Then
                            'Add the separator
                            GrpId = CType(dtrSysFunction("group_id"), Integer)
                            Dim rimSep As New RadMenuItem
                            rimSep.IsSeparator = True
                            RadMenu1.Items(RadMenu1.Items.Count - 1).Items.Add(rimSep)
                        End If
                        Dim rimTable As New RadMenuItem
                        rimTable.NavigateUrl = dtrSysFunction("Form_Name").ToString()
                        rimTable.Text = dtrSysFunction("Screen_Name").ToString()
                        Dim nameEnquir As String = dtrSysFunction("Screen_Name").ToString()
                        Dim AccessKey As Char = nameEnquir.Substring(0, 1)
                        rimTable.AccessKey = AccessKey


                        RadMenu1.Items(RadMenu1.Items.Count - 1).Items.Add(rimTable)

                    End If

                End If
            Loop
            ' On the normal path the reader is closed and cleared before leaving. Exit Sub still
            ' runs Finally, which then finds Nothing and skips the close.
            dtrSysFunction.Close()
            dtrSysFunction = Nothing
            Exit Sub
        Catch ex As Exception
            ' Any failure, such as a DBNull in Sub_Module or group_id, a missing column or a short
            ' Screen_Name, is only traced. Headings and items added before the failing row stay in
            ' the menu, and the page still renders.
            System.Diagnostics.Trace.TraceError(ex.ToString())
        Finally
            If dtrSysFunction IsNot Nothing AndAlso Not dtrSysFunction.IsClosed Then
                dtrSysFunction.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' This runs before Page_Load. Response.Redirect ends the response, so requests without a
    ''' UserId never reach CreateMenu and its session casts.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        If (IsNothing(Me.Session("UserId"))) Then
            Me.Response.Redirect("login.aspx")
        End If
    End Sub

    ''' <summary>
    ''' Both branches go to login.aspx. Session.Abandon is called only when a session user exists.
    ''' </summary>
    Protected Sub link_signout_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles link_signout.Click
        If (IsNothing(Me.Session("UserId"))) Then
            Me.Response.Redirect("login.aspx")
        Else
            Me.Session.Abandon()
            Me.Response.Redirect("login.aspx")
        End If
    End Sub


End Class
