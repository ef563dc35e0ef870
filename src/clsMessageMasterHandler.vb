Imports System.Data.SqlClient
Imports System.Web
Imports System
Imports System.Convert
Imports System.Configuration
Imports Security.com.security.util
Imports Security.com.security.arch
''' <summary>
''' Data access for the message table. Each method turns the appSettings key stored in
''' Session("DBConnection") into a connection string, so a request without that session entry throws
''' before any SQL runs. Each Catch passes the error to fccException.GetErrorMessage with a context
''' text and then rethrows it, so callers still see the failure.
''' </summary>
Public Class clsMessageMasterHandler

    ''' <summary>
    ''' Runs once, before the first use of the class, to register this class name with SecurityInfo.
    ''' </summary>
    Shared Sub New()
        ' ClsName for Security is initialized once
        SecurityInfo.setClsName("clsMessageMasterHandler")
    End Sub

    ''' <summary>
    ''' Inserts one message row through spr_Insert_tbl_gen_message. All nine values, including the
    ''' audit fields and the active flag, are taken unchanged from the caller's object.
    ''' </summary>
    Public Function InsertData(ByVal objDClass As clsMessageMaster) As Boolean

        ' VB array bounds are inclusive, so myParams(8) has nine slots, 0 to 8, one for each
        ' procedure parameter. Adding a parameter means raising this bound too.
        Dim myParams(8) As SqlParameter

        Try
            myParams(0) = New SqlParameter("@msg", objDClass.msg)
            myParams(1) = New SqlParameter("@loc_type", objDClass.loc_type)
            myParams(2) = New SqlParameter("@from_dt", objDClass.from_dt)
            myParams(3) = New SqlParameter("@to_dt", objDClass.to_dt)
            myParams(4) = New SqlParameter("@created_by", objDClass.created_by)
            myParams(5) = New SqlParameter("@created_dt", objDClass.created_dt)
            myParams(6) = New SqlParameter("@upd_by", objDClass.upd_by)
            myParams(7) = New SqlParameter("@upd_dt", objDClass.upd_dt)
            myParams(8) = New SqlParameter("@active", objDClass.active)

            ' The value returned by ExecuteNonQuery is converted to Boolean, so 0 gives False and
            ' any other value gives True.
            Dim returnValue As Boolean = SqlHelper.ExecuteNonQuery( _
            System.Configuration.ConfigurationSettings.AppSettings.[Get](HttpContext.Current.Session("DBConnection").ToString), _
            CommandType.StoredProcedure, _
             "spr_Insert_tbl_gen_message", myParams)

            Return returnValue

        Catch Ex As Exception
            Dim Excep As New fccException
            Excep.GetErrorMessage(Ex, " :- Inserting Message Master ")
            Throw (Ex)
        End Try


    End Function

    ''' <summary>
    ''' Updates the row named by msg_id. created_by and created_dt are not sent, so only eight
    ''' parameters are needed here.
    ''' </summary>
    Public Function UpdateData(ByVal objDClass As clsMessageMaster) As Boolean

        Dim myParams(7) As SqlParameter

        Try
            myParams(0) = New SqlParameter("@msg_id", objDClass.msg_id)
            myParams(1) = New SqlParameter("@msg", objDClass.msg)
            myParams(2) = New SqlParameter("@loc_type", objDClass.loc_type)
            myParams(3) = New SqlParameter("@from_dt", objDClass.from_dt)
            myParams(4) = New SqlParameter("@to_dt", objDClass.to_dt)
            myParams(5) = New SqlParameter("@upd_by", objDClass.upd_by)
            myParams(6) = New SqlParameter("@upd_dt", objDClass.upd_dt)
            myParams(7) = New SqlParameter("@active", objDClass.active)

            Dim returnValue As Boolean = SqlHelper.ExecuteNonQuery( _
            System.Configuration.ConfigurationSettings.AppSettings.[Get](HttpContext.Current.Session("DBConnection").ToString), _
            CommandType.StoredProcedure, _
             "spr_Update_tbl_gen_message", myParams)

            Return returnValue

        Catch Ex As Exception
            Dim Excep As New fccException
            Excep.GetErrorMessage(Ex, " :- Updating Message Master ")
            Throw (Ex)
        End Try


    End Function

    Public Function DeleteData(ByVal objDClass As clsMessageMaster) As String

        Dim myParams(1) As SqlParameter
        Dim objAuthMgr As New AuthorizationManager

        Try
            myParams(0) = New SqlParameter("@msg_id", objDClass.msg_id)
            ' The output parameter is VarChar with size 10, so longer text from the procedure
            ' comes back cut to 10 characters.
            myParams(1) = New SqlParameter("@message", SqlDbType.VarChar, 10)
            myParams(1).Direction = ParameterDirection.Output
            SqlHelper.ExecuteNonQuery( _
                System.Configuration.ConfigurationSettings.AppSettings.[Get](HttpContext.Current.Session("DBConnection").ToString), _
                CommandType.StoredProcedure, _
                 "spr_Delete_tbl_gen_message", myParams)

            ' This is read only after the call completes. If the procedure never sets @message,
            ' the value is DBNull, whose ToString is an empty string.
            Dim DeleteMessage As String = myParams(1).Value.ToString

            Return DeleteMessage

        Catch Ex As Exception
            Dim Excep As New fccException
            Excep.GetErrorMessage(Ex, " :- Detleting Message Master ")
            Throw (Ex)
        End Try

    End Function

    Public Function LoadData(ByRef objClassData As clsMessageMaster) As Boolean

        ' The class name is set again next to the method name, so SecurityInfo holds this
        ' handler's pair even if another class set it after the shared constructor ran.
        SecurityInfo.setMethodName("LoadData")
        SecurityInfo.setClsName("clsMessageMasterHandler")
        Dim objAuthMgr As New AuthorizationManager

        Try
            Dim msg_id As Integer = objClassData.msg_id
            Dim myParams(0) As SqlParameter
            Dim bolflag As Boolean = False

            ' msg_id is an Integer, so concatenation adds only digits; for example, 42 gives WHERE
            ' msg_id = 42.
            Dim strSql As String = "SELECT msg_id,msg,loc_type,from_dt,to_dt,created_by,created_dt,upd_by,upd_dt,active FROM tbl_gen_message " + _
                                    "WHERE msg_id = " & msg_id
            
            myParams(0) = New SqlParameter("@strSQL", strSql)
            Dim objDataReader As SqlDataReader
            objDataReader = SqlHelper.ExecuteReader( _
            System.Configuration.ConfigurationSettings.AppSettings.[Get](HttpContext.Current.Session("DBConnection").ToString), _
             CommandType.StoredProcedure, _
                                                     "sp_ResSelect", myParams)

            Try
            ' Each row that is read overwrites every field, so if several rows matched, the last
            ' one's values remain. With no row, the object keeps its input values and the result
            ' stays False.
            While objDataReader.Read
                objClassData.msg_id = objDataReader("msg_id")
                objClassData.msg = objDataReader("msg")
                objClassData.loc_type = objDataReader("loc_type")
                objClassData.from_dt = objDataReader("from_dt")
                objClassData.to_dt = objDataReader("to_dt")
                objClassData.created_by = objDataReader("created_by")
                objClassData.created_dt = objDataReader("created_dt")
                objClassData.upd_by = objDataReader("upd_by")
                objClassData.upd_dt = objDataReader("upd_dt")
                objClassData.active = objDataReader("active")

                bolflag = True
            End While
            Finally
                ' Closing in Finally releases the reader even when copying a column throws.
                objDataReader.Close()
            End Try

            Return bolflag

        Catch Ex As Exception
            Dim Excep As New fccException
            Excep.GetErrorMessage(Ex, " :- Loading Message Master ")
            Throw (Ex)
        End Try

    End Function

    ''' <summary>
    ''' Returns every message row, sorted by active descending and then loc_type descending. Since
    ''' 'Y' sorts after 'N', rows marked 'Y' come first.
    ''' </summary>
    Public Function listData() As DataSet

        SecurityInfo.setMethodName("listData")
        SecurityInfo.setClsName("clsMessageMasterHandler")
        Dim objAuthMgr As New AuthorizationManager

        Try

            Dim strSql As String = "select * from tbl_gen_message order by active desc ,loc_type  desc"

            Dim myDs As DataSet
            myDs = SqlHelper.ExecuteDataset( _
            System.Configuration.ConfigurationSettings.AppSettings.[Get](HttpContext.Current.Session("DBConnection").ToString), _
             CommandType.Text, _
             strSql)

            Return myDs

        Catch Ex As Exception
            Dim Excep As New fccException
            Excep.GetErrorMessage(Ex, " :- Listing Message Master ")
            Throw (Ex)

        End Try

    End Function

    Public Function ListDataforLocType(ByVal sLocType As String) As DataSet

        Dim strSQL As String

        Try

            strSQL = " SELECT msg_id, msg, loc_type, from_dt, to_dt, upd_by, upd_dt, active "
            ' Style 120 cut to varchar(10) leaves yyyy-mm-dd, so both bounds are compared by
            ' calendar day and are inclusive. A message whose to_dt is today at 08:00 still
            ' matches at 23:00.
            strSQL = strSQL & " FROM tbl_gen_message WHERE CONVERT(varchar(10),from_dt,120)<= CONVERT(varchar(10),GETDATE(),120) AND "
            ' Single quotes in sLocType are doubled before the value goes inside the literal; for
            ' example, AB'C is sent as 'AB''C'.
            strSQL = strSQL & " CONVERT(varchar(10),to_dt,120) >= CONVERT(varchar(10),GETDATE(),120) AND active='Y' AND loc_type = '" & Replace(sLocType, "'", "''") & "' "

            Return SqlHelper.ExecuteDataset( _
            System.Configuration.ConfigurationSettings.AppSettings.[Get](HttpContext.Current.Session("DBConnection").ToString), _
             CommandType.Text, strSQL)

        Catch Ex As Exception
            Dim Excep As New fccException
            Excep.GetErrorMessage(Ex, " :- Listing Message based on location ")
            Throw (Ex)

        End Try


    End Function

End Class
