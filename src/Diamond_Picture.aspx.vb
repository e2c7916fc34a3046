Imports System.Configuration
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports AjaxControlToolkit
Imports System.IO
Imports System.Web
Imports System.Web.UI.HtmlControls
Public Class Diamond_Picture
    Inherits System.Web.UI.Page
    Dim objDiamondPic As clsDiamondPicture
    Dim dr As DataRow
    Dim dv, dv1 As DataView
    Dim Diamond_Shape_Id As Integer = 0
    Dim objCommon As clsCommon
    ''' <summary>
    ''' Runs on every request. The helper objects are created first because SetActions needs
    ''' objCommon. On the first visit only, the page is set up for a new record: ViewState id 0,
    ''' upload 1 off, and every Session image key emptied so names left from an earlier visit are
    ''' not saved with this record.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Registers this page type with the Ajax library so client script can call into it.
        Ajax.Utility.RegisterTypeForAjax(GetType(Diamond_Picture))
        fncInitializeConn()
        If Not Page.IsPostBack Then
            Page.Form.DefaultFocus = txtShapeCode.ClientID
            optShape1.Checked = True
            AsyncFileUpload1.Enabled = False
            AsyncFileUpload3.Enabled = False
            AsyncFileUpload4.Enabled = False
            ViewState("Diamond_Picture_Mst_Id") = 0
            ViewState("Record_Modified_Count") = 0
            ViewState("Shape_Id") = ""
            Session("srcname1") = ""
            Session("srcname2") = ""
            Session("srcname3") = ""
            Session("srcname4") = ""
            Session("srcname5") = ""
            Session("Shape_Image") = ""
            Session("Diamond_Name_Ext") = ""
            Session("Shape_1_Ext") = ""
            Session("Shape_2_Ext") = ""
            Session("Shape_3_Ext") = ""
        End If
        ' Called on each request so the button state follows the current ViewState id, which
        ' btnLoad_Click may have changed.
        SetActions()
    End Sub
    ''Function To control visibility of buttons
    Private Sub SetActions()
        btn_submit.Visible = False
        btnReset.Visible = False
        Dim objDr As SqlDataReader
        objDr = objCommon.GetUserActionRights(ModComm.ScreenId.DiamondPicture, Session("UserRoleId"))
        While objDr.Read
            If objDr("Action_Id") = Action.ActionInsert And ViewState("Diamond_Picture_Mst_Id") = 0 Then
                btn_submit.Visible = True
                btnReset.Visible = True
            End If
            If objDr("Action_Id") = Action.ActionUpdate And ViewState("Diamond_Picture_Mst_Id") <> 0 Then
                btn_submit.Visible = True
                btnReset.Visible = True
            End If
        End While
        ' The reader is closed here, after the loop, once every action row has been read.
        objDr.Close()
    End Sub
    Private Sub fncInitializeConn()
        ' Page fields do not survive between requests, so the page must call this before any
        ' handler uses objDiamondPic or objCommon.
        objDiamondPic = New clsDiamondPicture
        objCommon = New clsCommon
    End Sub
    ''' <summary>
    ''' Looks up the entered shape code and fills the form. If rows come back, the record is loaded
    ''' for update. If none come back, the form is set up for a new record. An empty code does
    ''' nothing.
    ''' </summary>
    Protected Sub btnLoad_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnLoad.Click
        If txtShapeCode.Text <> "" Then
            Dim objDt As DataTable
            objDt = objDiamondPic.Get_Diamond_Pic(txtShapeCode.Text)
            If objDt.Rows.Count > 0 Then
                ' Row 0 holds the master-level columns; each row also carries one image. The
                ' master id and modified count kept here drive SetActions and
                ' fcn_Get_Diamond_Picture.
                ViewState("Diamond_Picture_Mst_Id") = objDt.Rows(0)("Diamond_Picture_Mst_Id")
                ViewState("Record_Modified_Count") = objDt.Rows(0)("Record_Modified_Count")
                ' Joins the image ids of all rows into one comma list, which fcn_Get_Shape_Images
                ' splits again on save. For example, rows with CTL_IMAGE_ID 5, 7 and 9 give
                ' "5,7,9".
                For row As Integer = 0 To objDt.Rows.Count - 1
                    If row = 0 Then
                        ViewState("Shape_Id") = objDt.Rows(row)("CTL_IMAGE_ID").ToString
                    Else
                        ViewState("Shape_Id") += "," + objDt.Rows(row)("CTL_IMAGE_ID").ToString
                    End If
                Next
                txtShapeCode.Text = objDt.Rows(0)("Lookup_Name_Code").ToString
                txtShape.Text = objDt.Rows(0)("Lookup_Value_Name").ToString
                ' Both hidden fields take the shape master id. hidShapeCode builds the picture
                ' folder path, and hidcode is sent on save.
                hidShapeCode.Value = objDt.Rows(0)("Shape_Code_Mst_Id")
                hidcode.Value = objDt.Rows(0)("Shape_Code_Mst_Id")
                ' Builds the embedded-movie markup for the first shape file. The path is the
                ' configured pictures folder, then getShapePath for this shape, then the
                ' HTML-encoded Shape_1_Name.
                Literal2.Text = "<object classid='clsid:D27CDB6E-AE6D-11cf-96B8-444553540000' codebase='http://download.macromedia.com/pub/shockwave/cabs/flash/swflash.cab#version=9,0,28,0' "
                Literal2.Text += "width='80' height='60'><param name='movie' value='" + ConfigurationManager.AppSettings("Diamond_Pictures").ToString &
                getShapePath(hidShapeCode.Value).ToString & HttpUtility.HtmlEncode(objDt.Rows(0)("Shape_1_Name").ToString) & "'/>"
                ''NEW
                Literal2.Text += "<param name='quality' value='high' /><param name='wmode' value='transparent' /><embed src='" + ConfigurationManager.AppSettings("Diamond_Pictures").ToString &
                getShapePath(hidShapeCode.Value).ToString & HttpUtility.HtmlEncode(objDt.Rows(0)("Shape_1_Name").ToString) & "' quality='high' pluginspage='http://www.adobe.com/shockwave/download/download.cgi?P1_Prod_Version=ShockwaveFlash' "
                Literal2.Text += "type='application/x-shockwave-flash' width='80' height='60' wmode='transparent'></embed></object>"
                ''Shape 2  
                Literal3.Text = "<object classid='clsid:D27CDB6E-AE6D-11cf-96B8-444553540000' codebase='http://download.macromedia.com/pub/shockwave/cabs/flash/swflash.cab#version=9,0,28,0' "
                Literal3.Text += "width='80' height='60'><param name='movie' value='" + ConfigurationManager.AppSettings("Diamond_Pictures").ToString &
                getShapePath(hidShapeCode.Value).ToString & HttpUtility.HtmlEncode(objDt.Rows(0)("Shape_2_Name").ToString) & "'/>"
                ''NEW
                Literal3.Text += "<param name='quality' value='high' /><param name='wmode' value='transparent' /><embed src='" + ConfigurationManager.AppSettings("Diamond_Pictures").ToString &
                getShapePath(hidShapeCode.Value).ToString & HttpUtility.HtmlEncode(objDt.Rows(0)("Shape_2_Name").ToString) & "' quality='high' pluginspage='http://www.adobe.com/shockwave/download/download.cgi?P1_Prod_Version=ShockwaveFlash' "
                Literal3.Text += "type='application/x-shockwave-flash' width='80' height='60' wmode='transparent'></embed></object>"
                ''Shape 3   
                Literal5.Text = "NO IMAGE"
                ' The three flags are stored as "Y" or "N". Any other value, including null,
                ' leaves the box unchecked.
                If objDt.Rows(0)("Special_Shape").ToString() = "Y" Then
                    chkSpecialShape.Checked = True
                Else
                    chkSpecialShape.Checked = False
                End If
                If objDt.Rows(0)("Cut_Grade").ToString() = "Y" Then
                    chkCutGrade.Checked = True
                Else
                    chkCutGrade.Checked = False
                End If
                If objDt.Rows(0)("Angle").ToString() = "Y" Then
                    chkAngle.Checked = True
                Else
                    chkAngle.Checked = False
                End If
                ' Splits the rows into two lists. TOP_FLAG "Y" goes to DataList1 and "N" goes to
                ' DataList2. Each list is sorted by DEFAULT_FLAG descending, so the "Y" default
                ' image comes before the "N" rows.
                dv = New DataView(objDt)
                Dim filter As String = "TOP_FLAG = 'Y'"
                dv.RowFilter = filter
                dv.Sort = String.Format("{0} {1}", "DEFAULT_FLAG", "desc")
                dv1 = New DataView(objDt)
                Dim filter1 As String = "TOP_FLAG = 'N'"
                dv1.RowFilter = filter1
                dv1.Sort = String.Format("{0} {1}", "DEFAULT_FLAG", "desc")
                ' Binding raises the ItemDataBound handlers. They check the default image and
                ' record its id and file name for the save.
                DataList1.DataSource = dv
                DataList1.DataBind()
                DataList2.DataSource = dv1
                DataList2.DataBind()
                msg_label.Text = ""
                ' For a loaded record, only upload 1 (an extra image) is allowed. The two default
                ' shape uploads stay off because the record already has them.
                AsyncFileUpload1.Enabled = True
                AsyncFileUpload3.Enabled = False
                AsyncFileUpload4.Enabled = False
                txtShape.Enabled = False
                ' Runs again because the master id is now non-zero, so update rights rather than
                ' insert rights now decide the buttons.
                SetActions()
            Else
                If objDt.Rows.Count > 0 Then
                    msg_label.Text = ""
                Else
                    msg_label.Text = "No Record Found"
                End If
                ' No record found: all previews are cleared and all three uploads are enabled, so
                ' a new record can be built.
                Literal2.Text = "NO IMAGE"
                Literal3.Text = "NO IMAGE"
                Literal5.Text = "NO IMAGE"
                AsyncFileUpload1.Enabled = True
                AsyncFileUpload3.Enabled = True
                AsyncFileUpload4.Enabled = True
                txtShape.Enabled = True
                ' Binding to Nothing empties both lists, so images from an earlier lookup are not
                ' shown or saved.
                DataList1.DataSource = Nothing
                DataList1.DataBind()
                DataList2.DataSource = Nothing
                DataList2.DataBind()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Disables every default checkbox in both lists, so the default choice cannot be changed after
    ''' an extra image is previewed.
    ''' </summary>
    Private Sub Datalist1_loop_false()
        For i As Integer = 0 To DataList1.Items.Count - 1 Step 1
            CType(DataList1.Items(i).FindControl("chkDiamond2"), CheckBox).Enabled = False
        Next
        For i As Integer = 0 To DataList2.Items.Count - 1 Step 1
            CType(DataList2.Items(i).FindControl("chkDiamond3"), CheckBox).Enabled = False
        Next
    End Sub
    ''' <summary>
    ''' Handles the finished async upload for controls 1, 3 and 4. The file is named from the
    ''' matching text box plus ".swf" and saved under the shape's picture folder. A file of the same
    ''' name is replaced. The Session keys that a later save reads are then set, and the matching
    ''' preview is rebuilt.
    ''' </summary>
    Protected Sub ProcessUpload(ByVal sender As Object, ByVal e As AjaxControlToolkit.AsyncFileUploadEventArgs) Handles AsyncFileUpload3.UploadedComplete, AsyncFileUpload4.UploadedComplete, AsyncFileUpload1.UploadedComplete
        Dim ImageOriginalPath As String
        Dim asyncupload As AsyncFileUpload = CType(sender, AsyncFileUpload)
        Dim str As String = asyncupload.ID.ToString()
        ' The prefix "AsyncFileUpload" is 15 characters long, so the rest of the control ID is the
        ' counter. For example, "AsyncFileUpload3" gives "3".
        Dim counter As String = str.Substring(15, str.Length - 15)
        If counter = 1 Then
            ImageOriginalPath = ConfigurationManager.AppSettings("Diamond_Pictures").ToString & getShapePath(hidShapeCode.Value).ToString & "/"
        Else
            ImageOriginalPath = ConfigurationManager.AppSettings("Diamond_Pictures").ToString & getShapePath(hidShapeCode.Value).ToString & "/"
        End If
        Dim strpath As String = ""
        ' True only when the ID is the prefix followed by the counter, so the Select below always
        ' matches a known control.
        If str = "AsyncFileUpload" & counter.ToString() Then
            Dim AFU As AsyncFileUpload = CType(sender, AsyncFileUpload)
            Select Case counter
                Case 4
                    strpath = txtShape4.Text
                Case 3
                    strpath = txtShape3.Text
                Case 1
                    strpath = txtShape1.Text
            End Select
            Dim str_ext As String
            str_ext = ".swf"
            strpath = strpath + str_ext
            ' Stops without saving if the file name, once resolved, lands outside the shape
            ' folder. For example, a name with "..\" segments resolves above the folder and is
            ' refused.
            If Not IsUnderFolder(Server.MapPath(ImageOriginalPath), Server.MapPath(ImageOriginalPath + strpath)) Then
                Exit Sub
            End If
            ' Deletes any existing file of the same name before SaveAs, so a new upload replaces
            ' the file in place.
            If (File.Exists(Server.MapPath(ImageOriginalPath + strpath))) Then
                File.Delete(Server.MapPath(ImageOriginalPath + strpath))
            End If
            AFU.SaveAs(Server.MapPath(ImageOriginalPath + strpath))
            Dim src_name As String = ImageOriginalPath + strpath
            ' Upload 1 is an extra image. Its name goes to Shape_Image, which btn_submit_Click
            ' uses to insert a new image row. The stored source path is HTML-encoded before it is
            ' put into the markup.
            If counter = 1 Then
                Session("srcname1") = HttpUtility.HtmlEncode(src_name)
                Session("Shape_Image") = strpath
                Literal5.Text = "<object classid='clsid:D27CDB6E-AE6D-11cf-96B8-444553540000' codebase='http://download.macromedia.com/pub/shockwave/cabs/flash/swflash.cab#version=9,0,28,0' "
                Literal5.Text += "width='80' height='60'><param name='movie' value='" & Session("srcname1") & "'/>"
                ''NEW
                Literal5.Text += "<param name='quality' value='high' /><param name='wmode' value='transparent' /><embed src='" & Session("srcname1") & "' quality='high' pluginspage='http://www.adobe.com/shockwave/download/download.cgi?P1_Prod_Version=ShockwaveFlash' "
                Literal5.Text += "type='application/x-shockwave-flash' width='80' height='60' wmode='transparent'></embed></object>"
            End If
            ' Upload 3 is the first (top) default shape. Its name goes to Shape_1_Ext, which
            ' fcn_Get_Diamond_Picture and fcn_Get_Shape1_Default read.
            If counter = 3 Then
                Session("srcname3") = HttpUtility.HtmlEncode(src_name)
                Session("Shape_1_Ext") = strpath
                Literal2.Text = "<object classid='clsid:D27CDB6E-AE6D-11cf-96B8-444553540000' codebase='http://download.macromedia.com/pub/shockwave/cabs/flash/swflash.cab#version=9,0,28,0' "
                Literal2.Text += "width='80' height='60'><param name='movie' value='" & Session("srcname3") & "'/>"
                ''NEW
                Literal2.Text += "<param name='quality' value='high' /><param name='wmode' value='transparent' /><embed src='" & Session("srcname3") & "' quality='high' pluginspage='http://www.adobe.com/shockwave/download/download.cgi?P1_Prod_Version=ShockwaveFlash' "
                Literal2.Text += "type='application/x-shockwave-flash' width='80' height='60' wmode='transparent'></embed></object>"
            End If
            ' Upload 4 is the second default shape. Its name goes to Shape_2_Ext, which
            ' fcn_Get_Diamond_Picture and fcn_Get_Shape2_Default read.
            If counter = 4 Then
                Session("srcname4") = HttpUtility.HtmlEncode(src_name)
                Session("Shape_2_Ext") = strpath
                Literal3.Text = "<object classid='clsid:D27CDB6E-AE6D-11cf-96B8-444553540000' codebase='http://download.macromedia.com/pub/shockwave/cabs/flash/swflash.cab#version=9,0,28,0' "
                Literal3.Text += "width='80' height='60'><param name='movie' value='" & Session("srcname4") & "'/>"
                ''NEW
                Literal3.Text += "<param name='quality' value='high' /><param name='wmode' value='transparent' /><embed src='" & Session("srcname4") & "' quality='high' pluginspage='http://www.adobe.com/shockwave/download/download.cgi?P1_Prod_Version=ShockwaveFlash' "
                Literal3.Text += "type='application/x-shockwave-flash' width='80' height='60' wmode='transparent'></embed></object>"
            End If
        End If


    End Sub
    ''' <summary>
    ''' Rebuilds the third preview on a normal postback from the path ProcessUpload kept in Session.
    ''' It then locks the default checkboxes.
    ''' </summary>
    Protected Sub btnP_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnP.Click
        Literal5.Text = ""
        Literal5.Text = "<object classid='clsid:D27CDB6E-AE6D-11cf-96B8-444553540000' codebase='http://download.macromedia.com/pub/shockwave/cabs/flash/swflash.cab#version=9,0,28,0' "
        Literal5.Text += "width='80' height='60'><param name='movie' value='" & Session("srcname1") & "'/>"
        ''NEW
        Literal5.Text += "<param name='quality' value='high' /><param name='wmode' value='transparent' /><embed src='" & Session("srcname1") & "' quality='high' pluginspage='http://www.adobe.com/shockwave/download/download.cgi?P1_Prod_Version=ShockwaveFlash' "
        Literal5.Text += "type='application/x-shockwave-flash' width='80' height='60' wmode='transparent'></embed></object>"
        Call Datalist1_loop_false()
    End Sub
    ''' <summary>
    ''' Rebuilds the first shape preview from the Session path written by upload 3.
    ''' </summary>
    Protected Sub btnP2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnP2.Click
        Literal2.Text = ""
        Literal2.Text = "<object classid='clsid:D27CDB6E-AE6D-11cf-96B8-444553540000' codebase='http://download.macromedia.com/pub/shockwave/cabs/flash/swflash.cab#version=9,0,28,0' "
        Literal2.Text += "width='80' height='60'><param name='movie' value='" & Session("srcname3") & "'/>"
        ''NEW
        Literal2.Text += "<param name='quality' value='high' /><param name='wmode' value='transparent' /><embed src='" & Session("srcname3") & "' quality='high' pluginspage='http://www.adobe.com/shockwave/download/download.cgi?P1_Prod_Version=ShockwaveFlash' "
        Literal2.Text += "type='application/x-shockwave-flash' width='80' height='60' wmode='transparent'></embed></object>"
    End Sub
    ''' <summary>
    ''' Rebuilds the second shape preview from the Session path written by upload 4.
    ''' </summary>
    Protected Sub btnP3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnP3.Click
        Literal3.Text = ""
        Literal3.Text = "<object classid='clsid:D27CDB6E-AE6D-11cf-96B8-444553540000' codebase='http://download.macromedia.com/pub/shockwave/cabs/flash/swflash.cab#version=9,0,28,0' "
        Literal3.Text += "width='80' height='60'><param name='movie' value='" & Session("srcname4") & "'/>"
        ''NEW
        Literal3.Text += "<param name='quality' value='high' /><param name='wmode' value='transparent' /><embed src='" & Session("srcname4") & "' quality='high' pluginspage='http://www.adobe.com/shockwave/download/download.cgi?P1_Prod_Version=ShockwaveFlash' "
        Literal3.Text += "type='application/x-shockwave-flash' width='80' height='60' wmode='transparent'></embed></object>"
    End Sub
    ''' <summary>
    ''' Saves in stages. The master row is saved first, and the code treats a positive return as
    ''' success and as the master id. Then, for a new record, the two default shape rows are
    ''' inserted. Any uploaded extra image is inserted next. Default-image changes are saved last.
    ''' Session image keys are cleared at the end, so a later save does not send them again.
    ''' </summary>
    Protected Sub btn_submit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn_submit.Click
        Dim retcount, retcount_st As Integer
        txtShape.Enabled = True
        Dim newtext As String = System.Text.RegularExpressions.Regex.Replace(txtShape.Text, "\s+", "_")
        retcount = ViewState("Diamond_Picture_Mst_Id")
        retcount = clsDiamondPicture.Insert_update_Diamond(fcn_Get_Diamond_Picture)
        If retcount > 0 Then
            Dim sh1, sh2, sht As Integer
            If ViewState("Diamond_Picture_Mst_Id") = 0 Then
                ' hidDiamondCode must hold the returned id before the collection builders run,
                ' because each of them copies it into its rows.
                hidDiamondCode.Value = retcount
                sh1 = objDiamondPic.Insert_update_Shape(fcn_Get_Shape1_Default)
                sh2 = objDiamondPic.Insert_update_Shape(fcn_Get_Shape2_Default)
            End If
            ' Session values are set to "" on first load and after a save. VB treats "" as equal
            ' to Nothing here, so only a real uploaded name gets past this test.
            If Session("Shape_Image") <> Nothing Then
                ' Shape_Id is emptied for a moment so fcn_Get_Shape_Images takes its INSERT branch
                ' for the new image. It is restored afterwards so the default-flag update below
                ' can still see the loaded image ids.
                Dim shapeIds As Object = ViewState("Shape_Id")
                ViewState("Shape_Id") = ""
                hidDiamondCode.Value = retcount
                sht = objDiamondPic.Insert_update_Shape(fcn_Get_Shape_Images)
                ViewState("Shape_Id") = shapeIds
            End If
            ' Finds the checked default in each list and records its key and file name. If more
            ' than one box is checked, the last one wins.
            For i As Integer = 0 To DataList1.Items.Count - 1 Step 1
                If CType(DataList1.Items(i).FindControl("chkDiamond2"), CheckBox).Checked = True Then
                    hid_CTL_NEW_ID.Value = DataList1.DataKeys(i)
                    hidnewimage.Value = CType(DataList1.Items(i).FindControl("hid_IMAGE_NAME"), HiddenField).Value
                End If
            Next
            For i As Integer = 0 To DataList2.Items.Count - 1 Step 1
                If CType(DataList2.Items(i).FindControl("chkDiamond3"), CheckBox).Checked = True Then
                    hid_CTL_NEW_ID1.Value = DataList2.DataKeys(i)
                    hidnewimage1.Value = CType(DataList2.Items(i).FindControl("hid_IMAGE_NAME1"), HiddenField).Value
                End If
            Next
            ' hid_CTL_ID and hid_CTL_ID1 hold the defaults recorded at bind time. If either list
            ' now has a different default, the image flags are updated, and the master is saved
            ' again with the new shape file names.
            If hid_CTL_ID.Value <> hid_CTL_NEW_ID.Value Or hid_CTL_ID1.Value <> hid_CTL_NEW_ID1.Value Then
                hidDiamondCode.Value = retcount
                sht = objDiamondPic.Insert_update_Shape(fcn_Get_Shape_Images())
                retcount_st = clsDiamondPicture.Insert_update_Diamond(fcn_Get_Diamond_Picture_Update)
            End If
            Session("Shape_Image") = ""
            Session("Shape_1_Ext") = ""
            Session("Shape_2_Ext") = ""
            Session("Shape_3_Ext") = ""
            Session("Diamond_Name_Ext") = ""
            ' The success message script also passes the page name to ShowMsgBoxOnSuccess.
            ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "ShowMsgBoxOnSuccess('Data Saved Successfully','Diamond_Picture.aspx');", True)
        Else
            ScriptManager.RegisterClientScriptBlock(Page, Page.GetType(), "Msg", "cntrl=pref_id + 'txtShapeCode';ShowMsgBox('Data Save Failed');", True)
        End If

    End Sub
    '------ GET Diamond Shape Id COLLECTION -------
    Protected Function fcn_Get_Shape_Images() As Collection
        Dim Shape_Ares As Collection = New Collection
        Dim Shape_Aresult As clsDiamondPicture.strDiamondPic = New clsDiamondPicture.strDiamondPic
        Dim chkvals As String
        If ViewState("Shape_Id") <> "" Then
            chkvals = ViewState("Shape_Id").ToString()
            ' For example, "5,7,9" splits into three ids. Each DataList item is compared with all
            ' of them, and a match adds one row for that item.
            Dim rec() As String = chkvals.Split(",")
            Shape_Aresult.row_status1 = "UPDATE"
            Shape_Aresult.Diamond_Picture_Mst_Id = hidDiamondCode.Value
            Shape_Aresult.Shape_Code_Mst_Id = hidcode.Value
            Shape_Aresult.Location_Mst_Id = Session("LocationId")
            ' Spaces in the shape name become underscores; the same is done in every builder
            ' below.
            Shape_Aresult.SHAPE = txtShape.Text.Replace(" ", "_")
            For a As Integer = 0 To DataList1.Items.Count - 1 Step 1
                For i As Integer = 0 To rec.Length - 1 Step 1
                    Shape_Aresult.CTL_IMAGE_ID = rec(i)
                    If Shape_Aresult.CTL_IMAGE_ID = DataList1.DataKeys(a) Then
                        If CType(DataList1.Items(a).FindControl("chkDiamond2"), CheckBox).Checked = True Then
                            Shape_Aresult.DEFAULT_FLAG = "Y"
                        Else
                            Shape_Aresult.DEFAULT_FLAG = "N"
                        End If
                        Shape_Ares.Add(Shape_Aresult)
                    End If

                Next
            Next
            For a As Integer = 0 To DataList2.Items.Count - 1 Step 1
                For i As Integer = 0 To rec.Length - 1 Step 1
                    Shape_Aresult.CTL_IMAGE_ID = rec(i)
                    If Shape_Aresult.CTL_IMAGE_ID = DataList2.DataKeys(a) Then
                        If CType(DataList2.Items(a).FindControl("chkDiamond3"), CheckBox).Checked = True Then
                            Shape_Aresult.DEFAULT_FLAG = "Y"
                        Else
                            Shape_Aresult.DEFAULT_FLAG = "N"
                        End If
                        Shape_Ares.Add(Shape_Aresult)
                    End If

                Next
            Next
        Else
            Shape_Aresult.CTL_IMAGE_ID = 0
            Shape_Aresult.row_status1 = "INSERT"
            ' If neither radio button is checked, TOP_FLAG is left unset.
            If optShape1.Checked = True Then
                Shape_Aresult.TOP_FLAG = "Y"
            End If
            If optShape2.Checked = True Then
                Shape_Aresult.TOP_FLAG = "N"
            End If
            Shape_Aresult.DEFAULT_FLAG = "N"
            Shape_Aresult.IMAGE_NAME = Session("Shape_Image")
            Shape_Aresult.Diamond_Picture_Mst_Id = hidDiamondCode.Value
            Shape_Aresult.Shape_Code_Mst_Id = hidcode.Value
            Shape_Aresult.Location_Mst_Id = Session("LocationId")
            Shape_Aresult.SHAPE = txtShape.Text.Replace(" ", "_")
            Shape_Ares.Add(Shape_Aresult)
        End If
        Return Shape_Ares
    End Function
    ''' <summary>
    ''' Builds the INSERT row for the first default shape of a new record. It is flagged as default
    ''' and top, and its file name comes from Shape_1_Ext, set by upload 3.
    ''' </summary>
    Protected Function fcn_Get_Shape1_Default() As Collection
        Dim Shape_Ares As Collection = New Collection
        Dim Shape_Aresult As clsDiamondPicture.strDiamondPic = New clsDiamondPicture.strDiamondPic
        Shape_Aresult.CTL_IMAGE_ID = 0
        Shape_Aresult.row_status1 = "INSERT"
        Shape_Aresult.DEFAULT_FLAG = "Y"
        Shape_Aresult.IMAGE_NAME = Session("Shape_1_Ext")
        Shape_Aresult.TOP_FLAG = "Y"
        Shape_Aresult.Diamond_Picture_Mst_Id = hidDiamondCode.Value
        Shape_Aresult.Shape_Code_Mst_Id = hidcode.Value
        Shape_Aresult.Location_Mst_Id = Session("LocationId")
        Shape_Aresult.SHAPE = txtShape.Text.Replace(" ", "_")
        Shape_Ares.Add(Shape_Aresult)
        Return Shape_Ares
    End Function
    ''' <summary>
    ''' Same as the first default, but for the second shape. TOP_FLAG is "N" and the name comes from
    ''' Shape_2_Ext, set by upload 4.
    ''' </summary>
    Protected Function fcn_Get_Shape2_Default() As Collection
        Dim Shape_Ares As Collection = New Collection
        Dim Shape_Aresult As clsDiamondPicture.strDiamondPic = New clsDiamondPicture.strDiamondPic
        Shape_Aresult.CTL_IMAGE_ID = 0
        Shape_Aresult.row_status1 = "INSERT"
        Shape_Aresult.DEFAULT_FLAG = "Y"
        Shape_Aresult.IMAGE_NAME = Session("Shape_2_Ext")
        Shape_Aresult.TOP_FLAG = "N"
        Shape_Aresult.Diamond_Picture_Mst_Id = hidDiamondCode.Value
        Shape_Aresult.Shape_Code_Mst_Id = hidcode.Value
        Shape_Aresult.Location_Mst_Id = Session("LocationId")
        Shape_Aresult.SHAPE = txtShape.Text.Replace(" ", "_")
        Shape_Ares.Add(Shape_Aresult)
        Return Shape_Ares
    End Function
    ''' <summary>
    ''' Builds the master row. It is an UPDATE when a record is loaded: the modified count is sent
    ''' one above the loaded value, so loaded count 3 sends 4. Otherwise it is an INSERT with id 0
    ''' and count 0. Missing Session names are turned into "" first, so every name field gets a
    ''' string.
    ''' </summary>
    Protected Function fcn_Get_Diamond_Picture() As clsDiamondPicture.strDiamondPic
        Dim result As clsDiamondPicture.strDiamondPic = New clsDiamondPicture.strDiamondPic
        If CInt(ViewState("Diamond_Picture_Mst_Id")) <> 0 Then
            result.Diamond_Picture_Mst_Id = ViewState("Diamond_Picture_Mst_Id")
            result.Record_Modified_Count = CInt(ViewState("Record_Modified_Count")) + 1
            result.row_status = "UPDATE"
        Else
            result.Diamond_Picture_Mst_Id = 0
            result.Record_Modified_Count = 0
            result.row_status = "INSERT"
        End If
        If Session("Diamond_Name_Ext") Is Nothing Then
            Session("Diamond_Name_Ext") = ""
            result.Diamond_Name = Session("Diamond_Name_Ext")
        Else
            result.Diamond_Name = Session("Diamond_Name_Ext")
        End If
        If Session("Shape_1_Ext") Is Nothing Then
            Session("Shape_1_Ext") = ""
            result.Shape_1_Name = Session("Shape_1_Ext")
        Else
            result.Shape_1_Name = Session("Shape_1_Ext")
        End If
        If Session("Shape_2_Ext") Is Nothing Then
            Session("Shape_2_Ext") = ""
            result.Shape_2_Name = Session("Shape_2_Ext")
        Else
            result.Shape_2_Name = Session("Shape_2_Ext")
        End If
        If Session("Shape_3_Ext") Is Nothing Then
            Session("Shape_3_Ext") = ""
            result.Shape_3_Name = Session("Shape_3_Ext")
        Else
            result.Shape_3_Name = Session("Shape_3_Ext")
        End If

        result.Shape_Code_Mst_Id = hidcode.Value
        result.Location_Mst_Id = Session("LocationId")
        ' The three checkboxes are saved as "Y" or "N", the same values btnLoad_Click reads back.
        If chkCutGrade.Checked = True Then
            result.Cut_Grade = "Y"
        Else
            result.Cut_Grade = "N"
        End If
        If chkAngle.Checked = True Then
            result.Angle = "Y"
        Else
            result.Angle = "N"
        End If
        If chkSpecialShape.Checked = True Then
            result.Special_Shape = "Y"
        Else
            result.Special_Shape = "N"
        End If
        result.Machine_Name = Session("MACHINE_NAME")
        result.Entered_By = Session("UserId")
        result.Modified_By = Session("UserId")
        Return result
    End Function
    ''' <summary>
    ''' Builds the second master UPDATE of the same click, used when the default images changed. The
    ''' modified count is two above the loaded value, one above what the first save of this click
    ''' sent. Shape names come from the newly checked defaults, and the other two names are blank.
    ''' </summary>
    Protected Function fcn_Get_Diamond_Picture_Update() As clsDiamondPicture.strDiamondPic
        Dim result As clsDiamondPicture.strDiamondPic = New clsDiamondPicture.strDiamondPic
        result.Diamond_Picture_Mst_Id = ViewState("Diamond_Picture_Mst_Id")
        result.Record_Modified_Count = CInt(ViewState("Record_Modified_Count")) + 2
        result.row_status = "UPDATE"
        result.Diamond_Name = ""
        result.Shape_1_Name = hidnewimage.Value
        result.Shape_2_Name = hidnewimage1.Value
        result.Shape_3_Name = ""
        result.Shape_Code_Mst_Id = hidcode.Value
        result.Location_Mst_Id = Session("LocationId")
        If chkCutGrade.Checked = True Then
            result.Cut_Grade = "Y"
        Else
            result.Cut_Grade = "N"
        End If
        If chkAngle.Checked = True Then
            result.Angle = "Y"
        Else
            result.Angle = "N"
        End If
        If chkSpecialShape.Checked = True Then
            result.Special_Shape = "Y"
        Else
            result.Special_Shape = "N"
        End If
        result.Machine_Name = Session("MACHINE_NAME")
        result.Entered_By = Session("UserId")
        result.Modified_By = Session("UserId")
        Return result
    End Function

    ''' <summary>
    ''' For each top-shape item: hovering calls the client function ss with the item's file path,
    ''' the path JavaScript-encoded and with "jpg" replaced by "swf". The default ("Y") item is
    ''' checked, its name is put in Shape_1_Ext and its id in hid_CTL_ID, for comparison when
    ''' saving.
    ''' </summary>
    Protected Sub DataList1_ItemDataBound(ByVal sender As Object, ByVal e As DataListItemEventArgs) Handles DataList1.ItemDataBound
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then
            Dim cap As String = DataBinder.Eval(e.Item.DataItem, "IMAGE_NAME").ToString
            ' Replace changes every "jpg" in the path, including any inside folder names.
            CType(e.Item.FindControl("sp1"), HtmlContainerControl).Attributes.Add("onmouseover", "ss('" + HttpUtility.JavaScriptStringEncode(GetSwf(DataBinder.Eval(e.Item.DataItem, "IMAGE_NAME").ToString).ToString().Replace("jpg", "swf")) + "')")
            Dim lbl As String = DataBinder.Eval(e.Item.DataItem, "DEFAULT_FLAG").ToString
            If lbl = "Y" Then
                CType(e.Item.FindControl("chkDiamond2"), CheckBox).Checked = True
                ' This name becomes Shape_1_Name in fcn_Get_Diamond_Picture unless upload 3
                ' replaces it later.
                Session("Shape_1_Ext") = cap
                hid_CTL_ID.Value = DataBinder.Eval(e.Item.DataItem, "CTL_IMAGE_ID").ToString
            Else
                CType(e.Item.FindControl("chkDiamond2"), CheckBox).Checked = False
            End If
            CType(e.Item.FindControl("chkDiamond2"), CheckBox).Visible = True
        End If
    End Sub
    ''' <summary>
    ''' Same as DataList1 for the second-shape list. The default name goes to Shape_2_Ext and its id
    ''' to hid_CTL_ID1.
    ''' </summary>
    Protected Sub DataList2_ItemDataBound(ByVal sender As Object, ByVal e As DataListItemEventArgs) Handles DataList2.ItemDataBound
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then
            Dim cap1 As String = DataBinder.Eval(e.Item.DataItem, "IMAGE_NAME").ToString
            CType(e.Item.FindControl("sp2"), HtmlContainerControl).Attributes.Add("onmouseover", "ss('" + HttpUtility.JavaScriptStringEncode(GetSwf(DataBinder.Eval(e.Item.DataItem, "IMAGE_NAME").ToString).ToString().Replace("jpg", "swf")) + "')")
            Dim lbl1 As String = DataBinder.Eval(e.Item.DataItem, "DEFAULT_FLAG").ToString
            If lbl1 = "Y" Then
                CType(e.Item.FindControl("chkDiamond3"), CheckBox).Checked = True
                Session("Shape_2_Ext") = cap1
                hid_CTL_ID1.Value = DataBinder.Eval(e.Item.DataItem, "CTL_IMAGE_ID").ToString
            Else
                CType(e.Item.FindControl("chkDiamond3"), CheckBox).Checked = False
            End If
            CType(e.Item.FindControl("chkDiamond3"), CheckBox).Visible = True
        End If
    End Sub
    ''' <summary>
    ''' Redirecting starts a fresh first-time request, so Page_Load clears ViewState and the Session
    ''' image keys.
    ''' </summary>
    Protected Sub btnReset_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnReset.Click
        Response.Redirect("Diamond_Picture.aspx")
    End Sub
    ''' <summary>
    ''' Resolves both paths fully and checks that the target begins with the base folder plus a
    ''' trailing separator. The test ignores case. The added separator stops a sibling folder from
    ''' matching: with base "C:\pics", "C:\pics2\a.swf" does not match "C:\pics\".
    ''' </summary>
    Private Function IsUnderFolder(ByVal baseFolder As String, ByVal target As String) As Boolean
        Dim root As String = Path.GetFullPath(baseFolder).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) & Path.DirectorySeparatorChar
        Return Path.GetFullPath(target).StartsWith(root, StringComparison.OrdinalIgnoreCase)
    End Function
    ''' <summary>
    ''' Prefixes a file name with the configured pictures folder and the current shape's path from
    ''' hidShapeCode.
    ''' </summary>
    Function GetSwf(ByVal path As String)
        Dim imgPath As String
        imgPath = ConfigurationManager.AppSettings("Diamond_Pictures").ToString & getShapePath(hidShapeCode.Value).ToString & path
        Return imgPath
    End Function

End Class
