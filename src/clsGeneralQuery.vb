' Builds SQL text that checks or lists the pages, functions, report menu entries, roles and groups
' for a user code. Each method passes that text through SqlHelper to the stored procedure
' sp_ResSelect as its only parameter, @strSQl. Each user value goes into a quoted literal after
' its single quotes are doubled. AuthenticateUser connects with SqlHelper.m_CONNECTIONSTRING. The
' other methods use the session entry DBConnection as an appSettings key and pass that setting's
' value as the connection string, so they need a live HttpContext with that entry set.
Imports System.Data.SqlClient
Imports RenleTec.clsCommonFunctions
Imports System.Configuration
Imports System.Web

Public Class clsGeneralQuery
    Public Function AuthenticateUser(ByVal sEmpCode As String, ByVal sPageURL As String) As Object

        Dim lrsReportData As Object, arParams(0) As SqlParameter, sSQL As String
        ' The statement is an IF on the page URL. It selects 'True' when the URL is the Link_URL
        ' of an active feature granted to the employee, either directly or through any of the
        ' employee's groups, or is any Link_URL in tbl_General_Files. Otherwise it selects
        ' 'False'. Doubling quotes turns a value a'b into the literal 'a''b'.
        sSQL = "IF '" & Replace(sPageURL, "'", "''") & "' IN( "
        sSQL = sSQL & " SELECT Link_URL FROM tbl_Feature_Master WHERE Status=1 AND Feature_ID IN"
        sSQL = sSQL & " ( SELECT Feature_ID FROM tbl_User_Feature WHERE Active_YN=1 AND EMP_Code='" & Replace(sEmpCode, "'", "''") & "' UNION  "
        sSQL = sSQL & " SELECT DISTINCT Feature_ID FROM tbl_Group_Feature WHERE Active_YN=1 AND Group_ID IN "
        sSQL = sSQL & " (SELECT Group_ID FROM tbl_User_Group WHERE EMP_Code='" & Replace(sEmpCode, "'", "''") & "')) "
        ' This UNION sits outside the Feature_ID subquery, so a general file matches whatever the
        ' feature status or the employee's grants.
        sSQL = sSQL & " UNION SELECT Link_URL FROM tbl_General_Files) "
        sSQL = sSQL & " SELECT 'True' as Result "
        sSQL = sSQL & " ELSE"
        sSQL = sSQL & " SELECT 'False' as Result"

        arParams(0) = New SqlParameter("@strSQl", sSQL)
        ' ExecuteScalar hands back the Result text 'True' or 'False' as an Object, not a Boolean,
        ' so callers compare strings.
        lrsReportData = SqlHelper.ExecuteScalar(SqlHelper.m_CONNECTIONSTRING, CommandType.StoredProcedure, "sp_ResSelect", arParams)
        Return lrsReportData
    End Function

    Public Function ListFunctionalityforUser(ByVal sUserCode As String) As DataSet

        Dim lrsReportData As DataSet, arParams(0) As SqlParameter, sSQL As String
        sSQL = " SELECT  RF.fn_id, FUNC.fn_name, FUNC.fn_path, FUNC.module_id, FUNC.menu_id, FUNC.order_id  "
        sSQL = sSQL & " FROM tbl_umt_user_role UR, tbl_umt_role_functionality RF, tbl_umt_functionality FUNC "
        sSQL = sSQL & " WHERE FUNC.fn_id=RF.fn_id AND RF.role_id=UR.role_id AND UR.user_code='" & Replace(sUserCode, "'", "''") & "'"
        ' Grouping on every selected column removes duplicate rows when several of the user's
        ' roles grant the same function. The ordering is by module, then menu, then order_id, with
        ' the name breaking ties.
        sSQL = sSQL & " GROUP BY  RF.fn_id, FUNC.fn_name, FUNC.fn_path, FUNC.module_id, FUNC.menu_id, FUNC.order_id"
        sSQL = sSQL & " order by func.module_id,func.menu_id,func.order_id , FUNC.fn_name "
        arParams(0) = New SqlParameter("@strSQl", sSQL)

        ' If the session has no DBConnection entry, ToString on Nothing throws
        ' NullReferenceException here.
        lrsReportData = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "sp_ResSelect", arParams)
        Return lrsReportData
    End Function
    Public Function ListReportMenu(ByVal sUserCode As String) As DataSet
        Try
            Dim lrsReportData As DataSet, arParams(0) As SqlParameter, sSQL As String
            sSQL = " SELECT DISTINCT FUNC.fn_name, FUNC.fn_path, FUNC.order_id "
            sSQL = sSQL & " FROM tbl_umt_user_role UR, tbl_umt_role_functionality RF, tbl_umt_functionality FUNC "
            ' Lists only functions with menu_id 20 and module_id 3, leaving out fn_id '103'.
            ' DISTINCT collapses a function reached through several roles.
            sSQL = sSQL & " WHERE FUNC.fn_id=RF.fn_id AND RF.role_id=UR.role_id AND FUNC.fn_id<>'103' AND UR.user_code='" & Replace(sUserCode, "'", "''") & "' AND FUNC.menu_id=20 AND FUNC.module_id=3 "
            sSQL = sSQL & " ORDER BY order_id "

            arParams(0) = New SqlParameter("@strSQl", sSQL)

            lrsReportData = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "sp_ResSelect", arParams)
            Return lrsReportData

        Catch lxExp As Exception
            Dim lxFccException As New fccException
            ' GetErrorMessage logs a message chosen by the exception's type, then the original
            ' exception is rethrown to the caller.
            lxFccException.GetErrorMessage(lxExp, " :- Deleting Loyalty Percentage ")
            Throw lxExp
        End Try
    End Function

    Public Function ListAcerReportMenu(ByVal sUserCode As String) As DataSet
        Try
            Dim lrsReportData As DataSet, arParams(0) As SqlParameter, sSQL As String
            sSQL = " SELECT DISTINCT FUNC.fn_name, FUNC.fn_path, FUNC.order_id "
            sSQL = sSQL & " FROM tbl_umt_user_role UR, tbl_umt_role_functionality RF, tbl_umt_functionality FUNC "
            ' Same shape as ListReportMenu, but for menu_id 28 in module_id 2, leaving out fn_id
            ' '200'.
            sSQL = sSQL & " WHERE FUNC.fn_id=RF.fn_id AND RF.role_id=UR.role_id AND FUNC.fn_id<>'200' AND UR.user_code='" & Replace(sUserCode, "'", "''") & "' AND FUNC.menu_id=28 AND FUNC.module_id=2 "
            sSQL = sSQL & " ORDER BY order_id "

            arParams(0) = New SqlParameter("@strSQl", sSQL)

            lrsReportData = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "sp_ResSelect", arParams)
            Return lrsReportData

        Catch lxExp As Exception
            Dim lxFccException As New fccException
            lxFccException.GetErrorMessage(lxExp, " :- Deleting Loyalty Percentage ")
            Throw lxExp
        End Try
    End Function

    Public Function ListRolesforUser(ByVal sUserCode As String) As SqlDataReader

        Dim lrsReportData As SqlDataReader, arParams(0) As SqlParameter, sSQL As String
        sSQL = " SELECT UR.role_id, ROLE.role_name FROM tbl_umt_user_role UR, tbl_umt_role ROLE "
        sSQL = sSQL & " WHERE ROLE.role_id=UR.role_id AND UR.user_code='" & Replace(sUserCode, "'", "''") & "' "

        arParams(0) = New SqlParameter("@strSQl", sSQL)
        ' The reader is returned open and stays tied to its connection until the caller closes it.
        lrsReportData = SqlHelper.ExecuteReader(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "sp_ResSelect", arParams)
        Return lrsReportData
    End Function

    Public Function listUserType(ByVal strGpCodeDef As String, ByVal userCode As String) As SqlDataReader
        Dim arParams(0) As SqlParameter, strSQL As String
        ' Keeps active groups under the given definition code whose gp_code equals userCode. An
        ' empty reader means there is no match.
        strSQL = "SELECT tbl_mst_group.gp_code, tbl_mst_group.gp_desc FROM tbl_mst_group INNER JOIN tbl_mst_group_def ON tbl_mst_group.gp_code_def = tbl_mst_group_def.gp_code_def where active = 'Y'and tbl_mst_group.gp_code_def='" & Replace(strGpCodeDef, "'", "''") & "' and gp_code = '" & Replace(userCode, "'", "''") & "'"

        arParams(0) = New SqlParameter("@strSQl", strSQL)
        listUserType = SqlHelper.ExecuteReader(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "sp_ResSelect", arParams)
    End Function


End Class
