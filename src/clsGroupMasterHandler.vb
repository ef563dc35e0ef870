Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports System
Imports System.Web
Imports System.Configuration
Imports Security.com.security.arch
Imports Security.com.security.util
Public Class clsGroupMasterHandler
    Shared Sub New()
        SecurityInfo.setClsName("clsGroupMasterHandler")
    End Sub

    Public Function InsertData(ByVal objDClass As clsGroupMaster) As Boolean
        '------------------------------------------------------------------------
        ' Purpose           :   Insert a new row in Group Master Table 
        ' Return value      :   In Case of success it returns the affecting row count.
        '                       In case of failure it throws an exception.
        ' Date handled      :   Oct. 03 2010
        ' History           :   Added Security code Token Bug No 831
        '------------------------------------------------------------------------

        'Instantiate the AuthorizationManager class
        Dim clsAuth As AuthorizationManager = New AuthorizationManager

        Try
            Dim Parms(8) As SqlParameter
            Parms(0) = New SqlParameter("@gp_code_def", objDClass.gp_code_def)
            Parms(1) = New SqlParameter("@gp_code", objDClass.gp_code)
            Parms(2) = New SqlParameter("@gp_desc", objDClass.gp_desc)
            Parms(3) = New SqlParameter("@remarks", objDClass.remarks)
            Parms(4) = New SqlParameter("@created_by", objDClass.created_by)
            Parms(5) = New SqlParameter("@created_dt", objDClass.created_dt)
            Parms(6) = New SqlParameter("@upd_by", objDClass.upd_by)
            Parms(7) = New SqlParameter("@upd_dt", objDClass.upd_dt)
            Parms(8) = New SqlParameter("@active", objDClass.active)

            'Return the affecting rows count.
            Return SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Insert_tbl_mst_group", Parms) <> 0
        Catch exp As Exception
            Dim ClsErr As fccException = New fccException
            ClsErr.GetErrorMessage(exp, " :- Insering Master Group ")
            Throw exp
        End Try
    End Function
    Public Function UpdateData(ByVal objDClass As clsGroupMaster) As Boolean
        '------------------------------------------------------------------------
        ' Purpose           :   Updates a record in Group Master Table 
        ' Return value      :   In Case of success it returns the affecting row count.
        '                       In case of failure it throws an exception.
        ' Date handled      :   Oct. 03 2010
        ' History           :   Added Security code Token Bug No 831
        '------------------------------------------------------------------------

        'Instantiate the AuthorizationManager class
        Dim clsAuth As AuthorizationManager = New AuthorizationManager

        Try
            Dim Parms(6) As SqlParameter
            Parms(0) = New SqlParameter("@gp_code_def", objDClass.gp_code_def)
            Parms(1) = New SqlParameter("@gp_code", objDClass.gp_code)
            Parms(2) = New SqlParameter("@gp_desc", objDClass.gp_desc)
            Parms(3) = New SqlParameter("@remarks", objDClass.remarks)
            Parms(4) = New SqlParameter("@upd_by", objDClass.upd_by)
            Parms(5) = New SqlParameter("@upd_dt", objDClass.upd_dt)
            Parms(6) = New SqlParameter("@active", objDClass.active)

            'Return the affecting rows count.
            Return SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Update_tbl_mst_group", Parms) <> 0
        Catch exp As Exception
            Dim ClsErr As fccException = New fccException
            ClsErr.GetErrorMessage(exp, " :- Updating Master Group ")
            Throw exp
        End Try
    End Function

    Public Function LoadData(ByRef objClassData As clsGroupMaster) As Boolean
        '------------------------------------------------------------------------
        ' Purpose           :   It retrieves a record  from the table that matches 
        '                       the primary key of the database table using SqlDataReader and fill it to object.
        ' Return value      :   Return True if retrieval of data is successfull
        ' Date handled      :   Oct. 03 2010
        ' History           :   Added Security code Token Bug No 831
        '------------------------------------------------------------------------            
        SecurityInfo.setMethodName("LoadData")
        SecurityInfo.setClsName("clsGroupMasterHandler")
        Dim clsAuth As AuthorizationManager = New AuthorizationManager

        Try
            Dim gp_code_def As String
            gp_code_def = objClassData.gp_code_def
            Dim gp_code As String
            gp_code = objClassData.gp_code
            Dim parms(1) As SqlClient.SqlParameter
            Dim bReturn As Boolean = False
            Dim rsrdr As SqlDataReader
            Dim strSQL As String
            strSQL = "SELECT gp_code_def, gp_code, gp_desc, remarks, created_by, created_dt, upd_by, upd_dt, active FROM tbl_mst_group " & _
                     "WHERE (gp_code_def = @gp_code_def) AND (gp_code = @gp_code)"
            parms(0) = New SqlParameter("@gp_code_def", If(gp_code_def, ""))
            parms(1) = New SqlParameter("@gp_code", If(gp_code, ""))
            rsrdr = SqlHelper.ExecuteReader(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL, parms)
            Try
            While rsrdr.Read()
                objClassData.gp_code_def = rsrdr("gp_code_def")
                objClassData.gp_code = rsrdr("gp_code")
                objClassData.gp_desc = rsrdr("gp_desc")
                If Not IsDBNull(rsrdr("remarks")) Then
                    objClassData.remarks = rsrdr("remarks")
                End If
                objClassData.created_by = rsrdr("created_by")
                objClassData.created_dt = rsrdr("created_dt")
                objClassData.upd_by = rsrdr("upd_by")
                objClassData.upd_dt = rsrdr("upd_dt")
                objClassData.active = rsrdr("active")
                bReturn = True
            End While
            Finally
                rsrdr.Close()
            End Try
            Return bReturn
        Catch exp As Exception
            Dim ClsErr As fccException = New fccException
            ClsErr.GetErrorMessage(exp, " :- Loading Master Group ")
            Throw exp
        End Try
    End Function
    Public Function listData() As DataSet
        '------------------------------------------------------------------------
        ' Purpose           :   It retrieves all the records of Master Group Table with Joins 
        ' Return value      :   A reference to dataset containing the result
        ' Date handled      :   Oct. 03 2010
        ' History           :   
        '------------------------------------------------------------------------
        SecurityInfo.setMethodName("listData")
        SecurityInfo.setClsName("clsGroupMasterHandler")
        Dim clsAuth As AuthorizationManager = New AuthorizationManager

        Dim ds As DataSet
        Try
            Dim strSQL As String
            strSQL = "SELECT g.gp_code_def, gd.gp_desc_def, g.gp_code, g.gp_desc, g.remarks,g.upd_by, g.upd_dt, g.active " & _
               "FROM tbl_mst_group as g " & _
               "INNER JOIN tbl_mst_group_def as gd ON g.gp_code_def = gd.gp_code_def order by g.gp_code_def"

            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL)
            Return ds
        Catch exp As Exception
            Dim ClsErr As fccException = New fccException
            ClsErr.GetErrorMessage(exp, " :- Listing Master Group Details ")
            Throw exp
        End Try
    End Function
    Public Function listDataForGpCodeDef(ByVal strGpCodeDef As String) As DataSet
        '------------------------------------------------------------------------
        ' Purpose           :   It retrieves all the records from Group Master Table based on Gp_code_def
        ' Return value      :   A reference to dataset containing the result
        ' Date handled      :   Oct. 03 2010
        ' History           :   
        '------------------------------------------------------------------------
        Dim ds As DataSet
        Try
            Dim strSQL As String
            strSQL = "SELECT tbl_mst_group.gp_code, tbl_mst_group.gp_desc FROM tbl_mst_group INNER JOIN tbl_mst_group_def ON tbl_mst_group.gp_code_def = tbl_mst_group_def.gp_code_def where active = 'Y'and tbl_mst_group.gp_code_def=@gp_code_def"
            Dim parms(0) As SqlParameter
            parms(0) = New SqlParameter("@gp_code_def", If(strGpCodeDef, ""))
            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL, parms)
            Return ds
        Catch exp As Exception
            Dim ClsErr As fccException = New fccException
            ClsErr.GetErrorMessage(exp, " :- Listing Master Group Definition ")
            Throw exp
        End Try
    End Function
    Public Function SearchData(ByVal strSearch As String) As DataSet
        '------------------------------------------------------------------------
        ' Purpose           :   It retrieves all the records of Master Group Table with Joins based on the Search
        ' Return value      :   A reference to dataset containing the result
        ' Date handled      :   Oct. 03 2010
        ' History           :   
        '------------------------------------------------------------------------
        SecurityInfo.setMethodName("SearchData")
        SecurityInfo.setClsName("clsGroupMasterHandler")
        Dim clsAuth As AuthorizationManager = New AuthorizationManager

        Try
            Dim ds As DataSet
            Dim strSQL As String
            strSQL = "SELECT tbl_mst_group.gp_code_def, tbl_mst_group_def.gp_desc_def, tbl_mst_group.gp_code, tbl_mst_group.gp_desc, tbl_mst_group.remarks,tbl_mst_group.upd_by, tbl_mst_group.upd_dt, tbl_mst_group.active FROM tbl_mst_group INNER JOIN tbl_mst_group_def ON tbl_mst_group.gp_code_def = tbl_mst_group_def.gp_code_def"
            If Not strSearch.Equals("") Then
                strSQL = strSQL + strSearch
            End If
            strSQL = strSQL + " order by tbl_mst_group.gp_code_def "
            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL)
            Return ds
        Catch exp As Exception
            Dim ClsErr As fccException = New fccException
            ClsErr.GetErrorMessage(exp, " :- Searching in Master Group ")
            Throw exp
        End Try
    End Function
    Public Function listData1() As DataSet
        '------------------------------------------------------------------------
        ' Purpose           :   It retrieves all the records of Master Group Definition Table
        ' Return value      :   A reference to dataset containing the result
        ' Date handled      :   Oct. 03 2010
        ' History           :   
        '------------------------------------------------------------------------
        SecurityInfo.setMethodName("listData1")
        SecurityInfo.setClsName("clsGroupMasterHandler")
        Dim clsAuth As AuthorizationManager = New AuthorizationManager

        Dim ds As DataSet
        Try
            Dim strSQL As String
            strSQL = "SELECT gp_code_def, gp_desc_def from tbl_mst_group_def"
            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL)
            Return ds
        Catch exp As Exception
            Dim ClsErr As fccException = New fccException
            ClsErr.GetErrorMessage(exp, " :- Listing Group Definition ---" + exp.Message)
            Throw exp
        End Try
    End Function
    Public Function CheckGpDefCode(ByVal strGpDef As String, ByVal strGpCode As String) As Integer
        '***********************************************************
        'Purpose :  To check the existence of GpDefCode of tbl_mst_group table
        'Input Parameters:  GpDefCode of type String 
        'Output:    Returns the count of matching records
        'Created Date   : Oct. 03 2010
        'Modified Date  : 
        '**************************************************************
        SecurityInfo.setMethodName("CheckGpDefCode")
        SecurityInfo.setClsName("clsGroupMasterHandler")
        Dim clsAuth As AuthorizationManager = New AuthorizationManager
        Try
            Dim strSQL As String
            Dim i As Integer
            strSQL = "SELECT COUNT(gp_code_def) FROM tbl_mst_group " & _
                     "WHERE gp_code_def = @gp_code_def" & _
                     " and gp_code = @gp_code"
            Dim parms(1) As SqlParameter
            parms(0) = New SqlParameter("@gp_code_def", If(strGpDef, ""))
            parms(1) = New SqlParameter("@gp_code", If(strGpCode, ""))
            i = CInt(SqlHelper.ExecuteScalar(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL, parms))
            Return i
        Catch exp As Exception
            Dim ClsErr As fccException = New fccException
            ClsErr.GetErrorMessage(exp, " :- Checking Category code exist or not ")
            Throw exp
        End Try
    End Function

End Class
