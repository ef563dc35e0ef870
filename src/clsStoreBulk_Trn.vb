Imports System.Data.SqlClient
Imports System.Web.HttpContext
Imports System.Configuration
Imports System.Web
''' <summary>
''' Data-access calls for bulk receipts, transfers, adjustments, purchases, boxes and air waybills.
''' Every method finds its connection string in two steps. The session value "DBConnection" names an
''' appSettings key, and that key holds the string. With no HTTP context, or no "DBConnection" in
''' the session, the lookup throws before any database work.
''' </summary>
Public Class clsStoreBulk_Trn

#Region "Generate Bulk Mobile Receipt No"
    ''' <summary>
    ''' Builds the parameters for spr_Generate_bulkmobile_receipt from the file data, stock code,
    ''' quantity, remarks, location, user, receipt number, count and customs_info. It also sends the
    ''' condition that clsCategoryMasterHandler builds for userType, and it returns the procedure's
    ''' return code as text. GenerateBulkMobilReceiptNoAutoSLNO repeats this exact list, so a new
    ''' parameter added here usually belongs there as well.
    ''' </summary>
    Function GenerateBulkMobilReceiptNo(ByVal userCode As String, ByVal rolename As String, ByVal strReceiptNo As String, ByVal strFileData As String, ByVal strStockCode As String, ByVal intQty As Integer, ByVal strRemarks As String, ByVal strLocCode As String, ByVal strUserCode As String, ByVal intCount As Integer, ByVal customs_info As Integer, ByVal userType As String) As String
        'passing parameters to SP 
        Dim zallevoAuthorization As New Security.com.security.arch.AuthorizationManager
        ' The category lookup sits inside the Try along with the database call. A failure while
        ' building @catCode is therefore passed to fccException and rethrown in the same way as a
        ' SQL error.
        Try
            ' A new handler is created on each call and is used only once, to produce the @catCode
            ' value from userType.
            Dim catHandler As New clsCategoryMasterHandler
            ' In Visual Basic the number in parentheses is the upper bound. (10) gives eleven
            ' slots, 0 through 10, and each one is filled below before the call.
            Dim myParamArray(10) As SqlParameter
            ' Each input parameter takes its type from the value passed in. String arguments go as
            ' NVarChar text, and Integer arguments such as intQty and intCount go as Int.
            myParamArray(0) = New SqlClient.SqlParameter("@strFileData", strFileData)
            myParamArray(1) = New SqlClient.SqlParameter("@strStockCode", strStockCode)
            myParamArray(2) = New SqlClient.SqlParameter("@intQty", intQty)
            myParamArray(3) = New SqlClient.SqlParameter("@strRemarks", strRemarks)
            myParamArray(4) = New SqlClient.SqlParameter("@strLocCode", strLocCode)
            myParamArray(5) = New SqlClient.SqlParameter("@strUserCode", strUserCode)
            myParamArray(6) = New SqlClient.SqlParameter("@strReceiptNo", strReceiptNo)
            myParamArray(7) = New SqlClient.SqlParameter("@intCount", intCount)
            ' getCategoryConstraintsCond runs before anything is sent to the server, and its
            ' result for userType becomes @catCode. If the handler throws, no database call is
            ' made.
            myParamArray(8) = New SqlClient.SqlParameter("@catCode", catHandler.getCategoryConstraintsCond(userType))
            ' Stored-procedure parameters bind by name, so their order in the array does not
            ' matter to the server. The index read after the call must still be the index of this
            ' return-value slot (9 here).
            myParamArray(9) = New SqlParameter("Return Value", SqlDbType.BigInt)
            ' The ReturnValue direction tells the provider to fill this slot with the integer the
            ' procedure hands to RETURN once the command finishes. A procedure that ends without
            ' an explicit RETURN value gives 0, which reaches the caller as "0".
            myParamArray(9).Direction = ParameterDirection.ReturnValue
            ' customs_info is an Integer, so this parameter is typed Int. It carries whatever
            ' number the caller chose and is not checked here.
            myParamArray(10) = New SqlClient.SqlParameter("@customs_info", customs_info)

            ' A SQL error raised by the procedure surfaces here as an exception. It is logged
            ' through fccException and rethrown, so no return code reaches the caller.
            SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_Generate_bulkmobile_receipt", myParamArray)
            ' The procedure's return code comes back as text, and callers compare or parse that
            ' text.
            Return myParamArray(9).Value.ToString()
        Catch ex As Exception
            ' The exception goes to GetErrorMessage with a fixed context text, and then the same
            ' exception object is rethrown. The caller sees the original exception type and
            ' message.
            Dim objFcc As New fccException
            objFcc.GetErrorMessage(ex, "during generation of bulk mobile receipt number from clsStoreBulk_Trn")
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Takes the same parameters as GenerateBulkMobilReceiptNo but runs
    ''' spr_Generate_bulkmobile_receipt_Auto_slno. Keep the two parameter lists in step if either
    ''' procedure changes.
    ''' </summary>
    Function GenerateBulkMobilReceiptNoAutoSLNO(ByVal userCode As String, ByVal rolename As String, ByVal strReceiptNo As String, ByVal strFileData As String, ByVal strStockCode As String, ByVal intQty As Integer, ByVal strRemarks As String, ByVal strLocCode As String, ByVal strUserCode As String, ByVal intCount As Integer, ByVal customs_info As Integer, ByVal userType As String) As String
        'passing parameters to SP 
        Dim zallevoAuthorization As New Security.com.security.arch.AuthorizationManager
        ' Everything in this Try matches GenerateBulkMobilReceiptNo except the procedure name. The
        ' category lookup, the eleven slots and the return slot at index 9 are all the same.
        Try
            Dim catHandler As New clsCategoryMasterHandler
            Dim myParamArray(10) As SqlParameter
            myParamArray(0) = New SqlClient.SqlParameter("@strFileData", strFileData)
            myParamArray(1) = New SqlClient.SqlParameter("@strStockCode", strStockCode)
            myParamArray(2) = New SqlClient.SqlParameter("@intQty", intQty)
            myParamArray(3) = New SqlClient.SqlParameter("@strRemarks", strRemarks)
            myParamArray(4) = New SqlClient.SqlParameter("@strLocCode", strLocCode)
            myParamArray(5) = New SqlClient.SqlParameter("@strUserCode", strUserCode)
            myParamArray(6) = New SqlClient.SqlParameter("@strReceiptNo", strReceiptNo)
            myParamArray(7) = New SqlClient.SqlParameter("@intCount", intCount)
            myParamArray(8) = New SqlClient.SqlParameter("@catCode", catHandler.getCategoryConstraintsCond(userType))
            myParamArray(9) = New SqlParameter("Return Value", SqlDbType.BigInt)
            myParamArray(9).Direction = ParameterDirection.ReturnValue
            myParamArray(10) = New SqlClient.SqlParameter("@customs_info", customs_info)

            ' Only this procedure name sets this method apart. The return code is still read from
            ' slot 9, so moving the ReturnValue slot means changing the index in the Return line
            ' too.
            SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_Generate_bulkmobile_receipt_Auto_slno", myParamArray)
            Return myParamArray(9).Value.ToString()
        Catch ex As Exception
            Dim objFcc As New fccException
            objFcc.GetErrorMessage(ex, "during generation of bulk mobile receipt number from clsStoreBulk_Trn")
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Calls the scalar SQL function dbo.GenerateSerialNumbers with qty and returns its result as
    ''' text. The text is built from the integer, and no SqlParameter is used.
    ''' </summary>
    Function GetSerialNumbers(ByVal qty As Integer) As String
        ' ExecuteScalar returns Object, so the result is held untyped until ToString turns it into
        ' text.
        Dim result As Object

        Try
            ' qty is an Integer, so only digits and an optional leading minus sign are spliced
            ' into the text. qty = 25 gives "select  dbo.GenerateSerialNumbers(25)".
            Dim strSQL As String = "select  dbo.GenerateSerialNumbers(" + qty.ToString + ")"
            ' ExecuteScalar returns the first column of the first row. For a single scalar
            ' function call, that is the function's value.
            result = SqlHelper.ExecuteScalar(ConfigurationSettings.AppSettings.Get(Current.Session("DBConnection").ToString()), CommandType.Text, strSQL)
            ' A scalar function call always yields one row. A NULL result comes back as DBNull,
            ' whose ToString is an empty string.
            Return result.ToString

        Catch ex As Exception

            ' As in the generate methods, the failure is passed to fccException with a context
            ' text and then the same exception is rethrown.
            Dim objFcc As New fccException
            objFcc.GetErrorMessage(ex, "during generation of bulk mobile receipt number from clsStoreBulk_Trn")
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Built the same way as GetSerialNumbers, so qty = 3 gives "select
    ''' dbo.GenerateSerialNumbersSpares(3)".
    ''' </summary>
    Function GetSerialNumbersSpares(ByVal qty As Integer) As String
        Dim result As Object

        Try
            Dim strSQL As String = "select  dbo.GenerateSerialNumbersSpares(" + qty.ToString + ")"
            ' The query has the same shape as GetSerialNumbers, but it calls the spares function.
            ' Its single value comes back as the method's text result.
            result = SqlHelper.ExecuteScalar(ConfigurationSettings.AppSettings.Get(Current.Session("DBConnection").ToString()), CommandType.Text, strSQL)
            Return result.ToString

        Catch ex As Exception

            Dim objFcc As New fccException
            objFcc.GetErrorMessage(ex, "during generation of bulk mobile receipt number from clsStoreBulk_Trn")
            Throw ex
        End Try
    End Function

    Function GetCatCode(ByVal stk As String) As String
        Dim result As Object

        Try
            ' The WHERE clause matches stk_code exactly. If several rows share a stock code,
            ' ExecuteScalar takes the cat_code from whichever row the server returns first.
            Dim strSQL As String = "select cat_code from tbl_mst_stock where stk_code=@stk"
            ' stk.ToString throws when stk is Nothing, before any query runs.
            result = SqlHelper.ExecuteScalar(ConfigurationSettings.AppSettings.Get(Current.Session("DBConnection").ToString()), CommandType.Text, strSQL, New SqlParameter("@stk", stk.ToString))
            ' An unknown stock code returns no row, ExecuteScalar gives Nothing and this ToString
            ' call throws. A NULL cat_code gives an empty string.
            Return result.ToString

        Catch ex As Exception

            ' The failure is handed to fccException and rethrown. The context text is shared with
            ' the receipt methods.
            Dim objFcc As New fccException
            objFcc.GetErrorMessage(ex, "during generation of bulk mobile receipt number from clsStoreBulk_Trn")
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Returns the transfer's source and destination codes as "from,to", so codes A and B give
    ''' "A,B". It returns "" when the transfer has no detail rows. A Nothing trnNo is sent as "" and
    ''' so matches nothing.
    ''' </summary>
    Function GetSourceDestLocBuTrnNo(ByVal trnNo As String) As String
        Try
            Dim strSQL As String
            Dim result As DataSet
            ' TOP 1 with no ORDER BY reads whichever detail row the server returns first.
            strSQL = "select TOP 1  from_loc_code,to_loc_code from tbl_str_transfer_det where trf_no=@trnNo"
            ' Nothing is turned into "" by If(trnNo, ""), so the parameter always has a value. An
            ' empty transfer number finds no rows and the method returns "".
            result = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(Current.Session("DBConnection").ToString()), CommandType.Text, strSQL, New SqlParameter("@trnNo", If(trnNo, "")))
            ' Checking the row count first keeps Rows(0) from being read on an empty table.
            ' Without it, an unknown transfer number would throw instead of returning "".
            If result.Tables(0).Rows.Count > 0 Then
                Dim tobbl, formbbl As String
                ' Column 0 is from_loc_code and column 1 is to_loc_code, in the order of the
                ' select list. A NULL in either becomes empty text, so a row with source A and no
                ' destination gives "A,".
                formbbl = result.Tables(0).Rows(0)(0).ToString
                tobbl = result.Tables(0).Rows(0)(1).ToString
                Return formbbl + "," + tobbl
            End If
            Return ""
        Catch ex As Exception
            ' This method does not log through fccException. Any failure, including a missing
            ' session value, goes to the caller unchanged.
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns "yearly_sn,remarks,drv_code" from the transfer header, or "" when no header matches.
    ''' NULL columns become empty pieces, so a header with only yearly_sn 7 gives "7,,".
    ''' </summary>
    Function GettransferHdrByNo(ByVal trnNo As String) As String
        Try
            Dim strSQL, yearlysn, remarks, drvCode As String
            Dim result As DataSet
            ' The three columns are read by position below, so their order in this select list
            ' sets the order of the pieces in the returned text.
            strSQL = "select yearly_sn,remarks,drv_code  from tbl_str_transfer_hdr where trf_no=@trnNo"
            ' The transfer number is bound as @trnNo, and Nothing is sent as "", which matches no
            ' header. When there is no match the method returns "".
            result = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(Current.Session("DBConnection").ToString()), CommandType.Text, strSQL, New SqlParameter("@trnNo", If(trnNo, "")))
            If result.Tables(0).Rows.Count > 0 Then
                ' If more than one header shares the transfer number, only the first row returned
                ' is used.
                yearlysn = result.Tables(0).Rows(0)(0).ToString
                remarks = result.Tables(0).Rows(0)(1).ToString
                drvCode = result.Tables(0).Rows(0)(2).ToString
                ' The pieces are joined with commas and nothing is escaped. A remark that contains
                ' a comma adds pieces, so yearly_sn 7, remarks "a,b" and drv_code D give
                ' "7,a,b,D". A caller that splits on commas then gets four parts instead of three.
                Return yearlysn + "," + remarks + "," + drvCode
            End If
            Return ""
        Catch ex As Exception
            ' No fccException logging takes place here. The exception passes straight to the
            ' caller.
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' trnNo is untyped. Convert.ToString turns Nothing into "", which matches no transfer and
    ''' returns an empty table rather than failing.
    ''' </summary>
    Function GettransferDetByNo(ByVal trnNo) As DataSet
        Try
            Dim strSQL As String
            Dim result As DataSet

            ' The result has one row per detail line, with columns mobile_slno, mobile_type and
            ' qty. No ORDER BY is given, so the row order is whatever the server returns.
            strSQL = "select mobile_slno,mobile_type,qty  from tbl_str_transfer_det where trf_no=@trnNo"
            ' Convert.ToString is used because trnNo has no declared type. It handles Nothing and
            ' any value the caller passes, and that value is bound as @trnNo instead of being
            ' spliced in.
            result = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(Current.Session("DBConnection").ToString()), CommandType.Text, strSQL, New SqlParameter("@trnNo", Convert.ToString(trnNo)))
            Return result

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Quantity-based spare receipt that returns the return code of spr_Generate_Spare_Receipt as
    ''' text. The return value sits at index 8 here, not 9, and no category condition is sent.
    ''' </summary>
    Function GenerateBulkSpareReceiptNo(ByVal userCode As String, ByVal rolename As String, ByVal strReceiptNo As String, ByVal strStockCode As String, ByVal intQty As Integer, ByVal strRemarks As String, ByVal strLocCode As String, ByVal strUserCode As String, ByVal intCount As Integer, ByVal customs_info As Integer) As String
        'passing parameters to SP 
        Try
            ' Upper bound 8 gives nine slots. customs_info goes first here, while the mobile
            ' receipt methods put it last. Binding is by name, so only the return-slot index has
            ' to stay at 8.
            Dim myParamArray(8) As SqlParameter
            myParamArray(0) = New SqlClient.SqlParameter("@customs_info", customs_info)
            myParamArray(1) = New SqlClient.SqlParameter("@strStockCode", strStockCode)
            myParamArray(2) = New SqlClient.SqlParameter("@intQty", intQty)
            myParamArray(3) = New SqlClient.SqlParameter("@strRemarks", strRemarks)
            myParamArray(4) = New SqlClient.SqlParameter("@strLocCode", strLocCode)
            myParamArray(5) = New SqlClient.SqlParameter("@strUserCode", strUserCode)
            myParamArray(6) = New SqlClient.SqlParameter("@strReceiptNo", strReceiptNo)
            myParamArray(7) = New SqlClient.SqlParameter("@intCount", intCount)
            ' This is the return slot that the Return line reads. No file data or category
            ' condition is sent, so the procedure sees only quantity-based inputs.
            myParamArray(8) = New SqlParameter("Return Value", SqlDbType.BigInt)
            myParamArray(8).Direction = ParameterDirection.ReturnValue
            ' The procedure's return code is available in slot 8 only after this call completes
            ' without throwing.
            SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_Generate_Spare_Receipt", myParamArray)
            Return myParamArray(8).Value.ToString()
        Catch ex As Exception
            ' No logging happens here. Failures go to the caller unchanged.
            Throw ex
        End Try
    End Function
    Function GenerateBulkSpareReceiptNoWithSpare(ByVal userCode As String, ByVal rolename As String, ByVal strReceiptNo As String, ByVal strStockCode As String, ByVal strRemarks As String, ByVal strLocCode As String, ByVal strUserCode As String, ByVal intCount As Integer, ByVal customs_info As Integer, ByVal serial As String) As String
        'passing parameters to SP 
        Try
            Dim myParamArray(9) As SqlParameter
            myParamArray(0) = New SqlClient.SqlParameter("@customs_info", customs_info)
            myParamArray(1) = New SqlClient.SqlParameter("@strStockCode", strStockCode)
            ' The quantity is not taken from the caller. Each call records a single unit, matched
            ' to the one serial passed in.
            myParamArray(2) = New SqlClient.SqlParameter("@intQty", 1)
            myParamArray(3) = New SqlClient.SqlParameter("@strRemarks", strRemarks)
            myParamArray(4) = New SqlClient.SqlParameter("@strLocCode", strLocCode)
            myParamArray(5) = New SqlClient.SqlParameter("@strUserCode", strUserCode)
            myParamArray(6) = New SqlClient.SqlParameter("@strReceiptNo", strReceiptNo)
            myParamArray(7) = New SqlClient.SqlParameter("@intCount", intCount)
            myParamArray(8) = New SqlParameter("Return Value", SqlDbType.BigInt)
            myParamArray(8).Direction = ParameterDirection.ReturnValue
            ' The serial parameter comes after the return slot. Its position has no effect on
            ' binding, but the return index stays 8.
            myParamArray(9) = New SqlParameter("@strSerial", serial)
            ' The brackets around the procedure name are identifier quoting, so the server
            ' resolves it the same as the unbracketed name.
            SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "[spr_Generate_Spare_Receipt_with_serial]", myParamArray)
            Return myParamArray(8).Value.ToString()
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' True when at least one row has this stock code with active = 'Y'. A missing code, or Nothing
    ''' (sent as ""), gives False. COUNT(*) always returns a number, so the parse never sees an
    ''' empty value.
    ''' </summary>
    Function IsActive(ByVal stk_code As String) As Boolean
        Dim dataCount As Integer
        Dim strsql As String
        Try
            ' COUNT(*) counts every matching row, so duplicate stock rows still give a positive
            ' count and the result True.
            strsql = "select COUNT(*) from tbl_mst_stock where stk_code=@stk_code and active='Y'"
            ' The scalar is passed through CStr and then Integer.Parse. A count of 3 becomes "3"
            ' and then 3. The stock code is bound as @stk_code, so its characters do not change
            ' the query.
            dataCount = Integer.Parse(CStr(SqlHelper.ExecuteScalar(ConfigurationSettings.AppSettings.Get(Current.Session("DBConnection").ToString()), CommandType.Text, strsql, New SqlParameter("@stk_code", If(stk_code, "")))))
            ' Any count above zero means active. A count of 0 means either no such stock code or
            ' none marked 'Y', and the two cases cannot be told apart.
            Return (dataCount > 0)
        Catch ex As Exception
            ' Exceptions are rethrown without logging.
            Throw ex
        End Try
    End Function

