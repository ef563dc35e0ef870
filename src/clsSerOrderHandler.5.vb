' Writes service-order estimate data and repair-part rows to SQL Server through a SqlHelper class.
' Four estimate methods each take one header object and one detail object, copy their fields plus
' status, department and remark arguments into a fixed, position-indexed SqlParameter array, and
' run a stored procedure. The three Level2 methods are identical apart from the procedure they
' call. The two repair-part methods run inline parameterised SQL against tbl_ser_repair_parts,
' inserting up to five rows or deleting every row of an order. Every call builds its connection
' string by using the session value "DBConnection" as an appSettings key, so it needs a live web
' request with that session entry set.
Imports System.Data.SqlClient
Imports System.Web


Partial Public Class clsSerOrderHandler

    Public Function RecInsertSOEstimateData(ByVal objHdrClass As clsSerOrdEstimateHdr, ByVal ObjDetailClass As clsSerOrdEstimateDet, ByVal sStatus As Integer, ByVal sStatus_New As Integer, ByVal sDepartment As String, ByVal sIMETCode As String, ByVal sWorkshopRem As String, Optional ByVal sVoidWarranty As String = "", Optional ByVal sMobileSlno As String = "") As Boolean

        ' VB array bounds are inclusive, so (40) gives 41 slots, indexes 0 to 40, and each one is
        ' filled below. Adding a parameter means raising this bound as well as adding the
        ' assignment.
        Dim sqlParam(40) As SqlParameter

        Try

            ' Indexes 0 to 19 carry header fields. Unlike the Level2 methods, this list has no
            ' @qlty_approved_status, so every index after 9 is one lower than in those methods.
            sqlParam(0) = New SqlParameter("@ord_no", objHdrClass.ord_no)
            sqlParam(1) = New SqlParameter("@sw_ver_old", objHdrClass.sw_ver_old)
            sqlParam(2) = New SqlParameter("@sw_ver_new", objHdrClass.sw_ver_new)
            sqlParam(3) = New SqlParameter("@ser_code", objHdrClass.ser_code)
            sqlParam(4) = New SqlParameter("@ser_level", objHdrClass.ser_level)
            ' The header's spare_disc value is sent under the procedure parameter name
            ' @maintenance_disc, so renaming either side must keep this pairing.
            sqlParam(5) = New SqlParameter("@maintenance_disc", objHdrClass.spare_disc)
            sqlParam(6) = New SqlParameter("@wksp_charge", objHdrClass.wksp_charge)
            sqlParam(7) = New SqlParameter("@labour_charge", objHdrClass.labour_charge)
            sqlParam(8) = New SqlParameter("@total_spares_charge", objHdrClass.total_spares_charge)
            sqlParam(9) = New SqlParameter("@custm_approved", objHdrClass.custm_approved)
            sqlParam(10) = New SqlParameter("@qlty_failed_count", objHdrClass.qlty_failed_count)
            sqlParam(11) = New SqlParameter("@ime_status", objHdrClass.ime_status)
            sqlParam(12) = New SqlParameter("@tech_rmk", objHdrClass.tech_rmk)
            sqlParam(13) = New SqlParameter("@tech_ime_rmk", objHdrClass.tech_ime_rmk)
            sqlParam(14) = New SqlParameter("@supervisor_rmk", objHdrClass.supervisor_rmk)
            sqlParam(15) = New SqlParameter("@callcenter_rmk", objHdrClass.callcenter_rmk)
            sqlParam(16) = New SqlParameter("@qlty_rmk", objHdrClass.qlty_rmk)
            sqlParam(17) = New SqlParameter("@sticker_Y_N", objHdrClass.sticker_Y_N)
            sqlParam(18) = New SqlParameter("@loc_code", objHdrClass.loc_code)
            sqlParam(19) = New SqlParameter("@user_code", objHdrClass.user_code)

            ' Indexes 20 to 33 carry the detail line's fields, including its line_no, which the
            ' procedure receives alongside the header's ord_no.
            sqlParam(20) = New SqlParameter("@line_no", ObjDetailClass.line_no)
            sqlParam(21) = New SqlParameter("@sympt_code", ObjDetailClass.sympt_code)
            sqlParam(22) = New SqlParameter("@fault_code", ObjDetailClass.fault_code)
            sqlParam(23) = New SqlParameter("@part_code", ObjDetailClass.part_code)
            sqlParam(24) = New SqlParameter("@key_repair", ObjDetailClass.key_repair)
            sqlParam(25) = New SqlParameter("@qty_estimate", ObjDetailClass.qty_estimate)
            sqlParam(26) = New SqlParameter("@qty_received", ObjDetailClass.qty_received)
            sqlParam(27) = New SqlParameter("@spares_charge", ObjDetailClass.spares_charge)
            sqlParam(28) = New SqlParameter("@CCT", ObjDetailClass.CCT)
            sqlParam(29) = New SqlParameter("@repair_module", ObjDetailClass.repair_module)
            sqlParam(30) = New SqlParameter("@chargeable", ObjDetailClass.chargeable)
            sqlParam(31) = New SqlParameter("@show_in_bill", ObjDetailClass.show_in_bill)
            sqlParam(32) = New SqlParameter("@billing_type", ObjDetailClass.billing_type)
            sqlParam(33) = New SqlParameter("@model_code", ObjDetailClass.model_code)

            ' Both the current and the new status are passed as integers taken straight from the
            ' arguments, without any check in this method.
            sqlParam(34) = New SqlParameter("@Status", sStatus)
            sqlParam(35) = New SqlParameter("@Status_New", sStatus_New)

            ' The workshop remark goes out as @WorkshopRem here, while the Level2 procedures
            ' receive it as @wksp_rmk.
            sqlParam(36) = New SqlParameter("@Department", sDepartment)
            sqlParam(37) = New SqlParameter("@IMETCode", sIMETCode)
            sqlParam(38) = New SqlParameter("@WorkshopRem", sWorkshopRem)

            sqlParam(39) = New SqlParameter("@void_wty", sVoidWarranty)
            sqlParam(40) = New SqlParameter("@mobile_slno", sMobileSlno)

            ' CBool turns the affected-row count into the result: 0 gives False and any other
            ' value, including -1, gives True. If the session has no "DBConnection" entry,
            ' ToString throws before any database work starts.
            Return CBool(SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_Rec_Insert_SO_Estimate", sqlParam))

        Catch ex As Exception
            ' Any failure is passed to fccException.GetErrorMessage together with a procedure
            ' label and then rethrown, so callers see the exception rather than a False result.
            Dim objErr As New fccException
            Dim strProcName As String

            ' The label handed to the error handler is "InsertData", not this method's name, so
            ' logged errors from here carry that text.
            strProcName = "InsertData"

            objErr.GetErrorMessage(ex, strProcName)
            Throw ex
        End Try
    End Function

    Public Function InsertSOEstimateData_Level2(ByVal objHdrClass As clsSerOrdEstimateHdr, ByVal ObjDetailClass As clsSerOrdEstimateDet, ByVal sStatus As Integer, ByVal sStatus_New As Integer, ByVal sDepartment As String, ByVal sIMETCode As String, ByVal sWorkshopRem As String, ByVal sFCCSet As String, ByVal sVoidWty As String, ByVal sMobileSrNo As String) As Boolean
        ' Bound 42 gives 43 slots. The extra quality-status and FCC-set parameters shift later
        ' indexes by one or two compared with the 41-slot method.
        Dim sqlParam(42) As SqlParameter

        Try
            sqlParam(0) = New SqlParameter("@ord_no", objHdrClass.ord_no)
            sqlParam(1) = New SqlParameter("@sw_ver_old", objHdrClass.sw_ver_old)
            sqlParam(2) = New SqlParameter("@sw_ver_new", objHdrClass.sw_ver_new)
            sqlParam(3) = New SqlParameter("@ser_code", objHdrClass.ser_code)
            sqlParam(4) = New SqlParameter("@ser_level", objHdrClass.ser_level)
            sqlParam(5) = New SqlParameter("@maintenance_disc", objHdrClass.spare_disc)
            sqlParam(6) = New SqlParameter("@wksp_charge", objHdrClass.wksp_charge)
            sqlParam(7) = New SqlParameter("@labour_charge", objHdrClass.labour_charge)
            sqlParam(8) = New SqlParameter("@total_spares_charge", objHdrClass.total_spares_charge)
            sqlParam(9) = New SqlParameter("@custm_approved", objHdrClass.custm_approved)
            ' Inserted at index 10, this pushes @qlty_failed_count and every later header and
            ' detail parameter one place higher than in RecInsertSOEstimateData.
            sqlParam(10) = New SqlParameter("@qlty_approved_status", objHdrClass.qlty_approved_status)
            sqlParam(11) = New SqlParameter("@qlty_failed_count", objHdrClass.qlty_failed_count)
            sqlParam(12) = New SqlParameter("@ime_status", objHdrClass.ime_status)
            sqlParam(13) = New SqlParameter("@tech_rmk", objHdrClass.tech_rmk)
            sqlParam(14) = New SqlParameter("@tech_ime_rmk", objHdrClass.tech_ime_rmk)
            sqlParam(15) = New SqlParameter("@supervisor_rmk", objHdrClass.supervisor_rmk)
            sqlParam(16) = New SqlParameter("@callcenter_rmk", objHdrClass.callcenter_rmk)
            sqlParam(17) = New SqlParameter("@qlty_rmk", objHdrClass.qlty_rmk)
            sqlParam(18) = New SqlParameter("@sticker_Y_N", objHdrClass.sticker_Y_N)
            sqlParam(19) = New SqlParameter("@loc_code", objHdrClass.loc_code)
            sqlParam(20) = New SqlParameter("@user_code", objHdrClass.user_code)

            sqlParam(21) = New SqlParameter("@line_no", ObjDetailClass.line_no)
            sqlParam(22) = New SqlParameter("@sympt_code", ObjDetailClass.sympt_code)
            sqlParam(23) = New SqlParameter("@fault_code", ObjDetailClass.fault_code)
            sqlParam(24) = New SqlParameter("@part_code", ObjDetailClass.part_code)
            sqlParam(25) = New SqlParameter("@key_repair", ObjDetailClass.key_repair)
            sqlParam(26) = New SqlParameter("@qty_estimate", ObjDetailClass.qty_estimate)
            sqlParam(27) = New SqlParameter("@qty_received", ObjDetailClass.qty_received)
            sqlParam(28) = New SqlParameter("@spares_charge", ObjDetailClass.spares_charge)
            sqlParam(29) = New SqlParameter("@CCT", ObjDetailClass.CCT)
            sqlParam(30) = New SqlParameter("@repair_module", ObjDetailClass.repair_module)
            sqlParam(31) = New SqlParameter("@chargeable", ObjDetailClass.chargeable)
            sqlParam(32) = New SqlParameter("@show_in_bill", ObjDetailClass.show_in_bill)
            sqlParam(33) = New SqlParameter("@billing_type", ObjDetailClass.billing_type)
            sqlParam(34) = New SqlParameter("@model_code", ObjDetailClass.model_code)

            sqlParam(35) = New SqlParameter("@Status", sStatus)
            sqlParam(36) = New SqlParameter("@Status_New", sStatus_New)

            sqlParam(37) = New SqlParameter("@Department", sDepartment)
            sqlParam(38) = New SqlParameter("@IMETCode", sIMETCode)
            ' The workshop remark is named @wksp_rmk for the Level2 procedures. Copying parameter
            ' lists between the two families must keep this name difference.
            sqlParam(39) = New SqlParameter("@wksp_rmk", sWorkshopRem)
            ' The FCC-set value is passed as a string with no default, so callers must always
            ' supply it.
            sqlParam(40) = New SqlParameter("@fcc_set", sFCCSet)

            sqlParam(41) = New SqlParameter("@void_wty", sVoidWty)

            sqlParam(42) = New SqlParameter("@mobile_slno", sMobileSrNo)

            ' The result follows the same rule as the other estimate methods: a row count of 0
            ' returns False and any other count returns True.
            Return CBool(SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_Insert_SO_Estimate_Level2", sqlParam))

        Catch ex As Exception
            Dim objErr As New fccException
            Dim strProcName As String

            ' The same label is used by all three Level2 methods, so a logged error does not show
            ' which procedure failed.
            strProcName = "InsertSOEstimateData_Level2"

            objErr.GetErrorMessage(ex, strProcName)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Parameter list and mapping are identical to InsertSOEstimateData_Level2. Only the procedure
    ''' name differs, so a change to one parameter list usually has to be repeated in all three
    ''' Level2 methods.
    ''' </summary>
    Public Function RecInsertSOEstimateData_Level2(ByVal objHdrClass As clsSerOrdEstimateHdr, ByVal ObjDetailClass As clsSerOrdEstimateDet, ByVal sStatus As Integer, ByVal sStatus_New As Integer, ByVal sDepartment As String, ByVal sIMETCode As String, ByVal sWorkshopRem As String, ByVal sFCCSet As String, ByVal sVoidWty As String, ByVal sMobileSrNo As String) As Boolean
        Dim sqlParam(42) As SqlParameter

        Try
            sqlParam(0) = New SqlParameter("@ord_no", objHdrClass.ord_no)
            sqlParam(1) = New SqlParameter("@sw_ver_old", objHdrClass.sw_ver_old)
            sqlParam(2) = New SqlParameter("@sw_ver_new", objHdrClass.sw_ver_new)
            sqlParam(3) = New SqlParameter("@ser_code", objHdrClass.ser_code)
            sqlParam(4) = New SqlParameter("@ser_level", objHdrClass.ser_level)
            sqlParam(5) = New SqlParameter("@maintenance_disc", objHdrClass.spare_disc)
            sqlParam(6) = New SqlParameter("@wksp_charge", objHdrClass.wksp_charge)
            sqlParam(7) = New SqlParameter("@labour_charge", objHdrClass.labour_charge)
            sqlParam(8) = New SqlParameter("@total_spares_charge", objHdrClass.total_spares_charge)
            sqlParam(9) = New SqlParameter("@custm_approved", objHdrClass.custm_approved)
            sqlParam(10) = New SqlParameter("@qlty_approved_status", objHdrClass.qlty_approved_status)
            sqlParam(11) = New SqlParameter("@qlty_failed_count", objHdrClass.qlty_failed_count)
            sqlParam(12) = New SqlParameter("@ime_status", objHdrClass.ime_status)
            sqlParam(13) = New SqlParameter("@tech_rmk", objHdrClass.tech_rmk)
            sqlParam(14) = New SqlParameter("@tech_ime_rmk", objHdrClass.tech_ime_rmk)
            sqlParam(15) = New SqlParameter("@supervisor_rmk", objHdrClass.supervisor_rmk)
            sqlParam(16) = New SqlParameter("@callcenter_rmk", objHdrClass.callcenter_rmk)
            sqlParam(17) = New SqlParameter("@qlty_rmk", objHdrClass.qlty_rmk)
            sqlParam(18) = New SqlParameter("@sticker_Y_N", objHdrClass.sticker_Y_N)
            sqlParam(19) = New SqlParameter("@loc_code", objHdrClass.loc_code)
            sqlParam(20) = New SqlParameter("@user_code", objHdrClass.user_code)

            sqlParam(21) = New SqlParameter("@line_no", ObjDetailClass.line_no)
            sqlParam(22) = New SqlParameter("@sympt_code", ObjDetailClass.sympt_code)
            sqlParam(23) = New SqlParameter("@fault_code", ObjDetailClass.fault_code)
            sqlParam(24) = New SqlParameter("@part_code", ObjDetailClass.part_code)
            sqlParam(25) = New SqlParameter("@key_repair", ObjDetailClass.key_repair)
            sqlParam(26) = New SqlParameter("@qty_estimate", ObjDetailClass.qty_estimate)
            sqlParam(27) = New SqlParameter("@qty_received", ObjDetailClass.qty_received)
            sqlParam(28) = New SqlParameter("@spares_charge", ObjDetailClass.spares_charge)
            sqlParam(29) = New SqlParameter("@CCT", ObjDetailClass.CCT)
            sqlParam(30) = New SqlParameter("@repair_module", ObjDetailClass.repair_module)
            sqlParam(31) = New SqlParameter("@chargeable", ObjDetailClass.chargeable)
            sqlParam(32) = New SqlParameter("@show_in_bill", ObjDetailClass.show_in_bill)
            sqlParam(33) = New SqlParameter("@billing_type", ObjDetailClass.billing_type)
            sqlParam(34) = New SqlParameter("@model_code", ObjDetailClass.model_code)

            sqlParam(35) = New SqlParameter("@Status", sStatus)
            sqlParam(36) = New SqlParameter("@Status_New", sStatus_New)

            sqlParam(37) = New SqlParameter("@Department", sDepartment)
            sqlParam(38) = New SqlParameter("@IMETCode", sIMETCode)
            sqlParam(39) = New SqlParameter("@wksp_rmk", sWorkshopRem)
            sqlParam(40) = New SqlParameter("@fcc_set", sFCCSet)

            sqlParam(41) = New SqlParameter("@void_wty", sVoidWty)

            sqlParam(42) = New SqlParameter("@mobile_slno", sMobileSrNo)

            ' Runs spr_Rec_Insert_SO_Estimate_Level2 with the same 43 parameters.
            Return CBool(SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_Rec_Insert_SO_Estimate_Level2", sqlParam))

        Catch ex As Exception
            Dim objErr As New fccException
            Dim strProcName As String

            ' The label matches the non-Rec method, so errors logged from here read as
            ' InsertSOEstimateData_Level2.
            strProcName = "InsertSOEstimateData_Level2"

            objErr.GetErrorMessage(ex, strProcName)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' A third copy of the Level2 mapping, differing only in calling the procedure whose name ends
    ''' in an underscore.
    ''' </summary>
    Public Function InsertSOEstimateData_Level2_(ByVal objHdrClass As clsSerOrdEstimateHdr, ByVal ObjDetailClass As clsSerOrdEstimateDet, ByVal sStatus As Integer, ByVal sStatus_New As Integer, ByVal sDepartment As String, ByVal sIMETCode As String, ByVal sWorkshopRem As String, ByVal sFCCSet As String, ByVal sVoidWty As String, ByVal sMobileSrNo As String) As Boolean
        Dim sqlParam(42) As SqlParameter

        Try
            sqlParam(0) = New SqlParameter("@ord_no", objHdrClass.ord_no)
            sqlParam(1) = New SqlParameter("@sw_ver_old", objHdrClass.sw_ver_old)
            sqlParam(2) = New SqlParameter("@sw_ver_new", objHdrClass.sw_ver_new)
            sqlParam(3) = New SqlParameter("@ser_code", objHdrClass.ser_code)
            sqlParam(4) = New SqlParameter("@ser_level", objHdrClass.ser_level)
            sqlParam(5) = New SqlParameter("@maintenance_disc", objHdrClass.spare_disc)
            sqlParam(6) = New SqlParameter("@wksp_charge", objHdrClass.wksp_charge)
            sqlParam(7) = New SqlParameter("@labour_charge", objHdrClass.labour_charge)
            sqlParam(8) = New SqlParameter("@total_spares_charge", objHdrClass.total_spares_charge)
            sqlParam(9) = New SqlParameter("@custm_approved", objHdrClass.custm_approved)
            sqlParam(10) = New SqlParameter("@qlty_approved_status", objHdrClass.qlty_approved_status)
            sqlParam(11) = New SqlParameter("@qlty_failed_count", objHdrClass.qlty_failed_count)
            sqlParam(12) = New SqlParameter("@ime_status", objHdrClass.ime_status)
            sqlParam(13) = New SqlParameter("@tech_rmk", objHdrClass.tech_rmk)
            sqlParam(14) = New SqlParameter("@tech_ime_rmk", objHdrClass.tech_ime_rmk)
            sqlParam(15) = New SqlParameter("@supervisor_rmk", objHdrClass.supervisor_rmk)
            sqlParam(16) = New SqlParameter("@callcenter_rmk", objHdrClass.callcenter_rmk)
            sqlParam(17) = New SqlParameter("@qlty_rmk", objHdrClass.qlty_rmk)
            sqlParam(18) = New SqlParameter("@sticker_Y_N", objHdrClass.sticker_Y_N)
            sqlParam(19) = New SqlParameter("@loc_code", objHdrClass.loc_code)
            sqlParam(20) = New SqlParameter("@user_code", objHdrClass.user_code)

            sqlParam(21) = New SqlParameter("@line_no", ObjDetailClass.line_no)
            sqlParam(22) = New SqlParameter("@sympt_code", ObjDetailClass.sympt_code)
            sqlParam(23) = New SqlParameter("@fault_code", ObjDetailClass.fault_code)
            sqlParam(24) = New SqlParameter("@part_code", ObjDetailClass.part_code)
            sqlParam(25) = New SqlParameter("@key_repair", ObjDetailClass.key_repair)
            sqlParam(26) = New SqlParameter("@qty_estimate", ObjDetailClass.qty_estimate)
            sqlParam(27) = New SqlParameter("@qty_received", ObjDetailClass.qty_received)
            sqlParam(28) = New SqlParameter("@spares_charge", ObjDetailClass.spares_charge)
            sqlParam(29) = New SqlParameter("@CCT", ObjDetailClass.CCT)
            sqlParam(30) = New SqlParameter("@repair_module", ObjDetailClass.repair_module)
            sqlParam(31) = New SqlParameter("@chargeable", ObjDetailClass.chargeable)
            sqlParam(32) = New SqlParameter("@show_in_bill", ObjDetailClass.show_in_bill)
            sqlParam(33) = New SqlParameter("@billing_type", ObjDetailClass.billing_type)
            sqlParam(34) = New SqlParameter("@model_code", ObjDetailClass.model_code)

            sqlParam(35) = New SqlParameter("@Status", sStatus)
            sqlParam(36) = New SqlParameter("@Status_New", sStatus_New)

            sqlParam(37) = New SqlParameter("@Department", sDepartment)
            sqlParam(38) = New SqlParameter("@IMETCode", sIMETCode)
            sqlParam(39) = New SqlParameter("@wksp_rmk", sWorkshopRem)
            sqlParam(40) = New SqlParameter("@fcc_set", sFCCSet)

            sqlParam(41) = New SqlParameter("@void_wty", sVoidWty)

            sqlParam(42) = New SqlParameter("@mobile_slno", sMobileSrNo)

            ' The trailing underscore in the procedure name is the only thing that separates this
            ' call from the one in InsertSOEstimateData_Level2.
            Return CBool(SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_Insert_SO_Estimate_Level2_", sqlParam))

        Catch ex As Exception
            Dim objErr As New fccException
            Dim strProcName As String

            ' This label is shared with the other two Level2 methods.
            strProcName = "InsertSOEstimateData_Level2"

            objErr.GetErrorMessage(ex, strProcName)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Inserts up to five repair-part rows for an order, one per slot of RepairParts. The function
    ''' has no return type or Return statement, so it returns Nothing, and callers learn of failure
    ''' only through a thrown exception.
    ''' </summary>
    Public Function InsertRepairStocks(ByVal ord_no As String, ByVal RepairParts() As String, ByVal loc_code As String)
        Dim Repairpart As String
        Dim RepairPartsArray() As String
        Dim Sql As String
        Dim sympt_code As String, fault_code As String, key_repair As String
        Dim part_code As String, cct As String, repair_module As String
        Dim i As Integer

        Try
            Sql = ""
            ' The loop bound is fixed at five slots, so RepairParts must hold at least five
            ' elements, or index 4 throws. Elements past index 4 are ignored.
            For i = 0 To 4
                Repairpart = RepairParts(i)
                ' Each slot is a comma-separated record whose fields are symptom, fault, key
                ' repair, part, CCT and repair module, in that order. A Nothing slot makes Split
                ' throw. An empty slot splits to a single empty field and is skipped by the test
                ' below.
                RepairPartsArray = Repairpart.Split(",")
                ' Only the first field decides whether a row is written. A slot such as
                ' ",F1,Y,P100,C1,M1" is skipped even though its other fields are filled, while a
                ' non-empty first field with fewer than six fields throws when index 5 is read.
                If RepairPartsArray(0) <> "" Then
                    ' qty is always stored as the literal 0. Nothing here reads a quantity from
                    ' the slot string.
                    Sql = " Insert Into tbl_ser_repair_parts (line_no , ord_no , sympt_code , fault_code , key_repair , part_code , CCT , repair_module , loc_code,qty) "
                    Sql = Sql + " Values (@line_no,@ord_no,@sympt_code,@fault_code,@key_repair,@part_code,@CCT,@repair_module,@loc_code,0)"

                    ' line_no is the slot position plus one, not a running count, so filled slots
                    ' 0 and 2 produce rows with line_no 1 and 3. Each row is a separate
                    ' ExecuteNonQuery with no transaction, so a failure on a later slot leaves
                    ' earlier rows in place. A Nothing ord_no or loc_code is stored as an empty
                    ' string.
                    Call SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, Sql, _
                        New SqlParameter("@line_no", i + 1), _
                        New SqlParameter("@ord_no", If(ord_no, "")), _
                        New SqlParameter("@sympt_code", RepairPartsArray(0)), _
                        New SqlParameter("@fault_code", RepairPartsArray(1)), _
                        New SqlParameter("@key_repair", RepairPartsArray(2)), _
                        New SqlParameter("@part_code", RepairPartsArray(3)), _
                        New SqlParameter("@CCT", RepairPartsArray(4)), _
                        New SqlParameter("@repair_module", RepairPartsArray(5)), _
                        New SqlParameter("@loc_code", If(loc_code, "")))

                End If
            Next
        Catch ex As Exception
            ' Exceptions from splitting, indexing or the insert go to the caller unchanged. No
            ' error-logging call is made here, unlike in the estimate methods.
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Removes every tbl_ser_repair_parts row for the given order. InsertRepairStocks does not
    ''' check for existing rows, so calling this first for the same order keeps line numbers 1 to 5
    ''' from being stored twice. Like the insert method, it returns Nothing.
    ''' </summary>
    Public Function DeleteRepairStocks(ByVal ord_no As String)

        Dim Sql As String

        Try

            Sql = ""
            Sql = Sql + "Delete from tbl_ser_repair_parts "
            Sql = Sql + "where ord_no = @ord_no "


            ' A Nothing order number is replaced with an empty string, so the delete then targets
            ' rows whose ord_no is empty rather than matching nothing.
            Call SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, Sql, New SqlParameter("@ord_no", If(ord_no, "")))


        Catch ex As Exception
            ' Errors are passed straight to the caller without being logged.
            Throw ex
        End Try

    End Function
    
End Class
