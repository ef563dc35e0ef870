' Reads requisition lines joined to stock descriptions for one date, showroom location and store
' location. It also returns a stock list filtered by a category condition built from the user
' type. Both methods resolve the connection from the session's "DBConnection" app setting.
Imports System.Configuration
Imports System.Web

Public Class clsShwReqStatus

    Public Function listData(ByVal strReqdate As String, ByVal strShwLoc As String, ByVal strStoreLoc As String) As DataSet
        Try
            Dim strSQL As String

            ' The date is matched as text using CONVERT style 101 (mm/dd/yyyy). strReqdate must
            ' use that exact zero-padded form to be equal; any other format returns no rows.
            strSQL = "SELECT tbl_gen_requisition.req_no, tbl_mst_stock.stk_code, tbl_mst_stock.stk_desc, tbl_gen_requisition.qty, tbl_gen_requisition.req_remarks, " _
                & "tbl_gen_requisition.str_remarks " _
                & "FROM tbl_gen_requisition INNER JOIN tbl_mst_stock ON tbl_mst_stock.stk_code = tbl_gen_requisition.stk_code " _
                & "WHERE     (convert (varchar(10),tbl_gen_requisition.trn_dt,101) = @req_date) AND (tbl_gen_requisition.str_loc_code = @str_loc_code) AND (tbl_gen_requisition.loc_code = @loc_code)"

            Dim arParams(2) As SqlClient.SqlParameter
            ' Nothing arguments are sent as empty strings. Note that strStoreLoc binds to
            ' str_loc_code and strShwLoc binds to loc_code, which is a different order from the
            ' method's parameters.
            arParams(0) = New SqlClient.SqlParameter("@req_date", If(strReqdate, String.Empty))
            arParams(1) = New SqlClient.SqlParameter("@str_loc_code", If(strStoreLoc, String.Empty))
            arParams(2) = New SqlClient.SqlParameter("@loc_code", If(strShwLoc, String.Empty))

            Dim ds As DataSet
            ds = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL, arParams)

            Return ds

        Catch ex As Exception
            Throw ex 'catches system generated message
        End Try
    End Function


    'Get the Stock info for Stock code level.
    Public Function getStkList(ByVal userCode As String, ByVal rolename As String, ByVal cat_code As String, ByVal userType As String) As DataSet

        Dim arParams(0) As SqlClient.SqlParameter
        Dim auth As New Security.com.security.arch.AuthorizationManager()

        Try
            Dim clsCategoryMasterHandler As New clsCategoryMasterHandler()
            ' The cat_code argument is replaced by the condition built from userType, and only
            ' that value is sent as @category.
            cat_code = clsCategoryMasterHandler.getCategoryConstraintsCond(userType)
            arParams(0) = New SqlClient.SqlParameter("@category", cat_code)

            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_get_stockList02", arParams)
            Return ds

        Catch ex As Exception
            Dim ErrMsg As String = " :- Searching of stock records " & ex.Message
            Throw ex
        End Try
    End Function

End Class
