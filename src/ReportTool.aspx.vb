' Code-behind page class whose only member is a Load handler with an empty body.
Imports SYTANIX_Bind_Com
Imports System.Web.Security.AntiXSS
Imports System.Web.Security
Imports CALRIVEX.SYTANIX_BUSINESS_LAYER
Imports System.Web.HttpServerUtility
Imports System.Web.Configuration
Imports DataDynamics.Reports
Imports DataDynamics.Reports.Rendering.Pdf
Imports DataDynamics.Reports.Web
Imports DataDynamics.Reports.DataTypes
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Telerik.Web.UI
Imports DataDynamics.Reports.Exporting
Imports DataDynamics.Reports.Rendering.Image

Partial Class _Default
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Raised on every request for this page, postbacks included, so any setup added here runs each
    ''' time unless it checks IsPostBack.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load


    End Sub

End Class