#End Region

#Region "Generate Bulk Stock Receipt No"
    ''' <summary>
    ''' Bulk stock receipt. The procedure gets file data, remarks, location, user, receipt number,
    ''' category condition and customs_info, and the return code is read at index 6.
    ''' </summary>
    Function GenerateBulkStockReceiptNo(ByVal userCode As String, ByVal rolename As String, ByVal strReceiptNo As String, ByVal strFileData As String, ByVal strRemarks As String, ByVal strLocCode As String, ByVal strUserCode As String, ByVal customs_info As Integer, ByVal userType As String) As String
        'passing parameters to SP 
        Dim zallevoAuthorization As New Security.com.security.arch.AuthorizationManager
        ' The category handler and all parameter building sit inside the Try, so a lookup failure
        ' is logged the same way as a database error.
        Try
            Dim catHandler As New clsCategoryMasterHandler
            ' Upper bound 7 gives eight slots, 0 through 7, and each is filled before the call.
            Dim myParamArray(7) As SqlParameter
            myParamArray(0) = New SqlClient.SqlParameter("@strFileData", strFileData)
            myParamArray(1) = New SqlClient.SqlParameter("@strRemarks", strRemarks)
            myParamArray(2) = New SqlClient.SqlParameter("@strLocCode", strLocCode)
            myParamArray(3) = New SqlClient.SqlParameter("@strUserCode", strUserCode)
            myParamArray(4) = New SqlClient.SqlParameter("@strReceiptNo", strReceiptNo)
            ' The condition for userType is built before the call and sent as @catCode.
            myParamArray(5) = New SqlClient.SqlParameter("@catCode", catHandler.getCategoryConstraintsCond(userType))
            myParamArray(6) = New SqlParameter("Return Value", SqlDbType.BigInt)
            ' The return code sits in slot 6 here. The Return line reads slot 6, so the two must
            ' move together.
            myParamArray(6).Direction = ParameterDirection.ReturnValue
            myParamArray(7) = New SqlClient.SqlParameter("@customs_info", customs_info)

            ' The procedure gets its rows from strFileData. No stock code or quantity is sent from
            ' this method.
            SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_Generate_bulkStock_receipt", myParamArray)
            Return myParamArray(6).Value.ToString()
        Catch ex As Exception
            Dim objFcc As New fccException
            ' The failure is logged with a shared context text, and the same exception is then
            ' rethrown.
            objFcc.GetErrorMessage(ex, "during generation of bulk mobile receipt number from clsStoreBulk_Trn")
            Throw ex
        End Try
    End Function
