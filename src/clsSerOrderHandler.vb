' Data-access methods for service orders, covering location workshop level, driver allocation
' lists, waiting status, a stock adjustment and order creation, each running one SQL statement or
' stored procedure through SqlHelper. Every call finds its connection string in two steps: the
' session value under "DBConnection" names an appSettings key, and that key's value is the
' connection string. So each method needs a live HTTP request with session state. The methods
' share no fields and need no call order; setWaiting writes the waiting status through a stored
' procedure, and getWaiting reads it straight from tbl_ser_order_waiting. Most methods log
' failures through fccException and rethrow, while adjust_ser_order_Acc turns any failure into -1
' and InsertData lets errors pass unlogged.
Imports System.Data.SqlClient
Imports System.Configuration
Imports System.Web
Partial Public Class clsSerOrderHandler

    ''' <summary>
    ''' get the wksp level
    ''' </summary>
    Public Function GetLocationWkspLevel(ByVal loc_code As String) As String
        Try
            Dim sts As String
            Dim strQuery As String
            Dim obj As Object
            strQuery = "select wksp_level from tbl_mst_location where loc_code=@loc_code ;"
            obj = SqlHelper.ExecuteScalar(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session.Item("DBConnection").ToString), CommandType.Text, strQuery, New SqlParameter("@loc_code", loc_code))
            ' ExecuteScalar gives Nothing when no location row matches, so an unknown loc_code
            ' yields "000". A row whose wksp_level is NULL comes back as DBNull, which is not
            ' Nothing, and its ToString is an empty string.
            If IsNothing(obj) Then
                sts = "000"
            Else
                sts = obj.ToString
            End If
            Return sts
        Catch ex As Exception
            ' The error is recorded through fccException under the label "waiting status error"
            ' and then rethrown, so the caller still sees the failure.
            Dim objfccException As fccException = New fccException
            objfccException.ErrorNumber = ""
            Dim functionName As String = "waiting status error"
            objfccException.GetErrorMessage(ex, functionName)
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' To list the Forwards Drivers to be allocated within an Interval 
    ''' </summary>
    Public Function listAllocatedForwardDriversInterval(ByVal strLocCode As String, ByVal strForwardDriver As String, ByVal strLogisticOutDtFr As String, ByVal strLogisticOutDtTo As String) As DataSet
        Dim strSQLQuery As String
        Try
            strSQLQuery = ""
            strSQLQuery += " SELECT ord_no FROM tbl_ser_order "
            strSQLQuery += " WHERE loc_code = @loc_code AND fwd_drv = @fwd_drv"
            ' Style 120 renders the datetime as yyyy-mm-dd hh:mi:ss, fixed-width text whose string
            ' order matches time order, so the >= and <= tests compare instants to the second.
            strSQLQuery += " AND convert(varchar(20),fwd_drv_alloc_dt,120) >= @dt_fr"
            strSQLQuery += " AND convert(varchar(20),fwd_drv_alloc_dt,120) <= @dt_to"
            strSQLQuery += " ORDER BY trn_dt "
            ' Dim paramArr(3) gives four slots, 0 to 3, one for each placeholder in the query.
            Dim paramArr(3) As SqlParameter
            paramArr(0) = New SqlParameter("@loc_code", strLocCode)
            paramArr(1) = New SqlParameter("@fwd_drv", strForwardDriver)
            ' The bounds use fixed clock times. With a from-day D1 and a to-day D2, only orders
            ' allocated from D1 13:00:00 through D2 15:00:00 inclusive are listed, so an
            ' allocation at 12:59 on D1 or at 15:01 on D2 is left out. CDate parses by the current
            ' culture and throws on an empty or unreadable string, which the Catch logs and
            ' rethrows.
            paramArr(2) = New SqlParameter("@dt_fr", CDate(strLogisticOutDtFr).ToString("yyyy-MM-dd") & " 13:00:00")
            paramArr(3) = New SqlParameter("@dt_to", CDate(strLogisticOutDtTo).ToString("yyyy-MM-dd") & " 15:00:00")
            Return SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session.Item("DBConnection").ToString), CommandType.Text, strSQLQuery, paramArr)
        Catch ex As Exception
            Dim objfccException As fccException = New fccException
            objfccException.ErrorNumber = ""
            Dim functionName As String = "listDatatoallocatedDriverLogistic in clsSerOrderHandler"
            objfccException.GetErrorMessage(ex, functionName)
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Hands the order number and status to spr_ser_ord_set_waiting. It returns 0 once the
    ''' procedure has run, and any failure is logged and rethrown rather than returned as a code.
    ''' </summary>
    Public Function setWaiting(ByVal ordNo As String, ByVal waitStatus As String) As Integer
        Dim res As Integer = -1
        Try
            Dim paramArr(1) As SqlParameter
            paramArr(0) = New SqlParameter("@ord_no", ordNo)
            paramArr(1) = New SqlParameter("@wait_status", waitStatus)

            SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session.Item("DBConnection").ToString), CommandType.StoredProcedure, "spr_ser_ord_set_waiting", paramArr)
            Return 0
        Catch ex As Exception
            Dim objfccException As fccException = New fccException
            objfccException.ErrorNumber = ""
            Dim functionName As String = "waiting status error"
            objfccException.GetErrorMessage(ex, functionName)
            Throw ex
        End Try
    End Function

    Public Function getWaiting(ByVal ordNo As String) As String
        Try
            Dim sts As String

            Dim strQuery As String
            Dim obj As Object
            strQuery = "select wait_status from tbl_ser_order_waiting where ord_no=@ord_no"
            obj = SqlHelper.ExecuteScalar(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session.Item("DBConnection").ToString), CommandType.Text, strQuery, New SqlParameter("@ord_no", ordNo))

            ' An order with no row in tbl_ser_order_waiting yields "000", the same fallback
            ' GetLocationWkspLevel uses. If several rows match, ExecuteScalar takes the first
            ' column of the first row.
            If IsNothing(obj) Then
                sts = "000"
            Else


                sts = obj.ToString
            End If


            Return sts


        Catch ex As Exception
            Dim objfccException As fccException = New fccException
            objfccException.ErrorNumber = ""
            Dim functionName As String = "waiting status error"
            objfccException.GetErrorMessage(ex, functionName)
            Throw ex
        End Try

    End Function
    Public Function adjust_ser_order_Acc(ByVal loc As String, ByVal sales_stk As String, ByVal ser_stk As String, ByVal sn As String, ByVal so_number As String) As Integer
        Dim result As Integer
        Dim res As Integer = -1
        Dim paramArrr(5) As SqlParameter
        Try
            paramArrr(0) = New SqlParameter("@loc_code", loc)
            paramArrr(1) = New SqlParameter("@sales_stk", sales_stk)
            paramArrr(2) = New SqlParameter("@ser_stk", ser_stk)
            paramArrr(3) = New SqlParameter("@sn", sn)
            paramArrr(4) = New SqlParameter("@ser_order_num", so_number)
            ' @result is output-only and fills the last of the six slots, 0 to 5. It is read back
            ' only after the procedure has run.
            paramArrr(5) = New SqlParameter("@result", SqlDbType.Int)
            paramArrr(5).Direction = ParameterDirection.Output
            SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session.Item("DBConnection").ToString), CommandType.StoredProcedure, "spr_Addjust_ser_order_Acc", paramArrr)
            ' If the procedure leaves @result unset, its value is DBNull and CInt throws, which
            ' lands in the Catch like any database error.
            result = CInt(paramArrr(5).Value)
        Catch ex As Exception
            ' Failures here are neither logged nor rethrown. The GoTo skips Return result, so the
            ' caller receives -1 for any exception.
            res = -1
            GoTo uptoerror
        End Try
        Return result
