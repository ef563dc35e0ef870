' Provides data access for service orders, covering estimate editing and the closing-stage
' workflow. Stored procedures update estimate headers, delete estimate lines and move orders
' between numeric status values. Text queries list the orders that driver and technician screens
' work on, filtered by location, driver, technician and status. Listing methods return a DataSet,
' and update methods turn the affected-row count into a Boolean. Three listings of chosen orders
' share BuildOrdNoInListParams to build parameterized IN lists, and every database method except
' GetMaxLineNo hands failures to fccException with its own label and then rethrows them.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Collections.Generic
Imports System.Configuration
Imports System.Web
Imports Encryption


Partial Public Class clsSerOrderHandler


#Region "Transaction Pages"

#Region "Service Estimate"

    ''' <summary>
    ''' Sends the estimate header's order number, IME remark, IME status, location and user to
    ''' spr_Update_SO_Estimate_IME, together with the two status arguments and the department. The
    ''' result is False only when the procedure reports zero affected rows; any other count,
    ''' including a negative one, yields True.
    ''' </summary>
    Public Function UpdateSOEstimateData_IME(ByVal objHdrClass As clsSerOrdEstimateHdr, ByVal iStatus As Integer, ByVal iStatus_New As Integer, ByVal sDepartment As String) As Boolean

        'Selected Row data to edit 
        Dim sParam(7) As SqlParameter

        Try
            sParam(0) = New SqlParameter("@ord_no", objHdrClass.ord_no)
            sParam(1) = New SqlParameter("@tech_ime_rmk", objHdrClass.tech_ime_rmk)
            sParam(2) = New SqlParameter("@ime_status", objHdrClass.ime_status)
            sParam(3) = New SqlParameter("@Status", iStatus)
            sParam(4) = New SqlParameter("@Status_New", iStatus_New)
            sParam(5) = New SqlParameter("@Department", sDepartment)
            sParam(6) = New SqlParameter("@loc_code", objHdrClass.loc_code)
            sParam(7) = New SqlParameter("@user_code", objHdrClass.user_code)

            ' The connection string is resolved in two steps. The session value DBConnection names
            ' an appSettings key, and that key's value is what SqlHelper receives. A call made
            ' outside a web request with session state has no HttpContext.Current, so it fails
            ' here and ends in the catch block.
            If SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Update_SO_Estimate_IME", sParam) = 0 Then
                Return False
            End If
            Return True
        Catch ex As Exception
            ' The exception goes to fccException.GetErrorMessage with a label naming this method
            ' and is then thrown again. Callers therefore still receive the failure rather than a
            ' False result.
            Dim ClsErr As New fccException
            Dim strProc As String = "UpdateSOEstimateData_IME"
            ClsErr.GetErrorMessage(ex, strProc)
            Throw ex
        End Try
    End Function

    Public Function UpdateStatus(ByVal objHdrClass As clsSerOrdEstimateHdr, ByVal iStatus As Integer, ByVal iStatus_New As Integer, ByVal sDepartment As String) As Boolean

        'Selected Row data to edit 
        Dim sParam(6) As SqlParameter

        Try
            sParam(0) = New SqlParameter("@ord_no", objHdrClass.ord_no)
            sParam(1) = New SqlParameter("@Status", iStatus)
            sParam(2) = New SqlParameter("@Status_New", iStatus_New)
            sParam(3) = New SqlParameter("@UserCode", objHdrClass.user_code)
            sParam(4) = New SqlParameter("@LocCode", objHdrClass.loc_code)
            sParam(5) = New SqlParameter("@Department", sDepartment)
            sParam(6) = New SqlParameter("@IMETCode", "")

            If SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Update_SO_Tech", sParam) = 0 Then
                Return False
            End If
            Return True
        Catch ex As Exception
            Dim ClsErr As New fccException
            Dim strProc As String = "UpdateStatus "
            ClsErr.GetErrorMessage(ex, strProc)
            Throw ex
        End Try
    End Function

    Public Function UpdateLogisticsStatus(ByVal objHdrClass As clsSerOrdEstimateHdr, ByVal iStatus As Integer, ByVal iStatus_New As Integer, ByVal sDepartment As String) As Boolean

        'Selected Row data to edit 
        Dim sParam(5) As SqlParameter

        Try
            sParam(0) = New SqlParameter("@ord_no", objHdrClass.ord_no)
            sParam(1) = New SqlParameter("@Status", iStatus)
            sParam(2) = New SqlParameter("@Status_New", iStatus_New)
            sParam(3) = New SqlParameter("@UserCode", objHdrClass.user_code)
            sParam(4) = New SqlParameter("@LocCode", objHdrClass.loc_code)
            sParam(5) = New SqlParameter("@Department", sDepartment)


            If SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Update_SO_Logistics", sParam) = 0 Then
                Return False
            End If
            Return True
        Catch ex As Exception
            Dim ClsErr As New fccException
            Dim strProc As String = "UpdateStatus "
            ClsErr.GetErrorMessage(ex, strProc)
            Throw ex
        End Try
    End Function

    Public Function DeleteSOEstimateData(ByVal sOrdNo As String, ByVal sLineNo As String, ByVal sUpd_by As String) As Boolean

        'Selected Row data to edit 
        Dim sParam(2) As SqlParameter

        Try
            sParam(0) = New SqlParameter("@ord_no", sOrdNo)
            ' The line number is passed as the text received; the procedure's parameter type
            ' governs how it is converted.
            sParam(1) = New SqlParameter("@line_no", sLineNo)
            sParam(2) = New SqlParameter("@upd_by", sUpd_by)

            If SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Delete_SO_Estimate", sParam) = 0 Then
                Return False
            End If
            Return True
        Catch ex As Exception
            Dim ClsErr As New fccException
            Dim strProc As String = "DeleteSOEstimateData"
            ClsErr.GetErrorMessage(ex, strProc)
            Throw ex
        End Try
    End Function

    Public Function GetMaxLineNo(ByVal sOrdNo As String) As Integer

        Dim sSQL As String
        Dim sParam(0) As SqlParameter

        sSQL = " SELECT ISNULL(MAX(line_no),0) FROM tbl_ser_ord_estimate_det "
        sSQL = sSQL & " WHERE ord_no=@ord_no "
        ' Nothing is replaced by an empty string so the parameter always carries a value. The text
        ' queries below repeat this pattern for their arguments.
        sParam(0) = New SqlParameter("@ord_no", If(sOrdNo, ""))

        ' There is no Try block here, so a database or session error reaches the caller directly
        ' without passing through fccException. CInt can convert the scalar directly because
        ' ISNULL guarantees it is not NULL.
        Return CInt(SqlHelper.ExecuteScalar(ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, sSQL, sParam))

    End Function

