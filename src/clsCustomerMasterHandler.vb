Imports System.Data.SqlClient
Imports System.Web
Imports Security.com.security.util
Imports Security.com.security.arch


''' <summary>
''' Data-access handler for customer master records. Each public method opens its own database call
''' through SqlHelper, with no state kept between calls. The connection string comes from the
''' application setting whose key is stored in the current session's "DBConnection" entry, so every
''' method needs a live HttpContext with that entry set. Writes go through stored procedures. Lists
''' and searches build text SQL. Load methods fill a caller-supplied clsCustomerMaster passed ByRef.
''' </summary>
Public Class clsCustomerMasterHandler

    ''' <summary>
    ''' The shared constructor runs once, before the first use of the class in the application
    ''' domain, and records the class name in SecurityInfo. Methods that also call setMethodName set
    ''' the class name again, so their SecurityInfo context is complete even if other code changed
    ''' it in between.
    ''' </summary>
    Shared Sub New()
        SecurityInfo.setClsName("clsCustomerMasterHandler")

    End Sub
    ''' <summary>
    ''' Inserts a customer with the wholesale fields through spr_Insert_tbl_mst_customer_wholesales.
    ''' It returns the new customer code from the procedure's output parameter, or 0 when the
    ''' procedure reports no affected rows. Any exception is passed to fccException.GetErrorMessage
    ''' with a method label and then rethrown to the caller.
    ''' </summary>
    Public Function InsertWholesalesCustomer(ByVal objDClass As clsCustomerMaster) As Integer
        ' A VB array bound of 35 gives 36 slots (0 to 35). Slots 0 to 24 match the plain insert in
        ' the same order, and slots 25 to 35 carry the wholesale-only columns. Every slot must be
        ' filled, or SqlHelper receives a Nothing entry.
        Dim arParams(35) As System.Data.SqlClient.SqlParameter
        Dim intResult As Integer
        Try
            arParams(0) = New System.Data.SqlClient.SqlParameter("@custm_name", objDClass.custm_name)
            arParams(1) = New System.Data.SqlClient.SqlParameter("@phone1", objDClass.phone1)
            ' A zero extension means "not entered", so it goes to the database as NULL rather than
            ' 0. The same zero-to-NULL rule applies to ext2 and lty_point_acrd below.
            If (objDClass.ext1 = 0) Then
                arParams(2) = New System.Data.SqlClient.SqlParameter("@ext1", DBNull.Value)
            Else arParams(2) = New System.Data.SqlClient.SqlParameter("@ext1", objDClass.ext1)
            End If
            arParams(3) = New System.Data.SqlClient.SqlParameter("@phone2", objDClass.phone2)
            If (objDClass.ext2 = 0) Then
                arParams(4) = New System.Data.SqlClient.SqlParameter("@ext2", DBNull.Value)
            Else arParams(4) = New System.Data.SqlClient.SqlParameter("@ext2", objDClass.ext2)
            End If
            arParams(5) = New System.Data.SqlClient.SqlParameter("@sex", objDClass.sex)
            ' CDate("12:00:00 AM") is midnight on the default date, which equals an unassigned
            ' Date value. An unset dob is therefore sent as DBNull instead of year 1, which SQL
            ' Server datetime cannot hold. The same test guards lty_rst_dt and last_pur_dt.
            If (objDClass.dob <> CDate("12:00:00 AM")) Then
                arParams(6) = New System.Data.SqlClient.SqlParameter("@dob", objDClass.dob)
            Else
                arParams(6) = New System.Data.SqlClient.SqlParameter("@dob", DBNull.Value)
            End If
            arParams(7) = New System.Data.SqlClient.SqlParameter("@email_id", objDClass.email_id)
            arParams(8) = New System.Data.SqlClient.SqlParameter("@civil_id", objDClass.civil_id)
            arParams(9) = New System.Data.SqlClient.SqlParameter("@club_nokia_id", objDClass.club_nokia_id)
            If (objDClass.lty_point_acrd = 0) Then
                arParams(10) = New System.Data.SqlClient.SqlParameter("@lty_point_acrd", DBNull.Value)
            Else arParams(10) = New System.Data.SqlClient.SqlParameter("@lty_point_acrd", objDClass.lty_point_acrd)
            End If
            arParams(11) = New System.Data.SqlClient.SqlParameter("@cat1", objDClass.cat1)
            arParams(12) = New System.Data.SqlClient.SqlParameter("@cat_no1", objDClass.cat_no1)
            arParams(13) = New System.Data.SqlClient.SqlParameter("@cat2", objDClass.cat2)
            arParams(14) = New System.Data.SqlClient.SqlParameter("@cat_no2", objDClass.cat_no2)
            arParams(15) = New System.Data.SqlClient.SqlParameter("@cat3", objDClass.cat3)
            arParams(16) = New System.Data.SqlClient.SqlParameter("@cat_no3", objDClass.cat_no3)
            arParams(17) = New System.Data.SqlClient.SqlParameter("@inv_ref", objDClass.inv_ref)
            ' reg_dt has no default-date guard, so callers must set it before insert.
            arParams(18) = New System.Data.SqlClient.SqlParameter("@reg_dt", objDClass.reg_dt)
            If (objDClass.lty_rst_dt <> CDate("12:00:00 AM")) Then
                arParams(19) = New System.Data.SqlClient.SqlParameter("@lty_rst_dt", objDClass.lty_rst_dt)
            Else
                arParams(19) = New System.Data.SqlClient.SqlParameter("@lty_rst_dt", DBNull.Value)
            End If
            If (objDClass.last_pur_dt <> CDate("12:00:00 AM")) Then
                arParams(20) = New System.Data.SqlClient.SqlParameter("@last_pur_dt", objDClass.last_pur_dt)
            Else
                arParams(20) = New System.Data.SqlClient.SqlParameter("@last_pur_dt", DBNull.Value)
            End If
            ' Declared with a type but no value and marked Output, so after execution the
            ' procedure's generated code can be read from this slot's Value.
            arParams(21) = New System.Data.SqlClient.SqlParameter("@custm_code", SqlDbType.Int)
            arParams(21).Direction = ParameterDirection.Output
            arParams(22) = New System.Data.SqlClient.SqlParameter("@upd_by", objDClass.upd_by)
            arParams(23) = New System.Data.SqlClient.SqlParameter("@created_by", objDClass.created_by)
            arParams(24) = New System.Data.SqlClient.SqlParameter("@lty_per_mult", objDClass.lty_per_mult)

            ' SqlClient binds stored-procedure parameters by name, so the slot order of these
            ' extra fields does not have to match the procedure's declaration order.
            arParams(25) = New System.Data.SqlClient.SqlParameter("@region_code", objDClass.region_code)
            arParams(26) = New System.Data.SqlClient.SqlParameter("@custm_class", objDClass.custm_class)
            arParams(27) = New System.Data.SqlClient.SqlParameter("@fax", objDClass.fax)
            arParams(28) = New System.Data.SqlClient.SqlParameter("@subRegion", objDClass.subRegion)
            arParams(29) = New System.Data.SqlClient.SqlParameter("@shopName", objDClass.shopName)
            arParams(30) = New System.Data.SqlClient.SqlParameter("@address", objDClass.address)
            arParams(31) = New System.Data.SqlClient.SqlParameter("@nokia_code", objDClass.Nokia_code)
            arParams(32) = New System.Data.SqlClient.SqlParameter("@nokia_class", objDClass.Nokia_class)
            arParams(33) = New System.Data.SqlClient.SqlParameter("@nokia_zone", objDClass.Nokia_zone)
            arParams(34) = New System.Data.SqlClient.SqlParameter("@nokia_city", objDClass.Nokia_city)
            arParams(35) = New System.Data.SqlClient.SqlParameter("@nokia_province", objDClass.Nokia_province)
            ' The session entry holds an AppSettings key, not the connection string itself. For
            ' example, if Session("DBConnection") is "MainDb", the connection string is the value
            ' of appSetting "MainDb". A missing session entry makes ToString fail, and the catch
            ' block rethrows that failure.
            Dim intRecAffected As Integer = SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, _
               "spr_Insert_tbl_mst_customer_wholesales", arParams)
            ' Only a positive affected-row count counts as success. A count of 0 or -1 returns 0,
            ' so a caller can treat 0 as "no customer created."
            If (intRecAffected > 0) Then
                ' CInt would fail if the procedure left the output parameter NULL while still
                ' affecting rows.
                Return CInt(arParams(21).Value)
            Else
                Return 0
            End If

        Catch ex As Exception
            ' The failure is logged through fccException with a label that includes the exception
            ' message. Throw ex then re-raises the same exception object, so callers still see the
            ' original exception type.
            Dim objException As New fccException
            objException.ErrorNumber = ""
            Dim strMethodName As String
            strMethodName = " InsertData in InsertWholesalesCustomer in masterbusinessrules.vb   hhh" & ex.Message
            objException.GetErrorMessage(ex, strMethodName)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Inserts a customer without wholesale fields through spr_Insert_tbl_mst_customer. It uses the
    ''' same 25-parameter layout, NULL rules and return contract as the first 25 slots of
    ''' InsertWholesalesCustomer: the new code from the output parameter, or 0.
    ''' </summary>
    Public Function InsertData(ByVal objDClass As clsCustomerMaster) As Integer

        ' The bound 24 gives 25 parameters (0 to 24). Adding a field means raising this bound and
        ' filling the new slot.
        Dim arParams(24) As System.Data.SqlClient.SqlParameter
        Dim intResult As Integer

        Try
            arParams(0) = New System.Data.SqlClient.SqlParameter("@custm_name", objDClass.custm_name)
            arParams(1) = New System.Data.SqlClient.SqlParameter("@phone1", objDClass.phone1)
            If (objDClass.ext1 = 0) Then
                arParams(2) = New System.Data.SqlClient.SqlParameter("@ext1", DBNull.Value)
            Else arParams(2) = New System.Data.SqlClient.SqlParameter("@ext1", objDClass.ext1)
            End If
            arParams(3) = New System.Data.SqlClient.SqlParameter("@phone2", objDClass.phone2)
            If (objDClass.ext2 = 0) Then
                arParams(4) = New System.Data.SqlClient.SqlParameter("@ext2", DBNull.Value)
            Else arParams(4) = New System.Data.SqlClient.SqlParameter("@ext2", objDClass.ext2)
            End If
            arParams(5) = New System.Data.SqlClient.SqlParameter("@sex", objDClass.sex)
            If (objDClass.dob <> CDate("12:00:00 AM")) Then
                arParams(6) = New System.Data.SqlClient.SqlParameter("@dob", objDClass.dob)
            Else
                arParams(6) = New System.Data.SqlClient.SqlParameter("@dob", DBNull.Value)
            End If
            arParams(7) = New System.Data.SqlClient.SqlParameter("@email_id", objDClass.email_id)
            arParams(8) = New System.Data.SqlClient.SqlParameter("@civil_id", objDClass.civil_id)
            arParams(9) = New System.Data.SqlClient.SqlParameter("@club_nokia_id", objDClass.club_nokia_id)
            If (objDClass.lty_point_acrd = 0) Then
                arParams(10) = New System.Data.SqlClient.SqlParameter("@lty_point_acrd", DBNull.Value)
            Else arParams(10) = New System.Data.SqlClient.SqlParameter("@lty_point_acrd", objDClass.lty_point_acrd)
            End If
            arParams(11) = New System.Data.SqlClient.SqlParameter("@cat1", objDClass.cat1)
            arParams(12) = New System.Data.SqlClient.SqlParameter("@cat_no1", objDClass.cat_no1)
            arParams(13) = New System.Data.SqlClient.SqlParameter("@cat2", objDClass.cat2)
            arParams(14) = New System.Data.SqlClient.SqlParameter("@cat_no2", objDClass.cat_no2)
            arParams(15) = New System.Data.SqlClient.SqlParameter("@cat3", objDClass.cat3)
            arParams(16) = New System.Data.SqlClient.SqlParameter("@cat_no3", objDClass.cat_no3)
            arParams(17) = New System.Data.SqlClient.SqlParameter("@inv_ref", objDClass.inv_ref)
            arParams(18) = New System.Data.SqlClient.SqlParameter("@reg_dt", objDClass.reg_dt)
            If (objDClass.lty_rst_dt <> CDate("12:00:00 AM")) Then
                arParams(19) = New System.Data.SqlClient.SqlParameter("@lty_rst_dt", objDClass.lty_rst_dt)
            Else
                arParams(19) = New System.Data.SqlClient.SqlParameter("@lty_rst_dt", DBNull.Value)
            End If
            If (objDClass.last_pur_dt <> CDate("12:00:00 AM")) Then
                arParams(20) = New System.Data.SqlClient.SqlParameter("@last_pur_dt", objDClass.last_pur_dt)
            Else
                arParams(20) = New System.Data.SqlClient.SqlParameter("@last_pur_dt", DBNull.Value)
            End If
            ' The generated customer code comes back here. Callers that need the new code rely on
            ' the function's return value, because objDClass is passed ByVal and is not updated.
            arParams(21) = New System.Data.SqlClient.SqlParameter("@custm_code", SqlDbType.Int)
            arParams(21).Direction = ParameterDirection.Output
            arParams(22) = New System.Data.SqlClient.SqlParameter("@upd_by", objDClass.upd_by)
            arParams(23) = New System.Data.SqlClient.SqlParameter("@created_by", objDClass.created_by)
            arParams(24) = New System.Data.SqlClient.SqlParameter("@lty_per_mult", objDClass.lty_per_mult)

            Dim intRecAffected As Integer = SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, _
               "spr_Insert_tbl_mst_customer", arParams)
            If (intRecAffected > 0) Then
                Return CInt(arParams(21).Value)
            Else
                Return 0
            End If

        Catch ex As Exception
            Dim objException As New fccException
            objException.ErrorNumber = ""
            Dim strMethodName As String
            strMethodName = " InsertData in clsCustomerMaster in masterbusinessrules.vb"
            objException.GetErrorMessage(ex, strMethodName)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Updates an existing customer, identified by custm_code, through spr_Update_tbl_mst_customer.
    ''' It returns True only when the procedure reports at least one affected row. An unknown code
    ''' therefore gives False rather than an error.
    ''' </summary>
    Public Function UpdateData(ByVal objDClass As clsCustomerMaster) As Boolean
        Dim arParams(23) As System.Data.SqlClient.SqlParameter
        Dim authMang As New AuthorizationManager
        Try

            ' The key comes first here. In the insert methods, slot 21 holds an output code
            ' instead, so the slot numbers differ between insert and update.
            arParams(0) = New System.Data.SqlClient.SqlParameter("@custm_code", objDClass.custm_code)
            arParams(1) = New System.Data.SqlClient.SqlParameter("@custm_name", objDClass.custm_name)
            arParams(2) = New System.Data.SqlClient.SqlParameter("@phone1", objDClass.phone1)
            ' Unlike the inserts, a zero ext1, ext2 or lty_point_acrd is sent as 0, not NULL. An
            ' update can therefore store 0 where an insert would have stored NULL for the same
            ' object.
            arParams(3) = New System.Data.SqlClient.SqlParameter("@ext1", objDClass.ext1)
            arParams(4) = New System.Data.SqlClient.SqlParameter("@phone2", objDClass.phone2)
            arParams(5) = New System.Data.SqlClient.SqlParameter("@ext2", objDClass.ext2)
            arParams(6) = New System.Data.SqlClient.SqlParameter("@sex", objDClass.sex)
            If (objDClass.dob <> CDate("12:00:00 AM")) Then
                arParams(7) = New System.Data.SqlClient.SqlParameter("@dob", objDClass.dob)
            Else
                arParams(7) = New System.Data.SqlClient.SqlParameter("@dob", DBNull.Value)
            End If
            arParams(8) = New System.Data.SqlClient.SqlParameter("@email_id", objDClass.email_id)
            arParams(9) = New System.Data.SqlClient.SqlParameter("@civil_id", objDClass.civil_id)
            arParams(10) = New System.Data.SqlClient.SqlParameter("@club_nokia_id", objDClass.club_nokia_id)
            arParams(11) = New System.Data.SqlClient.SqlParameter("@lty_point_acrd", objDClass.lty_point_acrd)
            arParams(12) = New System.Data.SqlClient.SqlParameter("@cat1", objDClass.cat1)
            arParams(13) = New System.Data.SqlClient.SqlParameter("@cat_no1", objDClass.cat_no1)
            arParams(14) = New System.Data.SqlClient.SqlParameter("@cat2", objDClass.cat2)
            arParams(15) = New System.Data.SqlClient.SqlParameter("@cat_no2", objDClass.cat_no2)
            arParams(16) = New System.Data.SqlClient.SqlParameter("@cat3", objDClass.cat3)
            arParams(17) = New System.Data.SqlClient.SqlParameter("@cat_no3", objDClass.cat_no3)
            arParams(18) = New System.Data.SqlClient.SqlParameter("@inv_ref", objDClass.inv_ref)
            arParams(19) = New System.Data.SqlClient.SqlParameter("@reg_dt", objDClass.reg_dt)
            If (objDClass.lty_rst_dt <> CDate("12:00:00 AM")) Then
                arParams(20) = New System.Data.SqlClient.SqlParameter("@lty_rst_dt", objDClass.lty_rst_dt)
            Else
                arParams(20) = New System.Data.SqlClient.SqlParameter("@lty_rst_dt", DBNull.Value)
            End If
            If (objDClass.last_pur_dt <> CDate("12:00:00 AM")) Then
                arParams(21) = New System.Data.SqlClient.SqlParameter("@last_pur_dt", objDClass.last_pur_dt)
            Else
                arParams(21) = New System.Data.SqlClient.SqlParameter("@last_pur_dt", DBNull.Value)
            End If
            ' created_by is not sent on update, so the creator recorded at insert is left to the
            ' procedure.
            arParams(22) = New System.Data.SqlClient.SqlParameter("@upd_by", objDClass.upd_by)
            arParams(23) = New System.Data.SqlClient.SqlParameter("@lty_per_mult", objDClass.lty_per_mult)

            Dim intRecAffected As Integer = SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, _
               "spr_Update_tbl_mst_customer", arParams)
            ' A -1 count, which SQL Server reports when NOCOUNT is on, is treated as failure here,
            ' the same as 0.
            If (intRecAffected > 0) Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Dim objException As New fccException
            objException.ErrorNumber = ""
            Dim strMethodName As String
            strMethodName = "UpdateData in clsCustomerMaster in masterbusinessrules.vb"
            objException.GetErrorMessage(ex, strMethodName)
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' Updates a customer including the wholesale fields through
    ''' spr_Update_tbl_mst_customer_wholesales. It uses the same rules as UpdateData for the key,
    ''' raw extensions and date NULLs, and returns True only for a positive affected-row count.
    ''' </summary>
    Public Function UpdateDataWC(ByVal objDClass As clsCustomerMaster) As Boolean
        ' The bound 34 gives 35 slots: the 24 from UpdateData plus 11 wholesale fields.
        Dim arParams(34) As System.Data.SqlClient.SqlParameter
        Try

            arParams(0) = New System.Data.SqlClient.SqlParameter("@custm_code", objDClass.custm_code)
            arParams(1) = New System.Data.SqlClient.SqlParameter("@custm_name", objDClass.custm_name)
            arParams(2) = New System.Data.SqlClient.SqlParameter("@phone1", objDClass.phone1)
            arParams(3) = New System.Data.SqlClient.SqlParameter("@ext1", objDClass.ext1)
            arParams(4) = New System.Data.SqlClient.SqlParameter("@phone2", objDClass.phone2)
            arParams(5) = New System.Data.SqlClient.SqlParameter("@ext2", objDClass.ext2)
            arParams(6) = New System.Data.SqlClient.SqlParameter("@sex", objDClass.sex)
            If (objDClass.dob <> CDate("12:00:00 AM")) Then
                arParams(7) = New System.Data.SqlClient.SqlParameter("@dob", objDClass.dob)
            Else
                arParams(7) = New System.Data.SqlClient.SqlParameter("@dob", DBNull.Value)
            End If
            arParams(8) = New System.Data.SqlClient.SqlParameter("@email_id", objDClass.email_id)
            arParams(9) = New System.Data.SqlClient.SqlParameter("@civil_id", objDClass.civil_id)
            arParams(10) = New System.Data.SqlClient.SqlParameter("@club_nokia_id", objDClass.club_nokia_id)
            arParams(11) = New System.Data.SqlClient.SqlParameter("@lty_point_acrd", objDClass.lty_point_acrd)
            arParams(12) = New System.Data.SqlClient.SqlParameter("@cat1", objDClass.cat1)
            arParams(13) = New System.Data.SqlClient.SqlParameter("@cat_no1", objDClass.cat_no1)
            arParams(14) = New System.Data.SqlClient.SqlParameter("@cat2", objDClass.cat2)
            arParams(15) = New System.Data.SqlClient.SqlParameter("@cat_no2", objDClass.cat_no2)
            arParams(16) = New System.Data.SqlClient.SqlParameter("@cat3", objDClass.cat3)
            arParams(17) = New System.Data.SqlClient.SqlParameter("@cat_no3", objDClass.cat_no3)
            arParams(18) = New System.Data.SqlClient.SqlParameter("@inv_ref", objDClass.inv_ref)
            arParams(19) = New System.Data.SqlClient.SqlParameter("@reg_dt", objDClass.reg_dt)
            If (objDClass.lty_rst_dt <> CDate("12:00:00 AM")) Then
                arParams(20) = New System.Data.SqlClient.SqlParameter("@lty_rst_dt", objDClass.lty_rst_dt)
            Else
                arParams(20) = New System.Data.SqlClient.SqlParameter("@lty_rst_dt", DBNull.Value)
            End If
            If (objDClass.last_pur_dt <> CDate("12:00:00 AM")) Then
                arParams(21) = New System.Data.SqlClient.SqlParameter("@last_pur_dt", objDClass.last_pur_dt)
            Else
                arParams(21) = New System.Data.SqlClient.SqlParameter("@last_pur_dt", DBNull.Value)
            End If
            arParams(22) = New System.Data.SqlClient.SqlParameter("@upd_by", objDClass.upd_by)
            arParams(23) = New System.Data.SqlClient.SqlParameter("@lty_per_mult", objDClass.lty_per_mult)
            ' The wholesale fields are ordered differently here than in InsertWholesalesCustomer
            ' (address precedes subRegion). This is harmless, because parameters bind by name.
            arParams(24) = New System.Data.SqlClient.SqlParameter("@region_code", objDClass.region_code)
            arParams(25) = New System.Data.SqlClient.SqlParameter("@custm_class", objDClass.custm_class)
            arParams(26) = New System.Data.SqlClient.SqlParameter("@fax", objDClass.fax)
            arParams(27) = New System.Data.SqlClient.SqlParameter("@address", objDClass.address)
            arParams(28) = New System.Data.SqlClient.SqlParameter("@subRegion", objDClass.subRegion)
            arParams(29) = New System.Data.SqlClient.SqlParameter("@shopName", objDClass.shopName)
            arParams(30) = New System.Data.SqlClient.SqlParameter("@nokia_code", objDClass.Nokia_code)
            arParams(31) = New System.Data.SqlClient.SqlParameter("@nokia_class", objDClass.Nokia_class)
            arParams(32) = New System.Data.SqlClient.SqlParameter("@nokia_zone", objDClass.Nokia_zone)
            arParams(33) = New System.Data.SqlClient.SqlParameter("@nokia_city", objDClass.Nokia_city)
            arParams(34) = New System.Data.SqlClient.SqlParameter("@nokia_province", objDClass.Nokia_province)
            ' Failures are logged with the same "UpdateData" label as the non-wholesale update, so
            ' the log text alone does not say which update failed.
            Dim intRecAffected As Integer = SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, _
               "spr_Update_tbl_mst_customer_wholesales", arParams)
            If (intRecAffected > 0) Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Dim objException As New fccException
            objException.ErrorNumber = ""
            Dim strMethodName As String
            strMethodName = "UpdateData in clsCustomerMaster in masterbusinessrules.vb"
            objException.GetErrorMessage(ex, strMethodName)
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Sends a minimal customer (name, phone, registration date, creator, multiplier) to
    ''' spr_Update_Insert_tbl_mst_customer. The object is ByRef and modified on success, so the
    ''' caller's instance then holds the resulting code.
    ''' </summary>
    Public Function UpdateInsertCustomer(ByRef objDClass As clsCustomerMaster) As Integer
        Dim arParams(5) As System.Data.SqlClient.SqlParameter

        Try
            arParams(0) = New System.Data.SqlClient.SqlParameter("@custm_name", objDClass.custm_name)
            arParams(1) = New System.Data.SqlClient.SqlParameter("@phone1", objDClass.phone1)
            ' The output parameter returns the customer code chosen or created by the procedure.
            arParams(2) = New System.Data.SqlClient.SqlParameter("@custm_code", SqlDbType.Int)
            arParams(2).Direction = ParameterDirection.Output
            arParams(3) = New System.Data.SqlClient.SqlParameter("@reg_dt", objDClass.reg_dt)
            arParams(4) = New System.Data.SqlClient.SqlParameter("@created_by", objDClass.created_by)
            arParams(5) = New System.Data.SqlClient.SqlParameter("@lty_per_mult", objDClass.lty_per_mult)
            Dim intRecAffected As Integer = SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, _
               "spr_Update_Insert_tbl_mst_customer", arParams)
            If (intRecAffected > 0) Then
                ' The returned code is written back into the caller's object. The same code is
                ' also the function result, so a caller can use either.
                objDClass.custm_code = CInt(arParams(2).Value)
                ' The loyalty points on the object are reset to 0 after a successful call,
                ' regardless of what the database holds for that customer.
                objDClass.lty_point_acrd = 0
                Return CInt(arParams(2).Value)
            Else
                Return 0
            End If
        Catch ex As Exception
            Dim objException As New fccException
            objException.ErrorNumber = ""
            Dim strMethodName As String
            strMethodName = " InsertData in clsCustomerMaster in masterbusinessrules.vb"
            objException.GetErrorMessage(ex, strMethodName)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Like UpdateInsertCustomer, but it also sends the region code and receives the customer's
    ''' loyalty points back through a second output parameter. Both outputs are copied into the
    ''' ByRef object when the procedure reports affected rows.
    ''' </summary>
    Public Function UpdateInsertCustomerRegion(ByRef objDClass As clsCustomerMaster) As Integer
        Dim arParams(7) As System.Data.SqlClient.SqlParameter

        Try
            If objDClass.email_id <> String.Empty Then
                arParams(0) = New System.Data.SqlClient.SqlParameter("@custm_name", objDClass.custm_name + "," + objDClass.email_id)
            Else
                arParams(0) = New System.Data.SqlClient.SqlParameter("@custm_name", objDClass.custm_name)
            End If
            arParams(1) = New System.Data.SqlClient.SqlParameter("@phone1", objDClass.phone1)
            arParams(2) = New System.Data.SqlClient.SqlParameter("@custm_code", SqlDbType.Int)
            arParams(2).Direction = ParameterDirection.Output
            arParams(3) = New System.Data.SqlClient.SqlParameter("@reg_dt", objDClass.reg_dt)
            arParams(4) = New System.Data.SqlClient.SqlParameter("@created_by", objDClass.created_by)
            arParams(5) = New System.Data.SqlClient.SqlParameter("@lty_per_mult", objDClass.lty_per_mult)
            ' The parameter is named @region here, not @region_code as in the wholesale methods,
            ' so it must match this procedure's own declaration.
            arParams(6) = New System.Data.SqlClient.SqlParameter("@region", objDClass.region_code)
            ' This output parameter carries the points value from the procedure. It is read only
            ' after a successful execution.
            arParams(7) = New System.Data.SqlClient.SqlParameter("@lty_point_acrd", SqlDbType.Int)
            arParams(7).Direction = ParameterDirection.Output
            Dim intRecAffected As Integer = SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, _
               "spr_Update_Insert_tbl_mst_customer_region", arParams)
            If (intRecAffected > 0) Then
                objDClass.custm_code = CInt(arParams(2).Value)
                ' A NULL points output leaves the object's existing lty_point_acrd unchanged,
                ' rather than forcing it to 0 as UpdateInsertCustomer does.
                If Not IsDBNull(arParams(7).Value) Then objDClass.lty_point_acrd = CInt(arParams(7).Value)
                Return CInt(arParams(2).Value)
            Else
                Return 0
            End If
        Catch ex As Exception
            Dim objException As New fccException
            objException.ErrorNumber = ""
            Dim strMethodName As String
            strMethodName = " InsertData in clsCustomerMaster in masterbusinessrules.vb"
            objException.GetErrorMessage(ex, strMethodName)
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Deletes the customer with objDClass.custm_code through spr_Delete_tbl_mst_customer. Only the
    ''' code is read from the object.
    ''' </summary>
    Public Function DeleteData(ByVal objDClass As clsCustomerMaster) As Boolean
        Dim arParams(0) As System.Data.SqlClient.SqlParameter
        Dim intResult As Integer
        Dim authMang As New AuthorizationManager
        Try
            arParams(0) = New System.Data.SqlClient.SqlParameter("@custm_code", objDClass.custm_code)
            Dim intRecAffected As Integer = SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, _
               "spr_Delete_tbl_mst_customer", arParams)
            ' The test is "not zero" rather than "greater than zero", so a -1 count is reported as
            ' a successful delete, unlike the insert and update methods.
            If (intRecAffected <> 0) Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Dim objException As New fccException
            objException.ErrorNumber = ""
            Dim strMethodName As String
            strMethodName = " DeleteData in clsCustomerMaster in masterbusinessrules.vb"
            objException.GetErrorMessage(ex, strMethodName)
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Loads one customer into the ByRef object. With the default selector "C" it matches by
    ''' objClassData.custm_code; with any other selector it matches by phone1. It returns True when
    ''' a row was found and copied, and False when nothing matched, in which case the object is left
    ''' untouched.
    ''' </summary>
    Public Function LoadData(ByRef objClassData As clsCustomerMaster, Optional ByVal strSelction As String = "C") As Boolean
        SecurityInfo.setMethodName("LoadData")
        SecurityInfo.setClsName("clsCustomerMasterHandler")
        Dim strSelctionCriteria As String

        ' In "C" mode the code is concatenated into the SQL text, so custm_code must already be
        ' set on the object. Any other value, such as "P", switches to the parameterized phone
        ' lookup.
        If strSelction = "C" Then
            strSelctionCriteria = "custm_code = " & objClassData.custm_code
        Else
            strSelctionCriteria = "phone1 = @phone1"
        End If


        Dim arParams(0) As System.Data.SqlClient.SqlParameter
        Dim blnFound As Boolean = False
        Dim strSQL As String
        Dim strMessage As String

        Try

            ' ISNULL turns most nullable columns into empty strings at the database. The reader
            ' can then assign them straight to properties, while dob, the reset and purchase
            ' dates, and lty_point_acrd stay raw and are checked for DBNull below.
            strSQL = "SELECT custm_code, custm_name ,phone1, ISNULL(ext1,'') ext1, ISNULL(phone2,'') phone2, " & _
             "ISNULL(ext2,'') ext2, sex , dob, ISNULL(email_id,'') email_id, ISNULL(civil_id,'') civil_id, " & _
             "ISNULL(club_nokia_id,'') club_nokia_id, lty_point_acrd, ISNULL(cat1,'') cat1, ISNULL(cat_no1,'') cat_no1, " & _
             "ISNULL(cat2,'') cat2, ISNULL(cat_no2,'') cat_no2, ISNULL(cat3,'') cat3, ISNULL(cat_no3,'') cat_no3, " & _
             "ISNULL(inv_ref,'') inv_ref, reg_dt, lty_rst_dt, last_pur_dt,upd_by,upd_dt,created_by,created_dt,lty_per_mult " & _
             "FROM tbl_mst_customer WHERE " & strSelctionCriteria
            ' @phone1 is always attached, even in code mode where the SQL does not reference it.
            ' If() maps a Nothing phone to an empty string so the parameter still has a value.
            arParams(0) = New System.Data.SqlClient.SqlParameter("@phone1", If(objClassData.phone1, String.Empty))
            Dim drObj As SqlClient.SqlDataReader
            drObj = SqlHelper.ExecuteReader(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, strSQL, arParams)
            Try
            ' Only the first row is read. If several customers share the phone number, the first
            ' one the server returns is loaded and the rest are ignored.
            If drObj.Read Then
                ' Assign values to Data Members
                objClassData.custm_code = drObj("custm_code")
                objClassData.custm_name = drObj("custm_name")
                objClassData.phone1 = drObj("phone1")
                ' Because ext1 is wrapped in ISNULL in the SELECT, the DBNull branch is a
                ' fallback. A stored NULL normally arrives as the ISNULL replacement value
                ' instead.
                If IsDBNull(drObj("ext1")) Then objClassData.ext1 = 0 Else objClassData.ext1 = drObj("ext1")
                objClassData.phone2 = drObj("phone2")
                If IsDBNull(drObj("ext2")) Then objClassData.ext2 = 0 Else objClassData.ext2 = drObj("ext2")
                objClassData.sex = drObj("sex")
                ' A NULL dob leaves the object's previous dob in place, which for a fresh object
                ' is the default date the write methods treat as "no date."
                If Not IsDBNull(drObj("dob")) Then objClassData.dob = drObj("dob")
                objClassData.email_id = drObj("email_id")
                objClassData.civil_id = drObj("civil_id")
                objClassData.club_nokia_id = drObj("club_nokia_id")
                If IsDBNull(drObj("lty_point_acrd")) Then objClassData.lty_point_acrd = 0 Else objClassData.lty_point_acrd = drObj("lty_point_acrd")
                objClassData.cat1 = drObj("cat1")
                objClassData.cat_no1 = drObj("cat_no1")
                objClassData.cat2 = drObj("cat2")
                objClassData.cat_no2 = drObj("cat_no2")
                objClassData.cat3 = drObj("cat3")
                objClassData.cat_no3 = drObj("cat_no3")
                objClassData.inv_ref = drObj("inv_ref")
                objClassData.lty_per_mult = drObj("lty_per_mult")
                objClassData.reg_dt = drObj("reg_dt")
                If Not IsDBNull(drObj("lty_rst_dt")) Then objClassData.lty_rst_dt = drObj("lty_rst_dt")
                If Not IsDBNull(drObj("last_pur_dt")) Then objClassData.last_pur_dt = drObj("last_pur_dt")
                objClassData.created_by = drObj("created_by")
                objClassData.upd_by = drObj("upd_by")
                objClassData.upd_dt = drObj("upd_dt")
                objClassData.created_dt = drObj("created_dt")

                blnFound = True
            End If
            Finally
            ' The reader is closed in Finally so the connection is released whether copying
            ' succeeds or a conversion throws. Any exception then reaches the outer catch.
            drObj.Close()
            End Try
            ' blnFound stays False when Read returns no row.
            Return blnFound
        Catch ex As Exception
            Dim objException As New fccException
            objException.ErrorNumber = ""
            Dim strMethodName As String
            strMethodName = " LoadData in clsCustomerMaster in masterbusinessrules.vb"
            objException.GetErrorMessage(ex, strMethodName)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Wholesale variant of LoadData. It uses the same selector rule ("C" by code, otherwise by
    ''' phone), reads the same base columns plus region, class, contact and the five extra
    ''' classification columns, and leaves the object untouched when no row matches.
    ''' </summary>
    Public Function LoadDataWC(ByRef objClassData As clsCustomerMaster, Optional ByVal strSelction As String = "C") As Boolean
        SecurityInfo.setMethodName("LoadDataWC")
        SecurityInfo.setClsName("clsCustomerMasterHandler")
        Dim strSelctionCriteria As String

        If strSelction = "C" Then
            strSelctionCriteria = "custm_code = " & objClassData.custm_code
        Else
            strSelctionCriteria = "phone1 = @phone1"
        End If


        Dim arParams(0) As System.Data.SqlClient.SqlParameter
        Dim blnFound As Boolean = False
        Dim strSQL As String
        Dim strMessage As String

        Try

            ' The extra wholesale columns fax, address, subRegion, shopName, region_code and
            ' custm_class are not wrapped in ISNULL, which is why they get individual DBNull
            ' checks below. The five trailing code columns are wrapped, so they are assigned
            ' directly.
            strSQL = "SELECT custm_code, custm_name ,phone1, ISNULL(ext1,'') ext1, ISNULL(phone2,'') phone2, " & _
             "ISNULL(ext2,'') ext2, sex , dob, ISNULL(email_id,'') email_id, ISNULL(civil_id,'') civil_id, " & _
             "ISNULL(club_nokia_id,'') club_nokia_id, lty_point_acrd, ISNULL(cat1,'') cat1, ISNULL(cat_no1,'') cat_no1, " & _
             "ISNULL(cat2,'') cat2, ISNULL(cat_no2,'') cat_no2, ISNULL(cat3,'') cat3, ISNULL(cat_no3,'') cat_no3, " & _
             "ISNULL(inv_ref,'') inv_ref, reg_dt, lty_rst_dt, last_pur_dt,upd_by,upd_dt,created_by,created_dt,lty_per_mult " & _
             ",region_code,custm_class,fax,address,subRegion,shopName,isnull(nokia_code,'') nokia_code ,isnull(nokia_class,'') nokia_class , isnull(nokia_zone,'')nokia_zone ,isnull(nokia_city,'')nokia_city ,isnull(nokia_province,'') nokia_province " & _
             "FROM tbl_mst_customer WHERE " & strSelctionCriteria
            arParams(0) = New System.Data.SqlClient.SqlParameter("@phone1", If(objClassData.phone1, String.Empty))
            Dim drObj As SqlClient.SqlDataReader
            drObj = SqlHelper.ExecuteReader(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, strSQL, arParams)
            Try
            If drObj.Read Then
                ' Assign values to Data Members
                objClassData.custm_code = drObj("custm_code")
                objClassData.custm_name = drObj("custm_name")
                objClassData.phone1 = drObj("phone1")
                ' A NULL in any of these optional columns keeps the object's current value, so
                ' reusing one object for several loads can carry a value over from an earlier
                ' customer.
                If Not IsDBNull(drObj("fax")) Then objClassData.fax = drObj("fax")
                If Not IsDBNull(drObj("subRegion")) Then objClassData.subRegion = drObj("subRegion")
                If Not IsDBNull(drObj("shopName")) Then objClassData.shopName = drObj("shopName")
                If Not IsDBNull(drObj("address")) Then objClassData.address = drObj("address")
                If IsDBNull(drObj("ext1")) Then objClassData.ext1 = 0 Else objClassData.ext1 = drObj("ext1")
                objClassData.phone2 = drObj("phone2")
                If IsDBNull(drObj("ext2")) Then objClassData.ext2 = 0 Else objClassData.ext2 = drObj("ext2")
                objClassData.sex = drObj("sex")
                If Not IsDBNull(drObj("dob")) Then objClassData.dob = drObj("dob")
                objClassData.email_id = drObj("email_id")
                objClassData.civil_id = drObj("civil_id")
                objClassData.club_nokia_id = drObj("club_nokia_id")
                If IsDBNull(drObj("lty_point_acrd")) Then objClassData.lty_point_acrd = 0 Else objClassData.lty_point_acrd = drObj("lty_point_acrd")
                objClassData.cat1 = drObj("cat1")
                objClassData.cat_no1 = drObj("cat_no1")
                objClassData.cat2 = drObj("cat2")
                objClassData.cat_no2 = drObj("cat_no2")
                objClassData.cat3 = drObj("cat3")
                objClassData.cat_no3 = drObj("cat_no3")
                objClassData.inv_ref = drObj("inv_ref")
                objClassData.lty_per_mult = drObj("lty_per_mult")
                objClassData.reg_dt = drObj("reg_dt")
                If Not IsDBNull(drObj("lty_rst_dt")) Then objClassData.lty_rst_dt = drObj("lty_rst_dt")
                If Not IsDBNull(drObj("last_pur_dt")) Then objClassData.last_pur_dt = drObj("last_pur_dt")
                objClassData.created_by = drObj("created_by")
                objClassData.upd_by = drObj("upd_by")
                objClassData.upd_dt = drObj("upd_dt")
                objClassData.created_dt = drObj("created_dt")

                If Not IsDBNull(drObj("region_code")) Then objClassData.region_code = drObj("region_code")

                If Not IsDBNull(drObj("custm_class")) Then objClassData.custm_class = drObj("custm_class")

                ' These five are safe to assign without checks, because the SELECT replaced their
                ' NULLs with empty strings.
                objClassData.Nokia_city = drObj("nokia_city")
                objClassData.Nokia_class = drObj("nokia_class")
                objClassData.Nokia_code = drObj("nokia_code")
                objClassData.Nokia_province = drObj("nokia_province")
                objClassData.Nokia_zone = drObj("nokia_zone")

                blnFound = True
            End If
            Finally
            drObj.Close()
            End Try
            Return blnFound
        Catch ex As Exception
            Dim objException As New fccException
            objException.ErrorNumber = ""
            Dim strMethodName As String
            ' The exception message is put in front of the method label here, while LoadData logs
            ' the label alone.
            strMethodName = ex.Message & " LoadDataWC in clsCustomerMaster in masterbusinessrules.vb"
            objException.GetErrorMessage(ex, strMethodName)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns every customer except the one named first in the "cashcustomer" setting. Each row is
    ''' joined with its region name and ordered by region, then customer name. Customers whose
    ''' region_code has no match in tbl_mst_region are left out by the join.
    ''' </summary>
    Public Function listDataWC() As DataSet
        Dim strResponse As String = ""
        Dim strFinsihingCode As String
        strFinsihingCode = ""
        SecurityInfo.setMethodName("listDataWC")
        SecurityInfo.setClsName("clsCustomerMasterHandler")
        Dim authMang As New AuthorizationManager
        Try
            ' The setting is trimmed and split on commas, and only the first entry is used. For
            ' example, "105,Walk-in" gives Adata(0) = "105".
            strResponse = Trim(System.Configuration.ConfigurationSettings.AppSettings.Get("cashcustomer"))
            Dim Adata() As String = Split(strResponse, ",")
            ' Convert.ToInt32 makes a non-numeric first entry fail here with a FormatException,
            ' which is logged and rethrown. A valid number is stored back as its string form, so
            ' "105" stays "105" and " 105" cannot reach here because of the Trim.
            strFinsihingCode = Convert.ToInt32(Adata(0))
            Dim strSQL As String
            ' The excluded code is quoted as a string literal in the SQL, for example custm_code
            ' <> '105', and SQL Server converts it for the comparison.
            strSQL = "select c.custm_code,c.custm_name,c.phone1,c.lty_per_mult," & _
 "c.ext1,c.phone2,c.ext2,c.sex,c.dob,c.email_id,c.civil_id," & _
 "c.club_nokia_id,c.lty_point_acrd,c.cat1,c.cat_no1,c.cat2," & _
 "c.cat_no2,c.cat3,c.cat_no3,c.inv_ref,c.reg_dt,c.lty_rst_dt," & _
 "c.last_pur_dt,c.created_by,c.created_dt,c.upd_dt,c.upd_by ,r.region_name " & _
 ",c.nokia_code ,c.nokia_class , c.nokia_zone , c.nokia_city , c.nokia_province " & _
 "from tbl_mst_customer c ,tbl_mst_region r " & _
 "where c.region_code =r.region_code AND custm_code <> '" & strFinsihingCode & "' order by region_name,custm_name"

            Dim ds As DataSet
            ds = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, strSQL)
            Return ds
        Catch ex As Exception
            Dim objException As New fccException
            objException.ErrorNumber = ""
            Dim strMethodName As String
            strMethodName = " listData in clsCustomerMaster in masterbusinessrules.vb"
            objException.GetErrorMessage(ex, strMethodName)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Searches customers with their region name, excluding the "cashcustomer" code and ordering by
    ''' region, then customer name. strSearch is inserted as raw SQL right after the FROM list, so
    ''' callers pass either an empty string or a complete WHERE clause.
    ''' </summary>
    Public Function SearchDataWC(ByVal strSearch As String) As System.Data.DataSet
        Dim strResponse As String = ""
        Dim strFinsihingCode As String
        strFinsihingCode = ""
        Try
            strResponse = Trim(System.Configuration.ConfigurationSettings.AppSettings.Get("cashcustomer"))
            Dim Adata() As String = Split(strResponse, ",")
            strFinsihingCode = Convert.ToInt32(Adata(0))
            Dim strSQL As String

            strSQL = "select custm_code,custm_name,phone1,dob,civil_id,lty_per_mult,region_name FROM tbl_mst_customer  , tbl_mst_region  "
            ' The code appends " AND ..." after strSearch, so a non-empty search must start with
            ' WHERE. For example, " where custm_name like 'A%'" becomes "... where custm_name like
            ' 'A%' AND custm_code <> '105' AND tbl_mst_customer.region_code = ...". strSearch must
            ' not be Nothing, because Equals is called on it.
            If Not strSearch.Equals("") Then
                strSQL = strSQL & strSearch & " AND custm_code <> '" & strFinsihingCode & "'"
            Else
                strSQL = strSQL & " where custm_code <> '" & strFinsihingCode & "'"
            End If

            ' The join condition is added after the search text, and the two tables are listed
            ' with commas. Without this line the query would return a cross product of customers
            ' and regions.
            strSQL = strSQL + " AND tbl_mst_customer.region_code = tbl_mst_region.region_code "
            strSQL = strSQL + " ORDER BY region_name,custm_name"

            Dim ds As System.Data.DataSet
            ds = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, strSQL)
            Return ds
        Catch ex As Exception
            Dim objException As New fccException
            objException.ErrorNumber = ""
            Dim strMethodName As String
            strMethodName = " searchData in clsCustomerMaster in masterbusinessrules.vb " & " + Ex.message"
            objException.GetErrorMessage(ex, strMethodName)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Like SearchDataWC, but it also joins tbl_mst_user on salesrep_code to add the sales rep's
    ''' user_name. When salesRep is anything other than the exact lowercase string "all", results
    ''' are filtered to that rep through a bound parameter.
    ''' </summary>
    Public Function SearchDataWC_SalesRep(ByVal strSearch As String, ByVal salesRep As String) As System.Data.DataSet
        Dim strResponse As String = ""
        Dim strFinsihingCode As String
        strFinsihingCode = ""
        Try
            strResponse = Trim(System.Configuration.ConfigurationSettings.AppSettings.Get("cashcustomer"))
            Dim Adata() As String = Split(strResponse, ",")
            strFinsihingCode = Convert.ToInt32(Adata(0))
            Dim strSQL As String

            ' civil_id is qualified with the table name because the added user table is in the
            ' same FROM list, where an unqualified name could be ambiguous.
            strSQL = "select custm_code,custm_name,phone1,dob,tbl_mst_customer.civil_id,lty_per_mult,region_name,salesrep_code,user_name,shopName,subRegion FROM tbl_mst_customer , tbl_mst_region  ,tbl_mst_user  "
            If Not strSearch.Equals("") Then
                strSQL = strSQL & strSearch & " AND custm_code <> '" & strFinsihingCode & "'"
            Else
                ' No leading space before "where" here. The FROM string above ends with spaces, so
                ' the concatenation still forms valid SQL.
                strSQL = strSQL & "where custm_code <> '" & strFinsihingCode & "'"
            End If
            strSQL = strSQL & " and user_code = salesrep_code AND tbl_mst_customer.region_code = tbl_mst_region.region_code "

            Dim salesParams As New List(Of SqlParameter)
            ' The comparison is case-sensitive, so "All" is treated as a rep code, not as "no
            ' filter." The parameter list stays empty for "all", and ToArray then passes an empty
            ' array.
            If Not salesRep.Equals("all") Then
                strSQL = strSQL & " and salesrep_code= @salesRep "
                salesParams.Add(New System.Data.SqlClient.SqlParameter("@salesRep", salesRep))
            End If

            ' Rows are ordered by region, customer name, then rep name.
            strSQL = strSQL + " ORDER BY region_name,custm_name , user_name"

            Dim ds As System.Data.DataSet
            ds = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, strSQL, salesParams.ToArray())
            Return ds
        Catch ex As Exception
            Dim objException As New fccException
            objException.ErrorNumber = ""
            Dim strMethodName As String
            strMethodName = " searchData in clsCustomerMaster in masterbusinessrules.vb"
            objException.GetErrorMessage(ex, strMethodName)
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Runs spr_Update_tbl_mst_customer_disc_class for a date range. The function declares no
    ''' return type and never assigns a result, so callers receive Nothing. The affected-row count
    ''' is discarded.
    ''' </summary>
    Public Function UpdateCustDiscountClass(ByVal from_dt As String, ByVal to_dt As String)
        Try
            Dim arParams(1) As System.Data.SqlClient.SqlParameter
            ' Both date strings go through clsCommonFunctions.InvertDateMonth before binding, so
            ' callers pass dates in whatever format that helper expects rather than in SQL
            ' Server's format.
            arParams(0) = New System.Data.SqlClient.SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(from_dt))
            arParams(1) = New System.Data.SqlClient.SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(to_dt))
            Dim intRecAffected As Integer = SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, _
            "spr_Update_tbl_mst_customer_disc_class", arParams)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the result of spr_Get_customer_disc_class unchanged, with no parameters.
    ''' </summary>
    Public Function GetCustDiscountClass() As System.Data.DataSet
        Try
            Return SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_Get_customer_disc_class")
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Calls the same procedure as GetCustDiscountClass, so the two return the same data.
    ''' </summary>
    Public Function GetCustDiscountClass2008() As System.Data.DataSet
        Try
            Return SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_Get_customer_disc_class")
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the result of spr_Get_customer_disc_class_report with no parameters.
    ''' </summary>
    Public Function GetCustDiscountClassReport() As System.Data.DataSet
        Try
            Return SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_Get_customer_disc_class_report")
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Calls the same procedure as GetCustDiscountClassReport.
    ''' </summary>
    Public Function GetCustDiscountClassReport2008() As System.Data.DataSet
        Try
            Return SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_Get_customer_disc_class_report")
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Lists all base customer columns for every customer except the "cashcustomer" code, ordered
    ''' by name. There is no region join, so customers without a matching region are included here,
    ''' unlike in listDataWC.
    ''' </summary>
    Public Function listData() As DataSet
        Dim strResponse As String = ""
        Dim strFinsihingCode As String
        strFinsihingCode = ""
        SecurityInfo.setMethodName("listData")
        SecurityInfo.setClsName("clsCustomerMasterHandler")
        Dim authMang As New AuthorizationManager
        Try
            ' The excluded code is read the same way as in listDataWC: the first comma-separated
            ' entry, validated as an integer.
            strResponse = Trim(System.Configuration.ConfigurationSettings.AppSettings.Get("cashcustomer"))
            Dim Adata() As String = Split(strResponse, ",")
            strFinsihingCode = Convert.ToInt32(Adata(0))
            Dim strSQL As String
            strSQL = "select custm_code,custm_name,phone1,lty_per_mult," & _
 "ext1,phone2,ext2,sex,dob,email_id,civil_id," & _
 "club_nokia_id,lty_point_acrd,cat1,cat_no1,cat2," & _
 "cat_no2,cat3,cat_no3,inv_ref,reg_dt,lty_rst_dt," & _
 "last_pur_dt,created_by,created_dt,upd_dt,upd_by from tbl_mst_customer where custm_code <> '" & strFinsihingCode & "' order by custm_name"

            Dim ds As DataSet
            ds = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, strSQL)
            Return ds
        Catch ex As Exception
            Dim objException As New fccException
            objException.ErrorNumber = ""
            Dim strMethodName As String
            strMethodName = " listData in clsCustomerMaster in masterbusinessrules.vb"
            objException.GetErrorMessage(ex, strMethodName)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Base search without the region join. strSearch follows the same contract as SearchDataWC:
    ''' empty, or a full WHERE clause that the method extends with " AND custm_code &lt;&gt; '...'".
    ''' </summary>
    Public Function SearchData(ByVal strSearch As String) As System.Data.DataSet
        Dim strResponse As String = ""
        Dim strFinsihingCode As String
        strFinsihingCode = ""
        Try
            strResponse = Trim(System.Configuration.ConfigurationSettings.AppSettings.Get("cashcustomer"))
            Dim Adata() As String = Split(strResponse, ",")
            strFinsihingCode = Convert.ToInt32(Adata(0))
            Dim strSQL As String
            ' The FROM clause ends without a trailing space, so a non-empty strSearch needs its
            ' own leading space before WHERE.
            strSQL = "select custm_code,custm_name,phone1,dob,civil_id,lty_per_mult FROM tbl_mst_customer"
            If Not strSearch.Equals("") Then
                strSQL = strSQL & strSearch & " AND custm_code <> '" & strFinsihingCode & "'"
            Else
                strSQL = strSQL & " where custm_code <> '" & strFinsihingCode & "'"

            End If

            Dim ds As System.Data.DataSet
            ds = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, strSQL)
            Return ds
        Catch ex As Exception
            Dim objException As New fccException
            objException.ErrorNumber = ""
            Dim strMethodName As String
            strMethodName = " searchData in clsCustomerMaster in masterbusinessrules.vb hh" & ex.Message
            objException.GetErrorMessage(ex, strMethodName)
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Builds a customer-category dropdown source from tbl_mst_group rows with gp_code_def 'cust'.
    ''' A "--Select--" row with code '0' is prepended through UNION. cat is either "all" or a
    ''' slash-separated list of codes to exclude.
    ''' </summary>
    Public Function getCategoryData(ByVal cat As String) As System.Data.DataSet
        SecurityInfo.setMethodName("getCategoryData")
        SecurityInfo.setClsName("clsCustomerMasterHandler")
        Dim authMang As New AuthorizationManager
        Try
            Dim eventid As String
            eventid = ""
            Dim strSQL As String
            ' UNION also removes duplicate rows and does not fix an order, so the placeholder's
            ' position depends on the server.
            strSQL = "Select '0' as gp_code, '--Select--' as gp_desc UNION "
            ' The split happens before the "all" check, so a Nothing cat fails here. An empty cat
            ' splits into one empty element, which then excludes gp_code ''.
            Dim Adata() As String = cat.Split("/"c)
            Dim catParams As New List(Of SqlParameter)
            If cat.Equals("all") Then
                strSQL = strSQL & "SELECT gp_code, gp_desc FROM tbl_mst_group WHERE (gp_code_def = 'cust')"
            Else
                strSQL = strSQL & "SELECT gp_code, gp_desc FROM tbl_mst_group WHERE (gp_code_def = 'cust')"

                ' Each excluded code gets its own numbered parameter. For example, "A1/B2" adds "
                ' and gp_code <> @gp0 and gp_code <> @gp1" with @gp0 = "A1" and @gp1 = "B2".
                For i As Integer = 0 To Adata.Length - 1
                    strSQL = strSQL & " and gp_code <> @gp" & i
                    catParams.Add(New System.Data.SqlClient.SqlParameter("@gp" & i, Adata(i)))
                Next
            End If

            Dim ds As System.Data.DataSet
            ds = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, strSQL, catParams.ToArray())
            Return ds
        Catch ex As Exception
            Dim objException As New fccException
            objException.ErrorNumber = ""
            Dim strMethodName As String
            strMethodName = " getcategory in clsCustomerMaster in masterbusinessrules.vb"
            objException.GetErrorMessage(ex, strMethodName)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Same as getCategoryData, but it reads groups with gp_code_def 'cus2'. The "all" and
    ''' slash-list rules and the placeholder row are the same.
    ''' </summary>
    Public Function getCategory2Data(ByVal cat As String) As System.Data.DataSet
        SecurityInfo.setMethodName("getCategoryData")
        SecurityInfo.setClsName("clsCustomerMasterHandler")
        Dim authMang As New AuthorizationManager
        Try
            Dim eventid As String
            eventid = ""
            Dim strSQL As String
            strSQL = "Select '0' as gp_code, '--Select--' as gp_desc UNION "
            Dim Adata() As String = cat.Split("/"c)
            Dim catParams As New List(Of SqlParameter)
            If cat.Equals("all") Then
                strSQL = strSQL & "SELECT gp_code, gp_desc FROM tbl_mst_group WHERE (gp_code_def = 'cus2')"
            Else
                strSQL = strSQL & "SELECT gp_code, gp_desc FROM tbl_mst_group WHERE (gp_code_def = 'cus2')"

                For i As Integer = 0 To Adata.Length - 1
                    strSQL = strSQL & " and gp_code <> @gp" & i
                    catParams.Add(New System.Data.SqlClient.SqlParameter("@gp" & i, Adata(i)))
                Next
            End If

            Dim ds As System.Data.DataSet
            ds = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, strSQL, catParams.ToArray())
            Return ds
        Catch ex As Exception
            Dim objException As New fccException
            objException.ErrorNumber = ""
            Dim strMethodName As String
            strMethodName = " getcategory in clsCustomerMaster in masterbusinessrules.vb"
            objException.GetErrorMessage(ex, strMethodName)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs spr_Shops_rpt for a branch and date range and returns its dataset. The dates are passed
    ''' as the caller's strings, without the InvertDateMonth step used by UpdateCustDiscountClass.
    ''' </summary>
    Public Function getShopsCounts(ByVal branchCode As String, ByVal fromDate As String, ByVal toDate As String) As System.Data.DataSet
        Dim arParams(2) As System.Data.SqlClient.SqlParameter

        Try
            arParams(0) = New System.Data.SqlClient.SqlParameter("@branchCode", branchCode)
            arParams(1) = New System.Data.SqlClient.SqlParameter("@fromDate", fromDate)
            arParams(2) = New System.Data.SqlClient.SqlParameter("@toDate", toDate)
            Return SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, _
           "spr_Shops_rpt", arParams)
        Catch ex As Exception
            Dim objException As New fccException
            ' Only strMethodName is used. The log label here is the fixed text "InsertData".
            Dim strMessage, strFormCode, strEventName, strMethodName As String
            strMethodName = "InsertData"
            objException.GetErrorMessage(ex, strMethodName)
            Throw ex
        End Try
    End Function
    Public Function getBranchsales(ByVal branchCode As String, ByVal fromDate As String, ByVal toDate As String) As System.Data.DataSet
        Dim arParams(2) As System.Data.SqlClient.SqlParameter

        Try
            arParams(0) = New System.Data.SqlClient.SqlParameter("@branch", branchCode)
            arParams(1) = New System.Data.SqlClient.SqlParameter("@from_dt", fromDate)
            arParams(2) = New System.Data.SqlClient.SqlParameter("@to_dt", toDate)
            Return SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, _
           "spr_branch_sales_class", arParams)
        Catch ex As Exception
            Dim objException As New fccException
            Dim strMessage, strFormCode, strEventName, strMethodName As String
            strMethodName = "InsertData"
            objException.GetErrorMessage(ex, strMethodName)
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Reads next_no for the given transaction type and returns True only when its text form is
    ''' exactly seven characters. For example, 1000001 gives True, and 999 or 10000001 gives False.
    ''' </summary>
    Public Function checkCodeLength(ByVal strtrantype As String) As Boolean
        Try
            Dim strSql As String
            strSql = "Select next_no from tbl_gen_transaction_def " & _
                "WHERE     (trn_type = @trn_type) "
            Dim strcustomercode As String
            ' ExecuteScalar returns Nothing when no definition row exists for the type. In that
            ' case the string stays Nothing and the next branch returns False.
            strcustomercode = SqlHelper.ExecuteScalar(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, strSql, _
                New System.Data.SqlClient.SqlParameter("@trn_type", If(strtrantype, String.Empty)))
            If Not IsNothing(strcustomercode) Then
                If strcustomercode.Length <> 7 Then
                    Return False
                Else
                    Return True
                End If
            Else
                Return False
            End If

        Catch ex As Exception
            Dim objException As New fccException
            objException.ErrorNumber = ""
            Dim strMethodName As String
            strMethodName = " ceckcodelength in clsCustomerMaster in masterbusinessrules.vb"
            objException.GetErrorMessage(ex, strMethodName)
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Returns True as soon as any service order for the customer has a status other than 15 and
    ''' other than 18. It returns False when there are no orders. When every order has status 15 or
    ''' 18, the loop ends without a Return and the Boolean default, False, is the result.
    ''' </summary>
    Public Function custm_ser_order_exist(ByVal custm_code As String) As Boolean
        Try
            Dim strSql, strSqlSerDetail As String
            Dim ds_ser_head As System.Data.DataSet
            strSql = "select status from tbl_ser_order where custm_code=@custm_code "
            ds_ser_head = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, strSql, _
                New System.Data.SqlClient.SqlParameter("@custm_code", If(custm_code, String.Empty)))
            ' The Else branch covers the empty case. The non-empty case falls through only if the
            ' loop finds no qualifying status.
            If ds_ser_head.Tables(0).Rows.Count > 0 Then
                For index As Integer = 0 To ds_ser_head.Tables(0).Rows.Count - 1
                    Dim status As Integer
                    ' The status column is converted to Integer on assignment, so a NULL status
                    ' makes this line fail and the exception is rethrown.
                    status = ds_ser_head.Tables(0).Rows(index)(0)
                    ' For example, statuses 15, 18, 3 give True on the third row, while 15, 18
                    ' give False.
                    If (Not status.Equals(15)) And (Not status.Equals(18)) Then
                        Return True
                    End If
                Next
            Else
                Return False
            End If


        Catch ex As Exception
            Dim objException As New fccException
            objException.ErrorNumber = ""
            Dim strMethodName As String
            strMethodName = " ceckcodelength in clsCustomerMaster in masterbusinessrules.vb"
            objException.GetErrorMessage(ex, strMethodName)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns how many customers have this code, so 0 means the code is free. Because custm_code
    ''' is the lookup key, callers in practice see 0 or 1.
    ''' </summary>
    Public Function CheckCustCode(ByVal strCustCode As String) As Integer
        SecurityInfo.setMethodName("CheckCustCode")
        SecurityInfo.setClsName("clsCustomerMasterHandler")
        Try
            Dim strSQL As String
            strSQL = "SELECT COUNT(custm_code) FROM tbl_mst_customer WHERE custm_code = @custm_code"
            Dim CustCodeRetVal As Integer
            ' COUNT always yields one row, so ExecuteScalar does not return Nothing here, and the
            ' Integer assignment converts the scalar directly.
            CustCodeRetVal = SqlHelper.ExecuteScalar(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, strSQL, _
                New System.Data.SqlClient.SqlParameter("@custm_code", If(strCustCode, String.Empty)))

            Return CustCodeRetVal
        Catch ex As Exception
            Dim objException As New fccException
            objException.GetErrorMessage(ex, " :- Checking customer code exist or not ")
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns how many customers have the given primary phone. Unlike CheckCustCode, the count can
    ''' exceed 1 if duplicates exist, and LoadData's phone mode then loads only the first match. The
    ''' log text is the same as CheckCustCode's.
    ''' </summary>
    Public Function CheckTelephoneNum(ByVal strTeleNum As String) As Integer
        SecurityInfo.setMethodName("CheckTelephoneNum")
        SecurityInfo.setClsName("clsCustomerMasterHandler")
        Dim authMang As New AuthorizationManager
        Try
            Dim strSQL As String
            strSQL = "SELECT COUNT(custm_code) FROM tbl_mst_customer WHERE phone1  = @phone1"
            Dim CustCodeRetVal As Integer
            CustCodeRetVal = SqlHelper.ExecuteScalar(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, strSQL, _
                New System.Data.SqlClient.SqlParameter("@phone1", If(strTeleNum, String.Empty)))

            Return CustCodeRetVal
        Catch ex As Exception
            Dim objException As New fccException
            objException.GetErrorMessage(ex, " :- Checking customer code exist or not ")
            Throw ex
        End Try
    End Function

End Class