#End Region

#Region "Generate Bulk Mobile Transfer No"
    ''' <summary>
    ''' Sends one transfer's details to spr_Generate_bulkMobile_transferNo and returns its return
    ''' code as text. These are the file data, stock code, quantity, mobile type, issue and receive
    ''' locations, driver, yearly serial, remarks, location, user, transfer number and count. No
    ''' category condition is sent.
    ''' </summary>
    Function GenerateBulkMobileTransferNo(ByVal userCode As String, ByVal rolename As String, ByVal strTransferNo As String, ByVal strFileData As String, ByVal strStockCode As String, ByVal intQty As Integer, ByVal strMobileType As String, ByVal strIssueLocCode As String, ByVal strReceiveLocCode As String, ByVal strDriverCode As String, ByVal strYearlySn As String, ByVal strRemarks As String, ByVal strLocCode As String, ByVal strUserCode As String, ByVal intCount As Integer) As String
        'passing parameters to SP 
        Dim zallevoAuthorization As New Security.com.security.arch.AuthorizationManager
        Try
            ' Upper bound 13 gives fourteen slots, 0 through 13. The return code is in slot 12 and
            ' the yearly serial in slot 13.
            Dim myParamArray(13) As SqlParameter
            myParamArray(0) = New SqlClient.SqlParameter("@strFileData", strFileData)
            myParamArray(1) = New SqlClient.SqlParameter("@strStockCode", strStockCode)
            myParamArray(2) = New SqlClient.SqlParameter("@intQty", intQty)
            ' strMobileType is passed through as text. Whatever values the procedure accepts are
            ' checked on the server, not here.
            myParamArray(3) = New SqlClient.SqlParameter("@strMobileType", strMobileType)
            myParamArray(4) = New SqlClient.SqlParameter("@strIssueLocCode", strIssueLocCode)
            myParamArray(5) = New SqlClient.SqlParameter("@strReceiveLocCode", strReceiveLocCode)
            myParamArray(6) = New SqlClient.SqlParameter("@strDriverCode", strDriverCode)
            myParamArray(7) = New SqlClient.SqlParameter("@strRemarks", strRemarks)
            myParamArray(8) = New SqlClient.SqlParameter("@strLocCode", strLocCode)
            myParamArray(9) = New SqlClient.SqlParameter("@strUserCode", strUserCode)
            myParamArray(10) = New SqlClient.SqlParameter("@strTransferNo", strTransferNo)
            myParamArray(11) = New SqlClient.SqlParameter("@intCount", intCount)

            ' This is the return slot that the Return line reads at index 12. Moving it means
            ' updating that index.
            myParamArray(12) = New SqlParameter("Return Value", SqlDbType.BigInt)
            myParamArray(12).Direction = ParameterDirection.ReturnValue

            ' The yearly serial is a String argument and goes as text, even when it holds a
            ' number.
            myParamArray(13) = New SqlClient.SqlParameter("@strYearlySn", strYearlySn)
            ' The return code is read from slot 12 only after the call finishes without an
            ' exception.
            SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_Generate_bulkMobile_transferNo", myParamArray)
            Return myParamArray(12).Value.ToString()
        Catch ex As Exception
            Dim objFcc As New fccException
            ' The failure is logged with a transfer context text, and the same exception is then
            ' rethrown.
            objFcc.GetErrorMessage(ex, "during generation of bulk mobile transfer number from clsStoreBulk_Trn")
            Throw ex
        End Try
    End Function


#End Region