#End Region

#Region "Service Order Closing Tab"

    ''' <summary>
    ''' Lists orders at the given location that have status 1 and no forwarding driver, oldest
    ''' transaction date first. loc_name is looked up from the order's workshop code, not its own
    ''' location, and is NULL when no location row matches.
    ''' </summary>
    Public Function listDatatoallocDriverShowroom(ByVal loc_code As String) As DataSet

        Try
            Dim sSqlstr As String
            Dim sParam(0) As SqlParameter

            ' fwd_drv = '' matches only an empty string, so an order whose fwd_drv is NULL is not
            ' listed.
            sSqlstr = "SELECT tbl_ser_order.ord_no, tbl_ser_order.mobile_slno, tbl_ser_order.stk_code,tbl_ser_order.model_code, (select loc_name from tbl_mst_location where tbl_mst_location.loc_code=tbl_ser_order.wksp_code) as loc_name,tbl_ser_order.atchmt FROM tbl_ser_order WHERE (tbl_ser_order.loc_code = @loc_code) AND (tbl_ser_order.fwd_drv = '') and (tbl_ser_order.status=1)  order by tbl_ser_order.trn_dt"
            sParam(0) = New SqlParameter("@loc_code", If(loc_code, ""))
            Dim ds As DataSet
            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, sSqlstr, sParam)
            Return ds
        Catch ex As Exception
            Dim ClsErr As New fccException
            Dim strProc As String = "listDatatoallocDriverShowroom in clsSerOrderHandler"
            ' ErrorNumber is cleared before the message is built. Every catch block in this region
            ' follows the same pattern.
            ClsErr.ErrorNumber = ""
            ClsErr.GetErrorMessage(ex, strProc)
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Lists orders whose workshop matches loc_code, whose status is 19, and whose latest
    ''' allocation row names this technician without an accepted flag, oldest first.
    ''' </summary>
    Public Function listDatatoAcceptTechnician(ByVal loc_code As String, ByVal techcode As String) As DataSet

        Try
            Dim sSqlstr As String
            Dim sParam(1) As SqlParameter

            sSqlstr = "SELECT DISTINCT s.ord_no, s.mobile_slno, s.stk_code,s.model_code,s.trn_dt,s.rpt_problem,s.atchmt"
            sSqlstr += " FROM tbl_ser_order as s"
            sSqlstr += " inner join tbl_ser_order_alloc as sa on sa.ord_no=s.ord_no"
            sSqlstr += " WHERE (s.wksp_code = @loc_code)  and (s.status=19) and sa.tech_code=@tech_code "
            sSqlstr += " and sa.tech_accept <> 'Y'  and "
            ' The correlated MAX(alloc_count) keeps only each order's most recent allocation, so
            ' an order once given to this technician and later reallocated drops out. tech_accept
            ' <> 'Y' also excludes rows where tech_accept is NULL, since that comparison is never
            ' true for NULL. DISTINCT collapses repeats when several allocation rows share the top
            ' count.
            sSqlstr += " sa.alloc_count=( select max(alloc_count) from tbl_ser_order_alloc where ord_no=s.ord_no) order by s.trn_dt"
            sParam(0) = New SqlParameter("@loc_code", If(loc_code, ""))
            sParam(1) = New SqlParameter("@tech_code", If(techcode, ""))

            Dim ds As DataSet
            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, sSqlstr, sParam)
            Return ds
        Catch ex As Exception
            Dim ClsErr As New fccException
            Dim strProc As String = "listDatatoacceptTechnician in clsSerOrderHandler"
            ClsErr.ErrorNumber = ""
            ClsErr.GetErrorMessage(ex, strProc)
            Throw ex
        End Try
    End Function
    Public Function listDatatoAcceptTechnicianSO(ByVal loc_code As String, ByVal techcode As String, ByVal service_order As String) As DataSet

        Try
            Dim sSqlstr As String
            Dim sParam(2) As SqlParameter

            sSqlstr = "SELECT DISTINCT s.ord_no, s.mobile_slno, s.stk_code,s.model_code,s.trn_dt,s.rpt_problem,s.atchmt"
            sSqlstr += " FROM tbl_ser_order as s"
            sSqlstr += " inner join tbl_ser_order_alloc as sa on sa.ord_no=s.ord_no"
            sSqlstr += " WHERE (s.wksp_code = @loc_code)  and (s.status=19) and sa.tech_code=@tech_code "
            sSqlstr += " and sa.tech_accept <> 'Y'   and s.ord_no =@ord_no "
            sSqlstr += " and sa.alloc_count=( select max(alloc_count) from tbl_ser_order_alloc where ord_no=s.ord_no) order by s.trn_dt"
            sParam(0) = New SqlParameter("@loc_code", If(loc_code, ""))
            sParam(1) = New SqlParameter("@tech_code", If(techcode, ""))
            sParam(2) = New SqlParameter("@ord_no", If(service_order, ""))

            Dim ds As DataSet
            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, sSqlstr, sParam)
            Return ds
        Catch ex As Exception
            Dim ClsErr As New fccException
            Dim strProc As String = "listDatatoacceptTechnician in clsSerOrderHandler"
            ClsErr.ErrorNumber = ""
            ClsErr.GetErrorMessage(ex, strProc)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Lists workshop orders with status 2 that are forwarded to the given driver, oldest first.
    ''' The column sh holds the name of the order's own location.
    ''' </summary>
    Public Function listDatatoacceptDriverLogistics(ByVal loc_code As String, ByVal driver As String) As DataSet
        Try
            Dim sSqlstr As String
            Dim sParam(1) As SqlParameter

            sSqlstr = "SELECT so.ord_no,so.trn_dt,"
            sSqlstr = sSqlstr & " (select loc_name from tbl_mst_location as l where l.loc_code=so.loc_code) as sh ,"

            sSqlstr = sSqlstr + " so.mobile_slno, so.stk_code, so.model_code, so.atchmt"
            sSqlstr = sSqlstr + " FROM tbl_ser_order as so "
            sSqlstr = sSqlstr + " WHERE (so.wksp_code = @loc_code) AND (so.status = '2') and (so.fwd_drv = @drv_code) order by so.trn_dt"
            sParam(0) = New SqlParameter("@loc_code", If(loc_code, ""))
            sParam(1) = New SqlParameter("@drv_code", If(driver, ""))

            Dim ds As DataSet
            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, sSqlstr, sParam)
            Return ds
        Catch ex As Exception
            Dim ClsErr As New fccException
            Dim strProc As String = "listDatatoacceptDriverLogistics in clsSerOrderHandler"
            ClsErr.ErrorNumber = ""
            ClsErr.GetErrorMessage(ex, strProc)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Lists orders whose delivery location is the given one, with status 13 and the given return
    ''' driver, oldest first. The column sh holds the name of the order's own location.
    ''' </summary>
    Public Function listDatatoacceptDriverShowroom(ByVal loc_code As String, ByVal driver As String) As DataSet
        Try
            Dim sSqlstr As String
            Dim sParam(1) As SqlParameter

            sSqlstr = "SELECT so.ord_no,so.trn_dt, (select loc_name from tbl_mst_location as l where l.loc_code=so.loc_code) as sh ,"
            sSqlstr = sSqlstr + " so.mobile_slno, so.stk_code, so.model_code, so.atchmt"
            sSqlstr = sSqlstr + " FROM tbl_ser_order as so"

            sSqlstr = sSqlstr + " WHERE (so.loc_code_deliv = @loc_code) AND (so.status = 13) and (so.ret_drv = @drv_code) order by so.trn_dt"
            sParam(0) = New SqlParameter("@loc_code", If(loc_code, ""))
            sParam(1) = New SqlParameter("@drv_code", If(driver, ""))

            Dim ds As DataSet
            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, sSqlstr, sParam)
            Return ds
        Catch ex As Exception
            Dim ClsErr As New fccException
            Dim strProc As String = "listDatatoacceptDriverShowroom in clsSerOrderHandler"
            ClsErr.ErrorNumber = ""
            ClsErr.GetErrorMessage(ex, strProc)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Lists orders with status 14 bound for the given delivery location that have no box number
    ''' yet.
    ''' </summary>
    Public Function listDatatoChangeBoxNoDriverShowroom(ByVal loc_code As String, ByVal driver As String) As DataSet
        Try
            Dim sSqlstr As String
            Dim sParam(0) As SqlParameter

            sSqlstr = "SELECT so.ord_no,so.trn_dt, (select loc_name from tbl_mst_location as l where l.loc_code=so.loc_code) as sh ,"
            sSqlstr = sSqlstr + " so.mobile_slno, so.stk_code, so.model_code, so.atchmt"
            sSqlstr = sSqlstr + " FROM tbl_ser_order as so"

            ' The boxno test treats NULL and an empty string alike, so both kinds of order appear.
            sSqlstr = sSqlstr + " WHERE (so.loc_code_deliv = @loc_code) AND (so.status = 14) and (boxno is null or boxno ='') order by so.trn_dt"
            sParam(0) = New SqlParameter("@loc_code", If(loc_code, ""))

            Dim ds As DataSet
            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, sSqlstr, sParam)
            Return ds
        Catch ex As Exception
            Dim ClsErr As New fccException
            Dim strProc As String = "listDatatoChangeBoxNoDriverShowroom in clsSerOrderHandler"
            ClsErr.ErrorNumber = ""
            ClsErr.GetErrorMessage(ex, strProc)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Lists workshop orders with status 12 that have no return driver. The columns sh and del hold
    ''' the names of the source and delivery locations.
    ''' </summary>
    Public Function listDatatoallocDriverLogistics(ByVal wksp_code As String) As DataSet
        Try
            Dim sSqlstr As String
            Dim sParam(0) As SqlParameter

            ' Ordering by loc_code_deliv rather than date puts rows bound for the same delivery
            ' point next to each other.
            sSqlstr = "SELECT tbl_ser_order.ord_no, tbl_ser_order.mobile_slno, tbl_ser_order.stk_code,tbl_ser_order.model_code,( select loc_name from tbl_mst_location where tbl_mst_location.loc_code= tbl_ser_order.loc_code ) as sh,( select loc_name from tbl_mst_location where tbl_mst_location.loc_code= tbl_ser_order.loc_code_deliv) as del,tbl_ser_order.atchmt FROM tbl_ser_order  WHERE (tbl_ser_order.wksp_code = @wksp_code) AND (tbl_ser_order.ret_drv = '') AND (tbl_ser_order.status=12) order by tbl_ser_order.loc_code_deliv"
            sParam(0) = New SqlParameter("@wksp_code", If(wksp_code, ""))

            Dim ds As DataSet
            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, sSqlstr, sParam)
            Return ds
        Catch ex As Exception
            Dim ClsErr As New fccException
            Dim strProc As String = "listDatatoallocDriverLogistics in clsSerOrderHandler"
            ClsErr.ErrorNumber = ""
            ClsErr.GetErrorMessage(ex, strProc)
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Lists workshop orders with status 3, oldest first, including the reported problem and the
    ''' delivery date.
    ''' </summary>
    Public Function listDatatoAllocateTechnicianLogistics(ByVal wksp_code As String) As DataSet
        Try
            Dim sSqlstr As String
            Dim sParam(0) As SqlParameter

            sSqlstr = " SELECT tbl_ser_order.ord_no,tbl_ser_order.trn_dt, tbl_ser_order.mobile_slno, "
            sSqlstr += " tbl_ser_order.stk_code,tbl_ser_order.model_code, tbl_ser_order.rpt_problem, "
            sSqlstr += " tbl_ser_order.atchmt,tbl_ser_order.deliv_date "
            sSqlstr += " FROM tbl_ser_order "
            sSqlstr += " WHERE (tbl_ser_order.wksp_code = @wksp_code) "
            sSqlstr += " AND (tbl_ser_order.status=3) "
            sSqlstr += " order by tbl_ser_order.trn_dt "
            sParam(0) = New SqlParameter("@wksp_code", If(wksp_code, ""))

            Dim ds As DataSet
            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, sSqlstr, sParam)
            Return ds
        Catch ex As Exception
            Dim ClsErr As New fccException
            Dim strProc As String = "listDatatoallocateTechnicianLogistics in clsSerOrderHandler"
            ClsErr.ErrorNumber = ""
            ClsErr.GetErrorMessage(ex, strProc)
            Throw ex
        End Try
    End Function

    Public Function listDatatoReallocateTechnicianLogistics(ByVal wksp_code As String) As DataSet
        Dim sParam(0) As SqlParameter
        Try
            sParam(0) = New SqlParameter("@loc_code", wksp_code)
            Dim ds As DataSet
            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_List_Reallocate_Technician_Logistic", sParam)
            Return ds
        Catch ex As Exception
            Dim ClsErr As New fccException
            Dim strProc As String = "listDatatoReallocateTechnicianLogistics in clsSerOrderHandler"
            ClsErr.ErrorNumber = ""
            ClsErr.GetErrorMessage(ex, strProc)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Lists workshop orders with status 2, oldest first, with the same columns as the status 3
    ''' listing apart from the delivery date.
    ''' </summary>
    Public Function listDatatoAllocateTechnicianLevel2(ByVal wksp_code As String) As DataSet
        Try
            Dim sSqlstr As String
            Dim sParam(0) As SqlParameter

            sSqlstr = "SELECT tbl_ser_order.ord_no,tbl_ser_order.trn_dt, tbl_ser_order.mobile_slno, "
            sSqlstr += " tbl_ser_order.stk_code,tbl_ser_order.model_code, tbl_ser_order.rpt_problem,tbl_ser_order.atchmt "
            sSqlstr += " FROM tbl_ser_order"
            sSqlstr += " WHERE (tbl_ser_order.wksp_code = @wksp_code) AND (tbl_ser_order.status=2) order by tbl_ser_order.trn_dt"
            sParam(0) = New SqlParameter("@wksp_code", If(wksp_code, ""))

            Dim ds As DataSet
            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, sSqlstr, sParam)
            Return ds
        Catch ex As Exception
            Dim ClsErr As New fccException
            Dim strProc As String = "listDatatoallocateTechnicianLevel2 in clsSerOrderHandler"
            ClsErr.ErrorNumber = ""
            ClsErr.GetErrorMessage(ex, strProc)
            Throw ex
        End Try
    End Function

    Private Shared Function BuildOrdNoInListParams(ByVal sOrdNo As String, ByVal lstParams As List(Of SqlParameter)) As String
        ' Splitting on the whole three-character separator leaves a plain comma inside a value
        ' intact. StringSplitOptions.None keeps empty pieces, so a doubled separator produces an
        ' empty-valued parameter instead of shifting the numbering.
        Dim sValues() As String = If(sOrdNo, "").Split(New String() {"','"}, StringSplitOptions.None)
        Dim sNames(sValues.Length - 1) As String
        For i As Integer = 0 To sValues.Length - 1
            sNames(i) = "@ord_no" & i.ToString()
            ' Parameters are appended after any already in the caller's list. A caller can add its
            ' own parameters first, provided they avoid the @ord_noN names.
            lstParams.Add(New SqlParameter(sNames(i), sValues(i)))
        Next
        Return String.Join(",", sNames)
    End Function

    ''' <summary>
    ''' Fetches the chosen orders with the forwarding driver's name and the workshop name. With
    ''' strReprint empty, only orders at status 2 are returned; any other value drops the status
    ''' filter and returns the listed orders whatever their status.
    ''' </summary>
    Public Function listDatatoallocatedDriverShowroom(ByVal SOrdNo As String, Optional ByVal strReprint As String = "") As DataSet
        Try
            Dim sSqlstr As String
            Dim lstParams As New List(Of SqlParameter)

            sSqlstr = " SELECT SO.ord_no, SO.mobile_slno, SO.atchmt, SO.fwd_drv, DRV.drv_name, SO.wksp_code, LOC.loc_name "
            ' The comma joins act as inner joins. An order whose fwd_drv has no driver row, or
            ' whose wksp_code has no location row, is left out.
            sSqlstr = sSqlstr & " FROM tbl_ser_order SO, tbl_mst_driver DRV, tbl_mst_location LOC "
            sSqlstr = sSqlstr & " WHERE DRV.drv_code=SO.fwd_drv AND LOC.loc_code=SO.wksp_code AND SO.ord_no IN(" & BuildOrdNoInListParams(SOrdNo, lstParams) & ") "

            If strReprint = "" Then
                ' The status is an integer constant, so this appends the fixed text AND
                ' SO.status=2 and no caller data enters the SQL string.
                sSqlstr = sSqlstr & " AND SO.status=" & 2 & ""
            End If

            sSqlstr = sSqlstr & " ORDER By SO.trn_dt"

            Dim ds As DataSet
            ' lstParams holds exactly the parameters named in the IN list, in the same order.
            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, sSqlstr, lstParams.ToArray())
            Return ds
        Catch ex As Exception
            Dim ClsErr As New fccException
            Dim strProc As String = "listDatatoallocatedDriverShowroom in clsSerOrderHandler"
            ClsErr.ErrorNumber = ""
            ClsErr.GetErrorMessage(ex, strProc)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the same query as listDatatoallocatedDriverShowroom. The only difference is the status
    ''' filter, 19 instead of 2, applied when strReprint is empty.
    ''' </summary>
    Public Function listDatatoallocatedDriverAllocation(ByVal SOrdNo As String, Optional ByVal strReprint As String = "") As DataSet
        Try
            Dim sSqlstr As String
            Dim lstParams As New List(Of SqlParameter)

            sSqlstr = " SELECT SO.ord_no, SO.mobile_slno, SO.atchmt, SO.fwd_drv, DRV.drv_name, SO.wksp_code, LOC.loc_name "
            sSqlstr = sSqlstr & " FROM tbl_ser_order SO, tbl_mst_driver DRV, tbl_mst_location LOC "
            sSqlstr = sSqlstr & " WHERE DRV.drv_code=SO.fwd_drv AND LOC.loc_code=SO.wksp_code AND SO.ord_no IN(" & BuildOrdNoInListParams(SOrdNo, lstParams) & ") "

            If strReprint = "" Then
                sSqlstr = sSqlstr & " AND SO.status=" & 19 & ""
            End If

            sSqlstr = sSqlstr & " ORDER By SO.trn_dt"

            Dim ds As DataSet
            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, sSqlstr, lstParams.ToArray())
            Return ds
        Catch ex As Exception
            Dim ClsErr As New fccException
            Dim strProc As String = "listDatatoallocatedDriverShowroom in clsSerOrderHandler"
            ClsErr.ErrorNumber = ""
            ClsErr.GetErrorMessage(ex, strProc)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Fetches the chosen orders of one workshop with the source and delivery location names, the
    ''' return driver's name and the customer's name and phone. A non-empty strReprint removes the
    ''' status 13 filter, and rows are ordered by delivery location.
    ''' </summary>
    Public Function listDatatoallocatedDriverLogistic(ByVal sLocCode As String, ByVal sOrdNo As String, Optional ByVal strReprint As String = "") As DataSet

        Try
            Dim sSqlstr As String
            Dim lstParams As New List(Of SqlParameter)

            sSqlstr = " SELECT SO.ord_no, SO.mobile_slno, SO.stk_code, SO.model_code, SO.atchmt, LOC1.loc_name AS sh, "
            sSqlstr += " LOC2.loc_name AS deliv,DRV.drv_name,custm_name  custName  ,tbl_mst_customer.phone1 custPhone "
            sSqlstr += " FROM tbl_ser_order SO, tbl_mst_location LOC1, tbl_mst_location LOC2, tbl_mst_driver DRV,tbl_mst_customer "
            ' Every table in the comma join must match. An order lacking a return driver row, a
            ' customer row or either location row is omitted.
            sSqlstr += " WHERE LOC1.loc_code=SO.loc_code AND LOC2.loc_code=SO.loc_code_deliv AND DRV.drv_code=SO.ret_drv AND so.custm_code=tbl_mst_customer.custm_code and "

            ' @wksp_code is added before the order parameters. BuildOrdNoInListParams only appends
            ' @ord_noN names, so the two sets never clash.
            lstParams.Add(New SqlParameter("@wksp_code", If(sLocCode, "")))
            sSqlstr += " SO.wksp_code = @wksp_code AND SO.ord_no IN(" & BuildOrdNoInListParams(sOrdNo, lstParams) & ") "

            If strReprint = "" Then
                sSqlstr = sSqlstr & " AND SO.status = " & 13 & ""
            End If

            sSqlstr = sSqlstr & " ORDER By SO.loc_code_deliv"

            Dim ds As DataSet
            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, sSqlstr, lstParams.ToArray())
            Return ds
        Catch ex As Exception
            Dim ClsErr As New fccException
            Dim strProc As String = "listDatatoallocatedDriverLogistic in clsSerOrderHandler"
            ClsErr.ErrorNumber = ""
            ClsErr.GetErrorMessage(ex, strProc)
            Throw ex
        End Try
    End Function

    Public Function updateAllocateDriverShowroom(ByVal ord_no As String, ByVal Status As Integer, ByVal Status_New As Integer, ByVal loc_code As String, ByVal user_code As String, ByVal driver As String) As Boolean
        Dim sParam(7) As SqlParameter

        Try
            sParam(0) = New SqlParameter("@ord_no", ord_no)
            sParam(1) = New SqlParameter("@Status", Status)
            sParam(2) = New SqlParameter("@Status_New", Status_New)
            sParam(3) = New SqlParameter("@loc_code", loc_code)
            sParam(4) = New SqlParameter("@user_code", user_code)
            sParam(5) = New SqlParameter("@Department", "Showroom")
            sParam(6) = New SqlParameter("@IMETCode", "")
            sParam(7) = New SqlParameter("@drv_code", driver)

            If SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Update_Driver_Showroom", sParam) > 0 Then


                Return True
            End If
            Return False
        Catch ex As Exception
            Dim ClsErr As New fccException
            ClsErr.ErrorNumber = ""
            Dim strProc As String = "updateallocateDriverShowroom in clsSerOrderHandler"
            ClsErr.GetErrorMessage(ex, strProc)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Records a technician's answer for an order. An accept value equal to Y after trimming runs
    ''' spr_Technician_Accept with the given Status_New, and any other value runs
    ''' spr_Technician_Reject. accept must not be Nothing, because Trim would raise and the call
    ''' would end in the catch block.
    ''' </summary>
    Public Function updateAcceptTechnician(ByVal ord_no As String, ByVal Status As Integer, _
                                       ByVal Status_New As Integer, ByVal loc_code As String, _
                                        ByVal user_code As String, ByVal accept As String, ByVal techcomments As String) As Boolean

        Dim sParam(8) As SqlParameter

        Try
            sParam(0) = New SqlParameter("@ord_no", ord_no)
            sParam(1) = New SqlParameter("@Status", Status)
            sParam(2) = New SqlParameter("@Status_New", Status_New)
            sParam(3) = New SqlParameter("@loc_code", loc_code)
            sParam(4) = New SqlParameter("@user_code", user_code)
            sParam(5) = New SqlParameter("@Department", "Technician")
            sParam(6) = New SqlParameter("@IMETCode", "")
            sParam(7) = New SqlParameter("@techaccept", accept)
            sParam(8) = New SqlParameter("@techniciancomments", techcomments)
            ' The comparison is case-sensitive, so a lowercase y takes the rejection path.
            If accept.Trim.Equals("Y") Then
                If SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Technician_Accept", sParam) = 0 Then
                    Return False
                End If
                Return True
            Else
                ' On rejection, the caller's Status_New is replaced by the fixed value 5 and the
                ' department by Technician_Rejected. The other seven parameters, including the
                ' comments, are sent unchanged.
                sParam(2) = New SqlParameter("@Status_New", 5)
                sParam(5) = New SqlParameter("@Department", "Technician_Rejected")
                ' The accept branch fails only on zero rows, while this branch succeeds only on a
                ' positive count. The two therefore give opposite results when the reported count
                ' is negative.
                If SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Technician_Reject", sParam) > 0 Then
                    Return True
                End If
                Return False
            End If

        
        Catch ex As Exception
            Dim ClsErr As New fccException
            ClsErr.ErrorNumber = ""
            Dim strProc As String = "updateacceptTechnician in clsSerOrderHandler"
            ClsErr.GetErrorMessage(ex, strProc)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Mirrors updateAcceptTechnician parameter for parameter, with the same trimmed,
    ''' case-sensitive Y test. It calls spr_Rec_Technician_Accept or spr_Rec_Technician_Reject
    ''' instead.
    ''' </summary>
    Public Function RecupdateAcceptTechnician(ByVal ord_no As String, ByVal Status As Integer, _
                                       ByVal Status_New As Integer, ByVal loc_code As String, _
                                        ByVal user_code As String, ByVal accept As String, ByVal techcomments As String) As Boolean

        Dim sParam(8) As SqlParameter

        Try
            sParam(0) = New SqlParameter("@ord_no", ord_no)
            sParam(1) = New SqlParameter("@Status", Status)
            sParam(2) = New SqlParameter("@Status_New", Status_New)
            sParam(3) = New SqlParameter("@loc_code", loc_code)
            sParam(4) = New SqlParameter("@user_code", user_code)
            sParam(5) = New SqlParameter("@Department", "Technician")
            sParam(6) = New SqlParameter("@IMETCode", "")
            sParam(7) = New SqlParameter("@techaccept", accept)
            sParam(8) = New SqlParameter("@techniciancomments", techcomments)
            If accept.Trim.Equals("Y") Then
                If SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Rec_Technician_Accept", sParam) = 0 Then
                    Return False
                End If
                Return True
            Else
                ' As in updateAcceptTechnician, a rejection forces Status_New to 5 and the
                ' department to Technician_Rejected whatever the arguments were.
                sParam(2) = New SqlParameter("@Status_New", 5)
                sParam(5) = New SqlParameter("@Department", "Technician_Rejected")
                ' Like the other rejection path, success needs a positive count, whereas the
                ' accept branch above fails only on zero.
                If SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Rec_Technician_Reject", sParam) > 0 Then
                    Return True
                End If
                Return False
            End If


        Catch ex As Exception
            Dim ClsErr As New fccException
            ClsErr.ErrorNumber = ""
            Dim strProc As String = "updateacceptTechnician in clsSerOrderHandler"
            ClsErr.GetErrorMessage(ex, strProc)
            Throw ex
        End Try
    End Function


#End Region

#End Region

End Class
