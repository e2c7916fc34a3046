Imports System.Configuration
Imports DataDynamics.Reports
Imports DataDynamics.Reports.ReportObjectModel
Imports System.IO

Partial Public Class Report_View
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Set from the RepType query value on every load; ShowRep takes it as a parameter of the same
    ''' name, so inside ShowRep the parameter is what gets read.
    ''' </summary>
    Private strRepType As String
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        strRepType = Request.QueryString("RepType")
        If (Not IsPostBack) Then
            ' Postbacks skip ShowRep, so the report is bound to the viewer only on the first
            ' request for the page.
            ShowRep(strRepType)
        End If

    End Sub
    Private Sub ShowRep(ByVal strRepType As String)
        Dim ReportPath As String = ""
        Dim ReportFile As String = ""
        ''Certificate Report
        If (strRepType = "Certificate") Then
            ' The Id value stored here is replaced by the mapped template path two lines down;
            ' only the template path reaches the FileInfo.
            ReportPath = Request.QueryString("Id").ToString
            ReportFile = ConfigurationManager.AppSettings("CerticateReport").ToString()
            ReportPath = Server.MapPath(ReportFile)
        End If
        If (strRepType = "DCertificate") Then
            ReportPath = Request.QueryString("Id").ToString
            ReportFile = ConfigurationManager.AppSettings("DCerticateReport").ToString()
            ReportPath = Server.MapPath(ReportFile)
        End If
        If (strRepType = "Inv") Then
            ReportPath = Request.QueryString("Id").ToString
            ReportFile = ConfigurationManager.AppSettings("InvReport").ToString()
            ReportPath = Server.MapPath(ReportFile)
        End If

        ' If RepType is none of the three handled values, ReportPath is still an empty string when
        ' it reaches FileInfo.
        Dim ReportFileInfo As FileInfo
        ReportFileInfo = New FileInfo(ReportPath)

        Dim ReportDef As ReportDefinition
        ReportDef = New ReportDefinition(ReportFileInfo)
        Dim Param As ReportParameter = New ReportParameter()

        ' The connection string in the template is replaced by the sytanixCN app setting, so every
        ' report type runs against that connection through its first data source.
        ReportDef.Report.DataSources(0).ConnectionProperties.ConnectString = ConfigurationManager.AppSettings("sytanixCN").ToString()
        If (strRepType = "Certificate") Or (strRepType = "DCertificate") Then
            ' Id must convert to an integer (for example "42" sets the first query parameter to
            ' 42); CInt throws on non-numeric text.
            ReportDef.Report.DataSets(0).Query.QueryParameters(0).Value = CInt(Request.QueryString("Id"))
        End If
        If (strRepType = "Inv") Then
            ReportDef.Report.DataSets(0).Query.QueryParameters(0).Value = CInt(Request.QueryString("Id"))
        End If
        Dim runtime As ReportRuntime = New ReportRuntime(ReportDef)
        RepViewer.SetReport(runtime)



        Dim msg As String = ""
        RepViewer.SidebarVisibility = DataDynamics.Reports.Web.SidebarVisibility.SavePrinter
        runtime = Nothing
    End Sub

End Class