uptoerror:
        Return res
    End Function

    ''' <summary>
    ''' To list the Forwards Drivers to be allocated
    ''' </summary>
    Public Function listAllocatedForwardDrivers(ByVal strLocCode As String, ByVal strForwardDriver As String, ByVal strLogisticOutDt As String) As DataSet
        Dim strSQLQuery As String
        Try
            ' A list is used because the query takes two or three parameters, depending on whether
            ' a date is given.
            Dim paramList As New List(Of SqlParameter)
            strSQLQuery = " SELECT ord_no FROM tbl_ser_order "
            strSQLQuery += " WHERE loc_code = @loc_code AND fwd_drv = @fwd_drv"
            paramList.Add(New SqlParameter("@loc_code", strLocCode))
            paramList.Add(New SqlParameter("@fwd_drv", strForwardDriver))
            ' Nothing compares equal to "" in Visual Basic, so a null or empty date drops the date
            ' filter and lists all of the driver's orders at the location.
            If strLogisticOutDt <> "" Then
                ' Style 120 cut to varchar(10) keeps only yyyy-mm-dd, so an allocation at any time
                ' of that day matches the yyyy-MM-dd parameter.
                strSQLQuery += " AND convert(varchar(10),fwd_drv_alloc_dt,120) = @out_dt"
                paramList.Add(New SqlParameter("@out_dt", CDate(strLogisticOutDt).ToString("yyyy-MM-dd")))
            End If
            strSQLQuery += " order by trn_dt "
            Return SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session.Item("DBConnection").ToString), CommandType.Text, strSQLQuery, paramList.ToArray())
        Catch ex As Exception
            Dim objfccException As fccException = New fccException
            objfccException.ErrorNumber = ""
            Dim functionName As String = "listDatatoallocatedDriverLogistic in clsSerOrderHandler"
            objfccException.GetErrorMessage(ex, functionName)
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Reports whether the trimmed serial number appears on any order created within the last 30
    ''' days.
    ''' </summary>
    Public Function chekc_mobl_slno(ByVal sno As String) As Boolean
        Dim dronasrl As SqlDataReader
        Dim str As String
        Try
            str = "select ord_no from tbl_ser_order where mobile_slno=@mobile_slno"
            ' The cutoff is today minus 30 days as yyyy-MM-dd, compared as text with the creation
            ' date in the same format. Run on day T, an order created on T-30 counts and one from
            ' T-31 does not. The cutoff is written into the SQL text as a literal, while the
            ' serial number goes in as a parameter.
            str = str + "  AND CONVERT(VARCHAR(10),created_dt,120)>='" + DateTime.Today.Subtract(New TimeSpan(30, 0, 0, 0, 0)).ToString("yyyy-MM-dd") + "'"
            dronasrl = SqlHelper.ExecuteReader(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session.Item("DBConnection").ToString), CommandType.Text, str, New SqlParameter("@mobile_slno", sno.Trim))
            ' HasRows must be read before Close. Any error, including a null sno, is logged
            ' and rethrown.
            Dim hasRows As Boolean = dronasrl.HasRows
            dronasrl.Close()
            Return hasRows

        Catch ex As Exception
            Dim objfccException As fccException = New fccException
            objfccException.ErrorNumber = ""
            Dim functionName As String = "chekc_mobl_slno in clsSerOrderHandler"
            objfccException.GetErrorMessage(ex, functionName)
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' To list the Forwards Drivers to be allocated within an Interval 
    ''' </summary>
    Public Function listAllocatedReturnDriversInterval(ByVal strLocCode As String, ByVal strRetDriver As String, ByVal strLogisticOutDtFr As String, ByVal strLogisticOutDtTo As String) As DataSet
        Dim strSQLQuery As String
        Try
            strSQLQuery = ""
            strSQLQuery += " SELECT ord_no FROM tbl_ser_order "
            ' Return orders are matched on the workshop code and the return driver, with the
            ' caller's location code bound as the workshop code. The window tests logistic_out_dt,
            ' not the forward allocation date.
            strSQLQuery += " WHERE wksp_code = @wksp_code AND ret_drv = @ret_drv"
            strSQLQuery += " AND convert(varchar(20),logistic_out_dt,120) >= @dt_fr"
            strSQLQuery += " AND convert(varchar(20),logistic_out_dt,120) <= @dt_to"
            strSQLQuery += " ORDER BY trn_dt "
            Dim paramArr(3) As SqlParameter
            paramArr(0) = New SqlParameter("@wksp_code", strLocCode)
            paramArr(1) = New SqlParameter("@ret_drv", strRetDriver)
            ' Here the bounds are 08:00:00 on the from-day and 20:00:00 on the to-day. For a
            ' single day D, outs from D 08:00:00 through D 20:00:00 inclusive are listed, and one
            ' at 07:59 is not.
            paramArr(2) = New SqlParameter("@dt_fr", CDate(strLogisticOutDtFr).ToString("yyyy-MM-dd") & " 08:00:00")
            paramArr(3) = New SqlParameter("@dt_to", CDate(strLogisticOutDtTo).ToString("yyyy-MM-dd") & " 20:00:00")
            Return SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session.Item("DBConnection").ToString), CommandType.Text, strSQLQuery, paramArr)
        Catch ex As Exception
            Dim objfccException As fccException = New fccException
            objfccException.ErrorNumber = ""
            Dim functionName As String = "listDatatoallocatedDriverLogistic in clsSerOrderHandler"
            objfccException.GetErrorMessage(ex, functionName)
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' To list the Forwards Drivers to be allocated
    ''' </summary>
    Public Function listAllocatedReturnDrivers(ByVal strLocCode As String, ByVal strRetDriver As String, ByVal strLogisticOutDt As String) As DataSet
        Dim strSQLQuery As String
        Try
            Dim paramList As New List(Of SqlParameter)
            strSQLQuery = " SELECT ord_no FROM tbl_ser_order "
            strSQLQuery += " WHERE wksp_code = @wksp_code AND ret_drv = @ret_drv"
            paramList.Add(New SqlParameter("@wksp_code", strLocCode))
            paramList.Add(New SqlParameter("@ret_drv", strRetDriver))
            ' As with forward drivers, a null or empty date lists every order for the workshop and
            ' return driver. Otherwise only orders whose logistic out date falls on that calendar
            ' day are listed.
            If strLogisticOutDt <> "" Then
                strSQLQuery += " AND convert(varchar(10),logistic_out_dt,120) = @out_dt"
                paramList.Add(New SqlParameter("@out_dt", CDate(strLogisticOutDt).ToString("yyyy-MM-dd")))
            End If
            strSQLQuery += " order by trn_dt "
            Return SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session.Item("DBConnection").ToString), CommandType.Text, strSQLQuery, paramList.ToArray())
        Catch ex As Exception
            Dim objfccException As fccException = New fccException
            objfccException.ErrorNumber = ""
            Dim functionName As String = "listDatatoallocatedDriverLogistic in clsSerOrderHandler"
            objfccException.GetErrorMessage(ex, functionName)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' insert the data into order,warranty,status  table
    ''' </summary>
    Public Function InsertData(ByVal objDClassOrder As clsSerOrder, ByVal objDClassWarranty As clsgenWarranty, ByVal objDClassStatus As clsSerOrderStatus) As String
        ' Builds sixty parameters, slots 0 to 59, from the order, warranty and status objects, and
        ' passes them to spr_Insert_tbl_ser_order in a single call.
        Dim param(59) As SqlParameter
        param(0) = New SqlParameter("@ord_no", objDClassOrder.ord_no)
        param(1) = New SqlParameter("@custm_code", objDClassOrder.custm_code)
        param(2) = New SqlParameter("@billing_type", objDClassOrder.billing_type)
        param(3) = New SqlParameter("@stk_code", objDClassOrder.stk_code)
        param(4) = New SqlParameter("@stk_desc", objDClassOrder.stk_desc)
        param(5) = New SqlParameter("@mobile_slno", objDClassOrder.mobile_slno)
        param(6) = New SqlParameter("@model_code", objDClassOrder.model_code)
        param(7) = New SqlParameter("@ser_sts", objDClassOrder.ser_sts)
        param(8) = New SqlParameter("@estimate", objDClassOrder.estimate)
        param(9) = New SqlParameter("@loaner_slno", objDClassOrder.loaner_slno)
        param(10) = New SqlParameter("@rpt_problem", objDClassOrder.rpt_problem)
        param(11) = New SqlParameter("@sympt_code1", objDClassOrder.sympt_code1)
        param(12) = New SqlParameter("@sympt_desc1", objDClassOrder.sympt_desc1)
        param(13) = New SqlParameter("@sympt_code2", objDClassOrder.sympt_code2)
        param(14) = New SqlParameter("@sympt_desc2", objDClassOrder.sympt_desc2)
        param(15) = New SqlParameter("@sympt_code3", objDClassOrder.sympt_code3)
        param(16) = New SqlParameter("@sympt_desc3", objDClassOrder.sympt_desc3)
        param(17) = New SqlParameter("@sympt_code4", objDClassOrder.sympt_code4)
        param(18) = New SqlParameter("@sympt_desc4", objDClassOrder.sympt_desc4)
        param(19) = New SqlParameter("@loc_code_deliv", objDClassOrder.loc_code_deliv)
        param(20) = New SqlParameter("@wksp_code", objDClassOrder.wksp_code)
        param(21) = New SqlParameter("@fwd_drv", objDClassOrder.fwd_drv)
        param(22) = New SqlParameter("@ret_drv", objDClassOrder.ret_drv)
        param(23) = New SqlParameter("@atchmt", objDClassOrder.atchmt)
        param(24) = New SqlParameter("@logistic_rmk", objDClassOrder.logistic_rmk)
        param(25) = New SqlParameter("@remarks", objDClassOrder.remarks)
        param(26) = New SqlParameter("@qlty_approved_status", objDClassOrder.qlty_approved_status)
        param(27) = New SqlParameter("@swap_status", objDClassOrder.swap_status)
        param(28) = New SqlParameter("@cross_sel_req", objDClassOrder.cross_sel_req)
        param(29) = New SqlParameter("@wksp_rmk", objDClassOrder.wksp_rmk)
        param(30) = New SqlParameter("@tech_code", objDClassOrder.tech_code)
        param(31) = New SqlParameter("@ime_tech_code", objDClassOrder.ime_tech_code)
        param(32) = New SqlParameter("@ord_no_prev", objDClassOrder.ord_no_prev)
        param(33) = New SqlParameter("@ord_no_new", objDClassOrder.ord_no_new)
        param(34) = New SqlParameter("@status", objDClassOrder.status)
        param(35) = New SqlParameter("@loc_code", objDClassOrder.loc_code)
        param(36) = New SqlParameter("@user_code", objDClassOrder.user_code)
        param(37) = New SqlParameter("@mobile_type", objDClassWarranty.mobile_type)
        param(38) = New SqlParameter("@fcc_set", objDClassWarranty.fcc_set)
        param(39) = New SqlParameter("@void_wty", objDClassWarranty.void_wty)

        ' CDate("12:00:00 AM") is midnight on the first day of year 1, the default value of a
        ' Date. A warranty date that was never set is therefore sent as NULL instead of that
        ' default.
        If objDClassWarranty.wty_start_dt <> CDate("12:00:00 AM") Then
            param(40) = New SqlParameter("@wty_start_dt", objDClassWarranty.wty_start_dt)
        Else
            param(40) = New SqlParameter("@wty_start_dt", DBNull.Value)
        End If

        If objDClassWarranty.wty_end_dt <> CDate("12:00:00 AM") Then
            param(41) = New SqlParameter("@wty_end_dt", objDClassWarranty.wty_end_dt)
        Else
            param(41) = New SqlParameter("@wty_end_dt", DBNull.Value)
        End If

        param(42) = New SqlParameter("@last_sal_inv_no", objDClassWarranty.last_sal_inv_no)
        param(43) = New SqlParameter("@last_ser_inv_no", objDClassWarranty.last_ser_inv_no)
        param(44) = New SqlParameter("@last_ser_ord_no", objDClassWarranty.last_ser_ord_no)
        param(45) = New SqlParameter("@upd_by", objDClassWarranty.upd_by)
        param(46) = New SqlParameter("@upd_dt", objDClassWarranty.upd_dt)
        param(47) = New SqlParameter("@department", objDClassStatus.department)
        param(48) = New SqlParameter("@event_seq_no", objDClassStatus.event_seq_no)
        param(49) = New SqlParameter("@login_dt", objDClassStatus.login_dt)
        ' logout_dt is always NULL when an order is created, and @shwLocCode repeats the order's
        ' loc_code.
        param(50) = New SqlParameter("@logout_dt", DBNull.Value)
        param(51) = New SqlParameter("@shwLocCode", objDClassOrder.loc_code)
        param(52) = New SqlParameter("@created_by", objDClassOrder.created_by)
        param(53) = New SqlParameter("@backupreq", objDClassOrder.backupreq)
        ' @strordno is a procedure output of up to 10 characters, and it becomes this method's
        ' return value.
        param(54) = New SqlParameter("@strordno", SqlDbType.VarChar, 10)
        param(54).Direction = ParameterDirection.Output
        param(55) = New SqlParameter("@bt_no", objDClassOrder.bt_no)
        ' Date.Parse uses the current culture and throws on an empty or unparseable deliv_date.
        ' With no Try block in this method, this and every other failure reaches the caller
        ' unlogged.
        param(56) = New SqlParameter("@deliv_date", Date.Parse(objDClassOrder.deliv_date))
        ' The wty_nol dates are turned into text and passed through
        ' clsCommonFunctions.InvertDateMonth before binding, unlike the start and end dates above,
        ' which are bound as Date values.
        If objDClassWarranty.wty_nol_start_dt <> CDate("12:00:00 AM") Then
            param(57) = New SqlParameter("@wty_nol_start_dt", clsCommonFunctions.InvertDateMonth(CStr(objDClassWarranty.wty_nol_start_dt)))
        Else
            param(57) = New SqlParameter("@wty_nol_start_dt", DBNull.Value)
        End If
        If objDClassWarranty.wty_nol_end_dt <> CDate("12:00:00 AM") Then
            param(58) = New SqlParameter("@wty_nol_end_dt", clsCommonFunctions.InvertDateMonth(CStr(objDClassWarranty.wty_nol_end_dt)))
        Else
            param(58) = New SqlParameter("@wty_nol_end_dt", DBNull.Value)
        End If
        ' wty_pop goes through CDate only for the default-date test; the value that is bound is
        ' InvertDateMonth's result on the field itself. CDate throws if the field holds text that
        ' is not a date.
        If CDate(objDClassWarranty.wty_pop) <> CDate("12:00:00 AM") Then
            param(59) = New SqlParameter("@pop", clsCommonFunctions.InvertDateMonth(objDClassWarranty.wty_pop))
        Else
            param(59) = New SqlParameter("@pop", DBNull.Value)

        End If

        ' Any nonzero affected-row count counts as success and returns the output order number.
        ' This includes -1, which ExecuteNonQuery reports when the procedure suppresses row
        ' counts. A count of 0 returns an empty string, and an unset @strordno makes CStr of
        ' DBNull throw.
        If (SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session.Item("DBConnection").ToString), CommandType.StoredProcedure, "spr_Insert_tbl_ser_order", param) <> 0) Then
            Return CStr(param(54).Value)
        Else
            Return ""
        End If
    End Function

End Class