#Region "Generate Bulk Stock Transfer No"
    ''' <summary>
    ''' Stock transfer. The procedure receives no stock code or quantity parameter, and the return
    ''' code is read at index 10.
    ''' </summary>
    Function GenerateBulkStockTransferNo(ByVal userCode As String, ByVal rolename As String, ByVal strTransferNo As String, ByVal strFileData As String, ByVal strStockCode As String, ByVal intQty As Integer, ByVal strMobileType As String, ByVal strIssueLocCode As String, ByVal strReceiveLocCode As String, ByVal strDriverCode As String, ByVal strYearlySn As String, ByVal strRemarks As String, ByVal strLocCode As String, ByVal strUserCode As String, ByVal intCount As Integer) As String
        'passing parameters to SP 
        Dim zallevoAuthorization As New Security.com.security.arch.AuthorizationManager
        Try
            ' Upper bound 11 gives twelve slots. strStockCode and intQty are accepted by the
            ' method but are not placed in any slot, so the procedure never sees them.
            Dim myParamArray(11) As SqlParameter
            ' File data comes first. It is the main input the stock transfer procedure works from.
            myParamArray(0) = New SqlClient.SqlParameter("@strFileData", strFileData)
            myParamArray(1) = New SqlClient.SqlParameter("@strMobileType", strMobileType)
            myParamArray(2) = New SqlClient.SqlParameter("@strIssueLocCode", strIssueLocCode)
            myParamArray(3) = New SqlClient.SqlParameter("@strReceiveLocCode", strReceiveLocCode)
            myParamArray(4) = New SqlClient.SqlParameter("@strDriverCode", strDriverCode)
            myParamArray(5) = New SqlClient.SqlParameter("@strRemarks", strRemarks)
            myParamArray(6) = New SqlClient.SqlParameter("@strLocCode", strLocCode)
            myParamArray(7) = New SqlClient.SqlParameter("@strUserCode", strUserCode)
            myParamArray(8) = New SqlClient.SqlParameter("@strTransferNo", strTransferNo)
            myParamArray(9) = New SqlClient.SqlParameter("@intCount", intCount)
            ' The return slot is at index 10, and the Return line reads the same index.
            myParamArray(10) = New SqlParameter("Return Value", SqlDbType.BigInt)
            myParamArray(10).Direction = ParameterDirection.ReturnValue
            ' The yearly serial follows the return slot. Binding is by name, so its position has
            ' no effect.
            myParamArray(11) = New SqlClient.SqlParameter("@strYearlySn", strYearlySn)
            ' The procedure name differs from the mobile transfer method, while the surrounding
            ' steps are the same.
            SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_Generate_bulkStock_transferNo", myParamArray)
            Return myParamArray(10).Value.ToString()
        Catch ex As Exception
            Dim objFcc As New fccException
            objFcc.GetErrorMessage(ex, "during generation of bulk mobile transfer number from clsStoreBulk_Trn")
            Throw ex
        End Try
    End Function

#End Region


#Region "Generate Bulk Mobile Transfer No v2"
    ''' <summary>
    ''' Version 2 transfer, sent with no stock code or category condition. It runs
    ''' spr_Generate_bulkMobile_transferNo_raza and reads the return code at index 11.
    ''' </summary>
    Function GenerateBulkMobileTransferNo_v2(ByVal strTransferNo As String, ByVal strFileData As String, ByVal intQty As Integer, ByVal strMobileType As String, ByVal strIssueLocCode As String, ByVal strReceiveLocCode As String, ByVal strDriverCode As String, ByVal strYearlySn As String, ByVal strRemarks As String, ByVal strLocCode As String, ByVal strUserCode As String, ByVal intCount As Integer) As String
        'passing parameters to SP 
        Try
            ' Upper bound 12 gives thirteen slots, with the return code in slot 11 and the yearly
            ' serial in slot 12.
            Dim myParamArray(12) As SqlParameter
            myParamArray(0) = New SqlClient.SqlParameter("@strFileData", strFileData)
            myParamArray(1) = New SqlClient.SqlParameter("@intQty", intQty)
            myParamArray(2) = New SqlClient.SqlParameter("@strMobileType", strMobileType)
            myParamArray(3) = New SqlClient.SqlParameter("@strIssueLocCode", strIssueLocCode)
            myParamArray(4) = New SqlClient.SqlParameter("@strReceiveLocCode", strReceiveLocCode)
            myParamArray(5) = New SqlClient.SqlParameter("@strDriverCode", strDriverCode)
            myParamArray(6) = New SqlClient.SqlParameter("@strRemarks", strRemarks)
            myParamArray(7) = New SqlClient.SqlParameter("@strLocCode", strLocCode)
            myParamArray(8) = New SqlClient.SqlParameter("@strUserCode", strUserCode)
            myParamArray(9) = New SqlClient.SqlParameter("@strTransferNo", strTransferNo)
            myParamArray(10) = New SqlClient.SqlParameter("@intCount", intCount)

            ' This slot is where the return code comes back after the call, and the Return line
            ' reads it.
            myParamArray(11) = New SqlParameter("Return Value", SqlDbType.BigInt)
            myParamArray(11).Direction = ParameterDirection.ReturnValue

            myParamArray(12) = New SqlClient.SqlParameter("@strYearlySn", strYearlySn)
            SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_Generate_bulkMobile_transferNo_raza", myParamArray)
            Return myParamArray(11).Value.ToString()
        Catch ex As Exception
            Dim objFcc As New fccException
            ' The failure is logged with a v2 context text, and the same exception is then
            ' rethrown.
            objFcc.GetErrorMessage(ex, "during generation of bulk mobile transfer number  v2 from clsStoreBulk_Trn")
            Throw ex
        End Try
    End Function
#End Region



#Region "GenerateTransferNoSpare"
    ''' <summary>
    ''' Sends a spare transfer, by stock code and quantity with no file data, to
    ''' spr_Generate_Spare_TransferNo and returns the return code from slot 11 as text. Nothing is
    ''' logged when it fails.
    ''' </summary>
    Function GenerateTransferNoSpare(ByVal strTransferNo As String, ByVal strStockCode As String, ByVal intQty As Integer, ByVal strIssueLocCode As String, ByVal strReceiveLocCode As String, ByVal strDriverCode As String, ByVal strYearlySn As String, ByVal strRemarks As String, ByVal strLocCode As String, ByVal strUserCode As String, ByVal intCount As Integer) As String
        Try
            Dim myParamArray(11) As SqlParameter
            ' This parameter is named @stkCode, not @strStockCode as in the other methods. The
            ' name has to match the procedure's own parameter name, because binding is by name.
            myParamArray(0) = New SqlClient.SqlParameter("@stkCode", strStockCode)
            myParamArray(1) = New SqlClient.SqlParameter("@intQty", intQty)
            myParamArray(2) = New SqlClient.SqlParameter("@strIssueLocCode", strIssueLocCode)
            myParamArray(3) = New SqlClient.SqlParameter("@strReceiveLocCode", strReceiveLocCode)
            myParamArray(4) = New SqlClient.SqlParameter("@strDriverCode", strDriverCode)
            ' Here the yearly serial sits before the return slot, and the return code is still
            ' read at index 11.
            myParamArray(5) = New SqlClient.SqlParameter("@strYearlySn", strYearlySn)
            myParamArray(6) = New SqlClient.SqlParameter("@strRemarks", strRemarks)
            myParamArray(7) = New SqlClient.SqlParameter("@strLocCode", strLocCode)
            myParamArray(8) = New SqlClient.SqlParameter("@strUserCode", strUserCode)
            myParamArray(9) = New SqlClient.SqlParameter("@strTransferNo", strTransferNo)
            myParamArray(10) = New SqlClient.SqlParameter("@intCount", intCount)
            myParamArray(11) = New SqlParameter("Return Value", SqlDbType.BigInt)
            myParamArray(11).Direction = ParameterDirection.ReturnValue
            ' The return code is ready in slot 11 once the call finishes.
            SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_Generate_Spare_TransferNo", myParamArray)
            Return myParamArray(11).Value.ToString()
        Catch ex As Exception
            ' The exception goes to the caller unchanged, without fccException logging.
            Throw ex
        End Try
    End Function
#End Region

#Region "Generate Bulk Mobile Adjustment No"
    ''' <summary>
    ''' Sends an adjustment to spr_Generate_bulkMobile_AdjNo and returns the return code from slot
    ''' 10 as text. It includes the file data, stock code, warranty text, adjustment type, quantity,
    ''' remarks, location, user, adjustment number and count. No category condition is sent.
    ''' </summary>
    Function GenerateBulkMobileAdjNo(ByVal userCode As String, ByVal rolename As String, ByVal strAdjNo As String, ByVal strFileData As String, ByVal strStockCode As String, ByVal strWty As String, ByVal strAdjType As String, ByVal intQty As Integer, ByVal strRemarks As String, ByVal strLocCode As String, ByVal strUserCode As String, ByVal intCount As Integer) As String
        'passing parameters to SP 
        Dim zallevoAuthorization As New Security.com.security.arch.AuthorizationManager
        Try
            Dim myParamArray(10) As SqlParameter
            myParamArray(0) = New SqlClient.SqlParameter("@strFileData", strFileData)
            myParamArray(1) = New SqlClient.SqlParameter("@strStockCode", strStockCode)
            ' The warranty and adjustment type arrive as strings and are passed on as text, so any
            ' check on their values happens in the procedure.
            myParamArray(2) = New SqlClient.SqlParameter("@strWty", strWty)
            myParamArray(3) = New SqlClient.SqlParameter("@strAdjType", strAdjType)
            myParamArray(4) = New SqlClient.SqlParameter("@intQty", intQty)
            myParamArray(5) = New SqlClient.SqlParameter("@strRemarks", strRemarks)
            myParamArray(6) = New SqlClient.SqlParameter("@strLocCode", strLocCode)
            myParamArray(7) = New SqlClient.SqlParameter("@strUserCode", strUserCode)
            ' The argument strAdjNo goes out under the name @strAdjustNo, which is the name the
            ' procedure binds.
            myParamArray(8) = New SqlClient.SqlParameter("@strAdjustNo", strAdjNo)
            myParamArray(9) = New SqlClient.SqlParameter("@intCount", intCount)

            ' This is the return slot at index 10, and the Return line reads the same index.
            myParamArray(10) = New SqlParameter("Return Value", SqlDbType.BigInt)
            myParamArray(10).Direction = ParameterDirection.ReturnValue
            SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_Generate_bulkMobile_AdjNo", myParamArray)
            Return myParamArray(10).Value.ToString()
        Catch ex As Exception
            Dim objFcc As New fccException
            ' The failure is logged with an adjustment context text, and the same exception is
            ' then rethrown.
            objFcc.GetErrorMessage(ex, "during generation of bulk mobile adjustment number from clsStoreBulk_Trn")
            Throw ex
        End Try
    End Function
