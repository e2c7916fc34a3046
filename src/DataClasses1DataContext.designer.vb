Option Strict On
Option Explicit On

Imports System.Reflection

<Global.System.Data.Linq.Mapping.DatabaseAttribute(Name:="CALRIVEX")>  _
Partial Public Class DataClasses1DataContext
	Inherits System.Data.Linq.DataContext
	
	Private Shared mappingSource As System.Data.Linq.Mapping.MappingSource = New System.Data.Linq.Mapping.AttributeMappingSource()
	
#Region "Extensibility Method Definitions"
	Partial Private Sub OnCreated()
	End Sub
#End Region
	
    Public Sub New()
		MyBase.New(Global.System.Configuration.ConfigurationManager.ConnectionStrings("CALRIVEXConnectionString1").ConnectionString, mappingSource)
		OnCreated
	End Sub
	
	Public Sub New(ByVal connection As String)
		MyBase.New(connection, mappingSource)
		OnCreated
	End Sub
	
	Public Sub New(ByVal connection As System.Data.IDbConnection)
		MyBase.New(connection, mappingSource)
		OnCreated
	End Sub
	
	Public Sub New(ByVal connection As String, ByVal mappingSource As System.Data.Linq.Mapping.MappingSource)
		MyBase.New(connection, mappingSource)
		OnCreated
	End Sub
	
	Public Sub New(ByVal connection As System.Data.IDbConnection, ByVal mappingSource As System.Data.Linq.Mapping.MappingSource)
		MyBase.New(connection, mappingSource)
		OnCreated
	End Sub
	
	<Global.System.Data.Linq.Mapping.FunctionAttribute(Name:="dbo.CTL_CONFIG_COMMENT_INS_SP")>  _
	Public Function CTL_CONFIG_COMMENT_INS_SP(<Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="M_LOCATION_MST_ID", DbType:="Int")> ByVal m_LOCATION_MST_ID As System.Nullable(Of Integer), <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="M_COMMENT_TYPE", DbType:="Int")> ByVal m_COMMENT_TYPE As System.Nullable(Of Integer), <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="M_COMMENT_NAME", DbType:="VarChar(50)")> ByVal m_COMMENT_NAME As String, <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="M_COMMENT_DESC", DbType:="VarChar(MAX)")> ByVal m_COMMENT_DESC As String, <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="M_DEFAULT_FLAG", DbType:="VarChar(1)")> ByVal m_DEFAULT_FLAG As String, <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="M_ENTERED_BY", DbType:="VarChar(10)")> ByVal m_ENTERED_BY As String, <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="M_MODIFIED_BY", DbType:="VarChar(10)")> ByVal m_MODIFIED_BY As String, <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="M_MACHINE_NAME", DbType:="VarChar(50)")> ByVal m_MACHINE_NAME As String, <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="M_GLOBAL_FLAG", DbType:="VarChar(1)")> ByVal m_GLOBAL_FLAG As String, <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="MESSAGE", DbType:="Int")> ByRef mESSAGE As System.Nullable(Of Integer)) As Integer
		Dim result As System.Data.Linq.IExecuteResult = Me.ExecuteMethodCall(Me, CType(MethodBase.GetCurrentMethod(),MethodInfo), m_LOCATION_MST_ID, m_COMMENT_TYPE, m_COMMENT_NAME, m_COMMENT_DESC, m_DEFAULT_FLAG, m_ENTERED_BY, m_MODIFIED_BY, m_MACHINE_NAME, m_GLOBAL_FLAG, mESSAGE)
		mESSAGE = CType(result.GetParameterValue(9),System.Nullable(Of Integer))
		Return CType(result.ReturnValue,Integer)
	End Function
	
	<Global.System.Data.Linq.Mapping.FunctionAttribute(Name:="dbo.CTL_CONFIG_COMMENT_UP_SP")>  _
	Public Function CTL_CONFIG_COMMENT_UP_SP(<Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="M_CONFIG_COMMENT_ID", DbType:="Int")> ByVal m_CONFIG_COMMENT_ID As System.Nullable(Of Integer), <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="M_LOCATION_MST_ID", DbType:="Int")> ByVal m_LOCATION_MST_ID As System.Nullable(Of Integer), <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="M_COMMENT_TYPE", DbType:="Int")> ByVal m_COMMENT_TYPE As System.Nullable(Of Integer), <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="M_COMMENT_NAME", DbType:="VarChar(50)")> ByVal m_COMMENT_NAME As String, <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="M_COMMENT_DESC", DbType:="VarChar(MAX)")> ByVal m_COMMENT_DESC As String, <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="M_DEFAULT_FLAG", DbType:="VarChar(1)")> ByVal m_DEFAULT_FLAG As String, <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="M_MODIFIED_BY", DbType:="VarChar(10)")> ByVal m_MODIFIED_BY As String, <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="M_MACHINE_NAME", DbType:="VarChar(50)")> ByVal m_MACHINE_NAME As String, <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="M_GLOBAL_FLAG", DbType:="VarChar(1)")> ByVal m_GLOBAL_FLAG As String, <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="MESSAGE", DbType:="Int")> ByRef mESSAGE As System.Nullable(Of Integer)) As Integer
		Dim result As System.Data.Linq.IExecuteResult = Me.ExecuteMethodCall(Me, CType(MethodBase.GetCurrentMethod(),MethodInfo), m_CONFIG_COMMENT_ID, m_LOCATION_MST_ID, m_COMMENT_TYPE, m_COMMENT_NAME, m_COMMENT_DESC, m_DEFAULT_FLAG, m_MODIFIED_BY, m_MACHINE_NAME, m_GLOBAL_FLAG, mESSAGE)
		mESSAGE = CType(result.GetParameterValue(9),System.Nullable(Of Integer))
		Return CType(result.ReturnValue,Integer)
	End Function
	
	<Global.System.Data.Linq.Mapping.FunctionAttribute(Name:="dbo.SYTANIX_INVOICE_MST_UPD_SP")>  _
	Public Function SYTANIX_INVOICE_MST_UPD_SP(<Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="M_INVOICE_MST_ID", DbType:="Int")> ByVal m_INVOICE_MST_ID As System.Nullable(Of Integer), <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="M_SCHOOL_MST_ID", DbType:="Int")> ByVal m_SCHOOL_MST_ID As System.Nullable(Of Integer), <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="M_INVOICE_DUE_DATE", DbType:="VarChar(10)")> ByVal m_INVOICE_DUE_DATE As String, <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="M_AMOUNT", DbType:="Decimal(10,2)")> ByVal m_AMOUNT As System.Nullable(Of Decimal), <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="M_SERVICE_TAX", DbType:="Decimal(10,2)")> ByVal m_SERVICE_TAX As System.Nullable(Of Decimal), <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="M_TOTAL_AMOUNT", DbType:="Decimal(18,2)")> ByVal m_TOTAL_AMOUNT As System.Nullable(Of Decimal), <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="M_BALANCE_AMOUNT", DbType:="Int")> ByVal m_BALANCE_AMOUNT As System.Nullable(Of Integer), <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="M_MODIFIED_BY", DbType:="VarChar(20)")> ByVal m_MODIFIED_BY As String, <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="M_MACHINE_NAME", DbType:="VarChar(20)")> ByVal m_MACHINE_NAME As String, <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="M_RECORD_MODIFIED_COUNT", DbType:="Int")> ByVal m_RECORD_MODIFIED_COUNT As System.Nullable(Of Integer), <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="MESSAGE", DbType:="Int")> ByRef mESSAGE As System.Nullable(Of Integer)) As Integer
		Dim result As System.Data.Linq.IExecuteResult = Me.ExecuteMethodCall(Me, CType(MethodBase.GetCurrentMethod(),MethodInfo), m_INVOICE_MST_ID, m_SCHOOL_MST_ID, m_INVOICE_DUE_DATE, m_AMOUNT, m_SERVICE_TAX, m_TOTAL_AMOUNT, m_BALANCE_AMOUNT, m_MODIFIED_BY, m_MACHINE_NAME, m_RECORD_MODIFIED_COUNT, mESSAGE)
		mESSAGE = CType(result.GetParameterValue(10),System.Nullable(Of Integer))
		Return CType(result.ReturnValue,Integer)
	End Function
	
	<Global.System.Data.Linq.Mapping.FunctionAttribute(Name:="dbo.SYTANIX_INVOICE_DTL_DEL_SP")>  _
	Public Function SYTANIX_INVOICE_DTL_DEL_SP(<Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="M_INVOICE_DTL_ID", DbType:="Int")> ByVal m_INVOICE_DTL_ID As System.Nullable(Of Integer), <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="MESSAGE", DbType:="Int")> ByRef mESSAGE As System.Nullable(Of Integer)) As Integer
		Dim result As System.Data.Linq.IExecuteResult = Me.ExecuteMethodCall(Me, CType(MethodBase.GetCurrentMethod(),MethodInfo), m_INVOICE_DTL_ID, mESSAGE)
		mESSAGE = CType(result.GetParameterValue(1),System.Nullable(Of Integer))
		Return CType(result.ReturnValue,Integer)
	End Function
	
	<Global.System.Data.Linq.Mapping.FunctionAttribute(Name:="dbo.SYTANIX_INVOICE_MST_DEL_SP")>  _
	Public Function SYTANIX_INVOICE_MST_DEL_SP(<Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="M_INVOICE_MST_ID", DbType:="Int")> ByVal m_INVOICE_MST_ID As System.Nullable(Of Integer), <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="MESSAGE", DbType:="Int")> ByRef mESSAGE As System.Nullable(Of Integer)) As Integer
		Dim result As System.Data.Linq.IExecuteResult = Me.ExecuteMethodCall(Me, CType(MethodBase.GetCurrentMethod(),MethodInfo), m_INVOICE_MST_ID, mESSAGE)
		mESSAGE = CType(result.GetParameterValue(1),System.Nullable(Of Integer))
		Return CType(result.ReturnValue,Integer)
	End Function
	
	<Global.System.Data.Linq.Mapping.FunctionAttribute(Name:="dbo.SYTANIX_INVOICE_MST_INS_SP")>  _
	Public Function SYTANIX_INVOICE_MST_INS_SP(<Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="M_SCHOOL_MST_ID", DbType:="Int")> ByVal m_SCHOOL_MST_ID As System.Nullable(Of Integer), <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="M_INVOICE_DATE", DbType:="VarChar(10)")> ByVal m_INVOICE_DATE As String, <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="M_INVOICE_DUE_DATE", DbType:="VarChar(10)")> ByVal m_INVOICE_DUE_DATE As String, <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="M_STUDENT_ID", DbType:="Int")> ByVal m_STUDENT_ID As System.Nullable(Of Integer), <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="M_STUDENT_COURSE_ID", DbType:="Int")> ByVal m_STUDENT_COURSE_ID As System.Nullable(Of Integer), <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="M_CURRENCY_ID", DbType:="Int")> ByVal m_CURRENCY_ID As System.Nullable(Of Integer), <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="M_AMOUNT", DbType:="Decimal(18,2)")> ByVal m_AMOUNT As System.Nullable(Of Decimal), <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="M_SERVICE_TAX", DbType:="Decimal(10,2)")> ByVal m_SERVICE_TAX As System.Nullable(Of Decimal), <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="M_TOTAL_AMOUNT", DbType:="Decimal(18,2)")> ByVal m_TOTAL_AMOUNT As System.Nullable(Of Decimal), <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="M_PAID_FLAG", DbType:="VarChar(1)")> ByVal m_PAID_FLAG As String, <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="M_BALANCE_AMOUNT", DbType:="Decimal(18,2)")> ByVal m_BALANCE_AMOUNT As System.Nullable(Of Decimal), <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="M_ENTERED_BY", DbType:="VarChar(20)")> ByVal m_ENTERED_BY As String, <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="M_MODIFIED_BY", DbType:="VarChar(20)")> ByVal m_MODIFIED_BY As String, <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="M_MACHINE_NAME", DbType:="VarChar(20)")> ByVal m_MACHINE_NAME As String, <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="M_RECORD_MODIFIED_COUNT", DbType:="Int")> ByVal m_RECORD_MODIFIED_COUNT As System.Nullable(Of Integer), <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="M_INVOICE_TYPE", DbType:="Int")> ByVal m_INVOICE_TYPE As System.Nullable(Of Integer), <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="MESSAGE", DbType:="Int")> ByRef mESSAGE As System.Nullable(Of Integer)) As Integer
		Dim result As System.Data.Linq.IExecuteResult = Me.ExecuteMethodCall(Me, CType(MethodBase.GetCurrentMethod(),MethodInfo), m_SCHOOL_MST_ID, m_INVOICE_DATE, m_INVOICE_DUE_DATE, m_STUDENT_ID, m_STUDENT_COURSE_ID, m_CURRENCY_ID, m_AMOUNT, m_SERVICE_TAX, m_TOTAL_AMOUNT, m_PAID_FLAG, m_BALANCE_AMOUNT, m_ENTERED_BY, m_MODIFIED_BY, m_MACHINE_NAME, m_RECORD_MODIFIED_COUNT, m_INVOICE_TYPE, mESSAGE)
		mESSAGE = CType(result.GetParameterValue(16),System.Nullable(Of Integer))
		Return CType(result.ReturnValue,Integer)
	End Function
	
	<Global.System.Data.Linq.Mapping.FunctionAttribute(Name:="dbo.SYTANIX_INVOICE_DTL_UPD_SP")>  _
	Public Function SYTANIX_INVOICE_DTL_UPD_SP(<Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="M_INVOICE_DTL_ID", DbType:="Int")> ByVal m_INVOICE_DTL_ID As System.Nullable(Of Integer), <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="M_DESCRIPTION", DbType:="NVarChar(100)")> ByVal m_DESCRIPTION As String, <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="M_VALUE", DbType:="Decimal(18,2)")> ByVal m_VALUE As System.Nullable(Of Decimal), <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="MESSAGE", DbType:="Int")> ByRef mESSAGE As System.Nullable(Of Integer)) As Integer
		Dim result As System.Data.Linq.IExecuteResult = Me.ExecuteMethodCall(Me, CType(MethodBase.GetCurrentMethod(),MethodInfo), m_INVOICE_DTL_ID, m_DESCRIPTION, m_VALUE, mESSAGE)
		mESSAGE = CType(result.GetParameterValue(3),System.Nullable(Of Integer))
		Return CType(result.ReturnValue,Integer)
	End Function
	
	<Global.System.Data.Linq.Mapping.FunctionAttribute(Name:="dbo.SYTANIX_INVOICE_DTL_INS_SP")>  _
	Public Function SYTANIX_INVOICE_DTL_INS_SP(<Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="M_INVOICE_MST_ID", DbType:="Int")> ByVal m_INVOICE_MST_ID As System.Nullable(Of Integer), <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="M_DESCRIPTION", DbType:="NVarChar(100)")> ByVal m_DESCRIPTION As String, <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="M_VALUE", DbType:="Decimal(18,2)")> ByVal m_VALUE As System.Nullable(Of Decimal), <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="M_ENTERED_BY", DbType:="VarChar(20)")> ByVal m_ENTERED_BY As String, <Global.System.Data.Linq.Mapping.ParameterAttribute(Name:="MESSAGE", DbType:="Int")> ByRef mESSAGE As System.Nullable(Of Integer)) As Integer
		Dim result As System.Data.Linq.IExecuteResult = Me.ExecuteMethodCall(Me, CType(MethodBase.GetCurrentMethod(),MethodInfo), m_INVOICE_MST_ID, m_DESCRIPTION, m_VALUE, m_ENTERED_BY, mESSAGE)
		mESSAGE = CType(result.GetParameterValue(4),System.Nullable(Of Integer))
		Return CType(result.ReturnValue,Integer)
	End Function
End Class
