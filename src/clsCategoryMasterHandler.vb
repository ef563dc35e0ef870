Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Imports System.Configuration

Imports Security.com.security.data
Imports Security.com.security.util
Imports Security.com.security.arch
Imports System.Web

''' <summary>
''' Data access for category master rows; each member opens its connection through the application
''' setting whose key name is stored in the session under "DBConnection".
''' </summary>
Public Class clsCategoryMasterHandler
    ''' <summary>
    ''' The shared constructor runs once, when the type is first used, so the methods below set the
    ''' class name again before they work.
    ''' </summary>
    Shared Sub New()
        SecurityInfo.setClsName("clsCategoryMasterHandler")
    End Sub
    ''' <summary>
    ''' Returns every column of the category table; the optional clause is appended after the FROM,
    ''' so it must be a complete tail such as a WHERE or ORDER BY.
    ''' </summary>
    Public Function listData(Optional ByVal strSrchQryClause As String="") As DataSet
        SecurityInfo.setMethodName("listData")
        SecurityInfo.setClsName("clsCategoryMasterHandler")
        Try
            Dim dsCats As DataSet
            Dim strQryList As String
            strQryList = ("select * from tbl_gen_category")
            'Search if any
            If Trim(strSrchQryClause) <> "" Then
                strQryList = strQryList + " " + strSrchQryClause
            End If              

            ' The session value names an appSettings key, and that key's value is the connection
            ' string; if the session entry is missing, calling ToString on Nothing throws, and the
            ' handler below rethrows it.
            dsCats = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strQryList)
            Return dsCats
        Catch ex As Exception
            ' The exception and a context text are passed to fccException.GetErrorMessage, then
            ' the same exception is thrown again so the caller still sees the failure.
            Dim UMEx As fccException = New fccException
            UMEx.GetErrorMessage(ex, " during listing the category codes from clsCategoryMasterHandler ")
            Throw (ex)
        End Try
    End Function
    
    ''' <summary>
    ''' Same pattern as listData, but it selects only code and description under the alias cat and
    ''' always sorts by description.
    ''' </summary>
    Public Function listDataNew(Optional ByVal strSrchQryClause As String = "") As DataSet
        SecurityInfo.setMethodName("listData")
        SecurityInfo.setClsName("clsCategoryMasterHandler")
        Try
            Dim dsCats As DataSet
            Dim strQryList As String
            ' The alias cat lets a search clause refer to columns as cat.cat_code or cat.cat_desc.
            strQryList = ("select cat_code,cat_desc from tbl_gen_category cat")
            'Search if any
            If Trim(strSrchQryClause) <> "" Then
                strQryList = strQryList + " " + strSrchQryClause
            End If
            ' The ORDER BY is appended after the caller's clause, so that clause must not carry
            ' its own ORDER BY or GROUP BY tail that conflicts with it.
            strQryList = strQryList + " order by cat_desc"

            dsCats = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strQryList)
            Return dsCats
        Catch ex As Exception
            Dim UMEx As fccException = New fccException
            UMEx.GetErrorMessage(ex, " during listing the category codes from clsCategoryMasterHandler ")
            Throw (ex)
        End Try
    End Function

    'inserting new category code
    Public Function InsertData(ByVal strCatgCode As String, ByVal strCatgDesc As String, ByVal strUserCode As String) As String
        Dim auth As AuthorizationManager = New AuthorizationManager
        Try
            ' The array holds four parameters (indexes 0 to 3); the last one receives the
            ' procedure's return code.
            Dim sqlParam(3) As SqlParameter
            sqlParam(0) = New SqlParameter("@strCatgCode", strCatgCode)
            sqlParam(1) = New SqlParameter("@strCatgDesc", strCatgDesc)
            sqlParam(2) = New SqlParameter("@strUserCode", strUserCode)
            sqlParam(3) = New SqlParameter("Return Value", SqlDbType.BigInt)
            sqlParam(3).Direction = ParameterDirection.ReturnValue
            SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Insert_tbl_gen_category", sqlParam)
            ' The return value is read only after ExecuteNonQuery has finished, when the output
            ' slot has been filled.
            Return sqlParam(3).Value.ToString

        Catch ex As Exception
            Dim UMEx As fccException = New fccException
            UMEx.GetErrorMessage(ex, " during insert new category code from clsCategoryMasterHandler ")
            Throw (ex)
        End Try
    End Function
    'updating category description
    Public Function UpdateData(ByVal strCatgCode As String, ByVal strCatgDesc As String, ByVal strUserCode As String) As String
        Try
            Dim sqlParam(3) As SqlParameter
            sqlParam(0) = New SqlParameter("@strCatgCode", strCatgCode)
            sqlParam(1) = New SqlParameter("@strCatgDesc", strCatgDesc)
            sqlParam(2) = New SqlParameter("@strUserCode", strUserCode)
            sqlParam(3) = New SqlParameter("Return Value", SqlDbType.BigInt)
            sqlParam(3).Direction = ParameterDirection.ReturnValue
            SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Update_tbl_gen_category", sqlParam)
            Return sqlParam(3).Value.ToString

        Catch ex As Exception
            Dim UMEx As fccException = New fccException
            UMEx.GetErrorMessage(ex, " during update category description from clsCategoryMasterHandler ")
            Throw (ex)
        End Try
    End Function
    'Get Category Constraints
    Public Function getCategoryConstraints(ByVal strUserType As String) As String
        Try
            Dim strCat As String
            Dim sqlParam(0) As SqlParameter
            sqlParam(0) = New SqlParameter("@strUserType", strUserType)
            strCat = ""
            Dim Ds As New DataSet
            Ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_getCategoryConstraints", sqlParam)
            If Ds.Tables(0).Rows.Count > 0 Then
                Dim i As Integer = 0
                For i = 0 To Ds.Tables(0).Rows.Count - 1
                    ' For rows A and B, this builds "A,B,", and the trailing comma is removed
                    ' below to give "A,B".
                    strCat = strCat + Ds.Tables(0).Rows(i).Item(0).ToString + ","  'For Making Filterations of Multiple User Types

                Next
            End If
            ' With zero rows the string stays empty and is returned unchanged, so Remove is never
            ' called on an empty string.
            If strCat <> "" Then
                strCat = strCat.Remove(strCat.Length - 1, 1)
            End If
            Return strCat

        Catch ex As Exception
            Dim UMEx As fccException = New fccException
            UMEx.GetErrorMessage(ex, " during update category description from clsCategoryMasterHandler ")
            Throw (ex)


        End Try
    End Function
    ''' <summary>
    ''' Turns the constraint list into quoted literals: "A,B" becomes "'A','B'", with any quotes
    ''' already inside the values removed first.
    ''' </summary>
    Public Function getCategoryConstraintsCond(ByVal strUserType As String) As String
        Try
            Dim strCat As String = ""
            ' A second instance is created only to call getCategoryConstraints; no instance state
            ' is shared between the two.
            Dim obj As clsCategoryMasterHandler = New clsCategoryMasterHandler
            Dim s As String = ""
            Dim strSplit As String()
            Dim strRetCondition As String = ""
            strCat = obj.getCategoryConstraints(strUserType)
            strCat = strCat.Replace("'", "").ToString
            ' Splitting an empty string still yields one empty element, so with no constraints the
            ' result is "''", a single empty literal, and never an empty string.
            strSplit = strCat.Split(","c)

            Dim i As Integer = 0
            For i = 0 To strSplit.Length - 1
                strRetCondition = strRetCondition & "'" & strSplit(i).ToString & "',"
            Next
            ' Every loop pass appends a trailing comma, so this removes the last one.
            If strRetCondition.Length > 0 Then
                strRetCondition = strRetCondition.Remove(strRetCondition.Length - 1, 1)
            End If

            Return strRetCondition


        Catch ex As Exception
            Dim UMEx As fccException = New fccException
            UMEx.GetErrorMessage(ex, " during update category description from clsCategoryMasterHandler ")
            Throw (ex)


        End Try
    End Function
    ''' <summary>
    ''' Deletes one category by code and returns the procedure's RETURN value as text.
    ''' </summary>
    Public Function DeleteCategoryData(ByVal strCatgCode As String) As String
        Try
            Dim sqlParam(1) As SqlParameter
            sqlParam(0) = New SqlParameter("@strCatgCode", strCatgCode)
            sqlParam(1) = New SqlParameter("Return Value", SqlDbType.BigInt)
            sqlParam(1).Direction = ParameterDirection.ReturnValue
            SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Delete_tbl_gen_category", sqlParam)
            Return sqlParam(1).Value.ToString
        Catch ex As Exception
            Dim UMEx As fccException = New fccException
            UMEx.GetErrorMessage(ex, " during delete category from clsCategoryMasterHandler ")
            Throw (ex)
        End Try
    End Function
End Class

''' <summary>
''' Handler for ESD and service tool master rows; rows are identified by the pair of tool number and
''' tool type.
''' </summary>
Public Class clsEsdToolsMasterHandler
    Shared Sub New()
        SecurityInfo.setClsName("clsEsdToolsMasterHandler")
    End Sub
    ''' <summary>
    ''' The row count from ExecuteNonQuery is converted to Boolean on return, so any nonzero count
    ''' gives True and zero gives False.
    ''' </summary>
    Public Function InsertData(ByVal objDClass As clsEsdToolsMaster) As Boolean
        Dim RowsAffected As Integer
        Dim sqlParam(10) As SqlParameter
        sqlParam(0) = New SqlParameter("@esd_tool_no", objDClass.esd_tool_no)
        sqlParam(1) = New SqlParameter("@tool_type", objDClass.tool_type)
        sqlParam(2) = New SqlParameter("@esd_tool_desc", objDClass.esd_tool_desc)
        sqlParam(3) = New SqlParameter("@model", objDClass.model)
        sqlParam(4) = New SqlParameter("@info_product", objDClass.info_product)
        sqlParam(5) = New SqlParameter("@remarks", objDClass.remarks)
        sqlParam(6) = New SqlParameter("@total_qty", objDClass.total_qty)
        sqlParam(7) = New SqlParameter("@created_by", objDClass.created_by)
        sqlParam(8) = New SqlParameter("@created_dt", objDClass.created_dt)
        sqlParam(9) = New SqlParameter("@upd_by", objDClass.upd_by)
        sqlParam(10) = New SqlParameter("@upd_dt", objDClass.upd_dt)
        RowsAffected = SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Insert_tbl_mst_esd_tools", sqlParam)
        Return RowsAffected
    End Function
    ''' <summary>
    ''' Unlike InsertData, this sends no created_by or created_dt, so the update procedure receives
    ''' only the update audit fields.
    ''' </summary>
    Public Function UpdateData(ByVal objDClass As clsEsdToolsMaster) As Boolean
        Dim auth As AuthorizationManager = New AuthorizationManager
        Dim RowsAffected As Integer
        Dim sqlParam(8) As SqlParameter
        sqlParam(0) = New SqlParameter("@esd_tool_no", objDClass.esd_tool_no)
        sqlParam(1) = New SqlParameter("@tool_type", objDClass.tool_type)
        sqlParam(2) = New SqlParameter("@esd_tool_desc", objDClass.esd_tool_desc)
        sqlParam(3) = New SqlParameter("@model", objDClass.model)
        sqlParam(4) = New SqlParameter("@info_product", objDClass.info_product)
        sqlParam(5) = New SqlParameter("@remarks", objDClass.remarks)
        sqlParam(6) = New SqlParameter("@total_qty", objDClass.total_qty)
        sqlParam(7) = New SqlParameter("@upd_by", objDClass.upd_by)
        sqlParam(8) = New SqlParameter("@upd_dt", objDClass.upd_dt)
        RowsAffected = SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Update_tbl_mst_esd_tools", sqlParam)
        Return RowsAffected
    End Function

    ''' <summary>
    ''' Only the key pair is sent; the same Boolean conversion of the row count applies.
    ''' </summary>
    Public Function DeleteData(ByVal objDClass As clsEsdToolsMaster) As Boolean
        Dim auth As AuthorizationManager = New AuthorizationManager
        Dim RowsAffected As Integer
        Dim sqlParam(1) As SqlParameter
        sqlParam(0) = New SqlParameter("@esd_tool_no", objDClass.esd_tool_no)
        sqlParam(1) = New SqlParameter("@tool_type", objDClass.tool_type)
        RowsAffected = SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Delete_tbl_mst_esd_tools", sqlParam)
        Return RowsAffected
    End Function

    ''' <summary>
    ''' Fills the passed object in place from the row matching its tool number and type, and returns
    ''' True when at least one row was read.
    ''' </summary>
    Public Function LoadData(ByRef objClassData As clsEsdToolsMaster) As Boolean
        Dim esd_tool_no As String = objClassData.esd_tool_no
        Dim tool_type As String = objClassData.tool_type
        Dim sQry As String
        Dim sqlParam(0) As SqlParameter
        Dim MDRReturn As SqlDataReader

        SecurityInfo.setMethodName("LoadData")
        SecurityInfo.setClsName("clsModelMasterHandler")

        ' Single quotes in both key values are doubled so they stay inside the SQL string
        ' literals; the finished SELECT text is handed to sp_ResSelect as its @strSQL parameter.
        sQry = "SELECT esd_tool_no,tool_type,esd_tool_desc,model,info_product,remarks,total_qty,alloc_qty,created_by,created_dt,upd_by,upd_dt FROM tbl_mst_esd_tools WHERE esd_tool_no = '" & Replace(esd_tool_no, "'", "''") & "' and tool_type = '" & Replace(tool_type, "'", "''") & "'"
        sqlParam(0) = New SqlParameter("@strSQL", sQry)
        MDRReturn = SqlHelper.ExecuteReader(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "sp_ResSelect", sqlParam)
        Dim blnFound As Boolean = False
        Try
        ' If more than one row matches, each row overwrites the fields, so the last row read wins.
        Do While MDRReturn.Read
            blnFound = True
            objClassData.esd_tool_no = MDRReturn("esd_tool_no")
            objClassData.tool_type = MDRReturn("tool_type")
            objClassData.esd_tool_desc = MDRReturn("esd_tool_desc")
            ' Nullable text columns fall back to an empty string and the quantity columns to 0, so
            ' the object never holds DBNull.
            If Not IsDBNull(MDRReturn("model")) Then
                objClassData.model = MDRReturn("model")
            Else
                objClassData.model = ""
            End If

            If Not IsDBNull(MDRReturn("info_product")) Then
                objClassData.info_product = MDRReturn("info_product")
            Else
                objClassData.info_product = ""
            End If

            If Not IsDBNull(MDRReturn("remarks")) Then
                objClassData.remarks = MDRReturn("remarks")
            Else
                objClassData.remarks = ""
            End If

            If Not IsDBNull(MDRReturn("total_qty")) Then
                objClassData.total_qty = MDRReturn("total_qty")
            Else
                objClassData.total_qty = 0
            End If

            If Not IsDBNull(MDRReturn("alloc_qty")) Then
                objClassData.alloc_qty = MDRReturn("alloc_qty")
            Else
                objClassData.alloc_qty = 0
            End If

            ' These four audit columns are assigned without a DBNull check, so they must hold
            ' values in the row or the assignment fails.
            objClassData.created_by = MDRReturn("created_by")
            objClassData.created_dt = MDRReturn("created_dt")
            objClassData.upd_by = MDRReturn("upd_by")
            objClassData.upd_dt = MDRReturn("upd_dt")

        Loop
        Finally
            ' The Finally block closes the reader even when a field assignment above throws.
            MDRReturn.Close()
        End Try
        Return blnFound
    End Function
    ''' <summary>
    ''' strFilter is appended directly after the table name, so it must be empty or a complete tail
    ''' starting with WHERE or ORDER BY.
    ''' </summary>
    Public Function listData(ByVal strFilter As String) As DataSet
        SecurityInfo.setMethodName("listData")
        SecurityInfo.setClsName("clsModelMasterHandler")

        Dim dsModels As DataSet
        Dim strQryList As String

        strQryList = "select * from tbl_mst_esd_tools " & strFilter

        dsModels = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strQryList)
        Return dsModels
    End Function

    ''' <summary>
    ''' Every filter is sent as a string, including the two dates, and an omitted filter is sent as
    ''' an empty string, not as NULL.
    ''' </summary>
    Public Function listESDAlloc(Optional ByVal tool_type As String = "", Optional ByVal ret_dam_flag As String = "", Optional ByVal esd_tool_no As String = "", Optional ByVal esd_tool_desc As String = "", Optional ByVal issued_to As String = "", Optional ByVal from_dt As String = "", Optional ByVal to_dt As String = "", Optional ByVal strTech As String = "") As DataSet
        Dim auth As AuthorizationManager = New AuthorizationManager
        Dim param(7) As SqlParameter
        param(0) = New SqlParameter("@tool_type", tool_type)
        param(1) = New SqlParameter("@ret_dam_flag", ret_dam_flag)
        param(2) = New SqlParameter("@esd_tool_no", esd_tool_no)
        param(3) = New SqlParameter("@esd_tool_desc", esd_tool_desc)
        param(4) = New SqlParameter("@issued_to", issued_to)
        param(5) = New SqlParameter("@from_dt", from_dt)
        param(6) = New SqlParameter("@to_dt", to_dt)
        param(7) = New SqlParameter("@strTech", strTech)
        Return SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_EsdAlloc", param)
    End Function

    ''' <summary>
    ''' strSearch is added after the FROM and before the fixed ORDER BY, so it should begin with
    ''' WHERE; a Nothing argument throws at Equals.
    ''' </summary>
    Public Function SearchData(ByVal strSearch As String) As DataSet
        SecurityInfo.setMethodName("SearchData")
        SecurityInfo.setClsName("clsEsdToolsMasterHandler")
        Try
            Dim ds As DataSet
            Dim strQyr As String
            strQyr = "SELECT esd_tool_no, tool_type, esd_tool_desc, model, info_product, remarks, total_qty, alloc_qty, damaged_qty, upd_by, upd_dt FROM tbl_mst_esd_tools "
            If Not strSearch.Equals("") Then
                strQyr += strSearch
            End If
            strQyr += " order by esd_tool_no "
            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strQyr)
            Return ds

        Catch ex As Exception
            Dim UMEx As fccException = New fccException
            UMEx.GetErrorMessage(ex, " :- Searching in Master Esd/Service Tools ")
            Throw (ex)
        End Try
    End Function

    ''' <summary>
    ''' Lists issue rows joined to their master tool on both tool number and type, keeping only
    ''' issue rows whose ret_dam_flag is an empty string.
    ''' </summary>
    Public Function ESD_Tool_RetDam(ByVal strSearch As String) As DataSet
        SecurityInfo.setMethodName("ESD_Tool_RetDam")
        SecurityInfo.setClsName("clsEsdToolsMasterHandler")
        Try
            Dim ds As DataSet
            Dim strQyr As String
            ' Nulls are replaced by empty strings, and convert style 103 formats issue_dt as
            ' dd/mm/yyyy; because a WHERE is already present, any added search text must start
            ' with AND.
            strQyr = "SELECT ESDI.line_no,ESDI.esd_tool_no, ESDT.esd_tool_desc, isnull(ESDT. model,'') as model, isnull(ESDT.info_product,'') as info_product, isnull(convert(varchar(10),ESDI.issue_dt,103),'') as issue_dt, isnull(ESDI.remarks,'') as remarks,isnull(ESDI.ret_dam_flag,'') as ret_dam_flag FROM tbl_mst_esd_tools ESDT, tbl_mst_esd_issue ESDI where ESDI.esd_tool_no = ESDT.esd_tool_no and ESDI.tool_type = ESDT.tool_type and ESDI.ret_dam_flag=''   "
            If Not strSearch.Equals("") Then
                strQyr += strSearch
            End If
            ' The ORDER BY comes after the caller's text, so that text must not end the statement
            ' itself.
            strQyr += " order by ESDI.line_no "
            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strQyr)
            Return ds

        Catch ex As Exception
            Dim UMEx As fccException = New fccException
            UMEx.GetErrorMessage(ex, " :- Searching in Master Esd/Service Tools ")
            Throw (ex)
        End Try
    End Function
