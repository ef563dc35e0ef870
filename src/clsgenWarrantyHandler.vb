' Reads and writes warranty rows in tbl_gen_warranty, keyed by mobile serial number, and reads or
' sets PSN, verification and remark values through stored procedures. InsertData and UpdateData
' connect with SqlHelper.m_CONNECTIONSTRING. Every other method reads the session entry
' "DBConnection", uses that text as an appSettings key, and connects with the value stored there,
' so those methods need a live HttpContext with that session entry set. The Load methods copy
' columns into a clsgenWarranty passed ByRef. The Get, check and list methods return a DataSet or
' a string. Database errors reach the caller in each method, either directly or rethrown.
Imports System.Data.SqlClient
Imports System.Configuration
Imports System.Web

''' <summary>
''' Holds no state between calls, so each method builds its own parameters and connection choice,
''' and calls do not depend on one another.
''' </summary>
Public Class clsgenWarrantyHandler

    ''' <summary>
    ''' Sends all fourteen warranty fields as named parameters to spr_Insert_tbl_gen_warranty. The
    ''' result is False only when SqlHelper.ExecuteNonQuery reports 0; any other count, including a
    ''' negative one, gives True.
    ''' </summary>
    Public Function InsertData(ByVal objDClass As clsgenWarranty) As Boolean
        Dim SQLPrams(13) As SqlParameter
        SQLPrams(0) = New SqlParameter("@mobile_slno", objDClass.mobile_slno)
        SQLPrams(1) = New SqlParameter("@loc_code", objDClass.loc_code)
        SQLPrams(2) = New SqlParameter("@stk_code", objDClass.stk_code)
        SQLPrams(3) = New SqlParameter("@model_code", objDClass.model_code)
        SQLPrams(4) = New SqlParameter("@mobile_type", objDClass.mobile_type)
        SQLPrams(5) = New SqlParameter("@fcc_set", objDClass.fcc_set)
        SQLPrams(6) = New SqlParameter("@void_wty", objDClass.void_wty)
        SQLPrams(7) = New SqlParameter("@wty_start_dt", objDClass.wty_start_dt)
        SQLPrams(8) = New SqlParameter("@wty_end_dt", objDClass.wty_end_dt)
        SQLPrams(9) = New SqlParameter("@last_sal_inv_no", objDClass.last_sal_inv_no)
        SQLPrams(10) = New SqlParameter("@last_ser_inv_no", objDClass.last_ser_inv_no)
        SQLPrams(11) = New SqlParameter("@last_ser_ord_no", objDClass.last_ser_ord_no)
        SQLPrams(12) = New SqlParameter("@upd_by", objDClass.upd_by)
        SQLPrams(13) = New SqlParameter("@upd_dt", objDClass.upd_dt)
        ' Uses the shared SqlHelper.m_CONNECTIONSTRING rather than the session-selected connection
        ' used by most other methods.
        Dim intRes As Integer = SqlHelper.ExecuteNonQuery(SqlHelper.m_CONNECTIONSTRING, CommandType.StoredProcedure, "spr_Insert_tbl_gen_warranty", SQLPrams)
        If intRes = 0 Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Sends the same fourteen parameters as InsertData, including mobile_slno, to
    ''' spr_Update_tbl_gen_warranty. Returns False only for a reported count of 0.
    ''' </summary>
    Public Function UpdateData(ByVal objDClass As clsgenWarranty) As Boolean
        Dim SQLPrams(13) As SqlParameter
        SQLPrams(0) = New SqlParameter("@mobile_slno", objDClass.mobile_slno)
        SQLPrams(1) = New SqlParameter("@loc_code", objDClass.loc_code)
        SQLPrams(2) = New SqlParameter("@stk_code", objDClass.stk_code)
        SQLPrams(3) = New SqlParameter("@model_code", objDClass.model_code)
        SQLPrams(4) = New SqlParameter("@mobile_type", objDClass.mobile_type)
        SQLPrams(5) = New SqlParameter("@fcc_set", objDClass.fcc_set)
        SQLPrams(6) = New SqlParameter("@void_wty", objDClass.void_wty)
        SQLPrams(7) = New SqlParameter("@wty_start_dt", objDClass.wty_start_dt)
        SQLPrams(8) = New SqlParameter("@wty_end_dt", objDClass.wty_end_dt)
        SQLPrams(9) = New SqlParameter("@last_sal_inv_no", objDClass.last_sal_inv_no)
        SQLPrams(10) = New SqlParameter("@last_ser_inv_no", objDClass.last_ser_inv_no)
        SQLPrams(11) = New SqlParameter("@last_ser_ord_no", objDClass.last_ser_ord_no)
        SQLPrams(12) = New SqlParameter("@upd_by", objDClass.upd_by)
        SQLPrams(13) = New SqlParameter("@upd_dt", objDClass.upd_dt)
        Dim intRes As Integer = SqlHelper.ExecuteNonQuery(SqlHelper.m_CONNECTIONSTRING, CommandType.StoredProcedure, "spr_Update_tbl_gen_warranty", SQLPrams)
        If intRes = 0 Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Writes only the two NOL warranty dates for one serial. It returns the raw ExecuteNonQuery
    ''' count rather than a Boolean, so callers must interpret it themselves.
    ''' </summary>
    Public Function UpdateDataNOL(ByVal objDClass As clsgenWarranty) As Integer
        Dim SQLPrams(2) As SqlParameter
        Dim intRes As Integer
        SQLPrams(0) = New SqlParameter("@mobile_slno", objDClass.mobile_slno)
        SQLPrams(1) = New SqlParameter("@wty_nol_start_dt", objDClass.wty_nol_start_dt)
        SQLPrams(2) = New SqlParameter("@wty_nol_end_dt", objDClass.wty_nol_end_dt)
        ' The "DBConnection" session value is an appSettings key, not a connection string. If the
        ' session entry is missing, ToString on Nothing throws NullReferenceException before any
        ' database call.
        intRes = SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_Update_tbl_gen_warranty_NOL", SQLPrams)
        Return intRes
    End Function

    ''' <summary>
    ''' Uses only mobile_slno from the object and ignores the other fields. Returns False only when
    ''' the reported count is 0.
    ''' </summary>
    Public Function DeleteData(ByVal objDClass As clsgenWarranty) As Boolean
        Dim SQLPrams(0) As SqlParameter
        SQLPrams(0) = New SqlParameter("@mobile_slno", objDClass.mobile_slno)
        Dim intRes As Integer = SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_Delete_tbl_gen_warranty", SQLPrams)
        If intRes = 0 Then
            Return False
        Else
            Return True
        End If

    End Function

    Public Function LoadData(ByRef objClassData As clsgenWarranty) As Boolean
        '****************************************************
        Dim drDetails As SqlDataReader = Nothing
        Try
            Dim strPrm As String = objClassData.mobile_slno
            Dim SQLPrams(0) As SqlParameter
            Dim strSQL As String

            strSQL = "SELECT " & _
     "mobile_slno,loc_code,stk_code,model_code,mobile_type,fcc_set,void_wty,wty_start_dt,wty_end_dt," & _
     "last_sal_inv_no,last_ser_inv_no,last_ser_ord_no,upd_by,upd_dt," & _
     "wty_nol_start_dt,wty_nol_end_dt,pop" & _
     " FROM tbl_gen_warranty WHERE mobile_slno = '" & Replace(strPrm, "'", "''") & "'"

            SQLPrams(0) = New SqlParameter("@strSQL", strSQL)

            drDetails = SqlHelper.ExecuteReader(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "sp_ResSelect", SQLPrams)
            ' If several rows share the serial, each row overwrites the fields, so the last row
            ' read wins.
            While drDetails.Read
                objClassData.mobile_slno = drDetails.Item("mobile_slno")
                objClassData.loc_code = drDetails.Item("loc_code")
                objClassData.stk_code = drDetails.Item("stk_code")
                objClassData.model_code = drDetails.Item("model_code")
                objClassData.mobile_type = drDetails.Item("mobile_type")
                objClassData.fcc_set = drDetails.Item("fcc_set")
                objClassData.void_wty = drDetails.Item("void_wty")


                'Include warranty start and end dates
                If Not (drDetails.Item("wty_start_dt") Is DBNull.Value) Then
                    ' A NULL date column is replaced with the string "12:00:00 AM", so the
                    ' property never receives DBNull. The NOL dates and pop below follow the same
                    ' rule.
                    objClassData.wty_start_dt = drDetails.Item("wty_start_dt")
                Else
                    objClassData.wty_start_dt = "12:00:00 AM"
                End If
                If Not (drDetails.Item("wty_end_dt") Is DBNull.Value) Then
                    objClassData.wty_end_dt = drDetails.Item("wty_end_dt")
                Else
                    objClassData.wty_end_dt = "12:00:00 AM"
                End If
                If Not (drDetails.Item("wty_nol_start_dt") Is DBNull.Value) Then
                    objClassData.wty_nol_start_dt = drDetails.Item("wty_nol_start_dt")
                Else
                    objClassData.wty_nol_start_dt = "12:00:00 AM"
                End If
                If Not (drDetails.Item("wty_nol_end_dt") Is DBNull.Value) Then
                    objClassData.wty_nol_end_dt = drDetails.Item("wty_nol_end_dt")
                Else
                    objClassData.wty_nol_end_dt = "12:00:00 AM"
                End If


                ' The pop column is stored in the wty_pop property.
                If Not (drDetails.Item("pop") Is DBNull.Value) Then
                    objClassData.wty_pop = drDetails.Item("pop")
                Else
                    objClassData.wty_pop = "12:00:00 AM"
                End If


                ' Unlike the date columns, these five are copied without a DBNull check.
                objClassData.last_sal_inv_no = drDetails.Item("last_sal_inv_no")
                objClassData.last_ser_inv_no = drDetails.Item("last_ser_inv_no")
                objClassData.last_ser_ord_no = drDetails.Item("last_ser_ord_no")
                objClassData.upd_by = drDetails.Item("upd_by")
                objClassData.upd_dt = drDetails.Item("upd_dt")
            End While
            Return True
        Catch ex As Exception
            ' The exception goes back to the caller unchanged. The Finally block still runs first
            ' and closes the reader.
            Dim strMessage As String
            strMessage = ex.Message
            Throw ex
        Finally
            ' drDetails is still Nothing if ExecuteReader itself failed, which is why it is
            ' checked before Close.
            If Not drDetails Is Nothing Then drDetails.Close()
        End Try
    End Function

    ''' <summary>
    ''' Follows the same pattern as LoadData but reads tbl_gen_warranty_history and never touches
    ''' the NOL dates or wty_pop. Unlike LoadData, it returns False when no row matches, so True
    ''' means at least one history row was copied. With several rows, the last one read wins.
    ''' </summary>
    Public Function LoadHistoryData(ByRef objClassData As clsgenWarranty) As Boolean
        Dim strPrm As String = objClassData.mobile_slno
        Dim drDetails As SqlDataReader
        Dim SQLPrams(0) As SqlParameter
        Dim strSQL As String

        strSQL = "SELECT " & _
     "mobile_slno,loc_code,stk_code,model_code,mobile_type,fcc_set,void_wty,wty_start_dt,wty_end_dt," & _
     "last_sal_inv_no,last_ser_inv_no,last_ser_ord_no,upd_by,upd_dt" & _
     " FROM tbl_gen_warranty_history WHERE mobile_slno = '" & Replace(strPrm, "'", "''") & "'"

        SQLPrams(0) = New SqlParameter("@strSQL", strSQL)

        ' ExecuteReader runs before the Try, so a failure here propagates with no reader to close.
        drDetails = SqlHelper.ExecuteReader(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "sp_ResSelect", SQLPrams)
        Try
        ' Returning here still runs Finally, which closes the reader.
        If Not drDetails.HasRows Then Return False
        While drDetails.Read
            objClassData.mobile_slno = drDetails.Item("mobile_slno")
            objClassData.loc_code = drDetails.Item("loc_code")
            objClassData.stk_code = drDetails.Item("stk_code")
            objClassData.model_code = drDetails.Item("model_code")
            objClassData.mobile_type = drDetails.Item("mobile_type")
            objClassData.fcc_set = drDetails.Item("fcc_set")
            objClassData.void_wty = drDetails.Item("void_wty")

            'Include warranty start and end dates
            If Not (drDetails.Item("wty_start_dt") Is DBNull.Value) Then
                ' A NULL start or end date becomes "12:00:00 AM", as in LoadData.
                objClassData.wty_start_dt = drDetails.Item("wty_start_dt")
            Else
                objClassData.wty_start_dt = "12:00:00 AM"
            End If
            If Not (drDetails.Item("wty_end_dt") Is DBNull.Value) Then
                objClassData.wty_end_dt = drDetails.Item("wty_end_dt")
            Else
                objClassData.wty_end_dt = "12:00:00 AM"
            End If


            objClassData.last_sal_inv_no = drDetails.Item("last_sal_inv_no")
            objClassData.last_ser_inv_no = drDetails.Item("last_ser_inv_no")
            objClassData.last_ser_ord_no = drDetails.Item("last_ser_ord_no")
            objClassData.upd_by = drDetails.Item("upd_by")
            objClassData.upd_dt = drDetails.Item("upd_dt")
        End While
        drDetails.Close()
        Return True
        Finally
            ' The reader may already be closed by the line above; a second Close on a closed
            ' SqlDataReader has no effect.
            drDetails.Close()
        End Try
    End Function

    ''' <summary>
    ''' Returns the warranty row for one serial as a DataSet, joined to tbl_mst_stock to add
    ''' stk_desc. The join condition sits in the WHERE clause and works as an inner join. A warranty
    ''' whose stk_code has no stock row therefore yields an empty table, not a row with a blank
    ''' description.
    ''' </summary>
    Public Function GetWarrantyData(ByVal sSlNo As String) As DataSet
        Dim sSQL As String
        sSQL = " SELECT GW.mobile_slno, GW.loc_code, GW.stk_code, GW.model_code, GW.mobile_type, GW.fcc_set, GW.void_wty, GW.wty_start_dt, "
        sSQL = sSQL + " GW.wty_end_dt, GW.last_sal_inv_no, GW.last_ser_inv_no, GW.last_ser_ord_no, GW.upd_by, GW.upd_dt, STK.stk_desc "
        sSQL = sSQL + " FROM tbl_gen_warranty GW, tbl_mst_stock STK "
        sSQL = sSQL + " WHERE STK.stk_code=GW.stk_code AND mobile_slno = '" & Replace(sSlNo, "'", "''") & "'"
        Return SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, sSQL)
    End Function

    ''' <summary>
    ''' Returns only the serial and its two NOL dates. An unknown serial gives a table with no rows.
    ''' </summary>
    Public Function GetWarrantyDataNOL(ByVal sSlNo As String) As DataSet
        Dim sSQL As String
        sSQL = "SELECT GW.wty_nol_start_dt, GW.wty_nol_end_dt,GW.mobile_slno FROM  dbo.tbl_gen_warranty GW WHERE  mobile_slno = '" & Replace(sSlNo, "'", "''") & "'"
        Return SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, sSQL)
    End Function


    ''' <summary>
    ''' Returns every row and column of tbl_gen_warranty, with no filter.
    ''' </summary>
    Public Function listData() As DataSet
        Dim strSQL As String
        strSQL = "select * from tbl_gen_warranty"
        Return SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, strSQL)
    End Function

    ''' <summary>
    ''' Returns the model_code of the row whose serial and location match and whose mobile_type is
    ''' 'LO'. When the scalar result is Nothing, it returns "". ExecuteScalar takes the first column
    ''' of the first row, so if several rows match, only one model_code comes back.
    ''' </summary>
    Public Function CheckLoanerExists(ByVal srNo As String, ByVal loc_code As String) As String
        Dim str As String
        Dim strSQL = " SELECT model_code FROM tbl_gen_warranty WHERE (mobile_type = 'LO') AND (mobile_slno = '" & Replace(srNo, "'", "''") & "') and (loc_code='" & Replace(loc_code, "'", "''") & "')"
        Dim obj As Object = SqlHelper.ExecuteScalar(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, strSQL)
        If Not IsNothing(obj) Then
            str = obj
            Return str
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Performs the same serial-and-location lookup as CheckLoanerExists, but matches mobile_type
    ''' 'LI'.
    ''' </summary>
    Public Function CheckLoanerIssued(ByVal srNo As String, ByVal loc_code As String) As String
        Dim str As String
        Dim strSQL = " SELECT model_code FROM tbl_gen_warranty WHERE (mobile_type = 'LI') AND (mobile_slno = '" & Replace(srNo, "'", "''") & "') and (loc_code='" & Replace(loc_code, "'", "''") & "')"
        Dim obj As Object = SqlHelper.ExecuteScalar(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, strSQL)
        If Not IsNothing(obj) Then
            str = obj
            Return str
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Asks spr_Get_PSN for the PSN of the trimmed serial through a VarChar output parameter of
    ''' size 9 and returns it as text. An output left NULL comes back as DBNull, whose ToString is
    ''' an empty string, so the caller gets "". Any failure, including srNo being Nothing at Trim,
    ''' is rethrown as a plain Exception with " In GetMobilePSN() " appended to the original
    ''' message.
    ''' </summary>
    Public Function GetMobilePSN(ByVal srNo As String) As String
        Dim SQLPrams(1) As SqlParameter
        Try
            SQLPrams(0) = New SqlParameter("@mobile_slno", srNo.Trim())
            ' Size 9 is the most characters this output parameter carries back.
            SQLPrams(1) = New SqlParameter("@mobile_PSN", SqlDbType.VarChar, 9)
            SQLPrams(1).Direction = ParameterDirection.Output
            Dim intRes As Integer = SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_Get_PSN", SQLPrams)
            GetMobilePSN = ""
            GetMobilePSN = SQLPrams(1).Value.ToString()

            If Not GetMobilePSN Is Nothing Then
                Return GetMobilePSN
            Else
                Return ""
            End If

        Catch Exp As Exception
            Throw New Exception(Exp.Message + " In GetMobilePSN() ")
        End Try
    End Function

    Public Function setMobileRemark(ByVal srNo As String, ByVal remark As String) As String
        Dim SQLPrams(2) As SqlParameter
        Try
            SQLPrams(0) = New SqlParameter("@mobile_slno", srNo.Trim())
            SQLPrams(1) = New SqlParameter("@remarks", remark)
            SQLPrams(2) = New SqlParameter("@rslt", SqlDbType.Int)
            SQLPrams(2).Direction = ParameterDirection.Output
            Dim intRes As Integer = SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_Get_Mobile_Remark", SQLPrams)
            If SQLPrams(2).Value.ToString() = 0 Then
                Return "Done"
            Else
                Return "Invalid serial number"
            End If
        Catch Exp As Exception
            Throw New Exception(Exp.Message + " In GetMobilePSN() ")
        End Try

    End Function
    ''' <summary>
    ''' Returns the DataSet that spr_Get_Mobile_Remark_by_sl produces for one trimmed serial. A
    ''' failure is rethrown as a plain Exception with the suffix from the Catch appended.
    ''' </summary>
    Public Function getMobileRemark(ByVal srNos As String) As DataSet
        Dim SQLPrams(0) As SqlParameter
        Try
            SQLPrams(0) = New SqlParameter("@mobile_slno", srNos.Trim())
            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_Get_Mobile_Remark_by_sl", SQLPrams)
            Return ds
        Catch Exp As Exception
            Throw New Exception(Exp.Message + " In GetMobilePSN() ")
        End Try

    End Function


    Public Function GetMobileVerification(ByVal ord_no As String) As String
        Dim SQLPrams(1) As SqlParameter
        Try
            SQLPrams(0) = New SqlParameter("@ord_no", ord_no.Trim())
            SQLPrams(1) = New SqlParameter("@mobile_verifiy", SqlDbType.VarChar, 9)
            SQLPrams(1).Direction = ParameterDirection.Output
            Dim intRes As Integer = SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_Get_Verification", SQLPrams)
            GetMobileVerification = ""
            GetMobileVerification = SQLPrams(1).Value.ToString()

            If Not GetMobileVerification Is Nothing Then
                Return GetMobileVerification
            Else
                Return ""
            End If

        Catch Exp As Exception
            Throw New Exception(Exp.Message + " In GetMobileVerification() ")
        End Try
    End Function

    ''' <summary>
    ''' Sends the trimmed serial, PSN and user code to spr_Update_PSN. The reported count is not
    ''' examined, so only a thrown exception signals failure. All three arguments must be
    ''' non-Nothing because each one is trimmed.
    ''' </summary>
    Public Function UpdateMobilePSN(ByVal srNo As String, ByVal psn As String, ByVal user_code As String) As String
        Dim SQLPrams(2) As SqlParameter

        Try
            SQLPrams(0) = New SqlParameter("@mobile_slno", srNo.Trim())
            SQLPrams(1) = New SqlParameter("@mobile_PSN", psn.Trim())
            SQLPrams(2) = New SqlParameter("@user_code", user_code.Trim())
            Dim intRes As Integer = SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_Update_PSN", SQLPrams)
        Catch Exp As Exception
            Throw New Exception(Exp.Message + " In UpdateMobilePSN() ")
        End Try
    End Function

    ''' <summary>
    ''' Takes the same inputs and trimming as UpdateMobilePSN but sends them to spr_Rec_Update_PSN.
    ''' </summary>
    Public Function RecUpdateMobilePSN(ByVal srNo As String, ByVal psn As String, ByVal user_code As String) As String
        Dim SQLPrams(2) As SqlParameter

        Try
            SQLPrams(0) = New SqlParameter("@mobile_slno", srNo.Trim())
            SQLPrams(1) = New SqlParameter("@mobile_PSN", psn.Trim())
            SQLPrams(2) = New SqlParameter("@user_code", user_code.Trim())
            Dim intRes As Integer = SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_Rec_Update_PSN", SQLPrams)
        Catch Exp As Exception
            Throw New Exception(Exp.Message + " In UpdateMobilePSN() ")
        End Try
    End Function

    ''' <summary>
    ''' Sends the trimmed order number, user code and verification value to spr_Update_Verification.
    ''' Stored-procedure parameters bind by name, so the array order can differ from the argument
    ''' order.
    ''' </summary>
    Public Function UpdateMobileVerification(ByVal ordNo As String, ByVal vfy As String, ByVal user_code As String) As String
        Dim SQLPrams(2) As SqlParameter

        Try
            SQLPrams(0) = New SqlParameter("@ord_no", ordNo.Trim())
            SQLPrams(1) = New SqlParameter("@user_code", user_code.Trim())
            SQLPrams(2) = New SqlParameter("@mobile_vfy", vfy.Trim())
            Dim intRes As Integer = SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_Update_Verification", SQLPrams)
        Catch Exp As Exception
            Throw New Exception(Exp.Message + " In UpdateMobilePSN() ")
        End Try
    End Function

    ''' <summary>
    ''' Works like UpdateMobileVerification but calls spr_Rec_Update_Verification.
    ''' </summary>
    Public Function RecUpdateMobileVerification(ByVal ordNo As String, ByVal vfy As String, ByVal user_code As String) As String
        Dim SQLPrams(2) As SqlParameter

        Try
            SQLPrams(0) = New SqlParameter("@ord_no", ordNo.Trim())
            SQLPrams(1) = New SqlParameter("@user_code", user_code.Trim())
            SQLPrams(2) = New SqlParameter("@mobile_vfy", vfy.Trim())
            Dim intRes As Integer = SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_Rec_Update_Verification", SQLPrams)
        Catch Exp As Exception
            Throw New Exception(Exp.Message + " In UpdateMobilePSN() ")
        End Try
    End Function

End Class
