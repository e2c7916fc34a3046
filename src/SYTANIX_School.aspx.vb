Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls
Public Class SYTANIX_School
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Helper objects are fields of the page instance, and ASP.NET builds a new instance for every
    ''' request. Form_initialization therefore recreates them on each load, and they keep no state
    ''' between postbacks.
    ''' </summary>
    Dim clsSchool As Cls_SYTANIX_School
    Dim clsCommon As clsCommon
    Dim objmaster As clsMaster
    ''' <summary>
    ''' SetActions sets this to 1 when the role has the insert right, and reads it in the same call
    ''' to decide on Btn_New. It starts at 0 on every request because the page object is new each
    ''' time.
    ''' </summary>
    Dim access As Integer = 0

    ''' <summary>
    ''' Form_initialization runs before the IsPostBack test so that postback handlers also find the
    ''' helper objects. On the first load, the sch_id query value chooses edit or new mode. The
    ''' choice is kept in ViewState("sch_id"), which getSchoolMst, the delete and reset handlers and
    ''' SetActions read on later postbacks.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Form_initialization()
        If Not Page.IsPostBack Then
            ' New and Delete stay disabled unless an existing school is loaded from the query
            ' string.
            Btn_New.Enabled = False
            btn_delete.Enabled = False
            Fill_country()
            Fill_School()
            ' Stays disabled while "self" is the default invoicing choice; fnc_fill_sch_mst
            ' enables it when the stored invoicing school is another one.
            ddl_sch.Enabled = False
            rdSelf.Checked = True

            ' In Visual Basic, Nothing compares equal to "", so a missing sch_id also takes the
            ' Else branch. That branch sets sch_id and rec_modify to 0, which getSchoolMst turns
            ' into an INSERT.
            If Not Request.Item("sch_id") = "" Then
                hid_sch_id.Value = Request.Item("sch_id").ToString
                ' The sch_id parameter must be numeric for CInt to convert it.
                Me.ViewState("sch_id") = CInt(Request.Item("sch_id"))
                fnc_fill_sch_mst(CInt(Me.ViewState("sch_id")))
                ' Location 0 is passed. LoadBank fills both bank panels and stores the bank row
                ' ids in ViewState for fnc_Get_Bank.
                LoadBank(CInt(Me.ViewState("sch_id")), 0)
                Btn_New.Enabled = True
                btn_delete.Enabled = True
            Else
                Me.ViewState("rec_modify") = 0
                Me.ViewState("sch_id") = 0
            End If
            txtLoc.Focus()
        End If
        ' Runs on every request, after ViewState("sch_id") has been set on first load or restored
        ' on postback. Which buttons show depends on that value.
        SetActions()
    End Sub

    ''' <summary>
    ''' Lists every school, using SCHOOL_LOC as the text and SCH_MST_ID as the value.
    ''' fnc_fill_sch_mst selects from this list, so it must be filled first. An empty table leaves
    ''' the list unchanged.
    ''' </summary>
    Protected Sub Fill_School()
        Dim dtSch As DataTable
        dtSch = clsSchool.Search_School("", 0)
        If dtSch.Rows.Count > 0 Then
            fncFillDropDownListWithDt(ddl_sch, dtSch, "SCHOOL_LOC", "SCH_MST_ID", "")
        End If
    End Sub

    ''' <summary>
    ''' Country_id is the item value; getSchoolMst converts it with CInt and
    ''' cboCountry_SelectedIndexChanged looks up phone codes by it.
    ''' </summary>
    Protected Sub Fill_country()
        Dim dtCountry As DataTable
        dtCountry = Me.clsCommon.getCountry()
        If dtCountry.Rows.Count > 0 Then
            fncFillDropDownListWithDt(Me.cboCountry, dtCountry, "Country_Name", "Country_id", "")
        End If
    End Sub


    Protected Sub Form_initialization()
        clsSchool = New Cls_SYTANIX_School
        Me.clsCommon = New clsCommon
        objmaster = New clsMaster
    End Sub

    ''' <summary>
    ''' One Insert_School call saves the school and both bank records. A result above 0 means
    ''' success, -2 a duplicate location, and anything else failure. Success and failure reload the
    ''' page through ShowMsgBoxOnSuccess; a duplicate keeps the user's input on screen.
    ''' </summary>
    Private Sub btn_submit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn_submit.Click
        Dim intret As Integer
        Dim objschool As Cls_SYTANIX_School.School_Mst
        objschool = getSchoolMst()
        intret = clsSchool.Insert_School(objschool, fnc_Get_Bank())
        If intret > 0 Then
            ' The message is chosen from the query string, not ViewState. CInt(Nothing) is 0, so a
            ' page opened without sch_id reports "Saved".
            If CInt(Request.Item("sch_id")) > 0 Then
                ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "ShowMsgBoxOnSuccess('Data Updated Successfully','SYTANIX_School.aspx');", True)
            Else
                ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "ShowMsgBoxOnSuccess('Data Saved Successfully','SYTANIX_School.aspx');", True)
            End If
        ElseIf intret = -2 Then
            ' Builds the submit button's client id from pref_id for the message box and rebinds
            ' client events, because the page is not reloaded in this case.
            ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "cntrl=pref_id + 'btnSubmit';ShowMsgBox('Duplicate School Location Found');addEventToControls();", True)
        Else
            ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "ShowMsgBoxOnSuccess('Data Save Failed','SYTANIX_School.aspx');", True)
        End If

    End Sub

    ''' <summary>
    ''' Each phone number is stored as three hyphen-joined parts, which fnc_fill_sch_mst splits
    ''' apart again. For example, "44", "20" and "1234567" become "44-20-1234567". Empty parts still
    ''' leave the hyphens, giving "--".
    ''' </summary>
    Public Function getSchoolMst() As Cls_SYTANIX_School.School_Mst
        Dim objSchoolMst As New Cls_SYTANIX_School.School_Mst
        With objSchoolMst
            .Email = Me.txtEmail.Text
            .First_Name1 = Trim(txtFn1.Text)
            .Last_Name1 = Trim(txtLn1.Text)
            .First_Name2 = Trim(txtFn2.Text)
            .Last_Name2 = Trim(txtLn2.Text)
            .First_Name3 = Trim(txtFn3.Text)
            .Last_Name3 = Trim(txtLn3.Text)
            .Address1 = Me.txtAdd1.Text
            .Address2 = Me.txtAdd2.Text
            .Address3 = Me.txtAdd3.Text
            .Zipcode = Me.txtPin.Text
            .City = Me.txt_city.Text
            .State = Me.txtState.Text
            ' A numeric country must be selected for CInt to succeed.
            .Country = CInt(Me.cboCountry.SelectedValue.ToString)
            .Telephone1 = tCouCode.Text & "-" & tArCode.Text & "-" & Me.txtTel1.Text
            .Telephone2 = tCouCode1.Text & "-" & tArCode1.Text & "-" & Me.txtTel2.Text
            .Fax = tFaxCode.Text & "-" & tFaxArCode.Text & "-" & Me.txtFax.Text
            .Mobile = Me.txtMobile.Text
            .Sch_Name = Trim(txt_name.Text)
            .Sch_Loc = Trim(txtLoc.Text)
            .VAT = Trim(txtVat.Text)
            ' The invoicing school is sent only when "other" is chosen and an item past index 0 is
            ' picked; otherwise it is 0.
            If rdOther.Checked And ddl_sch.SelectedIndex > 0 Then
                .inv_sch = CInt(ddl_sch.SelectedValue)
            Else
                .inv_sch = 0
            End If
            ' Radio choices are sent as the single characters Y or N.
            If rdInstY.Checked Then .instructor = "Y"c Else .instructor = "N"c
            If rdDiscY.Checked Then .Disc = "Y"c Else .Disc = "N"c
            .inv_pre = txtInv.Text
            ' Session must hold User_Name and MACHINE_NAME; ToString on a missing entry throws.
            .Entered_by = Session("User_Name").ToString
            .Modified_by = Session("User_Name").ToString
            .Machine_Name = Session("MACHINE_NAME").ToString
            ' The mode comes from ViewState("sch_id"). An update sends the modified count read at
            ' load plus one: a record loaded with Record_Modified_Count 3 is sent with 4.
            If CInt(Me.ViewState("sch_id")) = 0 Then
                .row_status = "INSERT"
                .Record_Modified_Count = 0
                .School_Mst_Id = 0
            Else
                .row_status = "UPDATE"
                .School_Mst_Id = CInt(Me.ViewState("sch_id"))
                .Record_Modified_Count = CInt(Me.ViewState("rec_modify")) + 1
            End If
        End With
        Return objSchoolMst

    End Function

    ''' <summary>
    ''' Copies the country's Phone_Code into the two phone code boxes and the fax code box, or
    ''' clears all three when no country or no code is found.
    ''' </summary>
    Private Sub cboCountry_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboCountry.SelectedIndexChanged
        Dim dr As SqlDataReader
        Dim strVatPrefix As String = ""
        ' "---Select---" is the placeholder item's value and is not a numeric id.
        If cboCountry.SelectedValue <> "---Select---" Then
            dr = objmaster.getCountry_Code(CInt(cboCountry.SelectedValue))
            If dr.HasRows Then
                dr.Read()
                If Not IsDBNull(dr("Phone_Code")) Then
                    tCouCode.Text = CStr(dr("Phone_Code"))
                    tCouCode1.Text = CStr(dr("Phone_Code"))
                    tFaxCode.Text = CStr(dr("Phone_Code"))
                    If Not IsDBNull(dr("Vat_Prefix")) Then
                        strVatPrefix = CStr(dr("Vat_Prefix"))
                    End If
                Else
                    tCouCode.Text = ""
                    tCouCode1.Text = ""
                    tFaxCode.Text = ""
                End If

                dr.Close()
            End If
        Else
            tCouCode.Text = ""
            tCouCode1.Text = ""
            tFaxCode.Text = ""
        End If
        ' Rebinds client-side events after the postback and moves focus to the area code, the box
        ' after the country code.
        ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "addEventToControls(); ", True)
        tArCode.Focus()

    End Sub


    ''' <summary>
    ''' Reads one school row into the form. Text boxes are set and restyled only when their column
    ''' is non-empty, so empty columns keep the current text. The stored Record_Modified_Count is
    ''' saved to ViewState for the next update.
    ''' </summary>
    Public Function fnc_fill_sch_mst(ByVal sch_id As Integer) As Integer
        Dim dr As SqlDataReader
        dr = clsSchool.Get_School_details(sch_id)

        If dr.HasRows Then
            dr.Read()
            If dr("SCHOOL_NAME").ToString <> "" Then
                Me.txt_name.Text = dr("SCHOOL_NAME").ToString
                Me.txt_name.CssClass = "txt_normal_colr_add"
            End If
            If dr("SCHOOL_LOC").ToString <> "" Then
                Me.txtLoc.Text = dr("SCHOOL_LOC").ToString
                Me.txtLoc.CssClass = "txt_normal_colr_add"
            End If
            If dr("CONTACT_FIRST_NAME1").ToString <> "" Then
                Me.txtFn1.Text = dr("CONTACT_FIRST_NAME1").ToString
                Me.txtFn1.CssClass = "txt_normal_colr_add"
            End If
            If dr("CONTACT_FIRST_NAME2").ToString <> "" Then
                Me.txtFn2.Text = dr("CONTACT_FIRST_NAME2").ToString
                Me.txtFn2.CssClass = "txt_normal_colr_add"
            End If

            If dr("CONTACT_FIRST_NAME3").ToString <> "" Then
                Me.txtFn3.Text = dr("CONTACT_FIRST_NAME3").ToString
                Me.txtFn3.CssClass = "txt_normal_colr_add"
            End If

            If dr("CONTACT_LAST_NAME1").ToString <> "" Then
                Me.txtLn1.Text = dr("CONTACT_LAST_NAME1").ToString
                Me.txtLn1.CssClass = "txt_normal_colr_add"
            End If
            If dr("CONTACT_LAST_NAME2").ToString <> "" Then
                Me.txtLn2.Text = dr("CONTACT_LAST_NAME2").ToString
                Me.txtLn2.CssClass = "txt_normal_colr_add"
            End If

            If dr("CONTACT_LAST_NAME3").ToString <> "" Then
                Me.txtLn3.Text = dr("CONTACT_LAST_NAME3").ToString
                Me.txtLn3.CssClass = "txt_normal_colr_add"
            End If
            ' A VAT made only of spaces is treated as empty.
            If Trim(dr("VAT").ToString).Length > 0 Then
                Me.txtVat.Text = dr("VAT").ToString
                Me.txtVat.CssClass = "txt_normal_colr_add"
            End If

            If dr("Address1").ToString.Length > 0 Then
                Me.txtAdd1.Text = dr("Address1").ToString
                Me.txtAdd1.CssClass = "txt_normal_colr_add"
            End If
            If dr("Address2").ToString.Length > 0 Then
                Me.txtAdd2.Text = dr("Address2").ToString
                Me.txtAdd2.CssClass = "txt_normal_colr_add"

            End If
            If dr("Address3").ToString.Length > 0 Then
                Me.txtAdd3.Text = dr("Address3").ToString
                Me.txtAdd3.CssClass = "txt_normal_colr_add"

            End If
            If dr("ZIP_CODE").ToString.Length > 0 Then
                Me.txtPin.Text = dr("ZIP_CODE").ToString
                Me.txtPin.CssClass = "txt_normal_colr_add"

            End If

            If dr("CITY").ToString.Length > 0 Then
                Me.txt_city.Text = dr("CITY").ToString
                Me.txt_city.CssClass = "txt_normal_colr_add"

            End If
            If dr("STATE").ToString.Length > 0 Then
                Me.txtState.Text = dr("STATE").ToString
                Me.txtState.CssClass = "txt_normal_colr_add"

            End If


            ' The id string must match an item loaded by Fill_country, which Page_Load calls
            ' before this method.
            If dr("COUNTRY_ID").ToString <> "" Then
                Me.cboCountry.SelectedValue = dr("COUNTRY_ID").ToString
            End If
            Dim strarCode, strarCode1, strFaxCode As String
            ' Splits on hyphens into country code, area code and number. For example,
            ' "44-20-1234567" gives "44", "20" and "1234567". The stored value needs at least two
            ' hyphens to fill all three parts. DBNull or an empty string clears the three boxes.
            If Not IsDBNull(dr("Telephone1")) Then
                If dr("Telephone1") <> "" Then
                    strarCode = CStr(dr("Telephone1"))
                    Dim bookDetails As String() = strarCode.Split(New Char() {"-"c})
                    tCouCode.Text = bookDetails(0).ToString
                    tArCode.Text = bookDetails(1).ToString
                    txtTel1.Text = bookDetails(2).ToString
                Else
                    tCouCode.Text = ""
                    tArCode.Text = ""
                    txtTel1.Text = ""
                End If
            Else
                tCouCode.Text = ""
                tArCode.Text = ""
                txtTel1.Text = ""
            End If

            If Not IsDBNull(dr("Telephone2")) Then
                If dr("Telephone2") <> "" Then
                    strarCode1 = CStr(dr("Telephone2"))
                    Dim bookDetails1 As String() = strarCode1.Split(New Char() {"-"c})
                    tCouCode1.Text = bookDetails1(0).ToString
                    tArCode1.Text = bookDetails1(1).ToString
                    txtTel2.Text = bookDetails1(2).ToString
                Else
                    tCouCode1.Text = ""
                    tArCode1.Text = ""
                    txtTel2.Text = ""
                End If
            Else
                tCouCode1.Text = ""
                tArCode1.Text = ""
                txtTel2.Text = ""
            End If

            If Not IsDBNull(dr("Fax")) Then
                If dr("Fax") <> "" Then
                    strFaxCode = CStr(dr("Fax"))
                    Dim bookDetails2 As String() = strFaxCode.Split(New Char() {"-"c})
                    tFaxCode.Text = bookDetails2(0).ToString
                    tFaxArCode.Text = bookDetails2(1).ToString
                    txtFax.Text = bookDetails2(2).ToString
                Else
                    tFaxCode.Text = ""
                    tFaxArCode.Text = ""
                    txtFax.Text = ""
                End If
            Else
                tFaxCode.Text = ""
                tFaxArCode.Text = ""
                txtFax.Text = ""
            End If

            ' DBNull's ToString is an empty string, so null columns clear these boxes.
            Me.txtMobile.Text = dr("Mobile").ToString
            Me.txtEmail.Text = dr("Email").ToString

            ' And evaluates both operands, which is harmless here because ToString of DBNull is
            ' "". An invoicing school equal to this school's own id means "self"; any other id
            ' selects "other" and picks it in the list. Once a value is stored, the invoice prefix
            ' is shown read-only.
            If Not IsDBNull(dr("INV_SCHOOL")) And dr("INV_SCHOOL").ToString <> "" Then
                If CInt(dr("INV_SCHOOL")) = sch_id Then
                    rdSelf.Checked = True
                Else
                    rdOther.Checked = True
                    ddl_sch.Enabled = True
                    ' The CInt then CStr round trip turns the stored value into a plain integer
                    ' string that matches the SCH_MST_ID values in ddl_sch.
                    Me.ddl_sch.SelectedValue = CStr(CInt(dr("INV_SCHOOL")))
                End If
                Me.txtInv.Text = dr("inv_prefix").ToString
                Me.txtInv.Enabled = False
            End If
            ' Null or any value other than "Y" selects No; the discount flag below follows the
            ' same rule.
            If Not IsDBNull(dr("INSTRUCTOR_FLAG")) Then
                If dr("INSTRUCTOR_FLAG").ToString = "Y" Then
                    rdInstY.Checked = True
                Else
                    rdInstN.Checked = True
                End If
            Else
                rdInstN.Checked = True
            End If
            If Not IsDBNull(dr("DISCOUNT_FLAG")) Then
                If dr("DISCOUNT_FLAG").ToString = "Y" Then
                    rdDiscY.Checked = True
                Else
                    rdDiscN.Checked = True
                End If
            Else
                rdDiscN.Checked = True
            End If

            Me.ViewState("rec_modify") = dr("Record_Modified_Count")
        End If
        dr.Close()
    End Function

    ''' <summary>
    ''' Redirects to the search page only when the last stored result query begins like the school
    ''' search query. Otherwise it shows "No record found". Response.Redirect ends the request, so
    ''' the message line after it runs only when the text does not match. A missing session value
    ''' compares equal to "" and goes to the Else branch.
    ''' </summary>
    Protected Sub searchResult_Click(ByVal sender As Object, ByVal e As EventArgs) Handles searchResult.Click
        If Session("RESULT_QUERY") <> "" Then
            If Session("RESULT_QUERY").ToString.Contains("select SCH_MST_ID,SCHOOL_NAME,TELEPHONE1,case when ISNULL(CONTACT_FIRST_NAME2,'')<>'' or ISNULL(CONTACT_LAST_NAME2,'')<>'' then CONTACT_FIRST_NAME1+' '+isnull(CONTACT_LAST_NAME1,'') + '<Br/>'+isnull(CONTACT_FIRST_NAME2,'')+' ' +ISNULL(CONTACT_LAST_NAME2,'')   else CONTACT_FIRST_NAME1+' '+isnull(CONTACT_LAST_NAME1,'')") Then
                Response.Redirect("Search_school.aspx?query=y")
            End If
            ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "cntrl = pref_id + 'searchResult';ShowMsgBox('No record found');", True)
        Else
            ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "cntrl = pref_id + 'searchResult';ShowMsgBox('No record found');", True)
        End If
    End Sub


    ''' <summary>
    ''' Acts only when an existing school is loaded. -2 is shown as courses still being assigned to
    ''' the school. Every outcome reloads the page.
    ''' </summary>
    Private Sub btn_delete_Click(sender As Object, e As EventArgs) Handles btn_delete.Click
        Dim intret As Integer
        If Not CInt(Me.ViewState("sch_id")) = 0 Then
            intret = 0
            intret = clsSchool.Delete_sch(CInt(Me.ViewState("sch_id")))
            If intret > 0 Then
                ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "ShowMsgBoxOnSuccess('School deleted Successfully','SYTANIX_School.aspx');", True)
            ElseIf intret = -2 Then
                ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "ShowMsgBoxOnSuccess('Kindly Delete Course Assigned with this school','SYTANIX_School.aspx');", True)
            Else
                ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "ShowMsgBoxOnSuccess('Data Save Failed','SYTANIX_School.aspx');", True)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Resets by reloading from the server: an existing school is reread by its id, and a new form
    ''' comes back blank.
    ''' </summary>
    Private Sub btn_reset_Click(sender As Object, e As EventArgs) Handles btn_reset.Click
        If Not Me.ViewState("sch_id").ToString = "0" Then
            Response.Redirect("SYTANIX_School.aspx?sch_id=" + Me.ViewState("sch_id").ToString)
        Else
            Response.Redirect("SYTANIX_School.aspx")
        End If
    End Sub

    ''' <summary>
    ''' Hides all four buttons, then shows them according to the action rights for the school screen
    ''' and the session's role. Insert shows Submit and Reset on a new record, Update shows them on
    ''' an existing one, and Delete shows Delete in both modes. New appears on an existing record
    ''' only when both insert and update rights are present.
    ''' </summary>
    Private Sub SetActions()
        btn_submit.Visible = False
        Btn_New.Visible = False
        btn_delete.Visible = False
        btn_reset.Visible = False

        ' Replaces the clsCommon instance made by Form_initialization.
        Me.clsCommon = New clsCommon()
        Dim dtrAction As SqlDataReader = Me.clsCommon.GetUserActionRights(ModComm.ScreenId.school, CStr(Session("UserRoleId")))
        While dtrAction.Read
            If dtrAction("Action_Id") = Action.ActionInsert Then
                access = 1
            End If
            If dtrAction("Action_Id") = Action.ActionInsert And Me.ViewState("sch_id").ToString = "0" Then
                btn_submit.Visible = True
                btn_reset.Visible = True
            End If
            If dtrAction("Action_Id") = Action.ActionUpdate And Not Me.ViewState("sch_id").ToString = "0" Then
                btn_submit.Visible = True
                btn_reset.Visible = True
                ' This check depends on row order: it sees the insert right only if that row came
                ' before the update row. The check after the loop covers the reverse order.
                If access = 1 Then
                    Btn_New.Visible = True
                End If
            End If


            If dtrAction("Action_Id") = Action.ActionDelete Then
                btn_delete.Visible = True
            End If
        End While
        ' Example: rows arrive as Update then Insert. At the Update row access is still 0, so New
        ' stays hidden. After the loop access is 1 and Submit is visible, so New is shown.
        If access = 1 And btn_submit.Visible And Not Me.ViewState("sch_id").ToString = "0" Then
            Btn_New.Visible = True
        End If
        dtrAction.Close()
    End Sub

    ''' <summary>
    ''' Shows the chosen school's invoice prefix in the read-only box; index 0 counts as no choice
    ''' and changes nothing. The list is left enabled after the postback.
    ''' </summary>
    Private Sub ddl_sch_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddl_sch.SelectedIndexChanged
        Dim dr As SqlDataReader
        If ddl_sch.SelectedIndex > 0 Then
            dr = clsSchool.Get_School_details(CInt(ddl_sch.SelectedValue))
            If dr.HasRows Then
                dr.Read()
                txtInv.Enabled = True
                Me.txtInv.Text = dr("inv_prefix").ToString
                txtInv.Enabled = False
            End If
            ddl_sch.Enabled = True
            dr.Close()
        End If
    End Sub
    ''' <summary>
    ''' Bank row ids come from ViewState, where LoadBank stored them. An empty or "0" id yields 0;
    ''' CStr(Nothing) is "", so a new school, which never ran LoadBank, sends 0 for both banks. The
    ''' location comes from Session("LocationId").
    ''' </summary>
    Protected Function fnc_Get_Bank() As Cls_SYTANIX_School.Company_Bank
        Dim strCompBank As New Cls_SYTANIX_School.Company_Bank
        Dim strBankId As String = CStr(Me.ViewState("sch_bank_id"))
        Dim strBank2Id As String = CStr(Me.ViewState("sch_bank2_id"))
        If strBankId = "" Or strBankId = "0" Then
            strCompBank.sch_Bank_Id = 0
        Else
            strCompBank.sch_Bank_Id = CInt(strBankId)
        End If

        strCompBank.Location_Mst_Id = CInt(Session("LocationId"))
        strCompBank.Bank_Name = txtBName.Text
        strCompBank.Bank_Add1 = txtBAdd1.Text
        strCompBank.Bank_Add2 = txtBAdd2.Text
        strCompBank.Bank_Add3 = txtBAdd3.Text
        strCompBank.Bank_ZipCode = txtBZipCode.Text
        strCompBank.Bank_City = txtBCity.Text
        strCompBank.Bank_Account1 = txtBAcc1.Text
        strCompBank.Bank_Account2 = txtBAcc2.Text
        strCompBank.swift1 = txtBSwift.Text

        If strBank2Id = "" Or strBank2Id = "0" Then
            strCompBank.sch_Bank2_Id = 0
        Else
            strCompBank.sch_Bank2_Id = CInt(strBank2Id)
        End If

        strCompBank.Location_Mst_Id = CInt(Session("LocationId"))
        strCompBank.Bank2_Name = txt2BName.Text
        strCompBank.Bank2_Add1 = txt2BAdd1.Text
        strCompBank.Bank2_Add2 = txt2BAdd2.Text
        strCompBank.Bank2_Add3 = txt2BAdd3.Text
        strCompBank.Bank2_ZipCode = txt2BZipCode.Text
        strCompBank.Bank2_City = txt2BCity.Text
        strCompBank.Bank2_Account1 = txt2BAcc1.Text
        strCompBank.Bank2_Account2 = txt2BAcc2.Text
        strCompBank.swift2 = txt2BSwift.Text
        strCompBank.IBAN1 = txtBIBAN.Text
        strCompBank.IBAN2 = txt2BIAN.Text
        Return strCompBank
    End Function

    ''' <summary>
    ''' Row 0 fills the first bank panel and row 1 the second; any further rows are ignored. With
    ''' exactly one row, the second panel and sch_bank2_id stay as they were, so fnc_Get_Bank sends
    ''' 0 for bank 2 after a first load. With no rows, both panels are cleared and both ids become
    ''' "0".
    ''' </summary>
    Private Sub LoadBank(ByVal lngCompId As Integer, ByVal lngLocId As Integer)
        Dim dtbComp As DataTable
        dtbComp = clsSchool.getBankList(lngCompId, lngLocId)
        If dtbComp.Rows.Count > 0 Then
            hidBankId.Value = CStr(dtbComp.Rows(0)("SCH_BANK_ID"))
            Me.ViewState("sch_bank_id") = hidBankId.Value
            txtBName.Text = dtbComp.Rows(0)("BANK_NAME").ToString
            txtBAdd1.Text = dtbComp.Rows(0)("BANK_ADDRESS1").ToString
            txtBAdd2.Text = dtbComp.Rows(0)("BANK_ADDRESS2").ToString
            txtBAdd3.Text = dtbComp.Rows(0)("BANK_ADDRESS3").ToString
            txtBZipCode.Text = dtbComp.Rows(0)("BANK_PINCODE").ToString
            txtBCity.Text = dtbComp.Rows(0)("BANK_CITY").ToString
            txtBAcc1.Text = dtbComp.Rows(0)("ACCOUNT1").ToString
            txtBAcc2.Text = dtbComp.Rows(0)("ACCOUNT2").ToString
            txtBSwift.Text = dtbComp.Rows(0)("SWIFT").ToString
            txtBIBAN.Text = dtbComp.Rows(0)("IBAN").ToString
            If dtbComp.Rows.Count > 1 Then
                hid2BankId.Value = CStr(dtbComp.Rows(1)("SCH_BANK_ID"))
                Me.ViewState("sch_bank2_id") = hid2BankId.Value
                txt2BName.Text = dtbComp.Rows(1)("BANK_NAME").ToString
                txt2BAdd1.Text = dtbComp.Rows(1)("BANK_ADDRESS1").ToString
                txt2BAdd2.Text = dtbComp.Rows(1)("BANK_ADDRESS2").ToString
                txt2BAdd3.Text = dtbComp.Rows(1)("BANK_ADDRESS3").ToString
                txt2BZipCode.Text = dtbComp.Rows(1)("BANK_PINCODE").ToString
                txt2BCity.Text = dtbComp.Rows(1)("BANK_CITY").ToString
                txt2BAcc1.Text = dtbComp.Rows(1)("ACCOUNT1").ToString
                txt2BAcc2.Text = dtbComp.Rows(1)("ACCOUNT2").ToString
                txt2BSwift.Text = dtbComp.Rows(1)("SWIFT").ToString
                txt2BIAN.Text = dtbComp.Rows(1)("IBAN").ToString
            End If
        Else
            hidBankId.Value = "0"
            Me.ViewState("sch_bank_id") = "0"
            txtBName.Text = ""
            txtBAdd1.Text = ""
            txtBAdd2.Text = ""
            txtBAdd3.Text = ""
            txtBZipCode.Text = ""
            txtBCity.Text = ""
            txtBAcc1.Text = ""
            txtBAcc2.Text = ""
            txtBSwift.Text = ""
            hid2BankId.Value = "0"
            Me.ViewState("sch_bank2_id") = "0"
            txt2BName.Text = ""
            txt2BAdd1.Text = ""
            txt2BAdd2.Text = ""
            txt2BAdd3.Text = ""
            txt2BZipCode.Text = ""
            txt2BCity.Text = ""
            txt2BAcc1.Text = ""
            txt2BAcc2.Text = ""
            txt2BSwift.Text = ""
            txt2BIAN.Text = ""
        End If
    End Sub
End Class
