Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports System
Imports System.Web
Imports System.Configuration
Imports Security.com.security.arch
Imports Security.com.security.util
''' <summary>
''' Inserts, updates, deletes and reads loyalty percentage rows of tbl_mst_loyalty_def keyed by
''' cat_code. Writes go through stored procedures and reads through parameterised text queries.
''' </summary>
Public Class clsLoyaltyMasterDefHandler
    Public Function InsertData(ByVal objDClass As clsLoyaltyMasterDef) As Boolean
        ' Returns True when ExecuteNonQuery reports any nonzero row count. A result of -1, which
        ' it gives when no count is reported, also counts as True.
        Try
            'Arguments Passed: clsLoyaltyMasterDef
            'Description : Insert a record in tbl_mst_loyalty_def 

            Dim parms(6) As SqlParameter
            ' parms(6) holds seven parameters, indexes 0 to 6, because a VB array bound is the
            ' last index.
            parms(0) = New SqlParameter("@cat_code", objDClass.cat_code)
            parms(1) = New SqlParameter("@lty_per", objDClass.lty_per)
            parms(2) = New SqlParameter("@created_by", objDClass.created_by)
            parms(3) = New SqlParameter("@created_dt", objDClass.created_dt)
            parms(4) = New SqlParameter("@upd_by", objDClass.upd_by)
            parms(5) = New SqlParameter("@upd_dt", objDClass.upd_dt)
            parms(6) = New SqlParameter("@active", objDClass.active)

            'Return the affecting rows count.
            Return SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), _
                                             CommandType.StoredProcedure, "spr_Insert_tbl_mst_loyalty_def", parms) <> 0
        Catch exp As Exception
            ' The error is logged through fccException with a context label and then rethrown.
            Dim ClsErr As fccException = New fccException
            ClsErr.GetErrorMessage(exp, " :- Inserting Loyalty Percentage ")
            Throw exp
        End Try

    End Function
    Public Function UpdateData(ByVal objDClass As clsLoyaltyMasterDef) As Boolean
        '***********************************************************
        'Purpose :  Handle all the database updation
        'Input :    objDclass of type clsLoyaltyMasterDef
        'Output :   Return True if updation is successful
        'Date    : April 4, 2012
        '***********************************************************
        Try
            ' Only upd_by, upd_dt and active are sent along with the key, so created_by and
            ' created_dt are not passed to the update procedure.
            Dim parm(4) As SqlParameter
            parm(0) = New SqlParameter("@cat_code", objDClass.cat_code)
            parm(1) = New SqlParameter("@lty_per", objDClass.lty_per)
            parm(2) = New SqlParameter("@upd_by", objDClass.upd_by)
            parm(3) = New SqlParameter("@upd_dt", objDClass.upd_dt)
            parm(4) = New SqlParameter("@active", objDClass.active)
            ' Uses the same success rule as InsertData: any nonzero affected-row count gives True.
            Return SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), _
                                             CommandType.StoredProcedure, "spr_Update_tbl_mst_loyalty_def", parm) <> 0
        Catch exp As Exception
            Dim ClsErr As fccException = New fccException
            ClsErr.GetErrorMessage(exp, " :- Updating Loyalty Percentage ")
            Throw exp
        End Try
    End Function
    Public Function DeleteData(ByVal objDClass As clsLoyaltyMasterDef) As Boolean
        Try
            ' Deleting needs only the key cat_code, so the array has a single slot.
            Dim parm() As SqlParameter = New SqlParameter(0) {}
            parm(0) = New SqlParameter("@cat_code", objDClass.cat_code)
            Return (SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), _
                                              CommandType.StoredProcedure, "spr_Delete_tbl_mst_loyalty_def", parm) <> 0)
        Catch exp As Exception
            Dim ClsErr As New fccException
            ClsErr.GetErrorMessage(exp, " :- Deleting Loyalty Percentage ")
            Throw exp
        End Try
    End Function
    ''' <summary>
    ''' Fills objClassData in place from the row whose cat_code matches. It returns True if a row
    ''' was read and False if none matched.
    ''' </summary>
    Public Function LoadData(ByRef objClassData As clsLoyaltyMasterDef) As Boolean
        Try
            Dim cat_code As String
            cat_code = objClassData.cat_code
            Dim parms(0) As SqlClient.SqlParameter
            Dim bReturn As Boolean = False
            Dim rsrdr As SqlDataReader
            Dim strSQL As String
            strSQL = "SELECT cat_code, " & _
                     "lty_per, created_by, created_dt, upd_by, " & _
                     "upd_dt, active FROM tbl_mst_loyalty_def WHERE cat_code = @cat_code"
            ' A Nothing cat_code is sent as an empty string, so the query matches cat_code = ''
            ' instead of passing a null parameter value.
            parms(0) = New SqlParameter("@cat_code", If(cat_code, ""))
            rsrdr = SqlHelper.ExecuteReader(ConfigurationSettings.AppSettings.Get( _
                                            HttpContext.Current.Session("DBConnection").ToString), _
                                            CommandType.Text, strSQL, parms)
            Try
            ' If more than one row matches, each row overwrites the fields, so the values from the
            ' last row read are the ones kept.
            While rsrdr.Read()
                objClassData.cat_code = rsrdr("cat_code")
                objClassData.lty_per = rsrdr("lty_per")
                objClassData.created_by = rsrdr("created_by")
                objClassData.created_dt = rsrdr("created_dt")
                objClassData.upd_by = rsrdr("upd_by")
                objClassData.upd_dt = rsrdr("upd_dt")
                objClassData.active = rsrdr("active")
                bReturn = True
            End While
            Finally
                ' Finally closes the reader even when an assignment throws, for example when a
                ' column holds DBNull.
                rsrdr.Close()
            End Try
            Return bReturn
        Catch exp As Exception
            Dim ClsErr As New fccException
            ClsErr.GetErrorMessage(exp, " :- Loading Loyalty Percentage ")
            Throw exp
        End Try
    End Function
    ''' <summary>
    ''' strSearch is appended straight after the join text with no separator, so it must start with
    ''' a space and a full clause, such as " WHERE tbl_mst_loyalty_def.active = 'Y'". An empty
    ''' string lists every joined row.
    ''' </summary>
    Public Function listData(Optional ByVal strSearch As String = "") As DataSet
        SecurityInfo.setMethodName("listData")
        SecurityInfo.setClsName("clsLoyaltyMasterDefHandler")
        Dim clsAuth As AuthorizationManager = New AuthorizationManager
        Try
            Dim ds As DataSet
            Dim strSQL As String
            ' The inner join keeps only loyalty rows whose cat_code exists in tbl_gen_category,
            ' and it takes cat_desc from that table.
            strSQL = "SELECT tbl_mst_loyalty_def.cat_code, tbl_gen_category.cat_desc, tbl_mst_loyalty_def.lty_per, " & _
                    "tbl_mst_loyalty_def.active " & _
                    "FROM tbl_mst_loyalty_def " & _
                    "INNER JOIN tbl_gen_category ON tbl_mst_loyalty_def.cat_code = tbl_gen_category.cat_code"

            If strSearch <> "" Then
                strSQL = strSQL + strSearch
            End If
            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), _
                                          CommandType.Text, strSQL)
            Return ds
        Catch exp As Exception
            Dim ClsErr As New fccException
            ' Unlike the other handlers in this class, this label also includes exp.Message.
            ClsErr.GetErrorMessage(exp, " :- Listing Loyalty Percentage " & exp.Message)
            Throw exp
        End Try
    End Function
    ''' <summary>
    ''' Returns how many tbl_mst_loyalty_def rows have the given cat_code: 0 when it is absent, and
    ''' 1 or more when it is present.
    ''' </summary>
    Public Function listCatCode(ByVal strCatCode As String) As Integer
        SecurityInfo.setMethodName("listCatCode")
        SecurityInfo.setClsName("clsLoyaltyMasterDefHandler")
        Try
            Dim strSQL As String
            Dim i As Integer
            strSQL = "SELECT COUNT(cat_code) FROM tbl_mst_loyalty_def " & _
                     "WHERE cat_code = @cat_code"
            Dim parms(0) As SqlParameter
            parms(0) = New SqlParameter("@cat_code", If(strCatCode, ""))

            ' COUNT always returns one row, so ExecuteScalar yields a number and CInt never
            ' receives Nothing here.
            i = CInt(SqlHelper.ExecuteScalar(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), _
            CommandType.Text, strSQL, parms))
            Return i
        Catch exp As Exception
            Dim ClsErr As New fccException
            ClsErr.GetErrorMessage(exp, " :- Checking Category code exist or not ")
            Throw exp
        End Try
    End Function
End Class
