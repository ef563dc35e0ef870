' Builds SQL parameter sets for creating and updating service-order rows and runs each set through
' a stored procedure with SqlHelper.ExecuteNonQuery. The two insert methods take an order, a
' warranty and a status object and fill the same sixty named parameters. They send an unset
' warranty date as NULL and read back the order number that the procedure writes to the output
' parameter @strordno; they differ only in the procedure they call and in wrapping the work in a
' Try block. The update method sends only order fields and reports success as a Boolean. Every
' method uses the current web session's "DBConnection" value as an AppSettings key to find its
' connection string, so each call must run inside a request whose session has that entry.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Configuration
Imports System.Web

Partial Public Class clsSerOrderHandler

#Region "Method Declaration"

    ''' <summary>
    ''' Returns the order number produced by spr_rec_Insert_tbl_ser_order, or an empty string when
    ''' the procedure reports zero affected rows. Exceptions from parsing, conversion or the
    ''' database are not caught here, so they reach the caller.
    ''' </summary>
    Public Function RecInsertData(ByVal objDClassOrder As clsSerOrder, ByVal objDClassWarranty As clsgenWarranty, ByVal objDClassStatus As clsSerOrderStatus) As String
        ' A declared bound of 59 gives sixty slots, indexes 0 to 59, and every one is assigned
        ' below; adding a parameter means raising this bound. For a stored procedure ADO.NET binds
        ' parameters by name, so slot order matters only to this method, which reads the output
        ' back from slot 54.
        Dim myParam(59) As SqlParameter

        ' Slots 0 to 36 copy order fields exactly as they are, with no null or default handling,
        ' so whatever the order object holds is what the procedure receives.
        myParam(0) = New SqlParameter("@ord_no", objDClassOrder.ord_no)
        myParam(1) = New SqlParameter("@custm_code", objDClassOrder.custm_code)
        myParam(2) = New SqlParameter("@billing_type", objDClassOrder.billing_type)
        myParam(3) = New SqlParameter("@stk_code", objDClassOrder.stk_code)
        myParam(4) = New SqlParameter("@stk_desc", objDClassOrder.stk_desc)
        myParam(5) = New SqlParameter("@mobile_slno", objDClassOrder.mobile_slno)
        myParam(6) = New SqlParameter("@model_code", objDClassOrder.model_code)
        myParam(7) = New SqlParameter("@ser_sts", objDClassOrder.ser_sts)
        myParam(8) = New SqlParameter("@estimate", objDClassOrder.estimate)
        myParam(9) = New SqlParameter("@loaner_slno", objDClassOrder.loaner_slno)
        myParam(10) = New SqlParameter("@rpt_problem", objDClassOrder.rpt_problem)
        myParam(11) = New SqlParameter("@sympt_code1", objDClassOrder.sympt_code1)
        myParam(12) = New SqlParameter("@sympt_desc1", objDClassOrder.sympt_desc1)
        myParam(13) = New SqlParameter("@sympt_code2", objDClassOrder.sympt_code2)
        myParam(14) = New SqlParameter("@sympt_desc2", objDClassOrder.sympt_desc2)
        myParam(15) = New SqlParameter("@sympt_code3", objDClassOrder.sympt_code3)
        myParam(16) = New SqlParameter("@sympt_desc3", objDClassOrder.sympt_desc3)
        myParam(17) = New SqlParameter("@sympt_code4", objDClassOrder.sympt_code4)
        myParam(18) = New SqlParameter("@sympt_desc4", objDClassOrder.sympt_desc4)
        myParam(19) = New SqlParameter("@loc_code_deliv", objDClassOrder.loc_code_deliv)
        myParam(20) = New SqlParameter("@wksp_code", objDClassOrder.wksp_code)
        myParam(21) = New SqlParameter("@fwd_drv", objDClassOrder.fwd_drv)
        myParam(22) = New SqlParameter("@ret_drv", objDClassOrder.ret_drv)
        myParam(23) = New SqlParameter("@atchmt", objDClassOrder.atchmt)
        myParam(24) = New SqlParameter("@logistic_rmk", objDClassOrder.logistic_rmk)
        myParam(25) = New SqlParameter("@remarks", objDClassOrder.remarks)
        myParam(26) = New SqlParameter("@qlty_approved_status", objDClassOrder.qlty_approved_status)
        myParam(27) = New SqlParameter("@swap_status", objDClassOrder.swap_status)
        myParam(28) = New SqlParameter("@cross_sel_req", objDClassOrder.cross_sel_req)
        myParam(29) = New SqlParameter("@wksp_rmk", objDClassOrder.wksp_rmk)
        myParam(30) = New SqlParameter("@tech_code", objDClassOrder.tech_code)
        myParam(31) = New SqlParameter("@ime_tech_code", objDClassOrder.ime_tech_code)
        myParam(32) = New SqlParameter("@ord_no_prev", objDClassOrder.ord_no_prev)
        myParam(33) = New SqlParameter("@ord_no_new", objDClassOrder.ord_no_new)
        myParam(34) = New SqlParameter("@status", objDClassOrder.status)
        myParam(35) = New SqlParameter("@loc_code", objDClassOrder.loc_code)
        myParam(36) = New SqlParameter("@user_code", objDClassOrder.user_code)
        ' From here to @upd_dt the values come from the warranty object, and the three after that
        ' are the only values taken from the status object.
        myParam(37) = New SqlParameter("@mobile_type", objDClassWarranty.mobile_type)
        myParam(38) = New SqlParameter("@fcc_set", objDClassWarranty.fcc_set)
        myParam(39) = New SqlParameter("@void_wty", objDClassWarranty.void_wty)

        ' CDate("12:00:00 AM") yields midnight on 1 January of year one, which is the value of a
        ' Date that was never assigned, so an unset warranty start becomes NULL. Only that exact
        ' instant matches: a real day whose time is midnight is still sent. Without this
        ' substitution the year-one value would be inferred as SqlDbType.DateTime, whose range
        ' starts in 1753, and the command would fail when it runs.
        If objDClassWarranty.wty_start_dt <> CDate("12:00:00 AM") Then
            myParam(40) = New SqlParameter("@wty_start_dt", objDClassWarranty.wty_start_dt)
        Else
            myParam(40) = New SqlParameter("@wty_start_dt", DBNull.Value)
        End If

        If objDClassWarranty.wty_end_dt <> CDate("12:00:00 AM") Then
            myParam(41) = New SqlParameter("@wty_end_dt", objDClassWarranty.wty_end_dt)
        Else
            myParam(41) = New SqlParameter("@wty_end_dt", DBNull.Value)
        End If

        myParam(42) = New SqlParameter("@last_sal_inv_no", objDClassWarranty.last_sal_inv_no)
        myParam(43) = New SqlParameter("@last_ser_inv_no", objDClassWarranty.last_ser_inv_no)
        myParam(44) = New SqlParameter("@last_ser_ord_no", objDClassWarranty.last_ser_ord_no)
        myParam(45) = New SqlParameter("@upd_by", objDClassWarranty.upd_by)
        myParam(46) = New SqlParameter("@upd_dt", objDClassWarranty.upd_dt)
        myParam(47) = New SqlParameter("@department", objDClassStatus.department)
        myParam(48) = New SqlParameter("@event_seq_no", objDClassStatus.event_seq_no)
        myParam(49) = New SqlParameter("@login_dt", objDClassStatus.login_dt)
        ' Inserts always send NULL here, whatever the status object holds.
        myParam(50) = New SqlParameter("@logout_dt", DBNull.Value)
        ' Carries the same loc_code value that slot 35 already sends as @loc_code.
        myParam(51) = New SqlParameter("@shwLocCode", objDClassOrder.loc_code) '****************** ADDED TO PASS LOCATION_CODE *****************************
        myParam(52) = New SqlParameter("@created_by", objDClassOrder.created_by)
        myParam(53) = New SqlParameter("@backupreq", objDClassOrder.backupreq)
        ' Created with only a type and size and no value. Ten characters is the longest order
        ' number this method can hand back.
        myParam(54) = New SqlParameter("@strordno", SqlDbType.VarChar, 10)
        myParam(54).Direction = ParameterDirection.Output ' ************** ADDED FOR RETURNING ORDER NO after insert ********************
        myParam(55) = New SqlParameter("@bt_no", objDClassOrder.bt_no)
        ' The delivery date goes through DateTime.Parse under the current culture, so its value
        ' must be readable as a date there, or the method throws before the procedure is called.
        myParam(56) = New SqlParameter("@deliv_date", DateTime.Parse(objDClassOrder.deliv_date))
        ' These two dates use the same year-one test, but unlike the start and end dates above
        ' they are turned into text with CStr and passed through
        ' clsCommonFunctions.InvertDateMonth. The parameter therefore carries whatever that
        ' function returns rather than the Date itself.
        If objDClassWarranty.wty_nol_start_dt <> CDate("12:00:00 AM") Then
            myParam(57) = New SqlParameter("@wty_nol_start_dt", clsCommonFunctions.InvertDateMonth(CStr(objDClassWarranty.wty_nol_start_dt)))
        Else
            myParam(57) = New SqlParameter("@wty_nol_start_dt", DBNull.Value)
        End If

        If objDClassWarranty.wty_nol_end_dt <> CDate("12:00:00 AM") Then
            myParam(58) = New SqlParameter("@wty_nol_end_dt", clsCommonFunctions.InvertDateMonth(CStr(objDClassWarranty.wty_nol_end_dt)))
        Else
            myParam(58) = New SqlParameter("@wty_nol_end_dt", DBNull.Value)
        End If

        ' wty_pop goes through CDate before the comparison, so it must convert to a date or the
        ' method throws before any database work. When it is not the year-one value, the
        ' unconverted wty_pop, not the CDate result, is what goes to InvertDateMonth.
        If CDate(objDClassWarranty.wty_pop) <> CDate("12:00:00 AM") Then
            myParam(59) = New SqlParameter("@pop", clsCommonFunctions.InvertDateMonth(objDClassWarranty.wty_pop))
        Else
            myParam(59) = New SqlParameter("@pop", DBNull.Value)
        End If


        ' The session value is the name of an appSettings entry, and that entry holds the
        ' connection string; a missing session entry makes ToString throw NullReferenceException.
        ' ExecuteNonQuery returns the affected row count, so only a count of zero leads to the
        ' empty string. A procedure running with SET NOCOUNT ON reports -1, which still counts as
        ' success here.
        If (SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_rec_Insert_tbl_ser_order", myParam) <> 0) Then
            ' An output parameter's value is filled in only once the command has completed, which
            ' is why it is read after ExecuteNonQuery.
            Return CStr(myParam(54).Value)
        Else
            Return ""
        End If

    End Function

    Public Function InsertDataAyar(ByVal objDClassOrder As clsSerOrder, ByVal objDClassWarranty As clsgenWarranty, ByVal objDClassStatus As clsSerOrderStatus) As String
        Try
            Dim myParam(59) As SqlParameter

            myParam(0) = New SqlParameter("@ord_no", objDClassOrder.ord_no)
            myParam(1) = New SqlParameter("@custm_code", objDClassOrder.custm_code)
            myParam(2) = New SqlParameter("@billing_type", objDClassOrder.billing_type)
            myParam(3) = New SqlParameter("@stk_code", objDClassOrder.stk_code)
            myParam(4) = New SqlParameter("@stk_desc", objDClassOrder.stk_desc)
            myParam(5) = New SqlParameter("@mobile_slno", objDClassOrder.mobile_slno)
            myParam(6) = New SqlParameter("@model_code", objDClassOrder.model_code)
            myParam(7) = New SqlParameter("@ser_sts", objDClassOrder.ser_sts)
            myParam(8) = New SqlParameter("@estimate", objDClassOrder.estimate)
            myParam(9) = New SqlParameter("@loaner_slno", objDClassOrder.loaner_slno)
            myParam(10) = New SqlParameter("@rpt_problem", objDClassOrder.rpt_problem)
            myParam(11) = New SqlParameter("@sympt_code1", objDClassOrder.sympt_code1)
            myParam(12) = New SqlParameter("@sympt_desc1", objDClassOrder.sympt_desc1)
            myParam(13) = New SqlParameter("@sympt_code2", objDClassOrder.sympt_code2)
            myParam(14) = New SqlParameter("@sympt_desc2", objDClassOrder.sympt_desc2)
            myParam(15) = New SqlParameter("@sympt_code3", objDClassOrder.sympt_code3)
            myParam(16) = New SqlParameter("@sympt_desc3", objDClassOrder.sympt_desc3)
            myParam(17) = New SqlParameter("@sympt_code4", objDClassOrder.sympt_code4)
            myParam(18) = New SqlParameter("@sympt_desc4", objDClassOrder.sympt_desc4)
            myParam(19) = New SqlParameter("@loc_code_deliv", objDClassOrder.loc_code_deliv)
            myParam(20) = New SqlParameter("@wksp_code", objDClassOrder.wksp_code)
            myParam(21) = New SqlParameter("@fwd_drv", objDClassOrder.fwd_drv)
            myParam(22) = New SqlParameter("@ret_drv", objDClassOrder.ret_drv)
            myParam(23) = New SqlParameter("@atchmt", objDClassOrder.atchmt)
            myParam(24) = New SqlParameter("@logistic_rmk", objDClassOrder.logistic_rmk)
            myParam(25) = New SqlParameter("@remarks", objDClassOrder.remarks)
            myParam(26) = New SqlParameter("@qlty_approved_status", objDClassOrder.qlty_approved_status)
            myParam(27) = New SqlParameter("@swap_status", objDClassOrder.swap_status)
            myParam(28) = New SqlParameter("@cross_sel_req", objDClassOrder.cross_sel_req)
            myParam(29) = New SqlParameter("@wksp_rmk", objDClassOrder.wksp_rmk)
            myParam(30) = New SqlParameter("@tech_code", objDClassOrder.tech_code)
            myParam(31) = New SqlParameter("@ime_tech_code", objDClassOrder.ime_tech_code)
            myParam(32) = New SqlParameter("@ord_no_prev", objDClassOrder.ord_no_prev)
            myParam(33) = New SqlParameter("@ord_no_new", objDClassOrder.ord_no_new)
            myParam(34) = New SqlParameter("@status", objDClassOrder.status)
            myParam(35) = New SqlParameter("@loc_code", objDClassOrder.loc_code)
            myParam(36) = New SqlParameter("@user_code", objDClassOrder.user_code)
            myParam(37) = New SqlParameter("@mobile_type", objDClassWarranty.mobile_type)
            myParam(38) = New SqlParameter("@fcc_set", objDClassWarranty.fcc_set)
            myParam(39) = New SqlParameter("@void_wty", objDClassWarranty.void_wty)

            If objDClassWarranty.wty_start_dt <> CDate("12:00:00 AM") Then
                myParam(40) = New SqlParameter("@wty_start_dt", objDClassWarranty.wty_start_dt)
            Else
                myParam(40) = New SqlParameter("@wty_start_dt", DBNull.Value)
            End If

            If objDClassWarranty.wty_end_dt <> CDate("12:00:00 AM") Then
                myParam(41) = New SqlParameter("@wty_end_dt", objDClassWarranty.wty_end_dt)
            Else
                myParam(41) = New SqlParameter("@wty_end_dt", DBNull.Value)
            End If

            myParam(42) = New SqlParameter("@last_sal_inv_no", objDClassWarranty.last_sal_inv_no)
            myParam(43) = New SqlParameter("@last_ser_inv_no", objDClassWarranty.last_ser_inv_no)
            myParam(44) = New SqlParameter("@last_ser_ord_no", objDClassWarranty.last_ser_ord_no)
            myParam(45) = New SqlParameter("@upd_by", objDClassWarranty.upd_by)
            myParam(46) = New SqlParameter("@upd_dt", objDClassWarranty.upd_dt)
            myParam(47) = New SqlParameter("@department", objDClassStatus.department)
            myParam(48) = New SqlParameter("@event_seq_no", objDClassStatus.event_seq_no)
            myParam(49) = New SqlParameter("@login_dt", objDClassStatus.login_dt)
            myParam(50) = New SqlParameter("@logout_dt", DBNull.Value)
            myParam(51) = New SqlParameter("@shwLocCode", objDClassOrder.loc_code) '****************** ADDED TO PASS LOCATION_CODE *****************************
            myParam(52) = New SqlParameter("@created_by", objDClassOrder.created_by)
            myParam(53) = New SqlParameter("@backupreq", objDClassOrder.backupreq)
            ' Must stay at index 54, because the return statement below reads the order number
            ' from that slot.
            myParam(54) = New SqlParameter("@strordno", SqlDbType.VarChar, 10)
            myParam(54).Direction = ParameterDirection.Output ' ************** ADDED FOR RETURNING ORDER NO after insert ******************** 
            myParam(55) = New SqlParameter("@bt_no", objDClassOrder.bt_no)
            myParam(56) = New SqlParameter("@deliv_date", DateTime.Parse(objDClassOrder.deliv_date))
            If objDClassWarranty.wty_nol_start_dt <> CDate("12:00:00 AM") Then
                myParam(57) = New SqlParameter("@wty_nol_start_dt", clsCommonFunctions.InvertDateMonth(CStr(objDClassWarranty.wty_nol_start_dt)))
            Else
                myParam(57) = New SqlParameter("@wty_nol_start_dt", DBNull.Value)
            End If

            If objDClassWarranty.wty_nol_end_dt <> CDate("12:00:00 AM") Then
                myParam(58) = New SqlParameter("@wty_nol_end_dt", clsCommonFunctions.InvertDateMonth(CStr(objDClassWarranty.wty_nol_end_dt)))
            Else
                myParam(58) = New SqlParameter("@wty_nol_end_dt", DBNull.Value)
            End If

            If CDate(objDClassWarranty.wty_pop) <> CDate("12:00:00 AM") Then
                myParam(59) = New SqlParameter("@pop", clsCommonFunctions.InvertDateMonth(objDClassWarranty.wty_pop))
            Else
                myParam(59) = New SqlParameter("@pop", DBNull.Value)
            End If


            ' Same connection lookup and success test as RecInsertData; only the procedure name
            ' differs.
            If (SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Insert_tbl_ser_order_ayar", myParam) <> 0) Then
                Return CStr(myParam(54).Value)
            Else
                Return ""
            End If
        Catch ex As Exception
            ' The catch adds no handling, so callers receive the same exceptions they would from
            ' RecInsertData.
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Sends forty-two order fields to spr_Update_tbl_ser_order and returns True when the procedure
    ''' reports any affected row count other than zero. Unlike the inserts, it takes no warranty or
    ''' status object, adds trn_dt and the driver-allocation and logistics dates, and has no output
    ''' parameter.
    ''' </summary>
    Public Function UpdateData(ByVal objDClass As clsSerOrder) As Boolean

        ' A bound of 41 gives forty-two slots, 0 to 41, all assigned below. @backupreq and
        ' @loc_code sit at different indexes than in the inserts, which is harmless because
        ' binding is by name.
        Dim myParam(41) As SqlParameter
        'Add parameters

        myParam(0) = New SqlParameter("@ord_no", objDClass.ord_no)
        ' trn_dt is passed unchanged. The driver and logistics dates follow the inserts' rule: an
        ' unset (year-one midnight) date is sent as NULL.
        myParam(1) = New SqlParameter("@trn_dt", objDClass.trn_dt)
        myParam(2) = New SqlParameter("@custm_code", objDClass.custm_code)
        myParam(3) = New SqlParameter("@billing_type", objDClass.billing_type)
        myParam(4) = New SqlParameter("@stk_code", objDClass.stk_code)
        myParam(5) = New SqlParameter("@stk_desc", objDClass.stk_desc)
        myParam(6) = New SqlParameter("@mobile_slno", objDClass.mobile_slno)
        myParam(7) = New SqlParameter("@model_code", objDClass.model_code)
        myParam(8) = New SqlParameter("@ser_sts", objDClass.ser_sts)
        myParam(9) = New SqlParameter("@estimate", objDClass.estimate)
        myParam(10) = New SqlParameter("@loaner_slno", objDClass.loaner_slno)
        myParam(11) = New SqlParameter("@rpt_problem", objDClass.rpt_problem)
        myParam(12) = New SqlParameter("@sympt_code1", objDClass.sympt_code1)
        myParam(13) = New SqlParameter("@sympt_desc1", objDClass.sympt_desc1)
        myParam(14) = New SqlParameter("@sympt_code2", objDClass.sympt_code2)
        myParam(15) = New SqlParameter("@sympt_desc2", objDClass.sympt_desc2)
        myParam(16) = New SqlParameter("@sympt_code3", objDClass.sympt_code3)
        myParam(17) = New SqlParameter("@sympt_desc3", objDClass.sympt_desc3)
        myParam(18) = New SqlParameter("@sympt_code4", objDClass.sympt_code4)
        myParam(19) = New SqlParameter("@sympt_desc4", objDClass.sympt_desc4)
        myParam(20) = New SqlParameter("@loc_code_deliv", objDClass.loc_code_deliv)
        myParam(21) = New SqlParameter("@wksp_code", objDClass.wksp_code)
        ' CObj makes both branches of the If operator Object, so one expression can yield either
        ' the boxed Date or DBNull.Value. For example, a fwd_drv_alloc_dt left at its default is
        ' sent as NULL, while any assigned date is passed unchanged.
        myParam(22) = New SqlParameter("@fwd_drv_alloc_dt", If(objDClass.fwd_drv_alloc_dt <> CDate("12:00:00 AM"), CObj(objDClass.fwd_drv_alloc_dt), DBNull.Value))
        myParam(23) = New SqlParameter("@fwd_drv", objDClass.fwd_drv)
        myParam(24) = New SqlParameter("@ret_drv", objDClass.ret_drv)
        myParam(25) = New SqlParameter("@atchmt", objDClass.atchmt)
        myParam(26) = New SqlParameter("@logistic_rmk", objDClass.logistic_rmk)

        ' The in and out dates are tested separately, so an order that has arrived but not left
        ' sends a real in date together with a NULL out date.
        myParam(27) = New SqlParameter("@logistic_in_dt", If(objDClass.logistic_in_dt <> CDate("12:00:00 AM"), CObj(objDClass.logistic_in_dt), DBNull.Value))
        myParam(28) = New SqlParameter("@logistic_out_dt", If(objDClass.logistic_out_dt <> CDate("12:00:00 AM"), CObj(objDClass.logistic_out_dt), DBNull.Value))

        myParam(29) = New SqlParameter("@remarks", objDClass.remarks)
        myParam(30) = New SqlParameter("@qlty_approved_status", objDClass.qlty_approved_status)
        myParam(31) = New SqlParameter("@swap_status", objDClass.swap_status)
        myParam(32) = New SqlParameter("@cross_sel_req", objDClass.cross_sel_req)
        myParam(33) = New SqlParameter("@wksp_rmk", objDClass.wksp_rmk)
        myParam(34) = New SqlParameter("@tech_code", objDClass.tech_code)
        myParam(35) = New SqlParameter("@ime_tech_code", objDClass.ime_tech_code)
        myParam(36) = New SqlParameter("@ord_no_prev", objDClass.ord_no_prev)
        myParam(37) = New SqlParameter("@ord_no_new", objDClass.ord_no_new)
        myParam(38) = New SqlParameter("@status", objDClass.status)
        myParam(39) = New SqlParameter("@backupreq", objDClass.backupreq)
        myParam(40) = New SqlParameter("@loc_code", objDClass.loc_code)
        myParam(41) = New SqlParameter("@user_code", objDClass.user_code)

        ' A procedure under SET NOCOUNT ON reports -1, which also yields True. True therefore
        ' means the call ran without an exception and did not report zero rows.
        If (SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Update_tbl_ser_order", myParam) <> 0) Then

            Return True
        Else
            Return False
        End If

    End Function


#End Region


End Class