End Class

Public Class clsEsdToolsTransHandler
    Shared Sub New()
        SecurityInfo.setClsName("clsEsdToolsTransHandler")
    End Sub
    ' validate esd/Tool issue data from preview, returns *no for not item code and tool type combination is not found in mst_esd_tools table, Only for esd tools *error= if another technician has this tool, *qty= if enough quantity of tools is not available
    Public Function ValidateEsdToolData(ByVal strItemCodes As String, ByVal strToolType As String) As String
        Try
            Dim sqlParam(2) As SqlParameter
            sqlParam(0) = New SqlParameter("@strItemCodes", strItemCodes)
            sqlParam(1) = New SqlParameter("@strToolType", strToolType)
            ' The result comes back through a VarChar(6000) output parameter, so it can hold at
            ' most 6000 characters.
            sqlParam(2) = New SqlParameter("@strItemCodesResult", SqlDbType.VarChar, 6000)
            sqlParam(2).Direction = ParameterDirection.Output
            SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Validate_esdtool_issue_data", sqlParam)
            Return sqlParam(2).Value.ToString
        Catch ex As Exception
            Dim UMEx As fccException = New fccException
            UMEx.GetErrorMessage(ex, "in validation of Esd Tool Issue data from clsEsdToolsTransHandler")
            Throw (ex)
        End Try
    End Function
    'Get data to display in previuew if esd/tool issue data is validated and avaialbe for issue
    Public Function GetEsdToolIssueValidateData(ByVal strItemCodes As String) As SqlDataReader
        Try
            Dim sqlParam(0) As SqlParameter
            sqlParam(0) = New SqlParameter("@strItemCodes", strItemCodes)
            Return SqlHelper.ExecuteReader(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Get_esdtool_validate_data", sqlParam)
        Catch ex As Exception
            Dim UMEx As fccException = New fccException
            UMEx.GetErrorMessage(ex, "in getting the data for displaying preview of ESD/Tool Issue data from clsEsdToolsTransHandler")
            Throw (ex)
        End Try
    End Function
    'Inset Data
    Public Function ESDToolIssue(ByVal strItemCodes As String, ByVal strToolType As String, ByVal strTechnician As String, ByVal strLocCode As String, ByVal strUserCode As String) As String
        Try
            Dim sqlParam(5) As SqlParameter
            sqlParam(0) = New SqlParameter("@strItemCodes", strItemCodes)
            sqlParam(1) = New SqlParameter("@strToolType", strToolType)
            sqlParam(2) = New SqlParameter("@strTechnician", strTechnician)
            sqlParam(3) = New SqlParameter("@strLocCode", strLocCode)
            sqlParam(4) = New SqlParameter("@strUserCode", strUserCode)
            sqlParam(5) = New SqlParameter("@strItemCodesResult", SqlDbType.VarChar, 6000)
            sqlParam(5).Direction = ParameterDirection.Output
            SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_ESDToolIssue", sqlParam)
            Return sqlParam(5).Value.ToString
        Catch ex As Exception
            Dim UMEx As fccException = New fccException
            UMEx.GetErrorMessage(ex, "in process of Issuing Esd/Tools from clsEsdToolsTransHandler")
            Throw (ex)
        End Try
    End Function

    ''' <summary>
    ''' Passes the remarks, the tool numbers, the tool types, the selections, the type and the
    ''' updating user to spr_mst_esd_ret_dam.
    ''' </summary>
    Public Function UpdateRetDam(ByVal strRemarks As String, ByVal strToolNos As String, ByVal strToolTypes As String, ByVal strSelects As String, ByVal retdamType As String, ByVal updby As String) As Object
        Dim auth As AuthorizationManager = New AuthorizationManager
        Try
            Dim iParam(5) As SqlParameter

            iParam(0) = New SqlParameter("@strRemarks", strRemarks)
            iParam(1) = New SqlParameter("@strToolNos", strToolNos)
            iParam(2) = New SqlParameter("@strToolTypes", strToolTypes)
            iParam(3) = New SqlParameter("@strSelects", strSelects)

            iParam(4) = New SqlParameter("@retdamType", retdamType)
            iParam(5) = New SqlParameter("@updby", updby)

            ' No value is assigned to the function result, so callers always receive Nothing.
            SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_mst_esd_ret_dam", iParam)
        Catch ex As Exception
            ' Unlike the other handlers, this rethrows without calling fccException first.
            Throw ex
        End Try
    End Function

End Class