#End Region
#Region "Validate Bulk Receipt Data"
    ''' <summary>
    ''' Validation only, so no receipt number is sent. The return code's meaning is set by
    ''' spr_Validate_bulkmobileSlno_data.
    ''' </summary>
    Function ValidateBulkMobileReceiptData(ByVal userCode As String, ByVal rolename As String, ByVal strFileData As String, ByVal strStockCode As String, ByVal intQty As Integer, ByVal userType As String) As String
        'passing parameters to SP
        Dim zallevoAuthorization As New Security.com.security.arch.AuthorizationManager
        ' The category lookup sits inside the Try, so its failure is logged like a database error.
        Try
            Dim catHandler As New clsCategoryMasterHandler
            ' Upper bound 4 gives five slots, with the return code in slot 4.
            Dim myParamArray(4) As SqlParameter
            myParamArray(0) = New SqlClient.SqlParameter("@strFileData", strFileData)
            myParamArray(1) = New SqlClient.SqlParameter("@strStockCode", strStockCode)
            myParamArray(2) = New SqlClient.SqlParameter("@intQty", intQty)
            ' The condition for userType limits the validation by category and goes as @catCode.
            myParamArray(3) = New SqlClient.SqlParameter("@catCode", catHandler.getCategoryConstraintsCond(userType))
            myParamArray(4) = New SqlParameter("Return Value", SqlDbType.BigInt)
            myParamArray(4).Direction = ParameterDirection.ReturnValue
            SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_Validate_bulkmobileSlno_data", myParamArray)
            ' The procedure's return code comes back as text. The caller decides what a given code
            ' means for the file.
            Return myParamArray(4).Value.ToString()
        Catch ex As Exception
            Dim objFcc As New fccException
            ' The failure is logged with a validation context text and then rethrown unchanged.
            objFcc.GetErrorMessage(ex, "during validation of bulk mobile receipt number from clsStoreBulk_Trn")
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Validates bulk stock file data against the category condition for userType. The return code
    ''' is read at index 2.
    ''' </summary>
    Function ValidateBulkStockReceiptData(ByVal userCode As String, ByVal rolename As String, ByVal strFileData As String, ByVal userType As String) As String
        'passing parameters to SP
        Dim zallevoAuthorization As New Security.com.security.arch.AuthorizationManager
        Try
            Dim catHandler As New clsCategoryMasterHandler
            ' Upper bound 2 gives three slots: file data, category condition and the return code
            ' in slot 2.
            Dim myParamArray(2) As SqlParameter
            myParamArray(0) = New SqlClient.SqlParameter("@strFileData", strFileData)
            myParamArray(1) = New SqlClient.SqlParameter("@catCode", catHandler.getCategoryConstraintsCond(userType))
            myParamArray(2) = New SqlParameter("Return Value", SqlDbType.BigInt)
            myParamArray(2).Direction = ParameterDirection.ReturnValue
            ' Only the file data and the category condition reach the procedure. No location or
            ' quantity is sent.
            SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_Validate_bulkStock_data", myParamArray)
            Return myParamArray(2).Value.ToString()
        Catch ex As Exception
            Dim objFcc As New fccException
            ' The exception is logged and then rethrown to the caller.
            objFcc.GetErrorMessage(ex, "during validation of bulk mobile receipt number from clsStoreBulk_Trn")
            Throw ex
        End Try
    End Function

#End Region

#Region " Validate Bulk Mobile Adjust Data"
    ''' <summary>
    ''' Validates an adjustment file for one stock code, quantity, adjustment type and location. The
    ''' return code is read at index 6.
    ''' </summary>
    Function ValidateBulkMobileAdjData(ByVal userCode As String, ByVal rolename As String, ByVal strFileData As String, ByVal strStockCode As String, ByVal intQty As Integer, ByVal strAdjType As String, ByVal strLocationCode As String, ByVal userType As String) As String
        'passing parameters to SP
        Dim zallevoAuthorization As New Security.com.security.arch.AuthorizationManager
        Try
            Dim catHandler As New clsCategoryMasterHandler
            ' Upper bound 6 gives seven slots, with the return code in slot 6.
            Dim myParamArray(6) As SqlParameter
            myParamArray(0) = New SqlClient.SqlParameter("@strFileData", strFileData)
            myParamArray(1) = New SqlClient.SqlParameter("@strStockCode", strStockCode)
            myParamArray(2) = New SqlClient.SqlParameter("@intQty", intQty)
            myParamArray(3) = New SqlClient.SqlParameter("@strAdjType", strAdjType)
            ' The location goes as @strLocationCode, a longer name than the @strLocCode used by
            ' the generate methods. The name must match this procedure's own parameter.
            myParamArray(4) = New SqlClient.SqlParameter("@strLocationCode", strLocationCode)
            myParamArray(5) = New SqlClient.SqlParameter("@catCode", catHandler.getCategoryConstraintsCond(userType))
            myParamArray(6) = New SqlParameter("Return Value", SqlDbType.BigInt)
            myParamArray(6).Direction = ParameterDirection.ReturnValue
            ' The return code is available in slot 6 once this call completes.
            SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_Validate_bulkmobile_adjust_data", myParamArray)
            Return myParamArray(6).Value.ToString()
        Catch ex As Exception
            Dim objFcc As New fccException
            ' The failure is logged and the same exception is then rethrown.
            objFcc.GetErrorMessage(ex, "during validation of bulk mobile receipt number from clsStoreBulk_Trn")
            Throw ex
        End Try
    End Function
#End Region

#Region "Validate Bulk Mobile Transfer Data"
    ''' <summary>
    ''' Validates a transfer file for one stock code, quantity and location against the category
    ''' condition for userType. It returns the return code from slot 5 as text.
    ''' </summary>
    Function ValidateBulkMobileTransferData(ByVal userCode As String, ByVal rolename As String, ByVal strFileData As String, ByVal strStockCode As String, ByVal intQty As Integer, ByVal strLocationCode As String, ByVal userType As String) As String
        'passing parameters to SP
        Dim zallevoAuthorization As New Security.com.security.arch.AuthorizationManager
        Try
            Dim catHandler As New clsCategoryMasterHandler
            ' Upper bound 5 gives six slots, with the return code in the last one.
            Dim myParamArray(5) As SqlParameter
            myParamArray(0) = New SqlClient.SqlParameter("@strFileData", strFileData)
            myParamArray(1) = New SqlClient.SqlParameter("@strStockCode", strStockCode)
            myParamArray(2) = New SqlClient.SqlParameter("@intQty", intQty)
            myParamArray(3) = New SqlClient.SqlParameter("@strLocationCode", strLocationCode)
            ' The category condition is built from userType before the call and goes as @catCode.
            myParamArray(4) = New SqlClient.SqlParameter("@catCode", catHandler.getCategoryConstraintsCond(userType))
            myParamArray(5) = New SqlParameter("Return Value", SqlDbType.BigInt)
            myParamArray(5).Direction = ParameterDirection.ReturnValue
            SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_Validate_bulkmobile_transfer_data", myParamArray)
            ' Slot 5 holds the procedure's return code once the call finishes.
            Return myParamArray(5).Value.ToString()
        Catch ex As Exception
            Dim objFcc As New fccException
            ' The exception is logged with the shared validation text and rethrown.
            objFcc.GetErrorMessage(ex, "during validation of bulk mobile receipt number from clsStoreBulk_Trn")
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' The procedure receives only file data, location and the category condition. The return code
    ''' is read at index 3.
    ''' </summary>
    Function ValidateBulkStockTransferData(ByVal userCode As String, ByVal rolename As String, ByVal strFileData As String, ByVal strStockCode As String, ByVal intQty As Integer, ByVal strLocationCode As String, ByVal userType As String) As String
        'passing parameters to SP
        Dim zallevoAuthorization As New Security.com.security.arch.AuthorizationManager
        Try
            Dim catHandler As New clsCategoryMasterHandler
            ' Upper bound 3 gives four slots. strStockCode and intQty are accepted by the method
            ' but not placed in any slot.
            Dim myParamArray(3) As SqlParameter
            myParamArray(0) = New SqlClient.SqlParameter("@strFileData", strFileData)
            myParamArray(1) = New SqlClient.SqlParameter("@strLocationCode", strLocationCode)
            myParamArray(2) = New SqlClient.SqlParameter("@catCode", catHandler.getCategoryConstraintsCond(userType))
            myParamArray(3) = New SqlParameter("Return Value", SqlDbType.BigInt)
            myParamArray(3).Direction = ParameterDirection.ReturnValue
            ' The procedure checks the file data for the location and category condition given.
            SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_Validate_bulkstock_transfer_data", myParamArray)
            Return myParamArray(3).Value.ToString()
        Catch ex As Exception
            Dim objFcc As New fccException
            ' The failure is logged and the same exception is then rethrown.
            objFcc.GetErrorMessage(ex, "during validation of bulk mobile receipt number from clsStoreBulk_Trn")
            Throw ex
        End Try
    End Function
