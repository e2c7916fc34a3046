Imports System.Data
Imports System.Web.UI.WebControls
Imports DataDynamics.Reports
Imports System.IO
Imports System.Configuration
Imports System.Collections.Specialized
Imports Telerik.Web.UI


Partial Public Class StudentClietnt
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Recreated by FormInitialization at the start of every request, before any data call uses it.
    ''' </summary>
    Private objStudent As clsStudent

#Region "Functions"
    Private Sub FormInitialization()
        objStudent = New clsStudent
    End Sub

#End Region
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        FormInitialization()
        If Not IsPostBack Then
            ' In Visual Basic a Nothing session value compares equal to "", so a missing UserId
            ' also redirects to the login page.
            If Session("UserId") = "" Then
                Response.Redirect("Login.aspx")
            Else
                If Request.QueryString("id") <> "" Then
                    Dim studentId As Integer
                    ' Request("id") searches the query string, form, cookies and server variables,
                    ' and Convert.ToInt32 throws on non-numeric text.
                    studentId = Convert.ToInt32(Request("id"))
                    LoadStudent(studentId)
                    BindGrid(studentId)
                End If
            End If

        End If
        ' Unlike the check above, this one also runs on postbacks, so a session that expires later
        ' still sends the user to the login page.
        If Session("UserId") = "" Then
            Response.Redirect("Login.aspx")
        End If
    End Sub

    Sub LoadStudent(ByVal id As Integer)

        Dim student As New DataTable
        Dim dvStudent As DataView
        student = objStudent.getStudent_Report(id)

        If student.Rows.Count > 0 Then
            ' The first and last names are joined with one space, so "Ann" and "Lee" give "Ann
            ' Lee"; only the first returned row is shown.
            Dim fullName As String = student.Rows(0)("FIRST_NAME") + " " + student.Rows(0)("LAST_NAME")
            lblname.Text = fullName.ToString()
            lblstudent_id.Text = student.Rows(0)("STUDENT_ID").ToString()
            lblDob.Text = student.Rows(0)("DOB")

        End If

    End Sub

    Sub BindGrid(ByVal id As Integer)
        Dim student_Courses As New DataTable
        Dim dvCourses As DataView
        student_Courses = objStudent.getStudentCourseDetails(id)

        ' When no course rows come back, the grid is not bound at all.
        If student_Courses.Rows.Count > 0 Then
            gvCourse.DataSource = student_Courses
            gvCourse.DataBind()
        End If
    End Sub

    ''' <summary>
    ''' Renders the certificate report for one student-course id to a PDF on disk, then sends the
    ''' browser to that file's URL.
    ''' </summary>
    Sub fnPDF(ByVal studentCourseId As Integer)
        ''Certificate Report
        Dim ReportPath As String = Server.MapPath(ConfigurationManager.AppSettings("CerticateReport").ToString())
        Dim ReportFileInfo As FileInfo
        Dim Runtime As ReportRuntime
        Dim ReportDef As ReportDefinition

        ReportFileInfo = New FileInfo(ReportPath)
        ReportDef = New ReportDefinition(ReportFileInfo)
        ReportDef.Report.DataSources(0).ConnectionProperties.ConnectString = ConfigurationManager.AppSettings("sytanixCN").ToString()
        ' Here the query parameter is given the id as text, whereas Report_View passes an integer.
        ReportDef.Report.DataSets(0).Query.QueryParameters(0).Value = studentCourseId.ToString()

        Runtime = New ReportRuntime(ReportDef)
        SaveReport(Runtime, studentCourseId.ToString())
        ' The CrtificatePDF setting serves both as the URL prefix here and as the folder in
        ' SaveReport; for id 57 the browser goes to that setting followed by "57.pdf".
        Response.Redirect(ConfigurationManager.AppSettings("CrtificatePDF").ToString() & studentCourseId.ToString() & ".pdf")

    End Sub

    Private Sub SaveReport(ByVal Runtime As ReportRuntime, ByVal strReport As String)
        Dim strPDFpath As String
        Dim FileInfopdf As FileInfo
        Try
            Dim strNewPath As String
            strPDFpath = Server.MapPath(ConfigurationManager.AppSettings("CrtificatePDF").ToString())
            ' Removes every earlier file for this id, whatever its extension, before the new PDF
            ' is written.
            For Each Filename In Directory.GetFiles(strPDFpath, strReport + ".*")
                File.Delete(Filename)
            Next

            ' This is plain string joining, so the mapped folder path must end with a separator or
            ' the file lands beside the folder.
            strNewPath = strPDFpath + strReport + ".pdf"
            FileInfopdf = New FileInfo(strNewPath)
            Dim PDFsettings As NameValueCollection = New NameValueCollection
            Dim pdfrenderer As DataDynamics.Reports.Rendering.Pdf.PdfRenderingExtension
            Dim Filestream As DataDynamics.Reports.Rendering.IO.FileStreamProvider
            PDFsettings.Add("hideToolbar", "True")
            PDFsettings.Add("hideMenubar", "True")
            PDFsettings.Add("hideWindowUI", "True")
            pdfrenderer = New DataDynamics.Reports.Rendering.Pdf.PdfRenderingExtension
            ' The provider gets the folder and the base name without extension, and the renderer
            ' chooses the file names it writes.
            Filestream = New DataDynamics.Reports.Rendering.IO.FileStreamProvider(FileInfopdf.Directory, Path.GetFileNameWithoutExtension(FileInfopdf.Name))
            Runtime.Render(pdfrenderer, Filestream, PDFsettings)


            Dim printerrenderer As New DataDynamics.Reports.Rendering.Graphics.PrintDocumentRenderingExtension
            Dim printersettings As System.Collections.Specialized.NameValueCollection = printerrenderer.GetSupportedSettings.GetSettings()
            ' The same runtime is rendered a second time, through the print-document extension
            ' with its default settings and the same file provider.
            Runtime.Render(printerrenderer, Filestream, printersettings)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub gvCourse_RowDataBound(sender As Object, e As GridViewRowEventArgs) Handles gvCourse.RowDataBound
        Dim studentCourseId As Integer = 0
        If e.Row.RowType = DataControlRowType.DataRow Then

            ' Only rows whose hidCourse value is "p", in any case, show the PDF button and read
            ' their id; all other rows leave studentCourseId at 0.
            If CType(e.Row.FindControl("hidCourse"), HiddenField).Value.ToLower = "p" Then
                CType(e.Row.FindControl("imgBtnPdf"), ImageButton).Visible = True
                studentCourseId = CInt(CType(e.Row.FindControl("hidStuCourseID"), HiddenField).Value)

            Else
                CType(e.Row.FindControl("imgBtnPdf"), ImageButton).Visible = False

            End If
            ' A Diploma_Cert of "D" wires the button to the client function fnPDFD and any other
            ' value to fnPDF; hidden buttons still get the handler, with id 0.
            If DataBinder.Eval(e.Row.DataItem, "Diploma_Cert").ToString = "D" Then
                CType(e.Row.FindControl("imgBtnPdf"), ImageButton).Attributes.Add("OnClick", "javascript:return fnPDFD(" & studentCourseId.ToString() & ");")
            Else
                CType(e.Row.FindControl("imgBtnPdf"), ImageButton).Attributes.Add("OnClick", "javascript:return fnPDF(" & studentCourseId.ToString() & ");")
            End If

            Dim txt As String = DataBinder.Eval(e.Row.DataItem, "INVOICE_MST_ID").ToString()
        End If
    End Sub

    Private Sub HidBtnViewPDF_Click(sender As Object, e As EventArgs) Handles HidBtnViewPDF.Click
        ' The id comes from the hidCoursePDF field, and CInt throws if that field is empty or
        ' non-numeric.
        fnPDF(CInt(hidCoursePDF.Value))
    End Sub
End Class
