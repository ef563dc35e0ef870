' Builds the showroom report datasets: stock on hand by brand, daily sales or returns by model,
' salable stock, stock transfers, service activity per user, and service income per location or
' per week. Every method gets its connection string the same way: the session value DBConnection
' is used as the key of an application setting. Each method then passes SqlHelper.ExecuteDataset
' either a stored procedure name with parameters or SQL text it builds itself. The stock and daily
' methods send the category constraint that clsCategoryMasterHandler returns for the user type.
' The service income methods share one income formula and one location filter, and differ in
' grouping, brand split and labelling.
Imports Microsoft.VisualBasic
Imports RenleTec.clsSalesHdrHandler
Imports System.Data.SqlClient
Imports System.Configuration
Imports Security.com.security.arch
Imports System.Web
Imports System

Partial Public Class clsShowroomReportHandler

    Public Function ListStkOnHandDataSetBrand(ByVal userCode As String, ByVal rolename As String, ByVal strStockCode As String, ByVal strModelCode As String, ByVal strLocation As String, ByVal category As String, ByVal brand As String, ByVal userType As String) As DataSet
        Dim authManager As New AuthorizationManager
        Dim objParam(5) As SqlParameter
        Dim listCrs As DataSet
        Dim strloccodes As String


        Dim catCodes As String
        Try

            Dim catHand As New clsCategoryMasterHandler
            ' The constraint string for the user type decides which category value reaches the
            ' procedure: either this whole string or the single requested category.
            catCodes = catHand.getCategoryConstraintsCond(userType)
            ' Only a category that is a whole entry of the constraint string takes the Else branch
            ' and is sent alone.
            If Not isCategoryAllowed(catCodes, category) Then

                ' When the requested category fails the check, the procedure receives the user
                ' type's full constraint string as @catCode instead of the requested category.
                objParam(0) = New SqlParameter("@strStockCode", strStockCode)
                objParam(1) = New SqlParameter("@strModelCode", strModelCode)

                objParam(2) = New SqlParameter("@strLocation", strLocation)
                objParam(3) = New SqlParameter("@catCode", catCodes)
                objParam(4) = New SqlParameter("@userCode", userCode)
                objParam(5) = New SqlParameter("@brandCode", brand)

            Else


                objParam(0) = New SqlParameter("@strStockCode", strStockCode)
                objParam(1) = New SqlParameter("@strModelCode", strModelCode)

                objParam(2) = New SqlParameter("@strLocation", strLocation)
                objParam(3) = New SqlParameter("@catCode", category)
                objParam(4) = New SqlParameter("@userCode", userCode)
                objParam(5) = New SqlParameter("@brandCode", brand)

            End If

            ' The connection string is the application setting whose key is the session's
            ' DBConnection value. With no such session entry, ToString on Nothing throws before
            ' any query runs.
            listCrs = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_list_stock_on_hand_brand", objParam)

            Return listCrs
        Catch ex As Exception
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' Runs the same stored procedure as ListStkOnHandDataSetBrand, with the same six parameters
    ''' and the same category choice, so both return the same dataset for the same arguments.
    ''' </summary>
    Public Function ListStkOnHandDataSetBrand2008(ByVal userCode As String, ByVal rolename As String, ByVal strStockCode As String, ByVal strModelCode As String, ByVal strLocation As String, ByVal category As String, ByVal brand As String, ByVal userType As String) As DataSet
        Dim authManager As New AuthorizationManager
        Dim objParam(5) As SqlParameter
        Dim listCrs As DataSet
        Dim strloccodes As String


        Dim catCodes As String
        Try

            Dim catHand As New clsCategoryMasterHandler
            catCodes = catHand.getCategoryConstraintsCond(userType)
            If Not isCategoryAllowed(catCodes, category) Then

                objParam(0) = New SqlParameter("@strStockCode", strStockCode)
                objParam(1) = New SqlParameter("@strModelCode", strModelCode)

                objParam(2) = New SqlParameter("@strLocation", strLocation)
                objParam(3) = New SqlParameter("@catCode", catCodes)
                objParam(4) = New SqlParameter("@userCode", userCode)
                objParam(5) = New SqlParameter("@brandCode", brand)

            Else


                objParam(0) = New SqlParameter("@strStockCode", strStockCode)
                objParam(1) = New SqlParameter("@strModelCode", strModelCode)

                objParam(2) = New SqlParameter("@strLocation", strLocation)
                objParam(3) = New SqlParameter("@catCode", category)
                objParam(4) = New SqlParameter("@userCode", userCode)
                objParam(5) = New SqlParameter("@brandCode", brand)

            End If

            listCrs = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_list_stock_on_hand_brand", objParam)

            Return listCrs
        Catch ex As Exception
            Throw ex
        End Try

    End Function
    Public Function listDailyCumulative(ByVal userCode As String, ByVal rolename As String, ByVal strMonth As String, ByVal strYear As String, ByVal strLocation As String, ByVal blnSales As Boolean, ByVal userType As String) As DataSet
        Dim objParam(3) As SqlParameter
        Dim authManger As New AuthorizationManager
        Dim strQuery As String = "spr_sal_select_daily_model_wise"
        If blnSales = False Then
            strQuery = "spr_sal_select_dailyReturn_model_wise"
        End If


        Dim catHand As New clsCategoryMasterHandler
        objParam(0) = New SqlParameter("@month", strMonth)
        objParam(1) = New SqlParameter("@year", strYear)
        objParam(2) = New SqlParameter("@loc_code", strLocation)
        ' The constraint lookup runs inline on every call, so a failure there stops the report
        ' before the procedure is called.
        objParam(3) = New SqlParameter("@catCode", catHand.getCategoryConstraintsCond(userType))

        Dim dsShwrm As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, strQuery, objParam)
        Return dsShwrm

    End Function
    Public Function listSalableStockOnHand(ByVal userCode As String, ByVal strStockCode As String) As DataSet
        Try
            Dim objParam(1) As SqlParameter

            objParam(0) = New SqlParameter("@user_code", userCode)
            objParam(1) = New SqlParameter("@stk_code", strStockCode)
            Dim authManager As New AuthorizationManager
            Dim dsStockOnHand As DataSet
            dsStockOnHand = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_salable_stk_on_hand", objParam)

            Return dsStockOnHand
        Catch ex As Exception
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' The stock transfers of a location in one category: dir "I" lists what the location received,
    ''' any other value what it issued.
    ''' </summary>
    Public Function ListStockTransfer(ByVal loc As String, ByVal dir As String, ByVal cat As String) As DataSet
        Try
            Dim strSQL As String
            ' Each result row is one transfer detail line, joined to its header and to the stock
            ' master for the description and category. A transfer with several items yields
            ' several rows that share trf_no.
            strSQL = "SELECT hdr.trf_no, hdr.trn_dt, hdr.issue_loc_code, hdr.receive_loc_code, det.stk_code, stock.stk_desc, det.mobile_slno, det.qty"
            strSQL &= " FROM tbl_str_transfer_hdr hdr INNER JOIN tbl_str_transfer_det det ON hdr.trf_no = det.trf_no"
            strSQL &= " INNER JOIN tbl_mst_stock stock ON stock.stk_code = det.stk_code"
            strSQL &= " WHERE stock.cat_code = @cat"
            If dir = "I" Then
                strSQL &= " AND hdr.receive_loc_code = @loc"
            Else
                strSQL &= " AND hdr.issue_loc_code = @loc"
            End If
            ' Rows come out by header date, with ties broken by transfer number. All items of one
            ' transfer share that header, so they stay together.
            strSQL &= " ORDER BY hdr.trn_dt, hdr.trf_no"
            ' If() turns a Nothing loc or cat into an empty string so each parameter has a value;
            ' with an empty value the filter matches only rows whose code is empty. Location and
            ' category travel as parameters, so their text never becomes part of the SQL.
            Return SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL, New SqlParameter("@loc", If(loc, "")), New SqlParameter("@cat", If(cat, "")))
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Ranks users by the service orders plus service invoices they created in a date range,
    ''' optionally at one location. Four SQL fragments are built from one date condition and one
    ''' location condition. They are then nested into a final query over tbl_mst_user that joins the
    ''' per-user counts and keeps only users with at least one order or invoice.
    ''' </summary>
    Public Function listShwUsersServiceActivityWiseRpt(ByVal strShwCode As String, ByVal fromDate As DateTime, ByVal toDate As DateTime) As DataSet
        Dim fromD, toD As String
        Dim dateCond, condDate As String
        Dim locCond As String
        Dim listOrdqry, listInvqry, listOrdqryUserCodes, listInvqryUserCodes As String
        Dim listUsers As String
        Dim objParam As SqlParameter() = New SqlParameter() {}
        Try
            ' yyyy/MM/dd matches the text that CONVERT style 111 produces, so BETWEEN compares the
            ' dates as strings in calendar order at day level. The time parts of fromDate and
            ' toDate are dropped, and both end days are included whole.
            fromD = fromDate.ToString("yyyy/MM/dd")
            toD = toDate.ToString("yyyy/MM/dd")


            'Build Date Condition
            dateCond = ""
            condDate = ""
            locCond = ""
            condDate = condDate & " CONVERT(varchar(10),created_dt,111) BETWEEN '" & fromD & "' AND '" & toD & "'"
            'Build Location Cond
            If strShwCode <> "" And strShwCode <> "All" Then
                locCond = " loc_code=@loc_code"
                ' One @loc_code parameter serves every fragment that names it, which is up to four
                ' places in the final text.
                objParam = New SqlParameter() {New SqlParameter("@loc_code", strShwCode.Trim)}
            End If

            'listOrdqry
            listOrdqry = ""
            ' Counts orders per creator in the range; the outer query renames created_by to
            ' user_code for the join.
            listOrdqry = " SELECT 	created_by , COUNT( ord_no) ord_num"
            listOrdqry = listOrdqry & " FROM tbl_ser_order"
            listOrdqry = listOrdqry & " WHERE 	" & condDate
            If locCond <> "" Then
                listOrdqry = listOrdqry & " AND 	" & locCond
            End If
            listOrdqry = listOrdqry & " GROUP BY created_by "

            'listInvqry
            listInvqry = ""
            listInvqry = " SELECT 	created_by , COUNT( inv_no) inv_num"
            listInvqry = listInvqry & " FROM tbl_ser_invoice_hdr"
            listInvqry = listInvqry & " WHERE 	" & condDate
            If locCond <> "" Then
                listInvqry = listInvqry & " AND 	" & locCond
            End If
            listInvqry = listInvqry & " GROUP BY created_by "

            'listOrdqryUserCodes
            listOrdqryUserCodes = ""
            ' This fragment is not grouped because it only lists creators for the IN test below,
            ' and duplicates do not change an IN result.
            listOrdqryUserCodes = " SELECT 	created_by "
            listOrdqryUserCodes = listOrdqryUserCodes & " FROM tbl_ser_order"
            listOrdqryUserCodes = listOrdqryUserCodes & " WHERE 	" & condDate
            If locCond <> "" Then
                listOrdqryUserCodes = listOrdqryUserCodes & " AND 	" & locCond
            End If

            'listInvqryUserCodes
            listInvqryUserCodes = ""
            listInvqryUserCodes = " SELECT 	created_by "
            listInvqryUserCodes = listInvqryUserCodes & " FROM tbl_ser_invoice_hdr"
            listInvqryUserCodes = listInvqryUserCodes & " WHERE 	" & condDate
            If locCond <> "" Then
                listInvqryUserCodes = listInvqryUserCodes & " AND 	" & locCond
            End If

            ' total adds the two counts after ISNULL. A user with 3 orders and no invoices in the
            ' range therefore shows ord_num 3, inv_num 0 and total 3, not a null total.
            listUsers = " SELECT u.user_code,u.user_name,ISNULL(user_ord_num.ord_num,0) ord_num,ISNULL(user_inv_num.inv_num,0)inv_num,((ISNULL(ord_num,0)+ISNULL(inv_num,0))) total"
            listUsers = listUsers & " FROM tbl_mst_user u left join"
            ' Both subqueries are left-joined, so ord_num or inv_num falls back to 0 for a user
            ' with no orders or no invoices in the range. The column list (user_code, ord_num)
            ' renames created_by so it can be joined to u.user_code.
            listUsers = listUsers & " (" & listOrdqry & " ) user_ord_num (user_code,ord_num) on u.user_code = user_ord_num.user_code left join"
            listUsers = listUsers & " (" & listInvqry & ") user_inv_num (user_code,inv_num) on u.user_code = user_inv_num.user_code"
            listUsers = listUsers & " WHERE 	"
            ' The IN tests drop users with neither orders nor invoices in the range, so no row has
            ' zero in both counts.
            listUsers = listUsers & " 	(	u.user_code IN 	(" & listOrdqryUserCodes & ")"
            listUsers = listUsers & "     OR	u.user_code IN 	(" & listInvqryUserCodes & ")"
            listUsers = listUsers & "     )"
            ' Highest combined activity comes first; users with equal totals have no further
            ' ordering.
            listUsers = listUsers & " ORDER BY total DESC"

            Dim ds As DataSet
            ' objParam is the empty array when no location filter was added, and holds the single
            ' @loc_code parameter otherwise.
            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, listUsers, objParam)
            Return ds
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Sums service invoice income in a date range over locations marked active Y with loc_type2 R.
    ''' The result is one row per location when detailed is True, and one combined row otherwise.
    ''' </summary>
    Public Function listShwServiceTotalIncomeRpt(ByVal detailed As Boolean, ByVal fromDate As DateTime, ByVal toDate As DateTime) As DataSet
        Dim qryListAll As String
        Try
            qryListAll = ""
            If detailed = True Then
                ' amt is spare, workshop and labour charges less the maintenance discount, and
                ' total is amt less shw_disc. For one invoice with charges 100, 20 and 30,
                ' maintenance discount 10 and shw_disc 15, amt is 140 and total is 125.
                qryListAll = " SELECT l.loc_name,SUM(h.shw_disc)shw_disc,SUM(h.redeem_amt) redeem_amt,SUM(h.spare_charge_total + h.wksp_charge + h.labour_charge - h.maintenance_disc)amt,SUM((h.spare_charge_total + h.wksp_charge + h.labour_charge - h.maintenance_disc)-h.shw_disc) total "
                qryListAll = qryListAll & " FROM tbl_ser_invoice_hdr h,tbl_mst_location l "
                qryListAll = qryListAll & " WHERE h.loc_code = l.loc_code "
                qryListAll = qryListAll & " AND	l.active='Y' "
                qryListAll = qryListAll & " AND	l.loc_type2='R' "
                qryListAll = qryListAll & " AND	CONVERT(varchar(10),trn_dt,111) BETWEEN '" & fromDate.ToString("yyyy/MM/dd") & "' AND '" & toDate.ToString("yyyy/MM/dd") & "' "
                ' Grouping by loc_code as well as loc_name keeps two locations with the same name
                ' in separate rows.
                qryListAll = qryListAll & " GROUP by h.loc_code,l.loc_name "
                qryListAll = qryListAll & " ORDER by l.loc_name "
                Return SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, qryListAll)
            Else
                ' Without GROUP BY, this aggregate returns exactly one row. When no invoice falls
                ' in the range, its sums are NULL rather than zero.
                qryListAll = " SELECT 'All Showrooms' as loc_name,SUM(h.shw_disc)shw_disc,SUM(h.redeem_amt) redeem_amt,SUM(h.spare_charge_total + h.wksp_charge + h.labour_charge - h.maintenance_disc)amt,SUM((h.spare_charge_total + h.wksp_charge + h.labour_charge - h.maintenance_disc)-h.shw_disc) total "
                qryListAll = qryListAll & " FROM tbl_ser_invoice_hdr h,tbl_mst_location l "
                qryListAll = qryListAll & " WHERE h.loc_code = l.loc_code "
                qryListAll = qryListAll & " AND	l.active='Y' "
                qryListAll = qryListAll & " AND	l.loc_type2='R' "
                qryListAll = qryListAll & " AND	CONVERT(varchar(10),trn_dt,111) BETWEEN '" & fromDate.ToString("yyyy/MM/dd") & "' AND '" & toDate.ToString("yyyy/MM/dd") & "' "
                Return SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, qryListAll)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Builds the same two queries as listShwServiceTotalIncomeRpt and returns the same results for
    ''' the same arguments.
    ''' </summary>
    Public Function listShwServiceTotalIncomeRpt2008(ByVal detailed As Boolean, ByVal fromDate As DateTime, ByVal toDate As DateTime) As DataSet
        Dim qryListAll As String
        Try
            qryListAll = ""
            If detailed = True Then
                qryListAll = " SELECT l.loc_name,SUM(h.shw_disc)shw_disc,SUM(h.redeem_amt) redeem_amt,SUM(h.spare_charge_total + h.wksp_charge + h.labour_charge - h.maintenance_disc)amt,SUM((h.spare_charge_total + h.wksp_charge + h.labour_charge - h.maintenance_disc)-h.shw_disc) total "
                qryListAll = qryListAll & " FROM tbl_ser_invoice_hdr h,tbl_mst_location l "
                qryListAll = qryListAll & " WHERE h.loc_code = l.loc_code "
                qryListAll = qryListAll & " AND	l.active='Y' "
                qryListAll = qryListAll & " AND	l.loc_type2='R' "
                qryListAll = qryListAll & " AND	CONVERT(varchar(10),trn_dt,111) BETWEEN '" & fromDate.ToString("yyyy/MM/dd") & "' AND '" & toDate.ToString("yyyy/MM/dd") & "' "
                qryListAll = qryListAll & " GROUP by h.loc_code,l.loc_name "
                qryListAll = qryListAll & " ORDER by l.loc_name "
                Return SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, qryListAll)
            Else
                qryListAll = " SELECT 'All Showrooms' as loc_name,SUM(h.shw_disc)shw_disc,SUM(h.redeem_amt) redeem_amt,SUM(h.spare_charge_total + h.wksp_charge + h.labour_charge - h.maintenance_disc)amt,SUM((h.spare_charge_total + h.wksp_charge + h.labour_charge - h.maintenance_disc)-h.shw_disc) total "
                qryListAll = qryListAll & " FROM tbl_ser_invoice_hdr h,tbl_mst_location l "
                qryListAll = qryListAll & " WHERE h.loc_code = l.loc_code "
                qryListAll = qryListAll & " AND	l.active='Y' "
                qryListAll = qryListAll & " AND	l.loc_type2='R' "
                qryListAll = qryListAll & " AND	CONVERT(varchar(10),trn_dt,111) BETWEEN '" & fromDate.ToString("yyyy/MM/dd") & "' AND '" & toDate.ToString("yyyy/MM/dd") & "' "
                Return SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, qryListAll)
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Reports weekly service income per location in two row sets, split by the model's brand code
    ''' and merged with UNION. Each invoice is linked to its service order, that order's stock item
    ''' and the model master. The stock item's model must equal the invoice's model, and cat_code 04
    ''' is excluded.
    ''' </summary>
    Public Function listShwServiceTotalIncomeRptWeek2008(ByVal fromDate As DateTime, ByVal toDate As DateTime) As DataSet
        Dim qryListAll As String
        Try
            qryListAll = ""

            ' datefirst 6 makes Saturday the first day of the week, so DATEPART(WW) starts a new
            ' week number on each Saturday. It is sent in the same command text, so it is in
            ' effect when the SELECT runs.
            qryListAll = "set datefirst 6"
            ' Brand codes 00 and 02 form the first set, and each location name is followed by a
            ' fixed suffix so these rows stay apart from the other set.
            qryListAll = qryListAll & "  SELECT l.loc_name  + ' Nokia' as  loc_name ,SUM((h.spare_charge_total + h.wksp_charge + h.labour_charge - h.maintenance_disc)-h.shw_disc) total,DATEPART(WW,h.trn_dt) as weekMonth "
            ' These are inner joins, so an invoice with no matching order, stock item or model is
            ' left out of every total.
            qryListAll = qryListAll & "  FROM tbl_ser_invoice_hdr h,tbl_mst_location l,tbl_mst_model ,tbl_ser_order,tbl_mst_stock "
            qryListAll = qryListAll & "  WHERE  h.loc_code = l.loc_code"
            qryListAll = qryListAll & "  AND tbl_mst_model.model_code=h.model_code And"
            qryListAll = qryListAll & "  h.ord_no = tbl_ser_order.ord_no AND"
            qryListAll = qryListAll & "  tbl_mst_stock.stk_code = tbl_ser_order.stk_code "
            qryListAll = qryListAll & "  AND tbl_mst_stock.model_code=h.model_code"
            qryListAll = qryListAll & "  AND cat_code !='04'"
            qryListAll = qryListAll & "  AND	l.active='Y' "
            qryListAll = qryListAll & "  AND	l.loc_type2='R' "
            qryListAll = qryListAll & " AND	CONVERT(varchar(10),h.trn_dt,111) BETWEEN '" & fromDate.ToString("yyyy/MM/dd") & "' AND '" & toDate.ToString("yyyy/MM/dd") & "' "
            qryListAll = qryListAll & "  AND tbl_mst_model.brand_code in ('00','02')"
            ' Week numbers restart each year, so a range that crosses a year end groups weeks with
            ' the same number from both years together.
            qryListAll = qryListAll & "  GROUP by h.loc_code,l.loc_name,DATEPART(WW,h.trn_dt)"
            ' HAVING drops any location-week whose total is zero or negative, so a missing week
            ' means no positive income rather than a zero row.
            qryListAll = qryListAll & "  having SUM((h.spare_charge_total + h.wksp_charge + h.labour_charge - h.maintenance_disc)-h.shw_disc)>0 "

            ' UNION removes duplicate output rows. Two locations with the same name, total and
            ' week in one set would appear as a single row.
            qryListAll = qryListAll & "  union"
            ' All other brand codes form the second set, with 00 placed in front of the location
            ' name.
            qryListAll = qryListAll & "  SELECT '00'+l.loc_name as loc_name ,SUM((h.spare_charge_total + h.wksp_charge + h.labour_charge - h.maintenance_disc)-h.shw_disc) total,DATEPART(WW,h.trn_dt) as weekMonth "
            qryListAll = qryListAll & "  FROM tbl_ser_invoice_hdr h,tbl_mst_location l,tbl_mst_model ,tbl_ser_order,tbl_mst_stock "
            qryListAll = qryListAll & "  WHERE h.loc_code = l.loc_code"
            qryListAll = qryListAll & "  AND tbl_mst_model.model_code=h.model_code and"
            qryListAll = qryListAll & "  h.ord_no = tbl_ser_order.ord_no AND"
            qryListAll = qryListAll & "  tbl_mst_stock.stk_code = tbl_ser_order.stk_code "
            qryListAll = qryListAll & "  AND tbl_mst_stock.model_code=h.model_code"
            qryListAll = qryListAll & "  AND cat_code !='04'"
            qryListAll = qryListAll & "  AND	l.active='Y' "
            qryListAll = qryListAll & "  AND	l.loc_type2='R' "
            qryListAll = qryListAll & " AND	CONVERT(varchar(10),h.trn_dt,111) BETWEEN '" & fromDate.ToString("yyyy/MM/dd") & "' AND '" & toDate.ToString("yyyy/MM/dd") & "' "
            qryListAll = qryListAll & "  AND tbl_mst_model.brand_code not in ('00','02')"


            qryListAll = qryListAll & "  GROUP by h.loc_code,l.loc_name,DATEPART(WW,h.trn_dt)"
            qryListAll = qryListAll & "  having SUM((h.spare_charge_total + h.wksp_charge + h.labour_charge - h.maintenance_disc)-h.shw_disc)>0 "
            ' This ORDER BY applies to the whole union, so rows sort by the labelled name and then
            ' by week.
            qryListAll = qryListAll & "  ORDER by loc_name,DATEPART(WW,h.trn_dt)"

            Return SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, qryListAll)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    '''  Nokia Only 
    ''' </summary>
    Public Function listShwServiceTotalIncomeRptWeek2008Nokia(ByVal fromDate As DateTime, ByVal toDate As DateTime) As DataSet
        ' Returns only the first set of the weekly split, brand codes 00 and 02, with plain
        ' location names. There is one row per location and week with a positive total, and the
        ' same joins, exclusions and week rule apply.
        Dim qryListAll As String
        Try
            qryListAll = ""

            qryListAll = "set datefirst 6"
            qryListAll = qryListAll & "  SELECT l.loc_name as  loc_name ,SUM((h.spare_charge_total + h.wksp_charge + h.labour_charge - h.maintenance_disc)-h.shw_disc) total,DATEPART(WW,h.trn_dt) as weekMonth "
            qryListAll = qryListAll & "  FROM tbl_ser_invoice_hdr h,tbl_mst_location l,tbl_mst_model ,tbl_ser_order,tbl_mst_stock "
            qryListAll = qryListAll & "  WHERE  h.loc_code = l.loc_code"
            qryListAll = qryListAll & "  AND tbl_mst_model.model_code=h.model_code And"
            qryListAll = qryListAll & "  h.ord_no = tbl_ser_order.ord_no AND"
            qryListAll = qryListAll & "  tbl_mst_stock.stk_code = tbl_ser_order.stk_code "
            qryListAll = qryListAll & "  AND tbl_mst_stock.model_code=h.model_code"
            qryListAll = qryListAll & "  AND cat_code !='04'"
            qryListAll = qryListAll & "  AND	l.active='Y' "
            qryListAll = qryListAll & "  AND	l.loc_type2='R' "
            qryListAll = qryListAll & " AND	CONVERT(varchar(10),h.trn_dt,111) BETWEEN '" & fromDate.ToString("yyyy/MM/dd") & "' AND '" & toDate.ToString("yyyy/MM/dd") & "' "
            qryListAll = qryListAll & "  AND tbl_mst_model.brand_code in ('00','02')"
            qryListAll = qryListAll & "  GROUP by h.loc_code,l.loc_name,DATEPART(WW,h.trn_dt)"
            qryListAll = qryListAll & "  having SUM((h.spare_charge_total + h.wksp_charge + h.labour_charge - h.maintenance_disc)-h.shw_disc)>0 "
            qryListAll = qryListAll & "  ORDER by l.loc_name,DATEPART(WW,h.trn_dt)"

            Return SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, qryListAll)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Returns only the second set of the weekly split, brand codes other than 00 and 02, with
    ''' plain location names and the same joins, filters and positive-total rule.
    ''' </summary>
    Public Function listShwServiceTotalIncomeRptWeek2008MT(ByVal fromDate As DateTime, ByVal toDate As DateTime) As DataSet
        Dim qryListAll As String
        Try
            qryListAll = ""

            qryListAll = "set datefirst 6"
            qryListAll = qryListAll & "  SELECT l.loc_name as loc_name ,SUM((h.spare_charge_total + h.wksp_charge + h.labour_charge - h.maintenance_disc)-h.shw_disc) total,DATEPART(WW,h.trn_dt) as weekMonth "
            qryListAll = qryListAll & "  FROM tbl_ser_invoice_hdr h,tbl_mst_location l,tbl_mst_model ,tbl_ser_order,tbl_mst_stock "
            qryListAll = qryListAll & "  WHERE h.loc_code = l.loc_code"
            qryListAll = qryListAll & "  AND tbl_mst_model.model_code=h.model_code and"
            qryListAll = qryListAll & "  h.ord_no = tbl_ser_order.ord_no AND"
            qryListAll = qryListAll & "  tbl_mst_stock.stk_code = tbl_ser_order.stk_code "
            qryListAll = qryListAll & "  AND tbl_mst_stock.model_code=h.model_code"
            qryListAll = qryListAll & "  AND cat_code !='04'"
            qryListAll = qryListAll & "  AND	l.active='Y' "
            qryListAll = qryListAll & "  AND	l.loc_type2='R' "
            qryListAll = qryListAll & " AND	CONVERT(varchar(10),h.trn_dt,111) BETWEEN '" & fromDate.ToString("yyyy/MM/dd") & "' AND '" & toDate.ToString("yyyy/MM/dd") & "' "
            qryListAll = qryListAll & "  AND tbl_mst_model.brand_code not in ('00','02')"
            qryListAll = qryListAll & "  GROUP by h.loc_code,l.loc_name,DATEPART(WW,h.trn_dt)"
            qryListAll = qryListAll & "  having SUM((h.spare_charge_total + h.wksp_charge + h.labour_charge - h.maintenance_disc)-h.shw_disc)>0 "
            qryListAll = qryListAll & "  ORDER by l.loc_name,DATEPART(WW,h.trn_dt)"

            Return SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, qryListAll)
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Pools every qualifying location into rows per week for service orders of workshop W001. One
    ''' fixed label covers brand codes 00 and 02 and another covers all other brands.
    ''' </summary>
    Public Function listShwServiceTotalIncomeRptWeek2008wkspBar(ByVal fromDate As DateTime, ByVal toDate As DateTime) As DataSet
        Dim qryListAll As String
        Try
            qryListAll = ""

            qryListAll = "set datefirst 6"

            qryListAll = qryListAll & "  select loc_name,total,weekMonth"
            qryListAll = qryListAll & "  from"
            qryListAll = qryListAll & "  ("
            ' MAX over a constant yields that constant, so each week's row carries the fixed label
            ' while grouping is by week only.
            qryListAll = qryListAll & "  SELECT max('Baramkeh wksp Nokia') as loc_name ,"
            qryListAll = qryListAll & "  SUM((h.spare_charge_total + h.wksp_charge + h.labour_charge - h.maintenance_disc)-h.shw_disc) total,"
            qryListAll = qryListAll & "  DATEPART(WW,h.trn_dt) as weekMonth   "
            qryListAll = qryListAll & "  FROM tbl_ser_invoice_hdr h,tbl_mst_location l,tbl_mst_model ,tbl_ser_order,tbl_mst_stock   "
            qryListAll = qryListAll & "  WHERE"
            qryListAll = qryListAll & "  h.loc_code = l.loc_code"
            qryListAll = qryListAll & "  AND tbl_mst_model.model_code=h.model_code "
            qryListAll = qryListAll & "  and  h.ord_no = tbl_ser_order.ord_no "
            qryListAll = qryListAll & "  AND  tbl_mst_stock.stk_code = tbl_ser_order.stk_code   "
            qryListAll = qryListAll & "  AND tbl_mst_stock.model_code=h.model_code  "
            qryListAll = qryListAll & "  AND cat_code !='04'  "
            qryListAll = qryListAll & "  AND	l.active='Y'   "
            qryListAll = qryListAll & "  AND	l.loc_type2='R'  "
            qryListAll = qryListAll & " AND	CONVERT(varchar(10),h.trn_dt,111) BETWEEN '" & fromDate.ToString("yyyy/MM/dd") & "' AND '" & toDate.ToString("yyyy/MM/dd") & "' "
            qryListAll = qryListAll & "  AND tbl_mst_model.brand_code in ('00','02')  "
            ' Both sets apply the same wksp_code W001 filter, so only orders of that workshop
            ' count toward either label.
            qryListAll = qryListAll & "  and tbl_ser_order.wksp_code='W001'"
            qryListAll = qryListAll & "  GROUP by"
            qryListAll = qryListAll & "  DatePart(WW, h.trn_dt)"
            qryListAll = qryListAll & "  having"
            qryListAll = qryListAll & "  SUM((h.spare_charge_total + h.wksp_charge + h.labour_charge - h.maintenance_disc)-h.shw_disc)>0   "
            qryListAll = qryListAll & "  union"
            qryListAll = qryListAll & "  SELECT max('Baramkeh wksp MT') as loc_name ,"
            qryListAll = qryListAll & "  SUM((h.spare_charge_total + h.wksp_charge + h.labour_charge - h.maintenance_disc)-h.shw_disc) total,"
            qryListAll = qryListAll & "  DATEPART(WW,h.trn_dt) as weekMonth   "
            qryListAll = qryListAll & "  FROM tbl_ser_invoice_hdr h,tbl_mst_location l,tbl_mst_model ,tbl_ser_order,tbl_mst_stock   "
            qryListAll = qryListAll & "  WHERE"
            qryListAll = qryListAll & "  h.loc_code = l.loc_code"
            qryListAll = qryListAll & "  AND tbl_mst_model.model_code=h.model_code "
            qryListAll = qryListAll & "  and  h.ord_no = tbl_ser_order.ord_no "
            qryListAll = qryListAll & "  AND  tbl_mst_stock.stk_code = tbl_ser_order.stk_code   "
            qryListAll = qryListAll & "  AND tbl_mst_stock.model_code=h.model_code  "
            qryListAll = qryListAll & "  AND cat_code !='04'  "
            qryListAll = qryListAll & "  AND	l.active='Y'   "
            qryListAll = qryListAll & "  AND	l.loc_type2='R'  "
            qryListAll = qryListAll & " AND	CONVERT(varchar(10),h.trn_dt,111) BETWEEN '" & fromDate.ToString("yyyy/MM/dd") & "' AND '" & toDate.ToString("yyyy/MM/dd") & "' "
            qryListAll = qryListAll & "  AND tbl_mst_model.brand_code not in ('00','02')  "
            qryListAll = qryListAll & "  and tbl_ser_order.wksp_code='W001'"
            qryListAll = qryListAll & "  GROUP by"
            qryListAll = qryListAll & "  DatePart(WW, h.trn_dt)"
            qryListAll = qryListAll & "  having"
            qryListAll = qryListAll & "  SUM((h.spare_charge_total + h.wksp_charge + h.labour_charge - h.maintenance_disc)-h.shw_disc)>0   "
            ' Wrapping the union in derived table t lets the outer ORDER BY use the aliases
            ' loc_name and weekMonth.
            qryListAll = qryListAll & "  ) as t"
            qryListAll = qryListAll & "  order by loc_name,weekMonth"
            Return SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, qryListAll)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    '''  ALL Shwrm (All Brands)
    ''' </summary>
    Public Function listShwServiceTotalIncomeRptWeek2008ALL(ByVal fromDate As DateTime, ByVal toDate As DateTime) As DataSet
        ' Drops the brand split: one row per location and week over all brands. The joins,
        ' category exclusion, location filter, Saturday week start and positive-total rule are the
        ' same as in the split versions.
        Dim qryListAll As String
        Try
            qryListAll = ""

            qryListAll = "set datefirst 6"
            qryListAll = qryListAll & "  SELECT l.loc_name as loc_name ,SUM((h.spare_charge_total + h.wksp_charge + h.labour_charge - h.maintenance_disc)-h.shw_disc) total,DATEPART(WW,h.trn_dt) as weekMonth "
            qryListAll = qryListAll & "  FROM tbl_ser_invoice_hdr h,tbl_mst_location l,tbl_mst_model ,tbl_ser_order,tbl_mst_stock "
            qryListAll = qryListAll & "  WHERE h.loc_code = l.loc_code"
            qryListAll = qryListAll & "  AND tbl_mst_model.model_code=h.model_code and"
            qryListAll = qryListAll & "  h.ord_no = tbl_ser_order.ord_no AND"
            qryListAll = qryListAll & "  tbl_mst_stock.stk_code = tbl_ser_order.stk_code "
            qryListAll = qryListAll & "  AND tbl_mst_stock.model_code=h.model_code"
            qryListAll = qryListAll & "  AND cat_code !='04'"
            qryListAll = qryListAll & "  AND l.active='Y' "
            qryListAll = qryListAll & "  AND l.loc_type2='R' "
            qryListAll = qryListAll & "  AND CONVERT(varchar(10),h.trn_dt,111) BETWEEN '" & fromDate.ToString("yyyy/MM/dd") & "' AND '" & toDate.ToString("yyyy/MM/dd") & "' "
            ' A location's week shows only if its summed total across all brands is positive, so
            ' negative and positive brands can offset each other here.
            qryListAll = qryListAll & "  GROUP by h.loc_code,l.loc_name,DATEPART(WW,h.trn_dt)"
            qryListAll = qryListAll & "  having SUM((h.spare_charge_total + h.wksp_charge + h.labour_charge - h.maintenance_disc)-h.shw_disc)>0 "
            qryListAll = qryListAll & "  ORDER by l.loc_name,DATEPART(WW,h.trn_dt)"

            Return SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, qryListAll)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

End Class
