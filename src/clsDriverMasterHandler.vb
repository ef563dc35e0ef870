Imports System.Web
Imports System.Data.SqlClient
Imports System.Configuration

Imports Security.com.security.arch
Imports Security.com.security.util

''' <summary>
''' Reads and writes driver master records in tbl_mst_driver. Each method gets its connection string
''' the same way: the session's DBConnection entry names an appSettings key, and that key's value is
''' the connection string, so every call needs a live web request with that session entry set. Reads
''' run inline SQL through SqlHelper. Writes send a clsDriverMaster's fields to insert, update and
''' delete stored procedures, and LoadData fills a caller's object by reference. Failures go to
''' fccException with a context string and are then rethrown.
''' </summary>
Public Class clsDriverMasterHandler

    ''' <summary>
    ''' The shared constructor runs once per application domain, so the methods that need the class
    ''' name at call time set it again themselves.
    ''' </summary>
    Shared Sub New()
        Security.com.security.util.SecurityInfo.setClsName("clsDriverMasterHandler")
    End Sub

     ''' <summary>
     ''' Returns every driver column, ordered by code and then name, with an optional caller-built
     ''' filter.
     ''' </summary>
     Public Function listDatawithsearch(ByVal userCode As String, ByVal rolename As String, ByVal strSearch As String) As DataSet
         Security.com.security.util.SecurityInfo.setMethodName("listDatawithsearch")
         Security.com.security.util.SecurityInfo.setClsName("clsDriverMasterHandler")
         Dim manager As AuthorizationManager = New AuthorizationManager()
         Try
            Dim ds As DataSet
            Dim sSQL As String = "select drv_code,drv_name,civil_id,Phone,upd_by,upd_dt,active,created_by,created_dt FROM tbl_mst_driver"

            ' With an empty filter the query covers all drivers, active or not.
            If strSearch = "" Then
                sSQL = sSQL & " order by drv_code,drv_name "
            Else
                ' strSearch is inserted verbatim between the table name and the ORDER BY, so it
                ' must start with a space and hold a whole clause. For example, " where
                ' active='Y'" gives "...FROM tbl_mst_driver where active='Y' order by
                ' drv_code,drv_name ".
                sSQL = sSQL & strSearch & " order by drv_code,drv_name "
            End If
            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, sSQL)
            Return ds
        Catch ex As Exception
            ' The exception and a context string go to fccException, and then the original
            ' exception is rethrown so the caller still sees the failure. The other methods' catch
            ' blocks follow the same pattern.
            Dim fccEx As fccException = New fccException()
            fccEx.ErrorNumber = ""
            fccEx.GetErrorMessage(ex, " listdatawithsearch in clsdriverMaster in masterbusinessrules.vb")
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns True when no driver has the given code, meaning the code is free, and False when a
    ''' row already uses it.
    ''' </summary>
    Public Function CheckDuplicate(ByVal userCode As String, ByVal rolename As String, ByVal strdrvcode As String) As Boolean
        Security.com.security.util.SecurityInfo.setMethodName("CheckDuplicate")
        Security.com.security.util.SecurityInfo.setClsName("clsDriverMasterHandler")
        Dim manager As AuthorizationManager = New AuthorizationManager()
        Try
            Dim strResult As String
            Dim sSQL As String = "select drv_name from tbl_mst_driver where drv_code=@drv_code"
            ' The code is sent as a parameter, and Nothing is turned into an empty string so the
            ' parameter always has a value. ExecuteScalar returns Nothing when no row matches, and
            ' that is what the test below relies on.
            strResult = SqlHelper.ExecuteScalar(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, sSQL, New SqlParameter("@drv_code", If(strdrvcode, "")))
            If Not IsNothing(strResult) Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Dim fccEx As fccException = New fccException()
            fccEx.ErrorNumber = ""
            fccEx.GetErrorMessage(ex, " checkduplicate in clsDriverMaster in masterbusinessrules.vb")
            Throw ex
        End Try
    End Function


     ''' <summary>
     ''' InsertData does not check for an existing code itself; use CheckDuplicate first to find out
     ''' whether a code is free.
     ''' </summary>
     Public Function InsertData(ByVal userCode As String, ByVal rolename As String, ByVal objDClass As clsDriverMaster) As Boolean

         ' VB array bounds are inclusive, so (7) gives eight slots, one for each parameter below.
         ' Keep the size in step if a parameter is added.
         Dim [paramArray](7) As SqlParameter
         Dim manager As AuthorizationManager = New AuthorizationManager()

         Try
             ' prepare parameter for insert data
             [paramArray](0) = New SqlParameter("@drv_code", objDClass.drv_code)
             [paramArray](1) = New SqlParameter("@drv_name", objDClass.drv_name)
             [paramArray](2) = New SqlParameter("@civil_id", objDClass.civil_id)
             [paramArray](3) = New SqlParameter("@Phone", objDClass.Phone)
             [paramArray](4) = New SqlParameter("@upd_by", objDClass.upd_by)
              [paramArray](5) = New SqlParameter("@upd_dt", objDClass.upd_dt)
              [paramArray](6) = New SqlParameter("@active", objDClass.active)
              [paramArray](7) = New SqlParameter("@created_by", objDClass.created_by)

             ' Returns True only when the procedure reports at least one affected row.
             Dim ret As Integer = SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_Insert_tbl_mst_driver", [paramArray])
             If ret > 0 Then
                 Return True
             Else
                 Return False
             End If

         Catch ex As Exception
             Dim fccEx As fccException = New fccException()
             fccEx.ErrorNumber = ""
             fccEx.GetErrorMessage(ex, " InsertData in clsDriverMaster in masterbusinessrules.vb")
             Throw ex
         End Try

     End Function

    Public Function UpdateData(ByVal userCode As String, ByVal rolename As String, ByVal objDClass As clsDriverMaster) As Boolean
        ' Seven slots: unlike InsertData, created_by is not sent, so the update passes only the
        ' code, the editable fields and the update stamp.
        Dim [paramArray](6) As SqlParameter
        Dim manager As AuthorizationManager = New AuthorizationManager()
        Try
            [paramArray](0) = New SqlParameter("@drv_code", objDClass.drv_code)
            [paramArray](1) = New SqlParameter("@drv_name", objDClass.drv_name)
            [paramArray](2) = New SqlParameter("@civil_id", objDClass.civil_id)
            [paramArray](3) = New SqlParameter("@Phone", objDClass.Phone)
            [paramArray](4) = New SqlParameter("@upd_by", objDClass.upd_by)
            [paramArray](5) = New SqlParameter("@upd_dt", objDClass.upd_dt)
            [paramArray](6) = New SqlParameter("@active", objDClass.active)

            Dim ret As Integer = SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_Update_tbl_mst_driver", [paramArray])
            If ret > 0 Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Dim fccEx As fccException = New fccException()
            fccEx.ErrorNumber = ""
            fccEx.GetErrorMessage(ex, "Updatedata in clsDriverMaster in masterbusinessrules.vb")
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Only the driver code is passed to the delete procedure.
    ''' </summary>
    Public Function DeleteData(ByVal userCode As String, ByVal rolename As String, ByVal objDClass As clsDriverMaster) As Boolean
        Dim [paramArray](0) As SqlParameter
        Dim manager As AuthorizationManager = New AuthorizationManager()
        Try
            [paramArray](0) = New SqlParameter("@drv_code", objDClass.drv_code)
            Dim ret As Integer = SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_Delete_tbl_mst_driver", [paramArray])
            ' The Integer is converted to Boolean, so any nonzero count is True and only 0 is
            ' False. For example, 1 gives True, 0 gives False and -1 gives True.
            If ret Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Dim fccEx As fccException = New fccException()
            fccEx.ErrorNumber = ""
            fccEx.GetErrorMessage(ex, "Delete in clsDriverMaster in masterbusinessrules.vb")
            Throw ex
        End Try

    End Function


    ''' <summary>
    ''' Looks up a driver by the drv_code already set on objClassData and overwrites that object's
    ''' fields from the matching row. Returns True if at least one row was read.
    ''' </summary>
    Public Function LoadData(ByVal userCode As String, ByVal rolename As String, ByRef objClassData As clsDriverMaster) As Boolean

        Dim pk As String
        ' The key is read before the Try block, so a Nothing argument throws here without going
        ' through fccException.
        pk = objClassData.drv_code
        Dim [paramArray](0) As SqlParameter
        Dim result As Boolean = False
        Dim sSQL As String
        Security.com.security.util.SecurityInfo.setMethodName("LoadData")
        Security.com.security.util.SecurityInfo.setClsName("clsDriverMasterHandler")
        Dim manager As AuthorizationManager = New AuthorizationManager()
        Try
            Dim dr As SqlDataReader

            ' The key is written into the SQL text with each single quote doubled, so O'Brien
            ' becomes 'O''Brien'. The finished statement is then passed as text to sp_ResSelect.
            sSQL = "SELECT drv_code,drv_name,civil_id,Phone,upd_by,upd_dt,active,created_by,created_dt " & _
                     "FROM tbl_mst_driver WHERE drv_code = '" & Replace(pk, "'", "''") & "'"
            [paramArray](0) = New SqlParameter("@strSQL", sSQL)
            dr = SqlHelper.ExecuteReader(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "sp_ResSelect", [paramArray])

            Try
            ' If several rows come back, each one overwrites the object, and the last row wins.
            While dr.Read()
                objClassData.drv_code = CType(dr("drv_code"), String)
                objClassData.drv_name = CType(dr("drv_name"), String)
                objClassData.civil_id = CType(dr("civil_id"), String)
                objClassData.Phone = CType(dr("Phone"), String)
                objClassData.upd_by = CType(dr("upd_by"), String)

                ' Only upd_dt is checked for DBNull; when it is null, the object keeps whatever
                ' upd_dt it had before. A null in any other column fails its CType cast and goes
                ' to the outer catch.
                If dr("upd_dt") IsNot DBNull.Value Then
                    objClassData.upd_dt = CType(dr("upd_dt"), DateTime)
                End If

                objClassData.active = CType(dr("active"), String)
                objClassData.created_by = CType(dr("created_by"), String)
                objClassData.created_dt = CType(dr("created_dt"), DateTime)
                result = True
            End While
            Finally
                ' The reader is closed even when a cast inside the loop throws.
                dr.Close()
            End Try
            Return result

        Catch ex As Exception
            Dim fccEx As fccException = New fccException()
            fccEx.ErrorNumber = ""
            fccEx.GetErrorMessage(ex, " LoadData in clsDriverMaster in masterbusinessrules.vb")
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns all drivers, active or not, sorted by name only.
    ''' </summary>
    Public Function listData() As DataSet
        Security.com.security.util.SecurityInfo.setMethodName("listData")
        Security.com.security.util.SecurityInfo.setClsName("clsDriverMasterHandler")
        Dim manager As AuthorizationManager = New AuthorizationManager()
        Try
            Dim ds As DataSet
            Dim sSQL As String = "select drv_code,drv_name,civil_id,Phone,upd_by,upd_dt,active,created_by,created_dt from tbl_mst_driver order by drv_name"
            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, sSQL)
            Return ds
        Catch ex As Exception
            Dim fccEx As fccException = New fccException()
            fccEx.ErrorNumber = ""
            fccEx.GetErrorMessage(ex, " ListData in clsDriverMaster in masterbusinessrules.vb")
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' Returns an open reader over active drivers ('Y') in no set order; the caller must close it.
    ''' </summary>
    Public Function GetDriverList() As SqlDataReader
        Try

            Dim sSQL As String = "SELECT drv_code, drv_name FROM tbl_mst_driver WHERE active='Y'"

            Dim DR As SqlDataReader = SqlHelper.ExecuteReader(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, sSQL)

            Return DR
        Catch ex As Exception
            Dim fccEx As fccException = New fccException()
            fccEx.GetErrorMessage(ex, "during getting list of drivers from clsDriverMasterHandler")
            Throw ex
        End Try
    End Function
    Public Function GetDriverListCombo() As SqlDataReader
        Try

            ' The drv_name column is replaced by a display label made of the code and the name.
            ' For example, code D01 and name Driver One give "D01 : Driver One", sorted by code.
            ' The caller must close the returned reader.
            Dim sSQL As String = "SELECT drv_code, (drv_code + ' : ' + drv_name) as drv_name FROM tbl_mst_driver WHERE active='Y' order by drv_code"

            Dim DR As SqlDataReader = SqlHelper.ExecuteReader(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, sSQL)

            Return DR
        Catch ex As Exception
            Dim fccEx As fccException = New fccException()
            fccEx.GetErrorMessage(ex, "during getting list of drivers from clsDriverMasterHandler")
            Throw ex
        End Try

    End Function

End Class
