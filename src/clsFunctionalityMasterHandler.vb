Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
''' <summary>
''' Maps clsFunctionalityMaster objects to tbl_umt_functionality through SqlHelper. Every call gets
''' its connection string from AppSettings under the key stored in session "DBConnection", so that
''' session value must be set before any method runs.
''' </summary>
Public Class clsFunctionalityMasterHandler

    ''' <summary>
    ''' Sends every field except fn_id, created_dt and upd_dt to spr_Insert_tbl_umt_functionality
    ''' and turns the affected-row count into the result: 0 gives False, and any other count,
    ''' negative included, gives True.
    ''' </summary>
    Public Function InsertData(ByVal objDClass As clsFunctionalityMaster) As Boolean
        Dim arParams(6) As SqlParameter
        Try
            arParams(0) = New SqlParameter("@module_id", objDClass.module_id)
            arParams(1) = New SqlParameter("@menu_id", objDClass.menu_id)
            arParams(2) = New SqlParameter("@fn_name", objDClass.fn_name)
            arParams(3) = New SqlParameter("@fn_path", objDClass.fn_path)
            arParams(4) = New SqlParameter("@order_id", objDClass.order_id)
            arParams(5) = New SqlParameter("@created_by", objDClass.created_by)
            arParams(6) = New SqlParameter("@upd_by", objDClass.upd_by)
            Dim iRowsAffected As Integer
            iRowsAffected = SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Insert_tbl_umt_functionality", arParams)

            If iRowsAffected = 0 Then
                Return False
            End If
            Return True

        Catch Ex As Exception
            ' The exception goes to fccException.GetErrorMessage with a procedure label and is
            ' then rethrown, so callers see the failure rather than a False result.
            Dim BizExp As New fccException
            Dim strProc As String
            strProc = "InsertData"
            BizExp.GetErrorMessage(Ex, strProc)
            Throw Ex
        End Try
    End Function
    Public Function DeleteData(ByVal objDClass As clsFunctionalityMaster) As String
        Dim arParams(1) As SqlParameter
        Try

            arParams(0) = New SqlParameter("@fn_id", objDClass.fn_id)
            arParams(1) = New SqlParameter("@message", SqlDbType.VarChar, 10)
            arParams(1).Direction = ParameterDirection.Output

            SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Delete_tbl_umt_functionality", arParams)
            ' The output value is read from the same array element that was passed in, after
            ' ExecuteNonQuery has returned.
            Dim strMessage As String = arParams(1).Value.ToString
            Return strMessage

        Catch Ex As Exception
            Dim BizExp As New fccException
            Dim strProc As String
            strProc = " :- Deleting User Functionality Master "
            BizExp.GetErrorMessage(Ex, strProc)
            Throw Ex
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as InsertData, but keyed by fn_id and sending upd_by without created_by; False
    ''' means the procedure reported zero affected rows.
    ''' </summary>
    Public Function UpdateData(ByVal objDClass As clsFunctionalityMaster) As Boolean
        Dim arParams(6) As SqlParameter
        Dim iRowsAffected As Integer
        Try
            arParams(0) = New SqlParameter("@fn_id", objDClass.fn_id)
            arParams(1) = New SqlParameter("@module_id", objDClass.module_id)
            arParams(2) = New SqlParameter("@menu_id", objDClass.menu_id)
            arParams(3) = New SqlParameter("@fn_name", objDClass.fn_name)
            arParams(4) = New SqlParameter("@fn_path", objDClass.fn_path)
            arParams(5) = New SqlParameter("@order_id", objDClass.order_id)
            arParams(6) = New SqlParameter("@upd_by", objDClass.upd_by)

            iRowsAffected = SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Update_tbl_umt_functionality", arParams)

            If iRowsAffected = 0 Then
                Return False
            End If
            Return True

        Catch Ex As Exception
            Dim BizExp As New fccException
            Dim strProc As String
            strProc = "UpdateData"
            BizExp.GetErrorMessage(Ex, strProc)
            Throw Ex
        End Try
    End Function
    ''' <summary>
    ''' Looks up the row whose fn_id equals objClassData.fn_id and copies its columns onto that same
    ''' object.
    ''' </summary>
    Public Function LoadData(ByRef objClassData As clsFunctionalityMaster) As Boolean
        Dim intId As Integer = objClassData.fn_id
        Dim strSQL As String
        Dim arParams(0) As SqlParameter
        Dim srdReader As SqlDataReader = Nothing
        Try
            ' fn_id is an Integer, so the concatenated text holds only its digits; with fn_id 12
            ' the clause reads "WHERE fn_id = 12".
            strSQL = "SELECT fn_id,module_id,menu_id,fn_name,fn_path,order_id,upd_dt" & _
                     " FROM tbl_umt_functionality" & _
                     " WHERE fn_id = " & intId
            ' The whole SELECT is handed to stored procedure sp_ResSelect as @strSQL, and the rows
            ' it returns must carry the column names read below.
            arParams(0) = New SqlParameter("@strSQL", strSQL)

            srdReader = SqlHelper.ExecuteReader(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "sp_ResSelect", arParams)

            ' Only the first row is read. If none comes back, the object keeps its prior values
            ' and the method still returns True.
            If srdReader.Read() Then
                ' The Integer and Date conversions throw on a DBNull column, so these columns must
                ' be non-null for the load to finish.
                objClassData.fn_id = CType(srdReader("fn_id"), Integer)
                objClassData.module_id = CType(srdReader("module_id"), Integer)
                objClassData.menu_id = CType(srdReader("menu_id"), Integer)
                objClassData.fn_name = CType(srdReader("fn_name"), String)
                objClassData.fn_path = CType(srdReader("fn_path"), String)
                objClassData.order_id = CType(srdReader("order_id"), Integer)
                objClassData.upd_dt = CType(srdReader("upd_dt"), Date)
            End If

            Return True

        Catch Ex As Exception
            Dim BizExp As New fccException
            Dim strProc As String
            strProc = "LoadData"
            BizExp.GetErrorMessage(Ex, strProc)
            Throw Ex
        Finally
            ' The reader starts as Nothing and is created inside the Try, so this closes it on
            ' every path, including after an exception.
            If Not srdReader Is Nothing Then
                srdReader.Close()
            End If
        End Try
    End Function


    ''' <summary>
    ''' Returns every functionality joined to its module and menu names, ordered by module, then
    ''' menu, then function name; the inner joins leave out functionalities whose module or menu row
    ''' is absent.
    ''' </summary>
    Public Function listData() As DataSet
        Dim dtsData As DataSet
        Dim strQuery As String

        strQuery = " SELECT UF.fn_id, UF.module_id,UM.module_name, UF.menu_id, UME.menu_name, UF.fn_name, UF.fn_path, UF.order_id,UF.upd_dt "
        strQuery = strQuery & " FROM tbl_umt_functionality UF, tbl_umt_Module UM, tbl_umt_Menu UME "
        strQuery = strQuery & "WHERE UM.module_id=UF.module_id AND UME.menu_id=UF.menu_id ORDER BY UM.module_name,UME.menu_name,UF.fn_name"


        dtsData = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strQuery)
        Return dtsData
    End Function
    ''' <summary>
    ''' Runs the same query as listData with srtSearch inserted verbatim after the join conditions,
    ''' so it must begin with a connective such as AND and end with whitespace, because "ORDER BY"
    ''' follows with no space; an empty string works, since the earlier trailing space separates
    ''' them.
    ''' </summary>
    Public Function Searchlist(ByVal srtSearch As String) As DataSet
        Dim dtsData As DataSet
        Dim strQuery As String

        strQuery = " SELECT UF.fn_id, UF.module_id,UM.module_name, UF.menu_id, UME.menu_name, UF.fn_name, UF.fn_path, UF.order_id,UF.upd_dt "
        strQuery = strQuery & " FROM tbl_umt_functionality UF, tbl_umt_Module UM, tbl_umt_Menu UME "
        strQuery = strQuery & "WHERE UM.module_id=UF.module_id AND UME.menu_id=UF.menu_id " & srtSearch
        strQuery = strQuery & "ORDER BY UM.module_name,UME.menu_name,UF.fn_name"


        dtsData = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strQuery)
        Return dtsData
    End Function
    ''' <summary>
    ''' Returns fn_id, fn_name and fn_path for one module and menu pair as an open reader, which the
    ''' caller must read and close; both ids are passed as string parameters.
    ''' </summary>
    Public Function listFunctionalityforMenu(ByVal sModuleID As String, ByVal sMenuID As String) As SqlDataReader
        Dim arParams(1) As SqlParameter
        Dim srdReader As SqlDataReader
        Dim strQuery As String

        strQuery = " SELECT fn_id, fn_name, fn_path FROM tbl_umt_functionality "
        strQuery = strQuery & " WHERE module_id = @module_id AND menu_id = @menu_id"
        arParams(0) = New SqlParameter("@module_id", sModuleID)
        arParams(1) = New SqlParameter("@menu_id", sMenuID)

        srdReader = SqlHelper.ExecuteReader(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strQuery, arParams)
        Return srdReader
    End Function

End Class
