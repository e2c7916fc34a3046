' Serves autocomplete suggestions to browser script. Each web method takes the typed prefixText,
' runs one SQL lookup, and turns every returned row into an AjaxControlToolkit autocomplete item
' that pairs display text with a key value. Three methods build their own SqlConnection from the
' sytanixCN app setting and run inline parameterized queries. The others pass a stored procedure
' name and a parameter array to SQLHelper.ExecuteDataReader, then read COL2 as the text and COL1
' as the value. The methods share no state, so they can be called in any order.
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Configuration
Imports System.Web.Script.Services
Imports AjaxControlToolkit


''' <summary>
''' ScriptService lets ASP.NET AJAX client script call these WebMethods and receive the returned
''' lists as JSON.
''' </summary>
<System.Web.Script.Services.ScriptService()> _
<System.Web.Services.WebService(Namespace:="http://microsoft.com/webservices/")> _
<System.Web.Services.WebServiceBinding(ConformsTo:=WsiProfiles.BasicProfile1_1)> _
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<ToolboxItem(False)> _
Public Class Auto_Fill_Search
    Inherits System.Web.Services.WebService

    <WebMethod()> _
    <ScriptMethod()> _
    Public Function SearchCustomers(ByVal prefixText As String) As List(Of String)
        Dim con As New SqlConnection()
        ' If the sytanixCN appSettings key is missing, Item returns Nothing and ToString throws a
        ' NullReferenceException.
        con.ConnectionString = ConfigurationManager.AppSettings.Item("sytanixCN").ToString()
        Dim cmd As New SqlCommand()
        ' The name match is a contains test, but the id match is a prefix test. For example, "an"
        ' finds "Joan Smith" by name and id "AN01", but not id "XAN1". The displayed text is "Joan
        ' Smith S001". With no ORDER BY, the server decides which 20 rows come back.
        cmd.CommandText = "select top 20 Student_Mst_Id, (First_Name + ' ' + Last_Name) + ' '+ Student_Id as FullName from COM_STUDENT_MST_T where First_Name + ' ' + Last_Name like '%'+@SearchText + '%'  or Student_Id like  @SearchText + '%'"
        ' The text goes in as a parameter, not spliced into the SQL. Any % or _ the user types
        ' still acts as a LIKE wildcard.
        cmd.Parameters.AddWithValue("@SearchText", prefixText)
        cmd.Connection = con
        con.Open()
        Dim customers As New List(Of String)()
        Try
            Dim sdr As SqlDataReader = cmd.ExecuteReader()
            While sdr.Read()
                ' CreateAutoCompleteItem packs the text and the value into one string. The
                ' extender shows the text and keeps Student_Mst_Id as the selected value.
                customers.Add(AutoCompleteExtender.CreateAutoCompleteItem(sdr("FullName").ToString(), sdr("Student_Mst_Id").ToString()))
            End While
        Finally
            ' Finally closes the connection even when reading throws, and the exception still
            ' reaches the caller.
            con.Close()
        End Try
        Return customers
    End Function

    <WebMethod()>
    <ScriptMethod()>
    Public Function SearchStudents(ByVal prefixText As String) As List(Of String)
        Dim con As New SqlConnection()
        con.ConnectionString = ConfigurationManager.AppSettings.Item("sytanixCN").ToString()
        Dim cmd As New SqlCommand()
        ' This query matches only on first and last name, with no student id in the text or the
        ' filter.
        cmd.CommandText = "select top 20 Student_Mst_Id, (First_Name + ' ' + Last_Name) as FullName from COM_STUDENT_MST_T where First_Name + ' ' + Last_Name like '%'+@SearchText + '%'"
        cmd.Parameters.AddWithValue("@SearchText", prefixText)
        cmd.Connection = con
        con.Open()
        Dim customers As New List(Of String)()
        Try
            Dim sdr As SqlDataReader = cmd.ExecuteReader()
            While sdr.Read()
                customers.Add(AutoCompleteExtender.CreateAutoCompleteItem(sdr("FullName").ToString(), sdr("Student_Mst_Id").ToString()))
            End While
        Finally
            con.Close()
        End Try
        Return customers
    End Function

    <WebMethod()> _
    <ScriptMethod()> _
    Public Function getDiamond_Shapes(ByVal prefixText As String) As List(Of String)
        Dim dr As SqlClient.SqlDataReader = Nothing
        Try

            ' VB array bounds give the upper index, so param(1) holds two parameters.
            Dim param(1) As IDbDataParameter
            param(0) = New SqlClient.SqlParameter("@LOOKUP_ID", 14)
            param(1) = New SqlClient.SqlParameter("@SHAPENAME", prefixText)

            ' The lookup id 14 and the typed text are sent to the stored procedure as @LOOKUP_ID
            ' and @SHAPENAME.
            dr = SQLHelper.ExecuteDataReader(Data.CommandType.StoredProcedure, "COM_LOOKUP_MST_DIAM_SHP_T", param)

            Dim customers As New List(Of String)()

            While (dr.Read)
                ' COL2 becomes the visible suggestion and COL1 the value returned on selection.
                customers.Add(AutoCompleteExtender.CreateAutoCompleteItem(dr.Item("COL2").ToString(), dr.Item("COL1").ToString()))
            End While
            dr.Close()
            Return customers
        Catch ex As Exception
            ' dr is still Nothing if ExecuteDataReader itself threw, hence the check. Returning
            ' Nothing gives the client null rather than an empty list.
            If dr IsNot Nothing Then dr.Close()
            Return Nothing
        End Try

    End Function

    <WebMethod()> _
   <ScriptMethod()> _
    Public Function Get_ColorStone_Species(ByVal prefixText As String) As List(Of String)
        Dim dr As SqlClient.SqlDataReader = Nothing
        Try

            Dim param(1) As IDbDataParameter
            ' This follows the same pattern as getDiamond_Shapes, with lookup id 20 and its own
            ' procedure. The parameter is still named @SHAPENAME.
            param(0) = New SqlClient.SqlParameter("@LOOKUP_ID", 20)
            param(1) = New SqlClient.SqlParameter("@SHAPENAME", prefixText)

            dr = SQLHelper.ExecuteDataReader(Data.CommandType.StoredProcedure, "COM_LOOKUP_MST_COLOR_STONE_SPECIES_T", param)

            Dim customers As New List(Of String)()

            While (dr.Read)
                customers.Add(AutoCompleteExtender.CreateAutoCompleteItem(dr.Item("COL2").ToString(), dr.Item("COL1").ToString()))
            End While
            dr.Close()
            Return customers
        Catch ex As Exception
            If dr IsNot Nothing Then dr.Close()
            Return Nothing
        End Try

    End Function

    <WebMethod()> _
   <ScriptMethod()> _
    Public Function Get_ColorStone_Variety(ByVal prefixText As String) As List(Of String)
        Dim dr As SqlClient.SqlDataReader = Nothing
        Try

            Dim param(1) As IDbDataParameter
            ' This uses lookup id 21 against the variety procedure; otherwise it is identical to
            ' Get_ColorStone_Species.
            param(0) = New SqlClient.SqlParameter("@LOOKUP_ID", 21)
            param(1) = New SqlClient.SqlParameter("@SHAPENAME", prefixText)

            dr = SQLHelper.ExecuteDataReader(Data.CommandType.StoredProcedure, "COM_LOOKUP_MST_COLOR_STONE_VARIETY_T", param)

            Dim customers As New List(Of String)()

            While (dr.Read)
                customers.Add(AutoCompleteExtender.CreateAutoCompleteItem(dr.Item("COL2").ToString(), dr.Item("COL1").ToString()))
            End While
            dr.Close()
            Return customers
        Catch ex As Exception
            If dr IsNot Nothing Then dr.Close()
            Return Nothing
        End Try

    End Function

    <WebMethod()> _
  <ScriptMethod()> _
    Public Function Get_ColorStone_ColorQuality(ByVal prefixText As String) As List(Of String)
        Dim dr As SqlClient.SqlDataReader = Nothing
        Try
            Dim param(1) As IDbDataParameter
            ' This uses lookup id 17 against the color-quality procedure, with the same COL2/COL1
            ' mapping.
            param(0) = New SqlClient.SqlParameter("@LOOKUP_ID", 17)
            param(1) = New SqlClient.SqlParameter("@SHAPENAME", prefixText)

            dr = SQLHelper.ExecuteDataReader(Data.CommandType.StoredProcedure, "COM_LOOKUP_MST_COLOR_STONE_COLORQUALITY_T", param)


            Dim customers As New List(Of String)()

            While (dr.Read)
                customers.Add(AutoCompleteExtender.CreateAutoCompleteItem(dr.Item("COL2").ToString(), dr.Item("COL1").ToString()))
            End While
            dr.Close()
            Return customers
        Catch ex As Exception
            If dr IsNot Nothing Then dr.Close()
            Return Nothing
        End Try

    End Function


    <WebMethod()> _
   <ScriptMethod()> _
    Public Function getDiamond_Jobs(ByVal prefixText As String) As List(Of String)
        Dim dr As SqlClient.SqlDataReader = Nothing
        Try

            ' param(2) holds three parameters. This procedure takes differently named inputs:
            ' @lookupId, @locationid and @lookupvalue.
            Dim param(2) As IDbDataParameter
            param(0) = New SqlClient.SqlParameter("@lookupId", 29)
            ' The location id is fixed at 3, so every caller gets results for that one location.
            param(1) = New SqlClient.SqlParameter("@locationid", 3)
            param(2) = New SqlClient.SqlParameter("@lookupvalue", prefixText)

            dr = SQLHelper.ExecuteDataReader(Data.CommandType.StoredProcedure, "COM_LVALUES_GET_SP", param)

            Dim customers As New List(Of String)()

            While (dr.Read)
                customers.Add(AutoCompleteExtender.CreateAutoCompleteItem(dr.Item("COL2").ToString(), dr.Item("COL1").ToString()))
            End While
            dr.Close()
            Return customers
        Catch ex As Exception
            If dr IsNot Nothing Then dr.Close()
            Return Nothing
        End Try

    End Function

    <WebMethod()> _
      <ScriptMethod()> _
    Public Function SearchEmployee(ByVal prefixText As String) As List(Of String)
        Dim con As New SqlConnection()
        con.ConnectionString = ConfigurationManager.AppSettings.Item("sytanixCN").ToString()
        Dim cmd As New SqlCommand()
        ' Employees already linked to a row in SEC_USER_MST_T are left out. isnull(Employee_Id,0)
        ' keeps NULLs out of the NOT IN list; one NULL there would make NOT IN unknown for every
        ' row and return nothing. As a side effect, an employee whose Employee_Mst_Id is 0 is
        ' excluded whenever any user row has a null Employee_Id.
        cmd.CommandText = "SELECT top 20 First_Name + ' ' +  Last_Name as Employee_Name,Employee_Mst_Id FROM COM_EMPLOYEE_MST_T where (First_Name + ' ' + Last_Name) like '%' + @SearchText + '%' and Employee_Mst_Id not in (select isnull(Employee_Id,0) from SEC_USER_MST_T)"
        cmd.Parameters.AddWithValue("@SearchText", prefixText)
        cmd.Connection = con
        con.Open()
        Dim customers As New List(Of String)()
        Try
            Dim sdr As SqlDataReader = cmd.ExecuteReader()
            While sdr.Read()
                ' The visible text is the employee's full name and the value is Employee_Mst_Id.
                customers.Add(AutoCompleteExtender.CreateAutoCompleteItem(sdr("Employee_Name").ToString(), sdr("Employee_Mst_Id").ToString()))
            End While
        Finally
            con.Close()
        End Try
        Return customers
    End Function


    <WebMethod()> _
  <ScriptMethod()> _
    Public Function Get_Dia_Shapes(ByVal prefixText As String) As List(Of String)
        Dim dr As SqlClient.SqlDataReader = Nothing
        Try

            Dim param(1) As IDbDataParameter
            param(0) = New SqlClient.SqlParameter("@LOOKUP_ID", 14)
            param(1) = New SqlClient.SqlParameter("@SHAPENAME", prefixText)

            ' This passes the same lookup id 14 as getDiamond_Shapes but calls the grading
            ' procedure, so the two shape lists can differ.
            dr = SQLHelper.ExecuteDataReader(Data.CommandType.StoredProcedure, "COM_LOOKUP_MST_DIAM_SHP_T_FOR_GRADING", param)

            Dim customers As New List(Of String)()

            While (dr.Read)
                customers.Add(AutoCompleteExtender.CreateAutoCompleteItem(dr.Item("COL2").ToString(), dr.Item("COL1").ToString()))
            End While
            dr.Close()
            Return customers
        Catch ex As Exception
            If dr IsNot Nothing Then dr.Close()
            Return Nothing
        End Try

    End Function

End Class
