' Records a closed service order by passing the fields of a clsCSO object to the stored procedure
' spr_Insert_tbl_ser_order_closed. It then copies the procedure's output order number, invoice
' number and error text back onto that same object. The connection string is looked up in
' appSettings under the key held in the session entry DBConnection, so the call needs a live HTTP
' context with that session value set. Errors are handed to fccException.GetErrorMessage with a
' location note and then rethrown to the caller.
Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data
Public Class clsCSOHandler
#Region " Insert Method "
    ''' <summary>
    ''' objDClass is ByRef and also carries the results: callers read strordno, strinvno and
    ''' error_msg from it after the call.
    ''' </summary>
    Public Function InsertData(ByRef objDClass As clsCSO) As Boolean
        Try
            ' An upper bound of 40 gives 41 slots, indices 0 to 40, and every slot is filled
            ' below, so adding a procedure parameter means raising this bound as well.
            Dim prmJobtype(40) As SqlParameter
            prmJobtype(0) = New SqlParameter("@custm_name", objDClass.custm_name)
            prmJobtype(1) = New SqlParameter("@custm_phone", objDClass.custm_phone)
            prmJobtype(2) = New SqlParameter("@mobile_slno", objDClass.mobile_slno)
            prmJobtype(3) = New SqlParameter("@model_code", objDClass.model_code)
            prmJobtype(4) = New SqlParameter("@fcc_set", objDClass.fcc_set)
            prmJobtype(5) = New SqlParameter("@void_wty", objDClass.void_wty)
            prmJobtype(6) = New SqlParameter("@line_no", objDClass.line_no)
            prmJobtype(7) = New SqlParameter("@strSymptomCode", objDClass.strSymptomCode)
            prmJobtype(8) = New SqlParameter("@strFaultcode", objDClass.strFaultcode)
            prmJobtype(9) = New SqlParameter("@strPartcode", objDClass.strPartcode)
            prmJobtype(10) = New SqlParameter("@strKey_repair", objDClass.strKey_repair)
            prmJobtype(11) = New SqlParameter("@strQty", objDClass.strQty)
            prmJobtype(12) = New SqlParameter("@spares_charge", objDClass.spares_charge)
            prmJobtype(13) = New SqlParameter("@CCT", objDClass.CCT)
            prmJobtype(14) = New SqlParameter("@repair_module", objDClass.repair_module)
            prmJobtype(15) = New SqlParameter("@chargeable", objDClass.chargeable)
            prmJobtype(16) = New SqlParameter("@show_in_bill", objDClass.show_in_bill)
            prmJobtype(17) = New SqlParameter("@sw_ver_old", objDClass.sw_ver_old)
            prmJobtype(18) = New SqlParameter("@sw_ver_new", objDClass.sw_ver_new)
            prmJobtype(19) = New SqlParameter("@ser_code", objDClass.ser_code)
            ' Slots 29 to 31 are output parameters with fixed sizes of 10, 10 and 100 characters.
            ' They are read back by index after execution, so moving them within the array breaks
            ' the copy-back below.
            prmJobtype(20) = New SqlParameter("@ser_level", objDClass.ser_level)
            prmJobtype(21) = New SqlParameter("@loc_code", objDClass.loc_code)
            prmJobtype(22) = New SqlParameter("@wksp_code", objDClass.wksp_code)
            prmJobtype(23) = New SqlParameter("@shwLocCode", objDClass.shwLocCode)
            prmJobtype(24) = New SqlParameter("@create_date", objDClass.create_date)
            prmJobtype(25) = New SqlParameter("@created_by", objDClass.created_by)
            prmJobtype(26) = New SqlParameter("@deliv_date", objDClass.deliv_date)
            prmJobtype(27) = New SqlParameter("@user_code", objDClass.user_code)
            prmJobtype(28) = New SqlParameter("@tech_code", objDClass.tech_code)
            prmJobtype(29) = New SqlParameter("@strordno", SqlDbType.VarChar, 10)
            prmJobtype(29).Direction = ParameterDirection.Output
            prmJobtype(30) = New SqlParameter("@strinvno", SqlDbType.VarChar, 10)
            prmJobtype(30).Direction = ParameterDirection.Output
            prmJobtype(31) = New SqlParameter("@error", SqlDbType.VarChar, 100)
            prmJobtype(31).Direction = ParameterDirection.Output
            ' Here the parameter names differ from the property names (work_order_id from
            ' worker_order_id, qulaity_app_sts from quality_approved_sts). The quoted names must
            ' match the procedure, and the properties must match clsCSO.
            prmJobtype(32) = New SqlParameter("@work_order_id", objDClass.worker_order_id)
            prmJobtype(33) = New SqlParameter("@labor_cost", objDClass.labor_cost)
            prmJobtype(34) = New SqlParameter("@spares_total_cost", objDClass.spares_total_cost)
            prmJobtype(35) = New SqlParameter("@mobile_psn", objDClass.mobile_psn)
            prmJobtype(36) = New SqlParameter("@billing_type", objDClass.billing_type)
            prmJobtype(37) = New SqlParameter("@rpt_problem", objDClass.rpt_problem)
            prmJobtype(38) = New SqlParameter("@qulaity_app_sts", objDClass.quality_approved_sts)
            prmJobtype(39) = New SqlParameter("@tech_rmks", objDClass.tech_rmks)
            prmJobtype(40) = New SqlParameter("@mobile_vfy", objDClass.mobile_vfy)


            ' Output parameter values are only filled in once ExecuteNonQuery has run, which is
            ' why the copy-back comes after this call.
            SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Insert_tbl_ser_order_closed", prmJobtype)

            ' An output the procedure leaves NULL comes back as DBNull, whose ToString is an empty
            ' string, so these fields become empty rather than Nothing.
            objDClass.strordno = prmJobtype(29).Value.ToString
            objDClass.strinvno = prmJobtype(30).Value.ToString
            objDClass.error_msg = prmJobtype(31).Value.ToString
        Catch exp As Exception
            Dim ex As New fccException
            ex.GetErrorMessage(exp, exp.Message + " in Insert Data() of clsCSOHandler ")
            Throw exp
        End Try
    End Function
#End Region

End Class
