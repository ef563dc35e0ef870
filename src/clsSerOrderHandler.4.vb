Imports System.Data.Sql
Imports System.Data.SqlClient
Imports System.Configuration

Partial Public Class clsSerOrderHandler

    ''' <summary>
    ''' Sends the symptom, fault, part, quantity and location codes to spr_Validate_Tech_SO_data in
    ''' one round trip and packs its nine output values into a new strSOTechValidateResult. The
    ''' method does not interpret them: a result field, a description or a price that the procedure
    ''' returns is copied as text, and the caller decides what counts as valid.
    ''' </summary>
    Public Function ValidateSODetails(ByVal sSymptomCode As String, ByVal sFaultCode As String, ByVal sPartCode As String, ByVal sQty As String, ByVal sLocCode As String) As strSOTechValidateResult

        Try

            ' Indexes 0 to 4 are inputs and 5 to 13 are outputs. The reads below use these same
            ' indexes, so moving a parameter means changing the matching read as well.
            Dim arParams(13) As SqlParameter

            arParams(0) = New SqlParameter("@strSymptomCode", sSymptomCode)
            arParams(1) = New SqlParameter("@strFaultcode", sFaultCode)
            arParams(2) = New SqlParameter("@strPartcode", sPartCode)
            arParams(3) = New SqlParameter("@strQty", sQty)
            arParams(4) = New SqlParameter("@loc_code", sLocCode)
            ' Result fields are sized at 4000 characters and description and price fields at 8000.
            ' The provider cuts off anything longer the procedure writes to them.
            arParams(5) = New SqlParameter("@strSymptomCodeResult", SqlDbType.VarChar, 4000)
            arParams(5).Direction = ParameterDirection.Output
            arParams(6) = New SqlParameter("@strsymptomCodeDesc", SqlDbType.VarChar, 8000)
            arParams(6).Direction = ParameterDirection.Output
            arParams(7) = New SqlParameter("@strFaultcodeResult", SqlDbType.VarChar, 4000)
            arParams(7).Direction = ParameterDirection.Output
            arParams(8) = New SqlParameter("@strFaultcodeDesc", SqlDbType.VarChar, 8000)
            arParams(8).Direction = ParameterDirection.Output
            arParams(9) = New SqlParameter("@strPartcodeResult", SqlDbType.VarChar, 4000)
            arParams(9).Direction = ParameterDirection.Output
            arParams(10) = New SqlParameter("@strPartcodeDesc", SqlDbType.VarChar, 8000)
            arParams(10).Direction = ParameterDirection.Output
            arParams(11) = New SqlParameter("@strPartcodePrice", SqlDbType.VarChar, 8000)
            arParams(11).Direction = ParameterDirection.Output
            arParams(12) = New SqlParameter("@strQtyResult", SqlDbType.VarChar, 4000)
            arParams(12).Direction = ParameterDirection.Output
            ' @blnError is received as a string of up to 10 characters and is passed on unchanged
            ' in sError, not converted to a Boolean.
            arParams(13) = New SqlParameter("@blnError", SqlDbType.VarChar, 10)
            arParams(13).Direction = ParameterDirection.Output

            ' Session("DBConnection") holds the name of an appSettings key, and the connection
            ' string is that key's value. If the session entry is missing, ToString throws, and
            ' the catch block reports and rethrows the exception.
            SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_Validate_Tech_SO_data", arParams)

            Dim clsstrSOTechValidateResult As New strSOTechValidateResult
            ' An output the procedure leaves NULL comes back as DBNull, and DBNull.ToString gives
            ' an empty string. A field of the result is therefore empty rather than Nothing when
            ' the procedure did not set it.
            clsstrSOTechValidateResult.sSymptomCodeResult = arParams(5).Value.ToString
            clsstrSOTechValidateResult.sSymptomCodeDesc = arParams(6).Value.ToString
            clsstrSOTechValidateResult.sFaultCodeResult = arParams(7).Value.ToString
            clsstrSOTechValidateResult.sFaultCodeDesc = arParams(8).Value.ToString
            clsstrSOTechValidateResult.sPartCodeResult = arParams(9).Value.ToString
            clsstrSOTechValidateResult.sPartCodeDesc = arParams(10).Value.ToString
            clsstrSOTechValidateResult.sPartCodePrice = arParams(11).Value.ToString
            clsstrSOTechValidateResult.sQtyResult = arParams(12).Value.ToString
            clsstrSOTechValidateResult.sError = arParams(13).Value.ToString

            Return clsstrSOTechValidateResult

        Catch objException As Exception
            ' Passes the exception and a label to fccException.GetErrorMessage, then rethrows the
            ' exception, so the caller still sees the failure.
            Dim FCCException As New fccException
            Dim sFunName As String = "DeleteSOEstimateData"
            FCCException.GetErrorMessage(objException, sFunName)
            Throw objException
        End Try

    End Function

    'added 2019 01 10 due to new stockcode for text
    Public Function ValidateSODetails2(ByVal sSymptomCode As String, ByVal sFaultCode As String, ByVal sPartCode As String, ByVal sQty As String, ByVal sLocCode As String) As strSOTechValidateResult

        Try

            ' Builds the same fourteen parameters in the same order as ValidateSODetails, so one
            ' strSOTechValidateResult layout serves both. Only the procedure called differs.
            Dim arParams(13) As SqlParameter

            arParams(0) = New SqlParameter("@strSymptomCode", sSymptomCode)
            arParams(1) = New SqlParameter("@strFaultcode", sFaultCode)
            arParams(2) = New SqlParameter("@strPartcode", sPartCode)
            arParams(3) = New SqlParameter("@strQty", sQty)
            arParams(4) = New SqlParameter("@loc_code", sLocCode)
            arParams(5) = New SqlParameter("@strSymptomCodeResult", SqlDbType.VarChar, 4000)
            arParams(5).Direction = ParameterDirection.Output
            arParams(6) = New SqlParameter("@strsymptomCodeDesc", SqlDbType.VarChar, 8000)
            arParams(6).Direction = ParameterDirection.Output
            arParams(7) = New SqlParameter("@strFaultcodeResult", SqlDbType.VarChar, 4000)
            arParams(7).Direction = ParameterDirection.Output
            arParams(8) = New SqlParameter("@strFaultcodeDesc", SqlDbType.VarChar, 8000)
            arParams(8).Direction = ParameterDirection.Output
            arParams(9) = New SqlParameter("@strPartcodeResult", SqlDbType.VarChar, 4000)
            arParams(9).Direction = ParameterDirection.Output
            arParams(10) = New SqlParameter("@strPartcodeDesc", SqlDbType.VarChar, 8000)
            arParams(10).Direction = ParameterDirection.Output
            arParams(11) = New SqlParameter("@strPartcodePrice", SqlDbType.VarChar, 8000)
            arParams(11).Direction = ParameterDirection.Output
            arParams(12) = New SqlParameter("@strQtyResult", SqlDbType.VarChar, 4000)
            arParams(12).Direction = ParameterDirection.Output
            arParams(13) = New SqlParameter("@blnError", SqlDbType.VarChar, 10)
            arParams(13).Direction = ParameterDirection.Output

            ' Calls spr_Validate_Tech_SO_data_2 instead of spr_Validate_Tech_SO_data. The outputs
            ' are mapped into the result exactly as in ValidateSODetails.
            SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_Validate_Tech_SO_data_2", arParams)

            Dim clsstrSOTechValidateResult As New strSOTechValidateResult
            clsstrSOTechValidateResult.sSymptomCodeResult = arParams(5).Value.ToString
            clsstrSOTechValidateResult.sSymptomCodeDesc = arParams(6).Value.ToString
            clsstrSOTechValidateResult.sFaultCodeResult = arParams(7).Value.ToString
            clsstrSOTechValidateResult.sFaultCodeDesc = arParams(8).Value.ToString
            clsstrSOTechValidateResult.sPartCodeResult = arParams(9).Value.ToString
            clsstrSOTechValidateResult.sPartCodeDesc = arParams(10).Value.ToString
            clsstrSOTechValidateResult.sPartCodePrice = arParams(11).Value.ToString
            clsstrSOTechValidateResult.sQtyResult = arParams(12).Value.ToString
            clsstrSOTechValidateResult.sError = arParams(13).Value.ToString

            Return clsstrSOTechValidateResult

        Catch objException As Exception
            Dim FCCException As New fccException
            Dim sFunName As String = "DeleteSOEstimateData"
            FCCException.GetErrorMessage(objException, sFunName)
            Throw objException
        End Try

    End Function

    ''' <summary>
    ''' Sets the delivery date of one service order through spr_update_deliv_date. The method
    ''' returns True after the call completes, and every failure reaches the caller as an exception,
    ''' never as False.
    ''' </summary>
    Public Function update_deliv_date(ByVal ord_no As String, deliv_date As String) As Boolean

        Try

            Dim arParams(1) As SqlParameter

            arParams(0) = New SqlParameter("@ord_no", ord_no)
            ' DateTime.Parse converts the text using the current culture, so the same string can
            ' be read as a different day under another culture. Text it cannot parse throws a
            ' FormatException before any database call is made.
            arParams(1) = New SqlParameter("@deliv_date", DateTime.Parse(deliv_date))

            SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_update_deliv_date", arParams)
            Return True

        Catch objException As Exception
            Dim FCCException As New fccException
            Dim sFunName As String = "updatedelivdate"
            FCCException.GetErrorMessage(objException, sFunName)
            Throw objException
        End Try

    End Function

    ''' <summary>
    ''' Looks up the CCT and repair module for a part on a given model. Both values come back only
    ''' through the ByRef arguments, and the function's own return value is never assigned.
    ''' </summary>
    Public Function GetCCTRepairModules(ByVal sPartCode As String, ByVal sModelCode As String, ByRef sCCT As String, ByRef sRepairModule As String)

        Try

            Dim arParams(3) As SqlParameter

            arParams(0) = New SqlParameter("@sPartcode", sPartCode)
            arParams(1) = New SqlParameter("@sModelcode", sModelCode)
            ' Both outputs allow up to 1000 characters. A NULL output becomes an empty string once
            ' ToString is applied below.
            arParams(2) = New SqlParameter("@sCCT", SqlDbType.VarChar, 1000)
            arParams(2).Direction = ParameterDirection.Output
            arParams(3) = New SqlParameter("@sRepairModule", SqlDbType.VarChar, 1000)
            arParams(3).Direction = ParameterDirection.Output

            SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_Get_CCT_RepairModule", arParams)

            ' The ByRef arguments are assigned only after the procedure succeeds. On an exception
            ' they keep whatever values the caller passed in.
            sCCT = arParams(2).Value.ToString
            sRepairModule = arParams(3).Value.ToString

        Catch objException As Exception
            Dim FCCException As New fccException
            Dim sFunName As String = "GetCCTRepairModules"
            FCCException.GetErrorMessage(objException, sFunName)
            Throw objException
        End Try

    End Function

    ''' <summary>
    ''' Sends a part, a model and the chosen CCT and repair module to spr_Validate_CCT_RepairModule,
    ''' and returns its two verdict strings through sCCTResult and sRepairModuleResult. As in
    ''' GetCCTRepairModules, nothing is returned through the function value.
    ''' </summary>
    Public Function ValidateCCTRepairModules(ByVal sPartCode As String, ByVal sModelCode As String, ByVal sCCT As String, ByVal sRepairModule As String, ByRef sCCTResult As String, ByRef sRepairModuleResult As String)

        Try

            Dim arParams(5) As SqlParameter

            arParams(0) = New SqlParameter("@sPartcode", sPartCode)
            arParams(1) = New SqlParameter("@sModelcode", sModelCode)
            arParams(2) = New SqlParameter("@sCCT", sCCT)
            arParams(3) = New SqlParameter("@sRepairModule", sRepairModule)
            ' The verdict outputs are 1000-character VarChar values whose meaning is defined by
            ' the procedure. This method only copies them out.
            arParams(4) = New SqlParameter("@sCCTResult", SqlDbType.VarChar, 1000)
            arParams(4).Direction = ParameterDirection.Output
            arParams(5) = New SqlParameter("@sRepairModuleResult", SqlDbType.VarChar, 1000)
            arParams(5).Direction = ParameterDirection.Output

            SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_Validate_CCT_RepairModule", arParams)

            ' A NULL verdict reaches the caller as an empty string.
            sCCTResult = arParams(4).Value.ToString
            sRepairModuleResult = arParams(5).Value.ToString

        Catch objException As Exception
            Dim FCCException As New fccException
            Dim sFunName As String = "GetCCTRepairModules"
            FCCException.GetErrorMessage(objException, sFunName)
            Throw objException
        End Try

    End Function

    Public Function ChangeWorkshop(ByVal strOrderNo As String, ByVal strWkshCode As String, ByVal strUserCode As String, ByVal strLocation As String) As String
        Try
            Dim arParams(4) As SqlParameter
            arParams(0) = New SqlParameter("@closeOrderNo", strOrderNo)
            arParams(1) = New SqlParameter("@wksp_code", strWkshCode)
            arParams(2) = New SqlParameter("@user_code", strUserCode)
            arParams(3) = New SqlParameter("@loc_code", strLocation)
            ' @errMsg holds at most 10 characters. A NULL value is returned as an empty string, so
            ' the caller has to compare the text and not test for Nothing.
            arParams(4) = New SqlParameter("@errMsg", SqlDbType.VarChar, 10)
            arParams(4).Direction = ParameterDirection.Output

            SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_Change_Workshop", arParams)
            ' The output is read only after ExecuteNonQuery returns, because output parameter
            ' values are filled in once the command has completed.
            Dim strErrMsg As String = arParams(4).Value.ToString

            Return strErrMsg
        Catch ex As Exception
            Dim objException As fccException = New fccException
            objException.GetErrorMessage(ex, "in ChangeWorkshop() of clsSerOrderHandler")
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Applies caller-built column assignments to one row of tbl_ser_order and stamps upd_by and
    ''' upd_dt. The method does nothing when there are no assignments, and the function value is
    ''' never set.
    ''' </summary>
    Public Function fixErrorsOrder(ByVal strOrderNo As String, ByVal strOrdUpd As String, ByVal strUserCode As String) As String

        Try

            Dim strSql As String
            strSql = ""
            ' In Visual Basic, Nothing compares equal to "" here, so a null strOrdUpd also skips
            ' the update.
            If strOrdUpd <> "" Then
                ' strOrdUpd is placed into the SET clause as written. It has to be a complete
                ' assignment list such as col = value or col1 = a, col2 = b, with no trailing
                ' comma, because ", upd_by = …" is appended straight after it. Rows whose status
                ' is 15 or higher are left untouched, and no error is raised when that happens.
                strSql = "update tbl_ser_order set " + strOrdUpd + ", upd_by = @user_code , upd_dt = getDate() where ord_no = @ord_no and status < 15 "
                ' If() replaces a null user code or order number with an empty string, so a
                ' parameter is never given a Nothing value. An empty order number matches no row.
                SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, strSql, New SqlParameter("@user_code", If(strUserCode, "")), New SqlParameter("@ord_no", If(strOrderNo, "")))
            End If


        Catch ex As Exception
            Dim objException As fccException = New fccException
            objException.GetErrorMessage(ex, "in ChangeWorkshop() of clsSerOrderHandler")
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Uses the same update pattern as fixErrorsOrder, applied to model or stock columns of
    ''' tbl_ser_order. It has the same rules: the text is spliced into SET, it is skipped when
    ''' empty, and it touches only orders whose status is below 15.
    ''' </summary>
    Public Function fixErrorsModelStock(ByVal strOrderNo As String, ByVal strModelStk As String, ByVal strUserCode As String) As String

        Try

            Dim strSql As String
            strSql = ""
            ' A null or empty strModelStk runs no SQL at all.
            If strModelStk <> "" Then
                strSql = "update tbl_ser_order set " + strModelStk + ", upd_by = @user_code , upd_dt = getDate() where ord_no = @ord_no and status < 15 "
                SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, strSql, New SqlParameter("@user_code", If(strUserCode, "")), New SqlParameter("@ord_no", If(strOrderNo, "")))
            End If


        Catch ex As Exception
            Dim objException As fccException = New fccException
            objException.GetErrorMessage(ex, "in ChangeWorkshop() of clsSerOrderHandler")
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Resets an order's status. "14" is written directly, and any other value rolls the order back
    ''' to its most recent status-4 event in its status history.
    ''' </summary>
    Public Function fixOrderStatus(ByVal strOrderNo As String, ByVal status As String) As String
        Try

            Dim strSql As String = ""

            ' Only the exact text "14" takes this branch. This path changes tbl_ser_order alone
            ' and leaves the status history as it is.
            If status = "14" Then
                strSql = " update tbl_ser_order set status = '14' where ord_no = @ord_no"
            Else
                ' Deletes every history event after the last status-4 event. For example, if the
                ' events are numbered 1 to 7 and status 4 occurs at 3 and 5, the maximum is 5 and
                ' events 6 and 7 are removed. If the order has no status-4 event, the subquery is
                ' NULL and nothing is deleted.
                strSql = " delete from tbl_ser_order_status where ord_no = @ord_no and event_seq_no > " +
                    "(select max(event_seq_no) from tbl_ser_order_status where ord_no = @ord_no and status = 4 ) "
                ' Reopens the kept status-4 event by clearing its logout_dt. This event is now the
                ' last one in the history, so it becomes the current event again.
                strSql = strSql + " update tbl_ser_order_status set logout_dt = null where ord_no = @ord_no and event_seq_no = (select max(event_seq_no) from tbl_ser_order_status where ord_no = @ord_no and status = 4 )"
                ' The three statements run as one text batch in the order delete, reopen, set
                ' status. The order's status becomes '4' even when no status-4 event exists, in
                ' which case the two history statements above changed nothing.
                strSql = strSql + " update tbl_ser_order set status = '4' where ord_no = @ord_no "

            End If
            ' All three references to @ord_no bind to this single parameter.
            SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, strSql, New SqlParameter("@ord_no", If(strOrderNo, "")))


        Catch ex As Exception
            Dim objException As fccException = New fccException
            objException.GetErrorMessage(ex, "in ChangeWorkshop() of clsSerOrderHandler")
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Checks whether an order may be edited by the fixErrors methods. It returns a one-row DataSet
    ''' with a result column and a message column. The result is '-1' when the order is absent, '1'
    ''' when its status is not 15, and '0' otherwise.
    ''' </summary>
    Public Function fixErrorsOrderCheck(ByVal strOrderNo As String) As DataSet

        Try

            Dim strSql As String = ""

            ' Existence is tested first. Without this test, the status subquery for an absent
            ' order would be NULL and the order would be reported as closed.
            strSql = " if (not exists (select ord_no from tbl_ser_order ord where ord_no = @ord_no)) "
            strSql = strSql + " select '-1' result , 'service order does not exist' message"
            ' Only a status of exactly 15 fails the <> test. A NULL status makes the comparison
            ' unknown, so an order with a NULL status also falls to the '0' branch.
            strSql = strSql + " else  if ((select status from tbl_ser_order where ord_no = @ord_no) <> 15 )"
            strSql = strSql + " select '1' result , '' message  else"
            strSql = strSql + " select '0' result , 'cannot modify service order , order is closed or finished showroom' message"


            Dim ds As DataSet
            ' The result code is a string and not a number, so callers compare against '-1', '1'
            ' or '0' as text in the first table's first row.
            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, strSql, New SqlParameter("@ord_no", If(strOrderNo, "")))
            Return ds


        Catch ex As Exception
            Dim objException As fccException = New fccException
            objException.GetErrorMessage(ex, "in ChangeWorkshop() of clsSerOrderHandler")
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Applies caller-built assignments to the estimate header rows of an order, stamping upd_by
    ''' and upd_dt. The update runs only while the parent order's status is below 15.
    ''' </summary>
    Public Function fixErrorsEstimate(ByVal strOrderNo As String, ByVal strEstUpd As String, ByVal strUserCode As String) As String

        Try

            Dim strSql As String
            strSql = ""
            If strEstUpd <> "" Then
                ' As in fixErrorsOrder, strEstUpd has to be a complete SET assignment list. The
                ' status is read from tbl_ser_order through a subquery. When the order row is
                ' absent, that subquery is NULL, the condition is false, and no estimate rows
                ' change.
                strSql = "update tbl_ser_ord_Estimate_hdr set " + strEstUpd + ", upd_by = @user_code , upd_dt = getDate() where ord_no = @ord_no and (select status from tbl_ser_order where ord_no = @ord_no) < 15"
                SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, strSql, New SqlParameter("@user_code", If(strUserCode, "")), New SqlParameter("@ord_no", If(strOrderNo, "")))
            End If


        Catch ex As Exception
            Dim objException As fccException = New fccException
            objException.GetErrorMessage(ex, "in ChangeWorkshop() of clsSerOrderHandler")
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Lists stock-on-hand audit entries for one stock code at one location within a date range,
    ''' newest first.
    ''' </summary>
    Public Function auditReport(ByVal loc_code As String, ByVal stk_code As String, ByVal fromDate As String, ByVal toDate As String) As DataSet

        Try

            Dim strSql As String
            strSql = ""
            strSql = strSql + " select audit_log_type , "
            ' vbTab only adds whitespace inside the select list and has no effect on the result.
            strSql = strSql + " audit_stk_code ," + vbTab
            strSql = strSql + " audit_qty      , "
            strSql = strSql + " audit_loc_code , "
            strSql = strSql + " audit_user     , "
            strSql = strSql + " audit_changed "
            strSql = strSql + " from audit_tbl_gen_stock_on_hand "
            strSql = strSql + " where audit_stk_code = @stk_code "
            ' Both sides are converted with style 102, and adding 1 to a datetime adds one day. A
            ' to-date of midnight on day D therefore becomes midnight of D+1, so entries made
            ' during D are included. Because BETWEEN is inclusive, an entry stamped exactly at
            ' midnight of D+1 is included as well.
            strSql = strSql + " and convert(datetime,audit_changed,102) between convert(datetime,@from_date,102) and convert(datetime,@to_date,102) + 1 "
            strSql = strSql + " and audit_loc_code = @loc_code order by convert(datetime,audit_changed,102) desc"

            Dim ds As DataSet
            ' The two dates pass through clsCommonFunctions.InvertDateMonth before they are bound.
            ' A null result from that call, or a null stock or location code, is sent as an empty
            ' string.
            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, strSql,
                New SqlParameter("@stk_code", If(stk_code, "")),
                New SqlParameter("@from_date", If(clsCommonFunctions.InvertDateMonth(fromDate), "")),
                New SqlParameter("@to_date", If(clsCommonFunctions.InvertDateMonth(toDate), "")),
                New SqlParameter("@loc_code", If(loc_code, "")))

            Return ds

        Catch ex As Exception
            Dim objException As fccException = New fccException
            objException.GetErrorMessage(ex, "in ChangeWorkshop() of clsSerOrderHandler")
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Passes an order, a part, a received quantity, a location and a user to
    ''' spr_ClearPartCode_Level2. The method reads nothing back, and its function value is never
    ''' set.
    ''' </summary>
    Public Function ClearPartCode(ByVal sOrdNo As String, ByVal sPartCode As String, ByVal sRecQty As String, ByVal sUserCode As String, ByVal sLocCode As String)

        Try

            Dim arParams(4) As SqlParameter

            arParams(0) = New SqlParameter("@ord_no", sOrdNo)
            arParams(1) = New SqlParameter("@part_code", sPartCode)
            arParams(2) = New SqlParameter("@qty_received", sRecQty)
            arParams(3) = New SqlParameter("@loc_code", sLocCode)
            arParams(4) = New SqlParameter("@user_code", sUserCode)

            ' The received quantity is sent as text. Any conversion or range check is left to the
            ' procedure.
            SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_ClearPartCode_Level2", arParams)

        Catch objException As Exception
            Dim FCCException As New fccException
            FCCException.GetErrorMessage(objException, "in ClearPartCode() of clsSerOrderHandler")
            Throw objException
        End Try

    End Function

    ' Added on 09 16 2015 for second phase
    Public Function InsertSOEstimateData(ByVal objHdrClass As clsSerOrdEstimateHdr,
                                         ByVal ObjDetailClass As clsSerOrdEstimateDet, ByVal sStatus As Integer, ByVal sStatus_New As Integer, ByVal sDepartment As String, ByVal sIMETCode As String, ByVal sWorkshopRem As String, Optional sVoidWarranty As String = "", Optional sMobileSlno As String = "") As Boolean

        ' The array is declared outside Try and holds 41 slots, indexes 0 to 40. Every slot is
        ' filled below, one for each procedure parameter.
        Dim arParams(40) As SqlParameter

        Try

            arParams(0) = New SqlParameter("@ord_no", objHdrClass.ord_no)
            arParams(1) = New SqlParameter("@sw_ver_old", objHdrClass.sw_ver_old)
            arParams(2) = New SqlParameter("@sw_ver_new", objHdrClass.sw_ver_new)
            arParams(3) = New SqlParameter("@ser_code", objHdrClass.ser_code)
            arParams(4) = New SqlParameter("@ser_level", objHdrClass.ser_level)
            ' @maintenance_disc is bound from the header's spare_disc property. The parameter name
            ' and the property name differ on purpose of the mapping, so a rename on either side
            ' has to keep this pairing.
            arParams(5) = New SqlParameter("@maintenance_disc", objHdrClass.spare_disc)
            arParams(6) = New SqlParameter("@wksp_charge", objHdrClass.wksp_charge)
            arParams(7) = New SqlParameter("@labour_charge", objHdrClass.labour_charge)
            arParams(8) = New SqlParameter("@total_spares_charge", objHdrClass.total_spares_charge)
            arParams(9) = New SqlParameter("@custm_approved", objHdrClass.custm_approved)
            arParams(10) = New SqlParameter("@qlty_failed_count", objHdrClass.qlty_failed_count)
            arParams(11) = New SqlParameter("@ime_status", objHdrClass.ime_status)
            arParams(12) = New SqlParameter("@tech_rmk", objHdrClass.tech_rmk)
            arParams(13) = New SqlParameter("@tech_ime_rmk", objHdrClass.tech_ime_rmk)
            arParams(14) = New SqlParameter("@supervisor_rmk", objHdrClass.supervisor_rmk)
            arParams(15) = New SqlParameter("@callcenter_rmk", objHdrClass.callcenter_rmk)
            arParams(16) = New SqlParameter("@qlty_rmk", objHdrClass.qlty_rmk)
            arParams(17) = New SqlParameter("@sticker_Y_N", objHdrClass.sticker_Y_N)
            arParams(18) = New SqlParameter("@loc_code", objHdrClass.loc_code)
            arParams(19) = New SqlParameter("@user_code", objHdrClass.user_code)
            arParams(20) = New SqlParameter("@line_no", ObjDetailClass.line_no)
            arParams(21) = New SqlParameter("@sympt_code", ObjDetailClass.sympt_code)
            arParams(22) = New SqlParameter("@fault_code", ObjDetailClass.fault_code)
            arParams(23) = New SqlParameter("@part_code", ObjDetailClass.part_code)
            arParams(24) = New SqlParameter("@key_repair", ObjDetailClass.key_repair)
            arParams(25) = New SqlParameter("@qty_estimate", ObjDetailClass.qty_estimate)
            arParams(26) = New SqlParameter("@qty_received", ObjDetailClass.qty_received)
            arParams(27) = New SqlParameter("@spares_charge", ObjDetailClass.spares_charge)
            arParams(28) = New SqlParameter("@CCT", ObjDetailClass.CCT)
            arParams(29) = New SqlParameter("@repair_module", ObjDetailClass.repair_module)
            arParams(30) = New SqlParameter("@chargeable", ObjDetailClass.chargeable)
            arParams(31) = New SqlParameter("@show_in_bill", ObjDetailClass.show_in_bill)
            arParams(32) = New SqlParameter("@billing_type", ObjDetailClass.billing_type)
            arParams(33) = New SqlParameter("@model_code", ObjDetailClass.model_code)
            ' Slots 34 to 40 come from the method's own arguments and not from the two objects.
            ' Each call therefore saves one header together with exactly one detail line, along
            ' with the status, department and workshop values.
            arParams(34) = New SqlParameter("@Status", sStatus)
            arParams(35) = New SqlParameter("@Status_New", sStatus_New)
            arParams(36) = New SqlParameter("@Department", sDepartment)
            arParams(37) = New SqlParameter("@IMETCode", sIMETCode)
            arParams(38) = New SqlParameter("@WorkshopRem", sWorkshopRem)
            ' When omitted, the void-warranty flag and mobile serial number are sent as empty
            ' strings, not NULL.
            arParams(39) = New SqlParameter("@void_wty", sVoidWarranty)
            arParams(40) = New SqlParameter("@mobile_slno", sMobileSlno)

            ' The method returns whatever row count ExecuteNonQuery reports for the procedure.
            Dim intRowsEffected As Integer = SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_Insert_SO_Estimate", arParams)

            ' Any non-zero count gives True. This includes -1, which is what ExecuteNonQuery
            ' reports when the procedure suppresses row counts. Zero gives False, and errors are
            ' rethrown rather than returned as False.
            If intRowsEffected <> 0 Then
                Return True
            Else
                Return False
            End If

        Catch objException As Exception
            Dim FCCException As New fccException
            Dim sFunName As String = "InsertData"
            FCCException.GetErrorMessage(objException, sFunName)
            Throw objException
        End Try

    End Function

End Class
