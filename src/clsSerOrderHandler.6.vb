' Writes estimate, quality and call-center updates for a service order to SQL Server through
' stored procedures, and checks a spare's stock code. Every method follows the same path. It
' copies fields from a header object, plus one detail line object for the full estimate methods,
' along with status, department and extra strings into a SqlParameter array, then passes that
' array to SqlHelper with a per-session connection string. The only shared state is that session
' value. HttpContext.Current.Session("DBConnection") is read and used as the AppSettings key, so
' callers must run inside a web request whose session has it set. Failures go to
' fccException.GetErrorMessage with a procedure label and are then rethrown, so callers still see
' the exception.
Imports System.Configuration
Imports System.Data.SqlClient

Partial Public Class clsSerOrderHandler

    'Methods added for Estimate flow in workshop

    'To Update Estimate 
    Public Function UpdateSOEstimateData(ByVal objHdrClass As clsSerOrdEstimateHdr, ByVal ObjDetailClass As clsSerOrdEstimateDet, ByVal iStatus As Integer, ByVal iStatus_New As Integer, ByVal sDepartment As String, Optional ByVal sIMETCode As String = "", Optional ByVal sFCCSet As String = "", Optional ByVal sVoidWarranty As String = "", Optional ByVal sMobileSlno As String = "", Optional ByVal sWorkshopRem As String = "", Optional ByVal sDeliveryFrom As String = "") As Boolean

        ' The bound 42 gives 43 slots, indexes 0 to 42, and every one is filled below. Adding a
        ' parameter means raising this bound as well as assigning the new slot.
        Dim arParams(42) As SqlParameter

        ' Building the parameters is inside the Try too. If objHdrClass or ObjDetailClass is
        ' Nothing, the first property read raises NullReferenceException, which is logged and
        ' rethrown like any other failure.
        Try

            ' With CommandType.StoredProcedure the parameters bind by name, so a slot's index only
            ' has to be unique within the array. The names must match the parameters the procedure
            ' declares.
            arParams(0) = New SqlParameter("@ord_no", objHdrClass.ord_no)
            arParams(1) = New SqlParameter("@sw_ver_old", objHdrClass.sw_ver_old)
            arParams(2) = New SqlParameter("@sw_ver_new", objHdrClass.sw_ver_new)
            arParams(3) = New SqlParameter("@ser_code", objHdrClass.ser_code)
            arParams(4) = New SqlParameter("@ser_level", objHdrClass.ser_level)
            ' The value comes from the header's spare_disc but binds to @maintenance_disc, so
            ' renaming either side must keep this pairing intact.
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
            ' From here on the values come from the detail object. One call therefore writes the
            ' header fields together with a single estimate line identified by line_no, and
            ' several lines need several calls.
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
            ' iStatus and iStatus_New are passed exactly as given. This method does not compare
            ' them or check one against the other.
            arParams(34) = New SqlParameter("@Status", iStatus)
            arParams(35) = New SqlParameter("@Status_New", iStatus_New)
            arParams(36) = New SqlParameter("@Department", sDepartment)
            ' The optional strings default to empty strings, so an omitted argument reaches the
            ' procedure as an empty string rather than SQL NULL. A header or detail property that
            ' is Nothing leaves its parameter without a value, which ADO.NET treats as not
            ' supplied.
            arParams(37) = New SqlParameter("@IMETCode", sIMETCode)
            arParams(38) = New SqlParameter("@fcc_set", sFCCSet)
            arParams(39) = New SqlParameter("@void_wty", sVoidWarranty)
            arParams(40) = New SqlParameter("@mobile_slno", sMobileSlno)
            arParams(41) = New SqlParameter("@WorkshopRem", sWorkshopRem)
            arParams(42) = New SqlParameter("@delivery_From", sDeliveryFrom)

            ' The connection string is looked up in AppSettings under the key held in session. If
            ' HttpContext.Current or that session entry is Nothing, ToString raises
            ' NullReferenceException. CBool maps the count from ExecuteNonQuery to the result: 0
            ' gives False, and any other value, such as 1 or the -1 reported when row counts are
            ' suppressed, gives True.
            Return CBool(SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Update_SO_Estimate", arParams))

        Catch ex As Exception
            ' Every exception raised in the Try reaches the caller after logging, so a False
            ' return never signals an error. False only means the procedure reported zero affected
            ' rows.
            Dim objException As New fccException
            Dim strProcName As String
            strProcName = "UpdateSOEstimateData"
            objException.GetErrorMessage(ex, strProcName)
            Throw ex
        End Try
    End Function

    ' for reception
    Public Function RecUpdateSOEstimateData(ByVal objHdrClass As clsSerOrdEstimateHdr, ByVal ObjDetailClass As clsSerOrdEstimateDet, ByVal iStatus As Integer, ByVal iStatus_New As Integer, ByVal sDepartment As String, Optional ByVal sIMETCode As String = "", Optional ByVal sFCCSet As String = "", Optional ByVal sVoidWarranty As String = "", Optional ByVal sMobileSlno As String = "", Optional ByVal sWorkshopRem As String = "", Optional ByVal sDeliveryFrom As String = "") As Boolean

        ' Same 43 parameter names, indexes and sources as UpdateSOEstimateData, so a change to one
        ' parameter list normally has to be made in both.
        Dim arParams(42) As SqlParameter

        Try

            arParams(0) = New SqlParameter("@ord_no", objHdrClass.ord_no)
            arParams(1) = New SqlParameter("@sw_ver_old", objHdrClass.sw_ver_old)
            arParams(2) = New SqlParameter("@sw_ver_new", objHdrClass.sw_ver_new)
            arParams(3) = New SqlParameter("@ser_code", objHdrClass.ser_code)
            arParams(4) = New SqlParameter("@ser_level", objHdrClass.ser_level)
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
            arParams(34) = New SqlParameter("@Status", iStatus)
            arParams(35) = New SqlParameter("@Status_New", iStatus_New)
            arParams(36) = New SqlParameter("@Department", sDepartment)
            arParams(37) = New SqlParameter("@IMETCode", sIMETCode)
            arParams(38) = New SqlParameter("@fcc_set", sFCCSet)
            arParams(39) = New SqlParameter("@void_wty", sVoidWarranty)
            arParams(40) = New SqlParameter("@mobile_slno", sMobileSlno)
            arParams(41) = New SqlParameter("@WorkshopRem", sWorkshopRem)
            arParams(42) = New SqlParameter("@delivery_From", sDeliveryFrom)

            ' Same connection lookup and CBool mapping as UpdateSOEstimateData, but the values go
            ' to spr_RecUpdate_SO_Estimate instead.
            Return CBool(SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_RecUpdate_SO_Estimate", arParams))
        Catch ex As Exception
            Dim objException As New fccException
            Dim strProcName As String
            strProcName = "UpdateSOEstimateData"
            objException.GetErrorMessage(ex, strProcName)
            Throw ex
        End Try
    End Function


    '---For Level 2 Estimate 
    Public Function UpdateSOEstimateData_Level2(ByVal objHdrClass As clsSerOrdEstimateHdr, ByVal ObjDetailClass As clsSerOrdEstimateDet, ByVal iStatus As Integer, ByVal iStatus_New As Integer, ByVal sDepartment As String, Optional ByVal sIMETCode As String = "", Optional ByVal sFCCSet As String = "", Optional ByVal sVoidWarranty As String = "", Optional ByVal sMobileSlno As String = "", Optional ByVal sWorkshopRem As String = "") As Boolean

        ' Also 43 slots, but the set differs from the level-one methods. @qlty_approved_status is
        ' added and @delivery_From is absent, so the total stays at 43.
        Dim arParams(42) As SqlParameter

        Try

            arParams(0) = New SqlParameter("@ord_no", objHdrClass.ord_no)
            arParams(1) = New SqlParameter("@sw_ver_old", objHdrClass.sw_ver_old)
            arParams(2) = New SqlParameter("@sw_ver_new", objHdrClass.sw_ver_new)
            arParams(3) = New SqlParameter("@ser_code", objHdrClass.ser_code)
            arParams(4) = New SqlParameter("@ser_level", objHdrClass.ser_level)
            arParams(5) = New SqlParameter("@maintenance_disc", objHdrClass.spare_disc)
            arParams(6) = New SqlParameter("@wksp_charge", objHdrClass.wksp_charge)
            arParams(7) = New SqlParameter("@labour_charge", objHdrClass.labour_charge)

            arParams(8) = New SqlParameter("@total_spares_charge", objHdrClass.total_spares_charge)
            arParams(9) = New SqlParameter("@custm_approved", objHdrClass.custm_approved)
            ' Adding @qlty_approved_status at index 10 moves every later parameter up by one. For
            ' example, @ime_status is index 11 in the level-one methods and 12 here, and
            ' @model_code goes from 33 to 34. Name binding keeps this harmless, but a line copied
            ' between methods needs its index adjusted.
            arParams(10) = New SqlParameter("@qlty_approved_status", objHdrClass.qlty_approved_status)
            arParams(11) = New SqlParameter("@qlty_failed_count", objHdrClass.qlty_failed_count)
            arParams(12) = New SqlParameter("@ime_status", objHdrClass.ime_status)


            arParams(13) = New SqlParameter("@tech_rmk", objHdrClass.tech_rmk)
            arParams(14) = New SqlParameter("@tech_ime_rmk", objHdrClass.tech_ime_rmk)
            arParams(15) = New SqlParameter("@supervisor_rmk", objHdrClass.supervisor_rmk)
            arParams(16) = New SqlParameter("@callcenter_rmk", objHdrClass.callcenter_rmk)
            arParams(17) = New SqlParameter("@qlty_rmk", objHdrClass.qlty_rmk)
            arParams(18) = New SqlParameter("@sticker_Y_N", objHdrClass.sticker_Y_N)
            arParams(19) = New SqlParameter("@loc_code", objHdrClass.loc_code)

            arParams(20) = New SqlParameter("@user_code", objHdrClass.user_code)
            arParams(21) = New SqlParameter("@line_no", ObjDetailClass.line_no)
            arParams(22) = New SqlParameter("@sympt_code", ObjDetailClass.sympt_code)
            arParams(23) = New SqlParameter("@fault_code", ObjDetailClass.fault_code)
            arParams(24) = New SqlParameter("@part_code", ObjDetailClass.part_code)

            arParams(25) = New SqlParameter("@key_repair", ObjDetailClass.key_repair)
            arParams(26) = New SqlParameter("@qty_estimate", ObjDetailClass.qty_estimate)
            arParams(27) = New SqlParameter("@qty_received", ObjDetailClass.qty_received)
            arParams(28) = New SqlParameter("@spares_charge", ObjDetailClass.spares_charge)
            arParams(29) = New SqlParameter("@CCT", ObjDetailClass.CCT)


            arParams(30) = New SqlParameter("@repair_module", ObjDetailClass.repair_module)
            arParams(31) = New SqlParameter("@chargeable", ObjDetailClass.chargeable)
            arParams(32) = New SqlParameter("@show_in_bill", ObjDetailClass.show_in_bill)
            arParams(33) = New SqlParameter("@billing_type", ObjDetailClass.billing_type)
            arParams(34) = New SqlParameter("@model_code", ObjDetailClass.model_code)
            arParams(35) = New SqlParameter("@Status", iStatus)
            arParams(36) = New SqlParameter("@Status_New", iStatus_New)
            arParams(37) = New SqlParameter("@Department", sDepartment)
            arParams(38) = New SqlParameter("@IMETCode", sIMETCode)
            arParams(39) = New SqlParameter("@fcc_set", sFCCSet)
            arParams(40) = New SqlParameter("@void_wty", sVoidWarranty)
            arParams(41) = New SqlParameter("@mobile_slno", sMobileSlno)
            ' The workshop remark binds to @wksp_rmk here, not @WorkshopRem as in the level-one
            ' methods. This method has no sDeliveryFrom argument at all.
            arParams(42) = New SqlParameter("@wksp_rmk", sWorkshopRem)

            ' Returns True when the procedure reports any nonzero count, following the same CBool
            ' mapping as the level-one update.
            Return CBool(SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Update_SO_Estimate_Level2", arParams))

        Catch ex As Exception
            Dim objException As New fccException
            Dim strProcName As String
            strProcName = "UpdateSoEstimateData_Level2"
            objException.GetErrorMessage(ex, strProcName)
            Throw ex
        End Try
    End Function

    ' For Reception
    Public Function RecUpdateSOEstimateData_Level2(ByVal objHdrClass As clsSerOrdEstimateHdr, ByVal ObjDetailClass As clsSerOrdEstimateDet, ByVal iStatus As Integer, ByVal iStatus_New As Integer, ByVal sDepartment As String, Optional ByVal sIMETCode As String = "", Optional ByVal sFCCSet As String = "", Optional ByVal sVoidWarranty As String = "", Optional ByVal sMobileSlno As String = "", Optional ByVal sWorkshopRem As String = "") As Boolean

        ' Same 43 parameter names and index layout as UpdateSOEstimateData_Level2; the two differ
        ' only in the procedure they call.
        Dim arParams(42) As SqlParameter

        Try

            arParams(0) = New SqlParameter("@ord_no", objHdrClass.ord_no)
            arParams(1) = New SqlParameter("@sw_ver_old", objHdrClass.sw_ver_old)
            arParams(2) = New SqlParameter("@sw_ver_new", objHdrClass.sw_ver_new)
            arParams(3) = New SqlParameter("@ser_code", objHdrClass.ser_code)
            arParams(4) = New SqlParameter("@ser_level", objHdrClass.ser_level)
            arParams(5) = New SqlParameter("@maintenance_disc", objHdrClass.spare_disc)
            arParams(6) = New SqlParameter("@wksp_charge", objHdrClass.wksp_charge)
            arParams(7) = New SqlParameter("@labour_charge", objHdrClass.labour_charge)

            arParams(8) = New SqlParameter("@total_spares_charge", objHdrClass.total_spares_charge)
            arParams(9) = New SqlParameter("@custm_approved", objHdrClass.custm_approved)
            arParams(10) = New SqlParameter("@qlty_approved_status", objHdrClass.qlty_approved_status)
            arParams(11) = New SqlParameter("@qlty_failed_count", objHdrClass.qlty_failed_count)
            arParams(12) = New SqlParameter("@ime_status", objHdrClass.ime_status)


            arParams(13) = New SqlParameter("@tech_rmk", objHdrClass.tech_rmk)
            arParams(14) = New SqlParameter("@tech_ime_rmk", objHdrClass.tech_ime_rmk)
            arParams(15) = New SqlParameter("@supervisor_rmk", objHdrClass.supervisor_rmk)
            arParams(16) = New SqlParameter("@callcenter_rmk", objHdrClass.callcenter_rmk)
            arParams(17) = New SqlParameter("@qlty_rmk", objHdrClass.qlty_rmk)
            arParams(18) = New SqlParameter("@sticker_Y_N", objHdrClass.sticker_Y_N)
            arParams(19) = New SqlParameter("@loc_code", objHdrClass.loc_code)

            arParams(20) = New SqlParameter("@user_code", objHdrClass.user_code)
            arParams(21) = New SqlParameter("@line_no", ObjDetailClass.line_no)
            arParams(22) = New SqlParameter("@sympt_code", ObjDetailClass.sympt_code)
            arParams(23) = New SqlParameter("@fault_code", ObjDetailClass.fault_code)
            arParams(24) = New SqlParameter("@part_code", ObjDetailClass.part_code)

            arParams(25) = New SqlParameter("@key_repair", ObjDetailClass.key_repair)
            arParams(26) = New SqlParameter("@qty_estimate", ObjDetailClass.qty_estimate)
            arParams(27) = New SqlParameter("@qty_received", ObjDetailClass.qty_received)
            arParams(28) = New SqlParameter("@spares_charge", ObjDetailClass.spares_charge)
            arParams(29) = New SqlParameter("@CCT", ObjDetailClass.CCT)


            arParams(30) = New SqlParameter("@repair_module", ObjDetailClass.repair_module)
            arParams(31) = New SqlParameter("@chargeable", ObjDetailClass.chargeable)
            arParams(32) = New SqlParameter("@show_in_bill", ObjDetailClass.show_in_bill)
            arParams(33) = New SqlParameter("@billing_type", ObjDetailClass.billing_type)
            arParams(34) = New SqlParameter("@model_code", ObjDetailClass.model_code)
            arParams(35) = New SqlParameter("@Status", iStatus)
            arParams(36) = New SqlParameter("@Status_New", iStatus_New)
            arParams(37) = New SqlParameter("@Department", sDepartment)
            arParams(38) = New SqlParameter("@IMETCode", sIMETCode)
            arParams(39) = New SqlParameter("@fcc_set", sFCCSet)
            arParams(40) = New SqlParameter("@void_wty", sVoidWarranty)
            arParams(41) = New SqlParameter("@mobile_slno", sMobileSlno)
            arParams(42) = New SqlParameter("@wksp_rmk", sWorkshopRem)

            ' The procedure name has an underscore after Rec, unlike the spr_RecUpdate_SO_Estimate
            ' name used by the level-one reception method. Keep the exact spelling when editing
            ' either one.
            Return CBool(SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Rec_Update_SO_Estimate_Level2", arParams))

        Catch ex As Exception
            Dim objException As New fccException
            Dim strProcName As String
            strProcName = "UpdateSoEstimateData_Level2"
            objException.GetErrorMessage(ex, strProcName)
            Throw ex
        End Try
    End Function
    '---for quality

    Public Function UpdateSOEstimateData_Quality(ByVal objHdrClass As clsSerOrdEstimateHdr, ByVal iStatus As Integer, ByVal iStatus_New As Integer, ByVal sDepartment As String) As Boolean

        ' Ten slots, indexes 0 to 9. Only the quality fields, the status pair, the department, the
        ' location and the user are sent, with no detail line.
        Dim arParams(9) As SqlParameter

        Try
            arParams(0) = New SqlParameter("@ord_no", objHdrClass.ord_no)
            arParams(1) = New SqlParameter("@qlty_rmk", objHdrClass.qlty_rmk)
            ' The approval status, failed count and sticker flag go out exactly as the caller set
            ' them on the header. This method does not change the failed count.
            arParams(2) = New SqlParameter("@qlty_approved_status", objHdrClass.qlty_approved_status)
            arParams(3) = New SqlParameter("@qlty_failed_count", objHdrClass.qlty_failed_count)
            arParams(4) = New SqlParameter("@sticker_Y_N", objHdrClass.sticker_Y_N)

            arParams(5) = New SqlParameter("@Status", iStatus)
            arParams(6) = New SqlParameter("@Status_New", iStatus_New)
            arParams(7) = New SqlParameter("@Department", sDepartment)
            arParams(8) = New SqlParameter("@loc_code", objHdrClass.loc_code)
            arParams(9) = New SqlParameter("@user_code", objHdrClass.user_code)

            ' Same CBool mapping as the other updates: zero affected rows gives False, any other
            ' count gives True.
            Return CBool(SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Update_SO_Estimate_Quality", arParams))
        Catch ex As Exception
            Dim objException As New fccException
            Dim strProcName As String
            strProcName = "UpdateSOEstimateData_Quality"
            objException.GetErrorMessage(ex, strProcName)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Passes an order number and a stock code to spr_InsertNotAvailableParts. It returns the raw
    ''' count from ExecuteNonQuery rather than a Boolean, so a caller can tell 0, 1 and -1 apart.
    ''' </summary>
    Public Function InsertNotAvailableParts_Quality(ByVal ord_no As String, ByVal stk_code As String) As Integer

        ' Two slots, indexes 0 and 1, both plain strings taken straight from the arguments.
        Dim arParams(1) As SqlParameter

        Try
            arParams(0) = New SqlParameter("@ord_no", ord_no)
            arParams(1) = New SqlParameter("@stk_code", stk_code)

            Return SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_InsertNotAvailableParts", arParams)
        Catch ex As Exception
            Dim objException As New fccException
            Dim strProcName As String
            strProcName = "InsertNotAvailableParts_Quality"
            objException.GetErrorMessage(ex, strProcName)
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Returns whatever ExecuteScalar yields for spr_checkStkCode: the first column of the first
    ''' row, Nothing when no row comes back, or DBNull.Value when that column is NULL. Callers need
    ''' to test for both before converting the result.
    ''' </summary>
    Public Function CheckSpareStockAvailability_Quality(ByVal stk_code0 As String) As Object

        Dim arParams(0) As SqlParameter


        Try
            arParams(0) = New SqlParameter("@stk_code0", stk_code0)


            ' The square brackets are SQL Server identifier delimiters around the procedure name.
            ' The single parameter is bound by the name @stk_code0.
            Return SqlHelper.ExecuteScalar(ConfigurationSettings.AppSettings(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "[spr_checkStkCode]", arParams)
        Catch ex As Exception
            Dim objException As New fccException
            Dim strProcName As String
            strProcName = "CheckSpareStockAvailability_Quality"
            objException.GetErrorMessage(ex, strProcName)
            Throw ex
        End Try
    End Function

    '---For Callcenter

    ' for Level2 
    ' No More status changes for Initiate
    Public Function UpdateSOEstimateData_CallCenter(ByVal objHdrClass As clsSerOrdEstimateHdr, ByVal sDeliveryFrom As String) As Boolean

        ' Six slots, indexes 0 to 5, with no status or department values, unlike the five-argument
        ' overload below.
        Dim arParams(5) As SqlParameter
        Try

            arParams(0) = New SqlParameter("@ord_no", objHdrClass.ord_no)
            arParams(1) = New SqlParameter("@callcenter_rmk", objHdrClass.callcenter_rmk)
            arParams(2) = New SqlParameter("@custm_approved", objHdrClass.custm_approved)
            arParams(3) = New SqlParameter("@delivery_From", sDeliveryFrom)
            arParams(4) = New SqlParameter("@loc_code", objHdrClass.loc_code)
            arParams(5) = New SqlParameter("@user_code", objHdrClass.user_code)


            ' This overload calls spr_Update_SO_Estimate_CallCenter2 and logs under
            ' UpdateSOEstimateData_CallCenter2, while the overload with status arguments uses the
            ' name without the 2. VB chooses between them by argument count: a call with two
            ' arguments reaches this one, and a call with five reaches the other.
            Return CBool(SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Update_SO_Estimate_CallCenter2", arParams))
        Catch ex As Exception
            Dim objException As New fccException
            Dim strProcName As String
            strProcName = "UpdateSOEstimateData_CallCenter2"
            objException.GetErrorMessage(ex, strProcName)
            Throw ex
        End Try
    End Function


    ' to call from multiple pages
    Public Function UpdateSOEstimateData_CallCenter(ByVal objHdrClass As clsSerOrdEstimateHdr, ByVal iStatus As Integer, ByVal iStatus_New As Integer, ByVal sDepartment As String, ByVal sDeliveryFrom As String) As Boolean

        ' Nine slots, indexes 0 to 8. They hold the same header fields and delivery source as the
        ' two-argument overload, plus the status pair and department.
        Dim arParams(8) As SqlParameter
        Try

            arParams(0) = New SqlParameter("@ord_no", objHdrClass.ord_no)
            arParams(1) = New SqlParameter("@callcenter_rmk", objHdrClass.callcenter_rmk)
            arParams(2) = New SqlParameter("@custm_approved", objHdrClass.custm_approved)
            arParams(3) = New SqlParameter("@delivery_From", sDeliveryFrom)
            ' Putting the status values at indexes 4 to 6 moves @loc_code and @user_code to 7 and
            ' 8. Names still decide which procedure parameter each value binds to.
            arParams(4) = New SqlParameter("@Status", iStatus)
            arParams(5) = New SqlParameter("@Status_New", iStatus_New)
            arParams(6) = New SqlParameter("@Department", sDepartment)
            arParams(7) = New SqlParameter("@loc_code", objHdrClass.loc_code)
            arParams(8) = New SqlParameter("@user_code", objHdrClass.user_code)

            ' Same session-based connection lookup and CBool mapping as the other update methods,
            ' against spr_Update_SO_Estimate_CallCenter.
            Return CBool(SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Update_SO_Estimate_CallCenter", arParams))
        Catch ex As Exception
            Dim objException As New fccException
            Dim strProcName As String
            strProcName = "UpdateSOEstimateData_CallCenter"
            objException.GetErrorMessage(ex, strProcName)
            Throw ex
        End Try
    End Function

End Class