#End Region

#Region "Validate Bulk Mobile Transfer Data V2"
    ''' <summary>
    ''' Validates a transfer file against a quantity and location and returns the return code from
    ''' slot 3 as text. It sends no category condition, and it adds the location description
    ''' strLocDes after the return slot.
    ''' </summary>
    Function ValidateBulkMobileTransferData_v2(ByVal userCode As String, ByVal rolename As String, ByVal strFileData As String, ByVal intQty As Integer, ByVal strLocationCode As String, ByVal strLocDes As String) As String
        'passing parameters to SP
        Try
            ' Upper bound 4 gives five slots: file data, quantity, location, return code and
            ' description.
            Dim myParamArray(4) As SqlParameter
            myParamArray(0) = New SqlClient.SqlParameter("@strFileData", strFileData)
            myParamArray(1) = New SqlClient.SqlParameter("@intQty", intQty)
            myParamArray(2) = New SqlClient.SqlParameter("@strLocationCode", strLocationCode)
            myParamArray(3) = New SqlParameter("Return Value", SqlDbType.BigInt)
            myParamArray(3).Direction = ParameterDirection.ReturnValue
            ' The description goes by name as @strLocDes, so its position after the return slot
            ' has no effect on binding.
            myParamArray(4) = New SqlClient.SqlParameter("@strLocDes", strLocDes)
            ' This procedure name is the v2 counterpart of the transfer validation used by
            ' ValidateBulkMobileTransferData.
            SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_Validate_bulkmobile_transfer_data_RAZA", myParamArray)
            Return myParamArray(3).Value.ToString()
        Catch ex As Exception
            Dim objFcc As New fccException
            ' The failure is logged and the same exception is then rethrown.
            objFcc.GetErrorMessage(ex, "during validation of bulk mobile receipt number from clsStoreBulk_Trn")
            Throw ex
        End Try
    End Function

#End Region


#Region "Validate Bulk Accessories Receipt Data"
    ''' <summary>
    ''' Sends a list of stock codes and the category condition for userType to
    ''' spr_Validate_acc_receipt_data. The result comes back as text in an output parameter, not as
    ''' a return code.
    ''' </summary>
    Function ValidateAccReceiptData(ByVal userCode As String, ByVal rolename As String, ByVal strStockCodes As String, ByVal userType As String) As String
        'passing parameters to SP
        Dim zallevoAuthorization As New Security.com.security.arch.AuthorizationManager
        Try
            Dim catHandler As New clsCategoryMasterHandler
            ' Upper bound 2 gives three slots: the stock codes, the condition, and the output in
            ' slot 2.
            Dim myParamArray(2) As SqlParameter

            ' The stock codes travel as one text value. How the list is separated and read is up
            ' to the procedure.
            myParamArray(0) = New SqlClient.SqlParameter("@strStockCodes", strStockCodes)
            myParamArray(1) = New SqlClient.SqlParameter("@catCode", catHandler.getCategoryConstraintsCond(userType))

            ' The output is declared VarChar(6000), so at most 6000 characters come back. A
            ' procedure that never sets it yields DBNull, which ToString turns into "".
            myParamArray(2) = New SqlClient.SqlParameter("@strStockCodesResult", SqlDbType.VarChar, 6000)
            ' With Output direction, the value is read back into slot 2 once the call completes.
            myParamArray(2).Direction = ParameterDirection.Output

            SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_Validate_acc_receipt_data", myParamArray)
            ' The text in slot 2 is returned as-is, so the caller gets whatever message or list
            ' the procedure wrote.
            Return myParamArray(2).Value.ToString()
        Catch ex As Exception
            Dim objFcc As New fccException
            objFcc.GetErrorMessage(ex, "in validation of accessories and spares data from clsStoreAcc_Trn")
            Throw ex
        End Try
    End Function
#End Region


#Region "Upload Purchase data"

    Function insertPolicy(ByVal userCode As String, ByVal policy_no As String, ByVal custom_cost As Integer, ByVal shipping_cost As Integer) As String


        Try
            ' Upper bound 4 gives five slots, with the procedure's result text in slot 4.
            Dim myParamArray(4) As SqlParameter

            myParamArray(0) = New SqlClient.SqlParameter("@policy_no", policy_no)
            ' Both cost parameters take Int from their Integer arguments.
            myParamArray(1) = New SqlClient.SqlParameter("@custom_cost", custom_cost)
            myParamArray(2) = New SqlClient.SqlParameter("@shipping_cost", shipping_cost)
            myParamArray(3) = New SqlClient.SqlParameter("@user_code", userCode)
            ' The output is declared VarChar(6000). A size is required for a variable-length
            ' output, and at most 6000 characters come back.
            myParamArray(4) = New SqlClient.SqlParameter("@insert_result", SqlDbType.VarChar, 6000)
            myParamArray(4).Direction = ParameterDirection.Output

            ' The result text is available in slot 4 only after this call completes without an
            ' exception.
            SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_insert_policy", myParamArray)
            Return myParamArray(4).Value.ToString()
        Catch ex As Exception
            Dim objFcc As New fccException
            objFcc.GetErrorMessage(ex, "in validation of accessories and spares data from clsStoreAcc_Trn")
            Throw ex
        End Try
    End Function

    Function insertPurchase(ByVal userCode As String, ByVal policy_no As String, ByVal aub_no As String, ByVal protection_value As Integer, ByVal aub_date As String, ByVal strStk_code As String, ByVal strQty As String, ByVal strUnitPrice As String, ByVal strFinalPrice As String) As String


        Try
            ' Upper bound 9 gives ten slots, with the result text in slot 9.
            Dim myParamArray(9) As SqlParameter

            myParamArray(0) = New SqlClient.SqlParameter("@policy_no", policy_no)
            myParamArray(1) = New SqlClient.SqlParameter("@aub_no", aub_no)
            myParamArray(2) = New SqlClient.SqlParameter("@protection_value", protection_value)
            ' The waybill date arrives as a string and is sent as text. Turning it into a date is
            ' left to the procedure.
            myParamArray(3) = New SqlClient.SqlParameter("@aub_date", aub_date)
            myParamArray(4) = New SqlClient.SqlParameter("@created_by", userCode)
            ' Stock codes, quantities and prices each go as a single text value. How these strings
            ' are split and paired is up to the procedure.
            myParamArray(5) = New SqlClient.SqlParameter("@strStk_code", strStk_code)
            myParamArray(6) = New SqlClient.SqlParameter("@strQty", strQty)
            myParamArray(7) = New SqlClient.SqlParameter("@strUnitPrice", strUnitPrice)
            myParamArray(8) = New SqlClient.SqlParameter("@strFinalPrice", strFinalPrice)

            ' The output is declared VarChar(6000), so the result text is capped at that length.
            myParamArray(9) = New SqlClient.SqlParameter("@transaction_result", SqlDbType.VarChar, 6000)
            myParamArray(9).Direction = ParameterDirection.Output

            ' If the procedure raises an error, it surfaces as an exception here and no result
            ' text is returned.
            SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_insert_purchase", myParamArray)
            Return myParamArray(9).Value.ToString()
        Catch ex As Exception
            Dim objFcc As New fccException
            objFcc.GetErrorMessage(ex, "in validation of accessories and spares data from clsStoreAcc_Trn")
            Throw ex
        End Try
    End Function
#End Region

#Region "Generate Receipt No. (Bulk)"
    ''' <summary>
    ''' The output is declared VarChar(10), so the generated number comes back in at most 10
    ''' characters.
    ''' </summary>
    Function Generate_ReceiptNo(ByVal strLocCode As String) As String
        Try
            Dim myParamArray(1) As SqlParameter
            ' The location code is the only input. The procedure builds the number from it and the
            ' data it reads.
            myParamArray(0) = New SqlParameter("@strLocCode", strLocCode)
            ' A variable-length output parameter needs an explicit size. Without the 10 here, the
            ' provider would reject the parameter before running the procedure.
            myParamArray(1) = New SqlParameter("@strReceiptNo", SqlDbType.VarChar, 10)
            myParamArray(1).Direction = ParameterDirection.Output
            ' The generated number is read from slot 1 only after this call completes.
            SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_Generate_ReceiptNo", myParamArray)
            Return myParamArray(1).Value.ToString()
        Catch ex As Exception
            Dim objFcc As New fccException
            ' The failure is logged with a receipt context text and then rethrown.
            objFcc.GetErrorMessage(ex, " :- Generating Receipt No. ")
            Throw ex
        End Try
    End Function
#End Region

