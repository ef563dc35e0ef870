Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Configuration.ConfigurationSettings
Imports System.Web
Imports Security.cryptography

Partial Public Class clsSerOrderHandler


    ''' <summary>
    ''' Looks up the order whose ord_no is already set on objClassData and copies each column of the
    ''' matching row back onto that same object, which is why it is passed ByRef. Quote doubling
    ''' turns O'1 into O''1, so the value stays inside the SQL literal. If no row matches, the
    ''' object keeps whatever it held and the method still returns True. If several rows matched,
    ''' the last row read would win. A True result therefore only means no exception was raised.
    ''' </summary>
    Public Function LoadData(ByRef objClassData As clsSerOrder) As Boolean
        Dim ordNo As String = Replace(objClassData.ord_no, "'", "''")
        Dim arParams(0) As SqlParameter
        Dim sqlRead As SqlDataReader
        Dim strSQL As String

        strSQL = "select * from tbl_ser_order where ord_no='" & ordNo & "'"

        ' The finished SELECT text, not the order number, is what goes to sp_ResSelect as its
        ' single @strSQL parameter.
        arParams(0) = New SqlParameter("@strSQL", strSQL)
        ' The connection string is looked up in AppSettings under the key held in the session's
        ' DBConnection entry, so a session without that entry fails here; every method in this
        ' class resolves its connection the same way. The reader is opened before Try, so the
        ' Finally only runs once a reader exists.
        sqlRead = SqlHelper.ExecuteReader(AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "sp_ResSelect", arParams)
        Try
        ' Only the columns guarded by a DBNull test below tolerate nulls; the rest are assigned
        ' straight from the reader.
        While sqlRead.Read
            objClassData.ord_no = sqlRead("ord_no")
            objClassData.trn_dt = sqlRead("trn_dt")
            objClassData.custm_code = sqlRead("custm_code")
            objClassData.billing_type = sqlRead("billing_type")
            objClassData.stk_code = sqlRead("stk_code")
            objClassData.stk_desc = sqlRead("stk_desc")
            objClassData.mobile_slno = sqlRead("mobile_slno")
            objClassData.model_code = sqlRead("model_code")
            objClassData.ser_sts = sqlRead("ser_sts")
            objClassData.estimate = sqlRead("estimate")
            objClassData.loaner_slno = sqlRead("loaner_slno")
            objClassData.rpt_problem = sqlRead("rpt_problem")
            'Retrieve fault codes
            objClassData.sympt_code1 = sqlRead("sympt_code1")
            objClassData.sympt_desc1 = sqlRead("sympt_desc1")
            objClassData.sympt_code2 = sqlRead("sympt_code2")
            objClassData.sympt_desc2 = sqlRead("sympt_desc2")
            objClassData.sympt_code3 = sqlRead("sympt_code3")
            objClassData.sympt_desc3 = sqlRead("sympt_desc3")
            objClassData.sympt_code4 = sqlRead("sympt_code4")
            objClassData.sympt_desc4 = sqlRead("sympt_desc4")
            objClassData.loc_code_deliv = sqlRead("loc_code_deliv")
            objClassData.wksp_code = sqlRead("wksp_code")
            objClassData.backupreq = sqlRead("backup_req")
            ' Null dates are skipped rather than cleared, so fwd_drv_alloc_dt, logistic_in_dt and
            ' logistic_out_dt keep their prior values when the column is null.
            If Not sqlRead("fwd_drv_alloc_dt") Is System.DBNull.Value Then
                objClassData.fwd_drv_alloc_dt = sqlRead("fwd_drv_alloc_dt")
            End If
            objClassData.fwd_drv = sqlRead("fwd_drv")
            objClassData.ret_drv = sqlRead("ret_drv")
            objClassData.atchmt = sqlRead("atchmt")
            objClassData.logistic_rmk = sqlRead("logistic_rmk")
            If Not sqlRead("logistic_in_dt") Is System.DBNull.Value Then
                objClassData.logistic_in_dt = sqlRead("logistic_in_dt")
            End If
            If Not sqlRead("logistic_out_dt") Is System.DBNull.Value Then
                objClassData.logistic_out_dt = sqlRead("logistic_out_dt")
            End If
            objClassData.remarks = sqlRead("remarks")
            objClassData.qlty_approved_status = sqlRead("qlty_approved_status")
            objClassData.swap_status = sqlRead("swap_status")
            objClassData.cross_sel_req = sqlRead("cross_sel_req")
            objClassData.wksp_rmk = sqlRead("wksp_rmk")
            ' Unlike the dates, these nullable text columns are reset when null: tech_code,
            ' ord_no_prev and ord_no_new become vbNullString, while bt_no and deliv_date below
            ' become an empty string.
            If Not sqlRead("tech_code") Is System.DBNull.Value Then
                objClassData.tech_code = sqlRead("tech_code")
            Else
                objClassData.tech_code = vbNullString
            End If
            objClassData.ime_tech_code = sqlRead("ime_tech_code")
            If Not sqlRead("ord_no_prev") Is System.DBNull.Value Then
                objClassData.ord_no_prev = sqlRead("ord_no_prev")
            Else
                objClassData.ord_no_prev = vbNullString
            End If
            If Not sqlRead("ord_no_new") Is System.DBNull.Value Then
                objClassData.ord_no_new = sqlRead("ord_no_new")
            Else
                objClassData.ord_no_new = vbNullString
            End If
            objClassData.status = sqlRead("status")
            objClassData.backupreq = sqlRead("backup_req")
            objClassData.loc_code = sqlRead("loc_code")
            objClassData.user_code = sqlRead("user_code")
            If Not sqlRead("bt_no") Is System.DBNull.Value Then
                objClassData.bt_no = sqlRead("bt_no")
            Else
                objClassData.bt_no = ""
            End If
            If Not sqlRead("deliv_date") Is System.DBNull.Value Then
                objClassData.deliv_date = sqlRead("deliv_date")
            Else
                objClassData.deliv_date = ""
            End If

        End While
        Finally
            ' Closing in Finally releases the reader even if a column conversion throws partway
            ' through the row.
            sqlRead.Close()
        End Try
        Return True

    End Function

    ''' <summary>
    ''' Walks from order to model to brand to find the brand code of the order's model.
    ''' ExecuteScalar yields Nothing when no row matches, including an order whose model has no
    ''' model or brand record, and that case comes back as String.Empty.
    ''' </summary>
    Public Function getBrand(ByVal serOrd As String) As String
        Dim strSQL As String
        Dim brandcode As String
        serOrd = Replace(serOrd, "'", "''")
        strSQL = "SELECT tbl_mst_brand.brand_code"
        strSQL = strSQL & " FROM   tbl_mst_model INNER JOIN"
        strSQL = strSQL & " tbl_mst_brand ON tbl_mst_model.brand_code = tbl_mst_brand.brand_code INNER JOIN"
        strSQL = strSQL & " tbl_ser_order ON tbl_mst_model.model_code = tbl_ser_order.model_code"
        strSQL = strSQL & " where  ord_no='" & serOrd & "'"
        brandcode = SqlHelper.ExecuteScalar(AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL)
        Return If(brandcode Is Nothing, String.Empty, brandcode)
    End Function

    ''' <summary>
    ''' Returns every service order, unfiltered, as one DataSet; bt_no and deliv_date are not in
    ''' this column list, unlike the row LoadData reads.
    ''' </summary>
    Public Function listData() As DataSet
        Dim strSQL As String
        Dim dsData As DataSet

        strSQL = "select ord_no,trn_dt,custm_code,billing_type,stk_code,stk_desc,"
        strSQL = strSQL + "mobile_slno,model_code,ser_sts,estimate,loaner_slno,rpt_problem,sympt_code1,sympt_desc1,"
        strSQL = strSQL + "sympt_code2,sympt_desc2,sympt_code3,sympt_desc3,"
        strSQL = strSQL + "sympt_code4,sympt_desc4,loc_code_deliv,wksp_code,fwd_drv_alloc_dt,fwd_drv,ret_drv,atchmt,logistic_rmk,logistic_in_dt,"
        strSQL = strSQL + "logistic_out_dt,remarks,qlty_approved_status,swap_status,cross_sel_req,wksp_rmk,tech_code,"
        strSQL = strSQL + "ime_tech_code,ord_no_prev,ord_no_new,status,backup_req,loc_code,user_code from tbl_ser_order"

        dsData = SqlHelper.ExecuteDataset(AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL)
        Return dsData

    End Function

    Public Function GetNextServiceOrderNumber(ByVal loccode As String) As String
        Dim arParams(1) As SqlParameter

        arParams(0) = New SqlParameter("@strloccode", loccode)
        arParams(1) = New SqlParameter("@generated_no", SqlDbType.VarChar, 10)
        arParams(1).Direction = ParameterDirection.Output

        SqlHelper.ExecuteScalar(AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Generate_Service_Order_Number", arParams)
        Return arParams(1).Value
    End Function

    Public Function CheckClosedSO(ByVal sSrNo As String) As Integer
        Dim sSQL As String
        Dim iCnt As Integer

        sSrNo = Replace(sSrNo, "'", "''")
        ' Counts orders for the given mobile serial number whose status is anything other than 15
        ' or 18. Zero means every order for that serial, if any, has one of those two statuses.
        ' The status numbers are concatenated as plain digits, so they need no quoting.
        sSQL = " SELECT COUNT(*) FROM tbl_ser_order WHERE status NOT IN (" & 15 & "," & 18 & ")"
        sSQL = sSQL & " AND mobile_slno = '" & sSrNo & "' "
        iCnt = SqlHelper.ExecuteScalar(AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, sSQL)

        Return iCnt

    End Function 'CheckClosedSO

    ''' <summary>
    ''' Returns an open SqlDataReader, so the caller owns it and must close it to release the
    ''' connection. The inner joins mean an order with no warranty row for its serial, or no
    ''' customer record, yields no rows. The left join leaves tech_name null when no technician is
    ''' set.
    ''' </summary>
    Public Function listSOTechnician(ByVal sSONum As String) As SqlDataReader
        sSONum = Replace(sSONum, "'", "''")
        Dim strSQL As String = " SELECT SO.ord_no, SO.trn_dt, SO.custm_code, CST.custm_name, SO.billing_type, SO.stk_code, SO.stk_desc, SO.mobile_slno, SO.model_code, SO.ser_sts, SO.estimate, "
        strSQL += " SO.loaner_slno, SO.rpt_problem, SO.sympt_code1, SO.sympt_desc1, SO.sympt_code2, SO.sympt_desc2, SO.sympt_code3, SO.sympt_desc3, "
        strSQL += " SO.sympt_code4, SO.sympt_desc4, SO.loc_code_deliv, SO.atchmt, SO.remarks, SO.qlty_approved_status, SO.wksp_rmk, SO.swap_status, SO.tech_code, SO.logistic_rmk,SO.bt_no,SO.deliv_date, "
        strSQL += " USR.user_name AS tech_name, SO.ime_tech_code, SO.status, SO.backup_req, GW.fcc_set, GW.void_wty, GW.wty_start_dt, GW.wty_end_dt, GW.last_ser_inv_no "
        ' lastStatus is the status on the order's row with the highest event_seq_no; statusCount
        ' counts that order's status rows equal to 4. Both subqueries repeat the escaped order
        ' number, so it appears four times in the final text.
        strSQL += " ,(select status from tbl_ser_order_status where event_seq_no = (select max(event_seq_no) from tbl_ser_order_status where ord_no = '" + sSONum + "') and ord_no = '" + sSONum + "')  lastStatus "
        strSQL += " ,(select count (status) from tbl_ser_order_status where status = 4 and ord_no = '" + sSONum + "')  statusCount  "
        strSQL += " FROM tbl_ser_order SO INNER JOIN tbl_gen_warranty GW ON SO.mobile_slno = GW.mobile_slno "
        strSQL += " INNER JOIN tbl_mst_customer CST ON CST.custm_code=SO.custm_code "
        strSQL += " LEFT OUTER JOIN tbl_mst_user USR ON SO.tech_code = USR.user_code WHERE SO.ord_no = '" + sSONum & "'"


        Return SqlHelper.ExecuteReader(AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL)
    End Function

    ''' <summary>
    ''' Builds the same query as listSOTechnician and additionally returns the warranty's
    ''' wty_nol_start_dt and wty_nol_end_dt. The reader is likewise left open for the caller to
    ''' close.
    ''' </summary>
    Public Function listSOTechnicianNOL(ByVal sSONum As String) As SqlDataReader
        Try
            sSONum = Replace(sSONum, "'", "''")
            Dim strSQL As String = ""
            strSQL = "" & _
       "SELECT SO.ord_no, SO.trn_dt, SO.custm_code, CST.custm_name, SO.billing_type, SO.stk_code, SO.stk_desc, SO.mobile_slno, SO.model_code, SO.ser_sts, SO.estimate, SO.loaner_slno, SO.rpt_problem, SO.sympt_code1, SO.sympt_desc1, SO.sympt_code2, SO.sympt_desc2, SO.sympt_code3, SO.sympt_desc3, SO.sympt_code4, SO.sympt_desc4, SO.loc_code_deliv, SO.atchmt, SO.remarks, SO.qlty_approved_status, " & _
       "SO.wksp_rmk, SO.swap_status, SO.tech_code, SO.logistic_rmk,SO.bt_no,SO.deliv_date, USR.user_name AS tech_name, SO.ime_tech_code, SO.status, SO.backup_req, " & _
       "GW.fcc_set, GW.void_wty, GW.wty_start_dt, GW.wty_end_dt, GW.last_ser_inv_no ,(" & _
       "select status from tbl_ser_order_status where event_seq_no = (" & _
       "select max(event_seq_no) from tbl_ser_order_status where ord_no = '" & sSONum & "') and ord_no = '" & sSONum & "')  lastStatus ,(" & _
       "select count (status) from tbl_ser_order_status where status = 4 and ord_no = '" & sSONum & "')  statusCount   ,GW.wty_nol_start_dt, GW.wty_nol_end_dt " & _
       "FROM tbl_ser_order SO INNER JOIN tbl_gen_warranty GW ON SO.mobile_slno = GW.mobile_slno INNER JOIN tbl_mst_customer CST ON CST.custm_code=SO.custm_code " & _
       "LEFT OUTER JOIN tbl_mst_user USR ON SO.tech_code = USR.user_code WHERE SO.ord_no = '" & sSONum & "'"
            Return SqlHelper.ExecuteReader(AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Lists name and code of active users of type U006 at the given location, sorted by name; the
    ''' location code is escaped inline as the string is built.
    ''' </summary>
    Public Function GetAyarTech(ByVal workshop_code As String) As DataSet

        Try
            Dim strSQL As String = ""
            strSQL = "select user_name ,user_code from tbl_mst_user where active = 'Y' and loc_code='" & Replace(workshop_code, "'", "''") & "' and user_type ='U006' order by user_name  "

            Return SqlHelper.ExecuteDataset(AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Picks orders at the workshop with status 20 or 11 whose tech_code matches a user row. It
    ''' keeps only orders in a union of two sets: orders with any status-20 event that has no
    ''' user_code, and orders where sUserCode owns an event whose event_seq_no is one less than some
    ''' status-11 event with no logout_dt.
    ''' </summary>
    Public Function listSOQuality(ByVal sUserCode As String, ByVal sLocCode As String) As DataSet
        'SO details where last status is 20 and the user code should be null.
        Dim strSQL As String
        Dim arParams(0) As SqlParameter
        Dim dsOrds As DataSet

        sUserCode = Replace(sUserCode, "'", "''")
        sLocCode = Replace(sLocCode, "'", "''")
        strSQL = " SELECT SO.ord_no, SO.trn_dt, SO.mobile_slno, SO.stk_code, SO.model_code, SO.tech_code, USR.user_name, SO.rpt_problem, SO.status "
        strSQL = strSQL & " FROM tbl_ser_order SO, tbl_mst_user USR WHERE USR.user_code=SO.tech_code AND SO.wksp_code='" & sLocCode & "'"
        strSQL = strSQL & " AND SO.status IN(" & 20 & "," & 11 & ") AND SO.ord_no IN( "

        strSQL = strSQL & " SELECT SOS.ord_no FROM tbl_ser_order_status SOS WHERE SOS.status=" & 20 & " AND SOS.user_code IS NULL "
        strSQL = strSQL & " UNION SELECT SOS.ord_no FROM tbl_ser_order_status SOS WHERE SOS.user_code='" & sUserCode & "' AND SOS.event_seq_no IN "
        ' The inner SELECT yields, for each status-11 event still lacking a logout_dt, the
        ' sequence number just before it; for example, such an event numbered 7 makes sequence 6
        ' eligible.
        strSQL = strSQL & " (SELECT SOS.event_seq_no - 1 FROM tbl_ser_order_status SOS WHERE SOS.logout_dt IS NULL AND SOS.status=" & 11 & "))"

        strSQL = strSQL & " ORDER BY trn_dt"

        ' As in LoadData, the whole query text travels to sp_ResSelect as @strSQL, and the results
        ' come back as a DataSet.
        arParams(0) = New SqlParameter("@strSQL", strSQL)
        dsOrds = SqlHelper.ExecuteDataset(AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "sp_ResSelect", arParams)
        Return dsOrds
    End Function
    ''' <summary>
    ''' Both date strings go through clsCommonFunctions.InvertDateMonth before being bound, so
    ''' callers pass them in the form that function expects. The range is sent as typed parameters
    ''' rather than spliced into SQL.
    ''' </summary>
    Public Function OrdersCharges(ByVal fromDate As String, ByVal toDate As String) As DataSet
        Dim dsOrds As DataSet
        Dim arParams(1) As SqlParameter

        arParams(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(fromDate))
        arParams(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(toDate))

        dsOrds = SqlHelper.ExecuteDataset(AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_ser_orders_charges", arParams)
        Return dsOrds
    End Function

    ''' <summary>
    ''' Uses the same parameters and the same spr_ser_orders_charges procedure as OrdersCharges, so
    ''' both return the same result for the same inputs.
    ''' </summary>
    Public Function OrdersCharges2008(ByVal fromDate As String, ByVal toDate As String) As DataSet
        Dim dsOrds As DataSet
        Dim arParams(1) As SqlParameter

        arParams(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(fromDate))
        arParams(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(toDate))

        dsOrds = SqlHelper.ExecuteDataset(AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_ser_orders_charges", arParams)
        Return dsOrds
    End Function

    ''' <summary>
    ''' Lists orders at the given workshop whose current status on tbl_ser_order is 21, sent through
    ''' sp_ResSelect like listSOQuality.
    ''' </summary>
    Public Function listSOLogistics(ByVal sUserCode As String, ByVal sLocCode As String) As DataSet
        'SO details where last status is 21 
        Dim strSQL As String
        Dim arParams(0) As SqlParameter
        Dim dsOrds As DataSet

        sLocCode = Replace(sLocCode, "'", "''")
        strSQL = " SELECT ord_no, trn_dt, mobile_slno, stk_code, model_code, rpt_problem, status   FROM tbl_ser_order "
        strSQL = strSQL & " WHERE wksp_code='" & sLocCode & " ' AND status =" & 21

        arParams(0) = New SqlParameter("@strSQL", strSQL)
        dsOrds = SqlHelper.ExecuteDataset(AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "sp_ResSelect", arParams)
        Return dsOrds
    End Function

    ''' <summary>
    ''' Lists every order with status 22 across all workshops, with technician and location names.
    ''' The inner joins drop orders whose tech_code or wksp_code has no matching user or location.
    ''' </summary>
    Public Function listDataforUserStatusForGeneralSpare(ByVal sUserCode As String, ByVal sUserType As String, ByVal iStatus As Integer, ByVal sLocCode As String) As DataSet
        Dim dsOrds As DataSet
        Dim strSQL As String
        strSQL = "SELECT SO.ord_no, SO.trn_dt, SO.mobile_slno, SO.stk_code, SO.model_code, SO.rpt_problem, SO.tech_code, USR.user_name,loc_name FROM tbl_ser_order SO inner join  tbl_mst_user USR on USR.user_code=SO.tech_code inner join tbl_mst_location l on so.wksp_code=l.loc_code WHERE SO.status=22 ORDER BY SO.trn_dt"

        dsOrds = SqlHelper.ExecuteDataset(AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL)
        Return dsOrds
    End Function

    ''' <summary>
    ''' Filters by workshop and by the exact status number, then narrows by user type. Types U006
    ''' and U051 see only orders where they are tech_code, U010 only where they are ime_tech_code,
    ''' and any other type sees all matching orders. For example, sUserType U010 with sUserCode T1
    ''' appends AND SO.ime_tech_code='T1'.
    ''' </summary>
    Public Function listDataforUserStatus(ByVal sUserCode As String, ByVal sUserType As String, ByVal iStatus As Integer, ByVal sLocCode As String) As DataSet
        Dim dsOrds As DataSet
        Dim strSQL As String
        sUserCode = Replace(sUserCode, "'", "''")
        sLocCode = Replace(sLocCode, "'", "''")
        strSQL = " SELECT SO.ord_no, SO.trn_dt, SO.mobile_slno, SO.stk_code, SO.model_code, SO.rpt_problem, SO.tech_code, USR.user_name,l.loc_name "
        strSQL = strSQL & " FROM tbl_ser_order SO inner join  tbl_mst_user USR on USR.user_code=SO.tech_code inner join tbl_mst_location l on so.wksp_code=l.loc_code"
        ' iStatus is an Integer, so it is appended as bare digits with no quotes.
        strSQL = strSQL & " WHERE SO.wksp_code='" & sLocCode & "' AND SO.status=" & iStatus
        If sUserType = "U006" Or sUserType = "U051" Then
            strSQL = strSQL & " AND SO.tech_code='" & sUserCode & "' "
        End If

        If sUserType = "U010" Then
            strSQL = strSQL & " AND SO.ime_tech_code='" & sUserCode & "' "
        End If

        strSQL = strSQL & "  ORDER BY SO.trn_dt"

        dsOrds = SqlHelper.ExecuteDataset(AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL)
        Return dsOrds
    End Function

    ''' <summary>
    ''' Applies the same workshop, status and user-type filters as listDataforUserStatus and also
    ''' pins the result to one order number. It joins only the user table, so it returns no location
    ''' name.
    ''' </summary>
    Public Function listDataforUserStatusSO(ByVal sUserCode As String, ByVal sUserType As String, ByVal iStatus As Integer, ByVal sLocCode As String, ByVal ServiceOrder As String) As DataSet
        Try
            Dim dsOrds As DataSet
            Dim strSQL As String
            sUserCode = Replace(sUserCode, "'", "''")
            sLocCode = Replace(sLocCode, "'", "''")
            ServiceOrder = Replace(ServiceOrder, "'", "''")
            strSQL = " SELECT SO.ord_no, SO.trn_dt, SO.mobile_slno, SO.stk_code, SO.model_code, SO.rpt_problem, SO.tech_code, USR.user_name "
            strSQL = strSQL & " FROM tbl_ser_order SO, tbl_mst_user USR WHERE USR.user_code=SO.tech_code AND SO.wksp_code='" & sLocCode & "'"
            strSQL = strSQL & " AND SO.status=" & iStatus
            If sUserType = "U006" Or sUserType = "U051" Then
                strSQL = strSQL & " AND SO.tech_code='" & sUserCode & "' "
            End If

            If sUserType = "U010" Then
                strSQL = strSQL & " AND SO.ime_tech_code='" & sUserCode & "' "
            End If
            strSQL = strSQL & " AND SO.ord_no ='" & ServiceOrder & "' "
            strSQL = strSQL & " ORDER BY SO.trn_dt"

            dsOrds = SqlHelper.ExecuteDataset(AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL)
            Return dsOrds
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' The inner join to the estimate header keeps only orders that have one. The left join keeps
    ''' orders even without a customer record, leaving name and phone null. Right(...,35) keeps only
    ''' the last 35 characters of the call-centre remark.
    ''' </summary>
    Public Function listDataforCallCenter(ByVal iStatus As Integer, ByVal sLocCode As String) As DataSet
        Dim dsOrds As DataSet
        Dim strSQL As String
        sLocCode = Replace(sLocCode, "'", "''")
        strSQL = " SELECT SO.ord_no, SO.trn_dt, SO.mobile_slno, SO.model_code, SO.custm_code, CT.custm_name, CT.phone1,Right(HDR.callcenter_rmk, 35)callcenter_rmk "
        strSQL = strSQL & " FROM tbl_ser_order SO INNER JOIN tbl_ser_ord_estimate_hdr HDR ON"
        strSQL = strSQL & " SO.ORD_NO=HDR.ORD_NO "
        strSQL = strSQL & " LEFT OUTER JOIN tbl_mst_customer CT ON SO.custm_code = CT.custm_code "
        strSQL = strSQL & " WHERE SO.wksp_code = '" & sLocCode & "' AND SO.status = " & iStatus

        strSQL = strSQL & " ORDER BY trn_dt"

        dsOrds = SqlHelper.ExecuteDataset(AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL)
        Return dsOrds
    End Function

    Public Function listDataforCallCenterUpd_dt(ByVal iStatus As Integer, ByVal sLocCode As String) As DataSet
        Dim dsOrds As DataSet
        Dim strSQL As String
        sLocCode = Replace(sLocCode, "'", "''")
        ' Joins the order's status rows restricted to status 8 and groups back to one row per
        ' order, so login_dt is the latest login date among those status-8 rows. Orders with no
        ' status-8 row are dropped.
        strSQL = "SELECT SO.ord_no, SO.trn_dt, SO.mobile_slno, SO.model_code, SO.custm_code, CT.custm_name,  " & _
                 "CT.phone1,Right(HDR.callcenter_rmk, 35)callcenter_rmk , MAX( sts.login_dt ) login_dt,CT.phone2  " & _
                 "FROM tbl_ser_order SO  " & _
                 "INNER JOIN tbl_ser_ord_estimate_hdr HDR ON SO.ORD_NO=HDR.ORD_NO  " & _
                 "INNER JOIN tbl_ser_order_status sts ON sts.ORD_NO=SO.ORD_NO  " & _
                 "LEFT OUTER JOIN tbl_mst_customer CT ON SO.custm_code = CT.custm_code  " & _
                 "WHERE SO.wksp_code = '" & sLocCode & "' AND SO.status =  " & iStatus & "   AND sts.status =  8  "

        strSQL = strSQL & "group by SO.ord_no  , SO.trn_dt, SO.mobile_slno, SO.model_code, SO.custm_code, CT.custm_name, CT.phone1, callcenter_rmk,CT.phone2  "


        ' Sorting ascending on that latest login date puts the orders whose last status-8 entry is
        ' oldest first.
        strSQL = strSQL & "ORDER BY login_dt  "

        dsOrds = SqlHelper.ExecuteDataset(AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL)
        Return dsOrds
    End Function

    ''' <summary>
    ''' Returns the order with its workshop's location name. The comma join acts as an inner join,
    ''' so an order whose wksp_code has no location row comes back as an empty table.
    ''' </summary>
    Public Function ValidateOrder(ByVal sOrdNo As String) As DataSet
        Try
            Dim ds As DataSet
            Dim str As String
            str = " SELECT SO.ord_no, SO.mobile_slno, SO.wksp_code, SO.model_code, LOC.loc_name"
            str = str & " FROM  tbl_ser_order SO, tbl_mst_location LOC WHERE LOC.loc_code=SO.wksp_code AND SO.ord_no='" & Replace(sOrdNo, "'", "''") & "'"
            ds = SqlHelper.ExecuteDataset(AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, str)
            Return ds
        Catch ex As Exception
            ' The error is passed to fccException.GetErrorMessage with a note naming this method
            ' before the same exception is rethrown to the caller.
            Dim objExc As New fccException
            objExc.GetErrorMessage(ex, " in ValidateOrder of clsSerOrderHandler")
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Counts estimate header rows for the order; zero means no estimate header exists yet.
    ''' </summary>
    Public Function CheckExists(ByVal sOrdNo As String) As Integer
        Dim str As String
        str = " SELECT COUNT(*) FROM tbl_ser_ord_estimate_hdr WHERE ord_no='" & Replace(sOrdNo, "'", "''") & "'"
        Return SqlHelper.ExecuteScalar(AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, str)
    End Function

    Public Function CheckForUpdate(ByVal sOrdNo As String, ByVal iStatus As Object) As Integer
        Dim str As String
        ' Convert.ToString turns an Integer into its digits and Nothing into an empty string. An
        ' empty string still splits into one element, producing a single empty @status0.
        Dim sStatuses() As String = Convert.ToString(iStatus).Split(","c)
        Dim arParams(sStatuses.Length) As SqlParameter
        Dim sNames(sStatuses.Length - 1) As String
        ' A Nothing order number is bound as an empty string rather than a null, so it matches
        ' only rows whose ord_no is empty.
        arParams(0) = New SqlParameter("@ord_no", If(sOrdNo, ""))
        For i As Integer = 0 To sStatuses.Length - 1
            sNames(i) = "@status" & i
            arParams(i + 1) = New SqlParameter(sNames(i), sStatuses(i).Trim())
        Next
        str = " SELECT COUNT(*) FROM tbl_ser_order WHERE ord_no=@ord_no" & " AND status IN(" & String.Join(",", sNames) & ")"
        ' This call passes its values as parameters with CommandType.Text. The Object returned by
        ' ExecuteScalar is converted to Integer on return.
        Return SqlHelper.ExecuteScalar(AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, str, arParams)
    End Function

End Class