#Region "Generate Adjust No. (Bulk)"
    Function Generate_AdjNo(ByVal strLocCode As String) As String
        Try
            Dim myParamArray(1) As SqlParameter
            myParamArray(0) = New SqlParameter("@strLocCode", strLocCode)
            ' The size of 10 is required for this VarChar output and caps the returned number at
            ' ten characters.
            myParamArray(1) = New SqlParameter("@strAdjustNo", SqlDbType.VarChar, 10)
            myParamArray(1).Direction = ParameterDirection.Output
            ' The output is filled only after the procedure runs. A failure throws before the
            ' Return line reads it.
            SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_Generate_Bulk_AdjNo", myParamArray)
            Return myParamArray(1).Value.ToString()
        Catch ex As Exception
            Dim objFcc As New fccException
            objFcc.GetErrorMessage(ex, " :- Generating Receipt No. ")
            Throw ex
        End Try
    End Function
#End Region

#Region "Generate Trf No. (Bulk)"
    Function Generate_TransferNo(ByVal strLocCode As String) As String
        Try
            Dim myParamArray(1) As SqlParameter
            myParamArray(0) = New SqlParameter("@strLocCode", strLocCode)
            ' As in the other number generators, the VarChar output needs its size of 10.
            myParamArray(1) = New SqlParameter("@strTransferNo", SqlDbType.VarChar, 10)
            myParamArray(1).Direction = ParameterDirection.Output
            ' The transfer number is read from slot 1 once this call completes.
            SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_Generate_Bulk_TrfNo", myParamArray)
            Return myParamArray(1).Value.ToString()
        Catch ex As Exception
            Dim objFcc As New fccException
            objFcc.GetErrorMessage(ex, " :- Generating Receipt No. ")
            Throw ex
        End Try
    End Function
#End Region

#Region "GetCargoCo"
    ''' <summary>
    ''' Returns one column, description, for rows with type_code 'Cargo'.
    ''' </summary>
    Public Function GetCargoCo() As DataSet
        Try
            Dim result As DataSet
            Dim strSQL As String = ""
            ' The filter value 'Cargo' is fixed in the text, so the query takes no parameters.
            strSQL = "select [description] from tbl_mst_ranges where type_code='Cargo'"
            ' The DataSet holds one table. Its row order is whatever the server returns, since
            ' there is no ORDER BY.
            result = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(Current.Session("DBConnection").ToString()), CommandType.Text, strSQL)
            Return result
        Catch ex As Exception
            Dim objFcc As New fccException
            objFcc.GetErrorMessage(ex, " :- GetCargoCo. ")
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Lists boxes leaving loc_code that are not yet on any air waybill, leaving out transfers to
    ''' G065. boxNo is selected twice, which gives two identical columns.
    ''' </summary>
    Public Function GetBoxWithoutPolicy(ByRef loc_code As String) As DataSet
        Try
            Dim result As DataSet
            Dim strSQL As String = ""
            strSQL = "select boxNo,boxNo"
            strSQL = strSQL + " from tbl_str_transfer_hdr inner Join tbl_str_transfer_det on tbl_str_transfer_hdr.trf_no  = tbl_str_transfer_det.trf_no "
            ' The inner join to tbl_mst_location keeps only transfer lines whose destination has a
            ' location row.
            strSQL = strSQL + " inner join tbl_mst_location on tbl_str_transfer_det.to_loc_code=tbl_mst_location.loc_code"
            ' Joining on tbl_str_box_det keeps only transfers that are in a box, and each box
            ' contributes its box number.
            strSQL = strSQL + " inner join tbl_str_box_det on tbl_str_transfer_hdr.trf_no=tbl_str_box_det.trfNo"
            ' A box already listed in tbl_strt_AWB_det is left out, so a box drops off this list
            ' once InsertAWB stores it.
            strSQL = strSQL + " where boxNo not in (select boxNo from tbl_strt_AWB_det) "
            strSQL = strSQL + " and to_loc_code <> 'G065'"
            ' loc_code is bound as @loc_code, and Nothing is sent as "", which matches no source
            ' location. The ByRef argument is not changed.
            strSQL = strSQL + " and tbl_str_transfer_det.from_loc_code=@loc_code"
            ' The joins produce one row per transfer line. Grouping leaves one row per box,
            ' however many lines it holds.
            strSQL = strSQL + " group by boxNo"


            ' The table holds one row per box with the two boxNo columns, and its order is
            ' unspecified.
            result = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(Current.Session("DBConnection").ToString()), CommandType.Text, strSQL, New SqlParameter("@loc_code", If(loc_code, "")))
            Return result
        Catch ex As Exception
            Dim objFcc As New fccException
            objFcc.GetErrorMessage(ex, " :- GetCargoCo. ")
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Lists transfers from loc_code that are not yet in any box and are dated within the last four
    ''' calendar days.
    ''' </summary>
    Public Function GetTransferWithoutBox(ByRef loc_code As String) As DataSet
        Try
            Dim result As DataSet
            Dim strSQL As String = ""
            strSQL = "select trf_no,t.[desc] from ("
            ' Style 102 formats the date as yyyy.mm.dd, so desc reads "trf_no : date : destination
            ' name".
            strSQL = strSQL + " select tbl_str_transfer_hdr.trf_no,tbl_str_transfer_hdr.trf_no+' : '+convert(varchar,trn_dt,102) + ' : '+loc_name [desc]"
            ' Joining header to detail repeats the header for each detail line, and the grouping
            ' below collapses those repeats.
            strSQL = strSQL + " from tbl_str_transfer_hdr inner Join tbl_str_transfer_det on tbl_str_transfer_hdr.trf_no  = tbl_str_transfer_det.trf_no "
            ' The location join supplies loc_name for the description and drops lines whose
            ' destination has no location row.
            strSQL = strSQL + " inner join tbl_mst_location on tbl_str_transfer_det.to_loc_code=tbl_mst_location.loc_code"
            ' datediff(day) counts midnights crossed on the server clock, so "< 4" keeps today and
            ' the three days before. Run on the 10th, it keeps transfers dated from the 7th to the
            ' 10th, whatever the hour.
            strSQL = strSQL + " where datediff(day,trn_dt,getdate())<4 and tbl_str_transfer_hdr.trf_no not in (select trfNo from tbl_str_box_det) "
            ' Transfers to this one destination are left out here, the same exclusion
            ' GetBoxWithoutPolicy applies.
            strSQL = strSQL + " and to_loc_code <> 'G065'"
            ' Only transfers leaving the given location are listed, and Nothing is sent as "".
            strSQL = strSQL + " and tbl_str_transfer_det.from_loc_code=@loc_code"
            ' The inner query yields one row per detail line, and grouping collapses them to one
            ' row per transfer. Sorting by desc sorts by transfer number first, since desc starts
            ' with it.
            strSQL = strSQL + " ) as t group by t.trf_no,t.[desc] order by t.[desc]"




            ' The result has two columns, trf_no and desc, ordered by desc.
            result = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(Current.Session("DBConnection").ToString()), CommandType.Text, strSQL, New SqlParameter("@loc_code", If(loc_code, "")))
            Return result
        Catch ex As Exception
            Dim objFcc As New fccException
            objFcc.GetErrorMessage(ex, " :- GetCargoCo. ")
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Creates an air waybill header with status 0, then one detail row per box number in trfs.
    ''' </summary>
    Public Function InsertAWB(ByRef awb As String, ByRef dt As String, ByRef cargo As String, ByRef trfs As String) As String
        Try

            Dim strSQL As String = ""
            strSQL = "insert into tbl_str_AWB_hdr (policyNo,trn_dt,cargo,created_dt,status) values"
            ' Style 103 reads @dt as day/month/year text. A month-first string either fails to
            ' convert or lands on a different day. The header gets the server's current time as
            ' created_dt and status 0.
            strSQL = strSQL + "(@awb,convert(datetime,@dt,103),@cargo,getdate(),0)"
            ' The header and the detail batch are two separate calls with no transaction between
            ' them. If the detail batch fails, the header row stays.
            SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(Current.Session("DBConnection").ToString()), CommandType.Text, strSQL, New SqlParameter("@awb", If(awb, "")), New SqlParameter("@dt", If(dt, "")), New SqlParameter("@cargo", If(cargo, "")))

            ' trfs is a comma-separated list of box numbers and is split without trimming. "B1,B2"
            ' gives two rows, @box0 = "B1" and @box1 = "B2", while "B1, B2" stores " B2". An empty
            ' string gives one row with an empty box number, Nothing throws here, and a repeated
            ' number is inserted twice.
            Dim vals = trfs.Split(","c)
            ' i is reused as the loop counter. Its value becomes the suffix of each box parameter
            ' name.
            Dim i As Integer = 0
            ' The header statement text is cleared, so the detail batch below holds only the
            ' detail inserts.
            strSQL = ""
            Dim detParams As New List(Of SqlParameter)
            ' The waybill number is added once. Every detail insert in the batch refers to this
            ' same @awb.
            detParams.Add(New SqlParameter("@awb", If(awb, "")))

            ' The loop runs once per piece of the split list. The upper bound is Length - 1
            ' because arrays start at 0.
            For i = 0 To vals.Length - 1

                ' All detail inserts go in one batch and share @awb. SQL Server accepts at most
                ' 2100 parameters per request, so one call can carry at most 2099 boxes.
                strSQL = strSQL + " insert into tbl_strt_AWB_det (policyNo,boxNo) values"
                ' Building the name from the index gives each box its own parameter. For three
                ' boxes the batch refers to @box0, @box1 and @box2.
                strSQL = strSQL + "(@awb,@box" & i.ToString & ") "
                ' The value of each box parameter is the split piece as it stands, spaces
                ' included.
                detParams.Add(New SqlParameter("@box" & i.ToString, vals(i).ToString))

            Next
            ' The whole batch goes to the server in one call after the loop finishes. If any
            ' insert in it raises an error, the call throws and the header from the earlier call
            ' has already been written.
            SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(Current.Session("DBConnection").ToString()), CommandType.Text, strSQL, detParams.ToArray())


        Catch ex As Exception
            ' The failure is logged through fccException and the same exception is then rethrown.
            Dim objFcc As New fccException
            objFcc.GetErrorMessage(ex, " :- GetCargoCo. ")
            Throw ex
        End Try
        ' Success always returns Nothing, and failure throws.
        Return Nothing
    End Function
    Public Function InsertBox(ByRef dt As String, ByRef trfs As String, ByRef notes As String) As String
        Try
            ' Upper bound 3 gives four slots, with the output id in slot 3.
            Dim myParamArray(3) As SqlParameter

            ' The date, transfers and notes go as text, exactly as the caller passed them. Parsing
            ' and splitting them is left to the procedure.
            myParamArray(0) = New SqlParameter("@trn_dt", dt)
            myParamArray(1) = New SqlParameter("@trf", trfs)
            myParamArray(2) = New SqlParameter("@notes", notes)
            ' CObj makes the value overload apply, so 0 is taken as a value rather than as a
            ' SqlDbType, which also types the parameter as Int. The id read back is whatever the
            ' procedure assigns.
            myParamArray(3) = New SqlParameter("@idBox", CObj(0))
            ' Output direction makes the provider read @idBox back into slot 3 after the call.
            myParamArray(3).Direction = ParameterDirection.Output

            SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_str_insert_tbl_str_box", myParamArray)

            ' The id is turned into text for the caller, so an id of 42 comes back as "42".
            Return myParamArray(3).Value.ToString()
        Catch ex As Exception
            Dim objFcc As New fccException
            ' The failure is logged with a box context text and then rethrown.
            objFcc.GetErrorMessage(ex, " :- InsertBox. ")
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Gives one row per serial number across every waybill, box and transfer. Inner joins drop any
    ''' transfer line that has no warranty row at its destination location.
    ''' </summary>
    Public Function GetAWB(ByRef loc_code As String) As DataSet
        Try
            Dim result As DataSet
            Dim strSQL As String = ""

            ' Each row names the waybill, box, waybill date, transfer, serial number and
            ' destination name.
            strSQL = "select  tbl_str_AWB_hdr.policyNo,tbl_str_box_det.boxNo,tbl_str_AWB_hdr.trn_dt,tbl_str_box_det.trfNo,tbl_gen_warranty.mobile_slno,loc_name"
            ' The inner join keeps only waybill headers that have at least one detail row.
            strSQL = strSQL + " from tbl_str_AWB_hdr inner join tbl_strt_AWB_det on tbl_str_AWB_hdr.policyNo=tbl_strt_AWB_det.policyNo"
            ' Each waybill detail row is matched to its box rows, one per transfer in the box.
            strSQL = strSQL + " inner join tbl_str_box_det on tbl_str_box_det.boxNo=tbl_strt_AWB_det.boxNo"
            strSQL = strSQL + " inner join tbl_str_transfer_det on tbl_str_transfer_det.trf_no=tbl_str_box_det.trfNo"
            ' The warranty row must match on both serial number and destination location. A serial
            ' with no warranty row at that destination drops out of the result.
            strSQL = strSQL + " inner join tbl_gen_warranty on tbl_str_transfer_det.mobile_slno=tbl_gen_warranty.mobile_slno and tbl_str_transfer_det.to_loc_code=tbl_gen_warranty.loc_code"
            strSQL = strSQL + " inner join tbl_mst_location on tbl_mst_location.loc_code=tbl_str_transfer_det.to_loc_code"
            ' The ordering groups rows by waybill, then box, then transfer, which keeps each box's
            ' serial numbers together.
            strSQL = strSQL + " order by tbl_str_AWB_hdr.policyNo,tbl_str_box_det.boxNo,tbl_str_box_det.trfNo"

            ' The query takes no parameters, so every waybill in the table is returned.
            result = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(Current.Session("DBConnection").ToString()), CommandType.Text, strSQL)
            Return result
        Catch ex As Exception
            Dim objFcc As New fccException
            objFcc.GetErrorMessage(ex, " :- GetCargoCo. ")
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Uses the same joins as GetAWB, grouped to one row per waybill, box, transfer, destination
    ''' and notes. NULL notes come back as "".
    ''' </summary>
    Public Function GetAWBForReports(ByRef loc_code As String) As DataSet
        Try
            Dim result As DataSet
            Dim strSQL As String = ""

            ' isnull turns a NULL notes value into "", so the grouping below puts NULL and empty
            ' notes together.
            strSQL = "select  tbl_str_AWB_hdr.policyNo,tbl_str_box_det.boxNo,tbl_str_box_det.trfNo,loc_name,isnull(notes,'') notes"
            strSQL = strSQL + " from tbl_str_AWB_hdr inner join tbl_strt_AWB_det on tbl_str_AWB_hdr.policyNo=tbl_strt_AWB_det.policyNo"
            strSQL = strSQL + " inner join tbl_str_box_det on tbl_str_box_det.boxNo=tbl_strt_AWB_det.boxNo"
            strSQL = strSQL + " inner join tbl_str_transfer_det on tbl_str_transfer_det.trf_no=tbl_str_box_det.trfNo"
            ' The warranty join limits rows in the same way as in GetAWB, so a transfer line with
            ' no warranty at its destination is not counted.
            strSQL = strSQL + " inner join tbl_gen_warranty on tbl_str_transfer_det.mobile_slno=tbl_gen_warranty.mobile_slno and tbl_str_transfer_det.to_loc_code=tbl_gen_warranty.loc_code"
            strSQL = strSQL + " inner join tbl_mst_location on tbl_mst_location.loc_code=tbl_str_transfer_det.to_loc_code"
            ' Grouping collapses the per-serial rows into one row per waybill, box, transfer,
            ' destination and notes value. A transfer with 20 serials gives one row instead of 20.
            strSQL = strSQL + " group by tbl_str_AWB_hdr.policyNo,tbl_str_box_det.boxNo,tbl_str_box_det.trfNo,loc_name,isnull(notes,'')"
            strSQL = strSQL + " order by tbl_str_AWB_hdr.policyNo,tbl_str_box_det.boxNo,tbl_str_box_det.trfNo"

            ' No filter is applied, so every waybill is returned.
            result = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(Current.Session("DBConnection").ToString()), CommandType.Text, strSQL)
            Return result
        Catch ex As Exception
            Dim objFcc As New fccException
            objFcc.GetErrorMessage(ex, " :- GetCargoCo. ")
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Gives one row per waybill and box pair, limited by the same warranty and location joins as
    ''' GetAWB.
    ''' </summary>
    Public Function GetPolicyBoxNo(ByRef loc_code As String) As DataSet
        Try
            Dim result As DataSet
            Dim strSQL As String = ""

            ' Only the waybill and box columns are selected. The joins below still limit which
            ' pairs appear.
            strSQL = "select  tbl_str_AWB_hdr.policyNo,tbl_str_box_det.boxNo"
            strSQL = strSQL + " from tbl_str_AWB_hdr inner join tbl_strt_AWB_det on tbl_str_AWB_hdr.policyNo=tbl_strt_AWB_det.policyNo"
            strSQL = strSQL + " inner join tbl_str_box_det on tbl_str_box_det.boxNo=tbl_strt_AWB_det.boxNo"
            strSQL = strSQL + " inner join tbl_str_transfer_det on tbl_str_transfer_det.trf_no=tbl_str_box_det.trfNo"
            ' A pair appears only if at least one of its transfer lines has a matching warranty
            ' row at its destination.
            strSQL = strSQL + " inner join tbl_gen_warranty on tbl_str_transfer_det.mobile_slno=tbl_gen_warranty.mobile_slno and tbl_str_transfer_det.to_loc_code=tbl_gen_warranty.loc_code"
            strSQL = strSQL + " inner join tbl_mst_location on tbl_mst_location.loc_code=tbl_str_transfer_det.to_loc_code"
            ' Grouping on the two columns removes the repeats from the join, leaving one row per
            ' waybill and box pair.
            strSQL = strSQL + " group by tbl_str_AWB_hdr.policyNo,tbl_str_box_det.boxNo"
            strSQL = strSQL + " order by tbl_str_AWB_hdr.policyNo,tbl_str_box_det.boxNo"
            ' No parameter is sent, so every waybill and box pair is listed.
            result = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(Current.Session("DBConnection").ToString()), CommandType.Text, strSQL)
            Return result
        Catch ex As Exception
            Dim objFcc As New fccException
            objFcc.GetErrorMessage(ex, " :- GetCargoCo. ")
            Throw ex
        End Try
    End Function
#End Region
End Class
