Imports Microsoft.VisualBasic
Imports System.Configuration
Imports System.Web
#Region "Nokia Report"
''' <summary>
''' Read-only query class for the repair-order reports. Every method builds one SQL text or names
''' one procedure, runs it on the connection picked by the session, and returns the DataSet as it
''' is.
''' </summary>
Public Class clsSerNokiaRepHandler
#Region "Query Functions"

    ''' <summary>
    ''' Returns one row per repair order whose service-out date falls in dtfrom..dtTo at a type W
    ''' workshop, ordered by ord_no.
    ''' </summary>
    Public Function ListDataHeader(ByVal dtfrom As Date, ByVal dtTo As Date) As DataSet
        'Purpose: Returns Dataset for Order
        Try
            ' Counting from 0, ord_no is column 0, the product_code subquery is 5, the three
            ' dd/mm/yyyy date texts are 10 to 12, the customer-name subquery is 16, the two day
            ' counts are 17 and 18, the warranty-start text is 19, the invoice fields from z are
            ' 20 to 25, and mobile_vfy is last at 38, giving 39 columns in all. b.labour_charge
            ' appears at both 3 and 35, and billing_type at both 9 and 37.
            Dim strsql As String

            ' The columns here carry no aliases, so callers must read them by position. Adding,
            ' removing or reordering a column shifts every later ordinal.
            strsql = "select " &
            " a.ord_no," &
            " b.ser_code, " &
            " b.ser_level, " &
            " b.labour_charge, " &
            " a.mobile_slno, " &
            " (SELECT TOP 1 product_code FROM tbl_ser_order_alloc WHERE ord_no =a.ord_no), " &
            " a.model_code, " &
            " b.sw_ver_old, " &
            " b.sw_ver_new, " &
            " a.billing_type, " &
            " convert(varchar(10),a.trn_dt,103),convert(varchar(10),a.logistic_in_dt,103), " &
            " convert(varchar(10),a.logistic_out_dt,103), " &
            " c.swap_dt, " &
            " c.ser_mobile_slno, " &
            " b.sticker_Y_N, " &
            " (select custm_name from tbl_mst_customer where custm_code=a.custm_code), " &
            " DATEDIFF(DAy, a.trn_dt,a.logistic_out_dt), " &
            " DATEDIFF(DAy, a.logistic_in_dt,a.logistic_out_dt), " &
            " (select convert(varchar(10),wty_start_dt,103)  " &
            " from tbl_gen_warranty where mobile_slno =a.mobile_slno), " &
            " z.spare_charge_total, " &
            " z.labour_charge, " &
            " z.maintenance_Disc, " &
            " z.grand_total, " &
            " z.inv_no, " &
            " z.shw_disc, " &
            " p.phone1, " &
            " a.tech_code,  " &
            " a.wksp_code,  " &
            " a.qlty_approved_status, " &
            " a.wksp_rmk, " &
            " b.tech_rmk, " &
            " a.rpt_problem, " &
            " b.upd_by, " &
            " b.total_spares_charge, " &
            " b.labour_charge, " &
            " g.mobile_psn, " &
            " a.billing_type, " &
            " a.mobile_vfy " &
            " FROM tbl_ser_order a INNER JOIN " &
            " tbl_ser_ord_estimate_hdr b ON a.ord_no = b.ord_no " &
            " LEFT JOIN tbl_gen_warranty g ON a.mobile_slno = g.mobile_slno " &
            " LEFT OUTER JOIN  tbl_ser_swap_isu c ON b.ord_no = c.ord_no " &
            " LEFT JOIN tbl_ser_invoice_hdr z ON a.ord_no = z.ord_no  " &
            " LEFT JOIN tbl_mst_customer p ON p.custm_code = a.custm_code inner join tbl_mst_location location on (location.loc_code = a.wksp_code)"

            ' convert style 120 turns logistic_out_dt into 'yyyy-MM-dd', so comparing it as text
            ' against dates formatted the same way selects whole days, inclusive at both ends. An
            ' order closed late in the evening of dtTo still matches, because the time of day is
            ' cut off.
            strsql += " where convert(varchar(10),a.logistic_out_dt,120) >='" & dtfrom.ToString("yyyy-MM-dd") & "'"
            ' Both bounds compare 'yyyy-MM-dd' text, which sorts in the same order as the dates it
            ' encodes because the year comes first and every part is zero-padded. If dtTo is
            ' earlier than dtfrom, no rows come back and no error is raised. The loc_type test
            ' works together with the INNER JOIN on tbl_mst_location, so an order is left out if
            ' its wksp_code has no location row or if that location's type is not W.
            strsql += " and convert(varchar(10),a.logistic_out_dt,120)  <='" & dtTo.ToString("yyyy-MM-dd") & "' and location.loc_type = 'W'"
            ' Each LEFT JOIN to the warranty, swap and invoice tables adds one output row per
            ' matching row, so an order with two swap rows comes back twice. Sorting on ord_no
            ' keeps such repeated rows next to each other.
            strsql += " order by a.ord_no "
            ' The session value names an appSettings key that holds the connection string. Outside
            ' a web request HttpContext.Current is Nothing, and a missing session entry makes
            ' ToString throw, so this method only works inside a request that has DBConnection
            ' set.
            Return (SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strsql))
        Catch ex As Exception
            ' The error is passed to fccException with a location text, then thrown again so the
            ' caller still sees the failure.
            Dim objException As New fccException
            ' GetErrorMessage receives the exception and a text naming the method. Every header
            ' variant in this class passes this same text.
            objException.GetErrorMessage(ex, "in List DataHeader() of clsSerNokiaRepHandler ")
            ' The caught exception object is thrown again after fccException has seen it, so
            ' callers can still catch it by its own type.
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Same query text as ListDataHeader. A change made to one of them is not picked up by the
    ''' other.
    ''' </summary>
    Public Function ListDataHeader2008(ByVal dtfrom As Date, ByVal dtTo As Date) As DataSet
        'Purpose: Returns Dataset for Order
        Try
            ' Takes the same inputs and follows the same rules as ListDataHeader: whole days from
            ' dtfrom through dtTo on logistic_out_dt, type W workshops only, and a DBConnection
            ' entry must be present in the session.
            Dim strsql As String

            ' The two DATEDIFF columns count midnight boundaries crossed, not elapsed 24-hour
            ' spans. Received at 23:00 and sent out at 01:00 the next day gives 1, while received
            ' at 00:10 and sent out at 23:50 the same day gives 0. A NULL date at either end gives
            ' NULL.
            strsql = "select " &
            " a.ord_no," &
            " b.ser_code, " &
            " b.ser_level, " &
            " b.labour_charge, " &
            " a.mobile_slno, " &
            " (SELECT TOP 1 product_code FROM tbl_ser_order_alloc WHERE ord_no =a.ord_no), " &
            " a.model_code, " &
            " b.sw_ver_old, " &
            " b.sw_ver_new, " &
            " a.billing_type, " &
            " convert(varchar(10),a.trn_dt,103),convert(varchar(10),a.logistic_in_dt,103), " &
            " convert(varchar(10),a.logistic_out_dt,103), " &
            " c.swap_dt, " &
            " c.ser_mobile_slno, " &
            " b.sticker_Y_N, " &
            " (select custm_name from tbl_mst_customer where custm_code=a.custm_code), " &
            " DATEDIFF(DAy, a.trn_dt,a.logistic_out_dt), " &
            " DATEDIFF(DAy, a.logistic_in_dt,a.logistic_out_dt), " &
            " (select convert(varchar(10),wty_start_dt,103)  " &
            " from tbl_gen_warranty where mobile_slno =a.mobile_slno), " &
            " z.spare_charge_total, " &
            " z.labour_charge, " &
            " z.maintenance_Disc, " &
            " z.grand_total, " &
            " z.inv_no, " &
            " z.shw_disc, " &
            " p.phone1, " &
            " a.tech_code,  " &
            " a.wksp_code,  " &
            " a.qlty_approved_status, " &
            " a.wksp_rmk, " &
            " b.tech_rmk, " &
            " a.rpt_problem, " &
            " b.upd_by, " &
            " b.total_spares_charge, " &
            " b.labour_charge, " &
            " g.mobile_psn, " &
            " a.billing_type, " &
            " a.mobile_vfy " &
            " FROM tbl_ser_order a INNER JOIN " &
            " tbl_ser_ord_estimate_hdr b ON a.ord_no = b.ord_no " &
            " LEFT JOIN tbl_gen_warranty g ON a.mobile_slno = g.mobile_slno " &
            " LEFT OUTER JOIN  tbl_ser_swap_isu c ON b.ord_no = c.ord_no " &
            " LEFT JOIN tbl_ser_invoice_hdr z ON a.ord_no = z.ord_no  " &
            " LEFT JOIN tbl_mst_customer p ON p.custm_code = a.custm_code inner join tbl_mst_location location on (location.loc_code = a.wksp_code)"

            ' Only the date part of each Date argument is used. A dtfrom that carries a time of
            ' day still starts at midnight of its day, because ToString("yyyy-MM-dd") drops the
            ' time.
            strsql += " where convert(varchar(10),a.logistic_out_dt,120) >='" & dtfrom.ToString("yyyy-MM-dd") & "'"
            strsql += " and convert(varchar(10),a.logistic_out_dt,120)  <='" & dtTo.ToString("yyyy-MM-dd") & "' and location.loc_type = 'W'"
            strsql += " order by a.ord_no "
            ' AppSettings.Get returns Nothing when the key named in the session is absent from
            ' appSettings, and that Nothing is then what SqlHelper receives as the connection
            ' string.
            Return (SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strsql))
        Catch ex As Exception
            ' A new fccException is created for each failure and is used only for this one
            ' GetErrorMessage call.
            Dim objException As New fccException
            objException.GetErrorMessage(ex, "in List DataHeader() of clsSerNokiaRepHandler ")
            ' Every error from building the text, reading the session or running the query lands
            ' in this Catch, so a missing DBConnection entry also goes through GetErrorMessage
            ' before it is thrown again.
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns named columns for orders updated in dtfrom..dtTo that have status 18 at a type W
    ''' workshop. The column list matches ListDataHeaderNokiaReport.
    ''' </summary>
    Public Function ListDataHeaderNOLCloseForLannodex(ByVal dtfrom As Date, ByVal dtTo As Date) As DataSet
        'Purpose: Returns Dataset for Order
        Try
            ' Uses the same aliased column list as the named-column service-out query. It differs
            ' only in its WHERE clause, which filters on upd_dt and adds the status 18 test.
            Dim strsql As String

            ' cust_type comes from the first character of the customer's phone1. A value starting
            ' with '0' gives 'SR'. A value starting with any other character gives 'W', and so
            ' does an empty phone1 or a NULL one left by an unmatched customer join, because the
            ' CASE falls to ELSE. The columns built from '' literals (transport, sw_part_code,
            ' custm_psno and the others) come back empty in every row.
            strsql = "select  " &
            "(case substring(p.phone1,1,1) when '0' then 'SR' else 'W' end  ) cust_type, " &
            "(select custm_name from tbl_mst_customer where custm_code=a.custm_code) custm_name, " &
            "p.phone1,  " &
            "a.wksp_code, " &
            "a.ord_no, " &
            "a.sympt_code1 cust_sympt , " &
            "b.ser_code, " &
            "a.mobile_vfy,  " &
            "'' transport , " &
            "a.mobile_slno, " &
            "(SELECT TOP 1 product_code FROM tbl_ser_order_alloc WHERE ord_no =a.ord_no)prod_code, " &
            "isnull(g.wty_nol_start_dt,'')wty_nol_start_dt , " &
            "a.billing_type, " &
            "convert(varchar(10),a.trn_dt,103) receiving_dt, " &
            "convert(varchar(10),a.logistic_in_dt,103)service_in,  " &
            "convert(varchar(10),a.logistic_out_dt,103)service_out, " &
            "datepart(week,logistic_out_dt) week_ ,  " &
            "c.swap_dt swap_dt,  " &
            "isnull(c.ser_mobile_slno,'')ser_mobile_slno, " &
            "'' sw_part_code , " &
            "'' sw_prod_code , " &
            "b.ser_level, " &
            "a.model_code, " &
            "DATEDIFF(DAy, a.trn_dt,a.logistic_out_dt) tat_total,  " &
            "DATEDIFF(DAy, a.logistic_in_dt,a.logistic_out_dt) tat_workshop, " &
            "(Select user_name from tbl_mst_user uu where uu.user_code = a.tech_code) tech_name , " &
            "isnull((select user_name from tbl_ser_order_status s , tbl_mst_user uu where uu.user_code = s.user_code and s.ord_no = a.ord_no and s.status = 11 and login_dt = (select max(ss.login_dt) from tbl_ser_order_status ss where ss.ord_no = a.ord_no and ss.status =11 )),'') QC_tech , " &
            "a.qlty_approved_status, " &
            "a.rpt_problem, " &
            "b.tech_rmk, " &
            "a.wksp_rmk, " &
            "isnull((select sum(spares_charge) from tbl_ser_ord_estimate_det d where d.ord_no = a.ord_no and d.chargeable ='N'),'0')spare_charge_total_not_invoiced, " &
            "isnull((select sum(spares_charge) from tbl_ser_ord_estimate_det d where d.ord_no = a.ord_no and d.chargeable ='Y'),'0')spare_charge_total_invoiced, " &
            "isnull(z.labour_charge,'0')labour_charge,  " &
            "isnull(z.labour_charge,'0')labour_charge,  " &
            "isnull(z.maintenance_Disc,'0')maintenance_Disc,  " &
            "isnull(z.shw_disc,'0')shw_disc, " &
            "isnull(z.grand_total ,'0')inv_amt, " &
            "isnull(z.inv_no,'')inv_no, " &
            "'' custm_psno ," &
            "'' swap_psno  ," &
            "'' other_comment  ," &
            "'' nokia_comment  " &
            "FROM tbl_ser_order a " &
            "INNER JOIN  	tbl_ser_ord_estimate_hdr b ON a.ord_no = b.ord_no  " &
            "LEFT JOIN 	tbl_gen_warranty g 	   ON a.mobile_slno = g.mobile_slno  " &
            "LEFT OUTER JOIN tbl_ser_swap_isu c  ON b.ord_no = c.ord_no  " &
            "LEFT JOIN 	tbl_ser_invoice_hdr z  ON a.ord_no = z.ord_no   " &
            "LEFT JOIN 	tbl_mst_customer p 	   ON p.custm_code = a.custm_code " &
            "INNER JOIN 	tbl_mst_location location  ON (location.loc_code = a.wksp_code) "

            ' This variant filters on the order's upd_dt rather than logistic_out_dt, with the
            ' same whole-day, inclusive text comparison. Orders whose upd_dt is NULL never match.
            strsql += " where convert(varchar(10),a.upd_dt,120) >='" & dtfrom.ToString("yyyy-MM-dd") & "' "
            ' The upper bound is the whole dtTo day. An update made at any time on that day is
            ' inside the range; one made just after midnight on the next day is not.
            strsql += " and  convert(varchar(10),a.upd_dt,120) <='" & dtTo.ToString("yyyy-MM-dd") & "' "
            ' Only rows with status 18 are returned.
            strsql += " and  status = 18 "
            ' This test keeps an order only if its workshop code has a tbl_mst_location row and
            ' that row's type is W. Both conditions are needed because the location join is INNER.
            strsql += " and  location.loc_type = 'W' "
            ' There is no second sort key, so rows that share an ord_no come back in whatever
            ' order the server chooses.
            strsql += " order by a.ord_no "

            ' The connection string is looked up again on every call, so a change to the session's
            ' DBConnection entry takes effect on the next report run.
            Return (SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strsql))
        Catch ex As Exception
            Dim objException As New fccException
            objException.GetErrorMessage(ex, "in List DataHeader() of clsSerNokiaRepHandler ")
            ' This is the same log-then-rethrow path as the other header queries: the caller gets
            ' the original exception once GetErrorMessage has seen it.
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Same query text as ListDataHeaderNOLCloseForLannodex.
    ''' </summary>
    Public Function ListDataHeaderNOLCloseForLannodex2008(ByVal dtfrom As Date, ByVal dtTo As Date) As DataSet
        'Purpose: Returns Dataset for Order
        Try
            ' Orders are picked by the day their upd_dt falls on. When upd_dt and logistic_out_dt
            ' fall on different days, the same order can land in a different range here than in
            ' the service-out queries.
            Dim strsql As String

            ' QC_tech is the user name on the status 11 row with the latest login_dt for the
            ' order. If the order has no status 11 row, the value is ''. If two status 11 rows
            ' share that latest login_dt, the scalar subquery returns more than one value and the
            ' whole query fails.
            strsql = "select  " &
            "(case substring(p.phone1,1,1) when '0' then 'SR' else 'W' end  ) cust_type, " &
            "(select custm_name from tbl_mst_customer where custm_code=a.custm_code) custm_name, " &
            "p.phone1,  " &
            "a.wksp_code, " &
            "a.ord_no, " &
            "a.sympt_code1 cust_sympt , " &
            "b.ser_code, " &
            "a.mobile_vfy,  " &
            "'' transport , " &
            "a.mobile_slno, " &
            "(SELECT TOP 1 product_code FROM tbl_ser_order_alloc WHERE ord_no =a.ord_no)prod_code, " &
            "isnull(g.wty_nol_start_dt,'')wty_nol_start_dt , " &
            "a.billing_type, " &
            "convert(varchar(10),a.trn_dt,103) receiving_dt, " &
            "convert(varchar(10),a.logistic_in_dt,103)service_in,  " &
            "convert(varchar(10),a.logistic_out_dt,103)service_out, " &
            "datepart(week,logistic_out_dt) week_ ,  " &
            "c.swap_dt swap_dt,  " &
            "isnull(c.ser_mobile_slno,'')ser_mobile_slno, " &
            "'' sw_part_code , " &
            "'' sw_prod_code , " &
            "b.ser_level, " &
            "a.model_code, " &
            "DATEDIFF(DAy, a.trn_dt,a.logistic_out_dt) tat_total,  " &
            "DATEDIFF(DAy, a.logistic_in_dt,a.logistic_out_dt) tat_workshop, " &
            "(Select user_name from tbl_mst_user uu where uu.user_code = a.tech_code) tech_name , " &
            "isnull((select user_name from tbl_ser_order_status s , tbl_mst_user uu where uu.user_code = s.user_code and s.ord_no = a.ord_no and s.status = 11 and login_dt = (select max(ss.login_dt) from tbl_ser_order_status ss where ss.ord_no = a.ord_no and ss.status =11 )),'') QC_tech , " &
            "a.qlty_approved_status, " &
            "a.rpt_problem, " &
            "b.tech_rmk, " &
            "a.wksp_rmk, " &
            "isnull((select sum(spares_charge) from tbl_ser_ord_estimate_det d where d.ord_no = a.ord_no and d.chargeable ='N'),'0')spare_charge_total_not_invoiced, " &
            "isnull((select sum(spares_charge) from tbl_ser_ord_estimate_det d where d.ord_no = a.ord_no and d.chargeable ='Y'),'0')spare_charge_total_invoiced, " &
            "isnull(z.labour_charge,'0')labour_charge,  " &
            "isnull(z.labour_charge,'0')labour_charge,  " &
            "isnull(z.maintenance_Disc,'0')maintenance_Disc,  " &
            "isnull(z.shw_disc,'0')shw_disc, " &
            "isnull(z.grand_total ,'0')inv_amt, " &
            "isnull(z.inv_no,'')inv_no, " &
            "'' custm_psno ," &
            "'' swap_psno  ," &
            "'' other_comment  ," &
            "'' nokia_comment  " &
            "FROM tbl_ser_order a " &
            "INNER JOIN  	tbl_ser_ord_estimate_hdr b ON a.ord_no = b.ord_no  " &
            "LEFT JOIN 	tbl_gen_warranty g 	   ON a.mobile_slno = g.mobile_slno  " &
            "LEFT OUTER JOIN tbl_ser_swap_isu c  ON b.ord_no = c.ord_no  " &
            "LEFT JOIN 	tbl_ser_invoice_hdr z  ON a.ord_no = z.ord_no   " &
            "LEFT JOIN 	tbl_mst_customer p 	   ON p.custm_code = a.custm_code " &
            "INNER JOIN 	tbl_mst_location location  ON (location.loc_code = a.wksp_code) "

            ' If dtfrom is later than dtTo, both tests cannot hold at once, so an empty DataSet
            ' comes back rather than an error.
            strsql += " where convert(varchar(10),a.upd_dt,120) >='" & dtfrom.ToString("yyyy-MM-dd") & "' "
            strsql += " and  convert(varchar(10),a.upd_dt,120) <='" & dtTo.ToString("yyyy-MM-dd") & "' "
            ' The status and date tests are joined with AND, so an order updated inside the range
            ' but not at status 18 is left out.
            strsql += " and  status = 18 "
            strsql += " and  location.loc_type = 'W' "
            strsql += " order by a.ord_no "

            ' The query text is run as CommandType.Text, so the dates reach the server as literal
            ' text inside the statement and not as parameters.
            Return (SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strsql))
        Catch ex As Exception
            Dim objException As New fccException
            objException.GetErrorMessage(ex, "in List DataHeader() of clsSerNokiaRepHandler ")
            ' Callers see the original exception after logging, as with the other header methods.
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Same columns as ListDataHeader with wty_nol_start_dt added as the last column, so every
    ''' earlier ordinal stays where it was.
    ''' </summary>
    Public Function ListDataHeaderNOL(ByVal dtfrom As Date, ByVal dtTo As Date) As DataSet
        'Purpose: Returns Dataset for Order
        Try
            ' Ordinals 0 to 38 match ListDataHeader. The added wty_nol_start_dt sits at 39 and is
            ' the raw column value, not converted, unlike the style 103 text of wty_start_dt at
            ' 19.
            Dim strsql As String

            ' The warranty table is read twice: once through the LEFT JOIN g and once in the
            ' scalar subquery at ordinal 19. If one mobile_slno had two warranty rows, the join
            ' alone would only repeat the output row, but the subquery would return two values and
            ' the whole query would fail.
            strsql = "select " &
            " a.ord_no," &
            " b.ser_code, " &
            " b.ser_level, " &
            " b.labour_charge, " &
            " a.mobile_slno, " &
            " (SELECT TOP 1 product_code FROM tbl_ser_order_alloc WHERE ord_no =a.ord_no), " &
            " a.model_code, " &
            " b.sw_ver_old, " &
            " b.sw_ver_new, " &
            " a.billing_type, " &
            " convert(varchar(10),a.trn_dt,103),convert(varchar(10),a.logistic_in_dt,103), " &
            " convert(varchar(10),a.logistic_out_dt,103), " &
            " c.swap_dt, " &
            " c.ser_mobile_slno, " &
            " b.sticker_Y_N, " &
            " (select custm_name from tbl_mst_customer where custm_code=a.custm_code), " &
            " DATEDIFF(DAy, a.trn_dt,a.logistic_out_dt), " &
            " DATEDIFF(DAy, a.logistic_in_dt,a.logistic_out_dt), " &
            " (select convert(varchar(10),wty_start_dt,103)  " &
            " from tbl_gen_warranty where mobile_slno =a.mobile_slno), " &
            " z.spare_charge_total, " &
            " z.labour_charge, " &
            " z.maintenance_Disc, " &
            " z.grand_total, " &
            " z.inv_no, " &
            " z.shw_disc, " &
            " p.phone1, " &
            " a.tech_code,  " &
            " a.wksp_code,  " &
            " a.qlty_approved_status, " &
            " a.wksp_rmk, " &
            " b.tech_rmk, " &
            " a.rpt_problem, " &
            " b.upd_by, " &
            " b.total_spares_charge, " &
            " b.labour_charge, " &
            " g.mobile_psn, " &
            " a.billing_type, " &
            " a.mobile_vfy, " &
            " g.wty_nol_start_dt " &
            " FROM tbl_ser_order a INNER JOIN " &
            " tbl_ser_ord_estimate_hdr b ON a.ord_no = b.ord_no " &
            " LEFT JOIN tbl_gen_warranty g ON a.mobile_slno = g.mobile_slno " &
            " LEFT OUTER JOIN  tbl_ser_swap_isu c ON b.ord_no = c.ord_no " &
            " LEFT JOIN tbl_ser_invoice_hdr z ON a.ord_no = z.ord_no  " &
            " LEFT JOIN tbl_mst_customer p ON p.custm_code = a.custm_code inner join tbl_mst_location location on (location.loc_code = a.wksp_code)"

            ' A NULL logistic_out_dt converts to NULL, and a comparison with NULL is never true,
            ' so orders not yet sent out never match.
            strsql += " where convert(varchar(10),a.logistic_out_dt,120) >='" & dtfrom.ToString("yyyy-MM-dd") & "'"
            strsql += " and convert(varchar(10),a.logistic_out_dt,120)  <='" & dtTo.ToString("yyyy-MM-dd") & "' and location.loc_type = 'W'"
            strsql += " order by a.ord_no "
            ' The DataSet comes back exactly as SqlHelper filled it, with unnamed columns that
            ' must be read by ordinal.
            Return (SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strsql))
        Catch ex As Exception
            Dim objException As New fccException
            objException.GetErrorMessage(ex, "in List DataHeader() of clsSerNokiaRepHandler ")
            ' Same logging text and rethrow as the other header variants.
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Like ListDataHeaderNOL, but swap_reason is inserted before wty_nol_start_dt. That moves
    ''' wty_nol_start_dt one position later than in ListDataHeaderNOL.
    ''' </summary>
    Public Function ListDataHeaderNOL2008(ByVal dtfrom As Date, ByVal dtTo As Date) As DataSet
        'Purpose: Returns Dataset for Order
        Try
            ' swap_reason takes ordinal 39 and wty_nol_start_dt moves to 40. Code that reads the
            ' warranty date at 39 from ListDataHeaderNOL must read 40 here.
            Dim strsql As String

            ' swap_reason, swap_dt and ser_mobile_slno all come from the LEFT JOIN c, so all three
            ' are NULL for an order with no swap row.
            strsql = "select " &
            " a.ord_no," &
            " b.ser_code, " &
            " b.ser_level, " &
            " b.labour_charge, " &
            " a.mobile_slno, " &
            " (SELECT TOP 1 product_code FROM tbl_ser_order_alloc WHERE ord_no =a.ord_no), " &
            " a.model_code, " &
            " b.sw_ver_old, " &
            " b.sw_ver_new, " &
            " a.billing_type, " &
            " convert(varchar(10),a.trn_dt,103),convert(varchar(10),a.logistic_in_dt,103), " &
            " convert(varchar(10),a.logistic_out_dt,103), " &
            " c.swap_dt, " &
            " c.ser_mobile_slno, " &
            " b.sticker_Y_N, " &
            " (select custm_name from tbl_mst_customer where custm_code=a.custm_code), " &
            " DATEDIFF(DAy, a.trn_dt,a.logistic_out_dt), " &
            " DATEDIFF(DAy, a.logistic_in_dt,a.logistic_out_dt), " &
            " (select convert(varchar(10),wty_start_dt,103)  " &
            " from tbl_gen_warranty where mobile_slno =a.mobile_slno), " &
            " z.spare_charge_total, " &
            " z.labour_charge, " &
            " z.maintenance_Disc, " &
            " z.grand_total, " &
            " z.inv_no, " &
            " z.shw_disc, " &
            " p.phone1, " &
            " a.tech_code,  " &
            " a.wksp_code,  " &
            " a.qlty_approved_status, " &
            " a.wksp_rmk, " &
            " b.tech_rmk, " &
            " a.rpt_problem, " &
            " b.upd_by, " &
            " b.total_spares_charge, " &
            " b.labour_charge, " &
            " g.mobile_psn, " &
            " a.billing_type, " &
            " a.mobile_vfy, " &
            " c.swap_reason, " &
            " g.wty_nol_start_dt " &
            " FROM tbl_ser_order a INNER JOIN " &
            " tbl_ser_ord_estimate_hdr b ON a.ord_no = b.ord_no " &
            " LEFT JOIN tbl_gen_warranty g ON a.mobile_slno = g.mobile_slno " &
            " LEFT OUTER JOIN  tbl_ser_swap_isu c ON b.ord_no = c.ord_no " &
            " LEFT JOIN tbl_ser_invoice_hdr z ON a.ord_no = z.ord_no  " &
            " LEFT JOIN tbl_mst_customer p ON p.custm_code = a.custm_code inner join tbl_mst_location location on (location.loc_code = a.wksp_code)"

            ' The date and workshop filters are the same as in ListDataHeader, so this variant and
            ' that one select the same orders.
            strsql += " where convert(varchar(10),a.logistic_out_dt,120) >='" & dtfrom.ToString("yyyy-MM-dd") & "'"
            strsql += " and convert(varchar(10),a.logistic_out_dt,120)  <='" & dtTo.ToString("yyyy-MM-dd") & "' and location.loc_type = 'W'"
            strsql += " order by a.ord_no "
            ' Runs against the same session-chosen connection as every other method here.
            Return (SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strsql))
        Catch ex As Exception
            Dim objException As New fccException
            objException.GetErrorMessage(ex, "in List DataHeader() of clsSerNokiaRepHandler ")
            ' Logged under the same location text as the other header variants before it is thrown
            ' again.
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Named-column form of the header query, filtered on service-out date in dtfrom..dtTo. Callers
    ''' can read these columns by alias instead of position.
    ''' </summary>
    Public Function ListDataHeaderNokiaReport(ByVal dtfrom As Date, ByVal dtTo As Date) As DataSet
        'Purpose: Returns Dataset for Order
        Try
            ' Columns without an alias, such as phone1, wksp_code, ord_no and ser_code, keep their
            ' source column names in the DataTable.
            Dim strsql As String

            ' The two spare-charge sums split the estimate lines by chargeable: with lines of 100
            ' marked N and 50 marked Y, not_invoiced is 100 and invoiced is 50. Lines with any
            ' other chargeable value are in neither sum. An order with no lines gets 0 in both,
            ' through isnull. These sums do not test active. The two labour_charge columns are
            ' both isnull(z.labour_charge,'0'), so they always carry the same value.
            strsql = "select  " &
            "(case substring(p.phone1,1,1) when '0' then 'SR' else 'W' end  ) cust_type, " &
            "(select custm_name from tbl_mst_customer where custm_code=a.custm_code) custm_name, " &
            "p.phone1,  " &
            "a.wksp_code, " &
            "a.ord_no, " &
            "a.sympt_code1 cust_sympt , " &
            "b.ser_code, " &
            "a.mobile_vfy,  " &
            "'' transport , " &
            "a.mobile_slno, " &
            "(SELECT TOP 1 product_code FROM tbl_ser_order_alloc WHERE ord_no =a.ord_no)prod_code, " &
            "isnull(g.wty_nol_start_dt,'')wty_nol_start_dt , " &
            "a.billing_type, " &
            "convert(varchar(10),a.trn_dt,103) receiving_dt, " &
            "convert(varchar(10),a.logistic_in_dt,103)service_in,  " &
            "convert(varchar(10),a.logistic_out_dt,103)service_out, " &
            "datepart(week,logistic_out_dt) week_ ,  " &
            "c.swap_dt swap_dt,  " &
            "isnull(c.ser_mobile_slno,'')ser_mobile_slno, " &
            "'' sw_part_code , " &
            "'' sw_prod_code , " &
            "b.ser_level, " &
            "a.model_code, " &
            "DATEDIFF(DAy, a.trn_dt,a.logistic_out_dt) tat_total,  " &
            "DATEDIFF(DAy, a.logistic_in_dt,a.logistic_out_dt) tat_workshop, " &
            "(Select user_name from tbl_mst_user uu where uu.user_code = a.tech_code) tech_name , " &
            "isnull((select user_name from tbl_ser_order_status s , tbl_mst_user uu where uu.user_code = s.user_code and s.ord_no = a.ord_no and s.status = 11 and login_dt = (select max(ss.login_dt) from tbl_ser_order_status ss where ss.ord_no = a.ord_no and ss.status =11 )),'') QC_tech , " &
            "a.qlty_approved_status, " &
            "a.rpt_problem, " &
            "b.tech_rmk, " &
            "a.wksp_rmk, " &
            "isnull((select sum(spares_charge) from tbl_ser_ord_estimate_det d where d.ord_no = a.ord_no and d.chargeable ='N'),'0')spare_charge_total_not_invoiced, " &
            "isnull((select sum(spares_charge) from tbl_ser_ord_estimate_det d where d.ord_no = a.ord_no and d.chargeable ='Y'),'0')spare_charge_total_invoiced, " &
            "isnull(z.labour_charge,'0')labour_charge,  " &
            "isnull(z.labour_charge,'0')labour_charge,  " &
            "isnull(z.maintenance_Disc,'0')maintenance_Disc,  " &
            "isnull(z.shw_disc,'0')shw_disc, " &
            "isnull(z.grand_total ,'0')inv_amt, " &
            "isnull(z.inv_no,'')inv_no, " &
            "'' custm_psno ," &
            "'' swap_psno  ," &
            "'' other_comment  ," &
            "'' nokia_comment  " &
            "FROM tbl_ser_order a " &
            "INNER JOIN  	tbl_ser_ord_estimate_hdr b ON a.ord_no = b.ord_no  " &
            "LEFT JOIN 	tbl_gen_warranty g 	   ON a.mobile_slno = g.mobile_slno  " &
            "LEFT OUTER JOIN tbl_ser_swap_isu c 	   ON b.ord_no = c.ord_no  " &
            "LEFT JOIN 	tbl_ser_invoice_hdr z 	   ON a.ord_no = z.ord_no   " &
            "LEFT JOIN 	tbl_mst_customer p 	   ON p.custm_code = a.custm_code " &
            "INNER JOIN 	tbl_mst_location location  ON (location.loc_code = a.wksp_code) "

            ' These clause strings start without a leading space. They rely on the join text above
            ' ending in a space so that the WHERE keyword stays separate.
            strsql += "where convert(varchar(10),a.logistic_out_dt,120) >='" & dtfrom.ToString("yyyy-MM-dd") & "'  "
            strsql += "and convert(varchar(10),a.logistic_out_dt,120)   <='" & dtTo.ToString("yyyy-MM-dd") & "' "
            strsql += "and location.loc_type = 'W' "
            strsql += "order by a.ord_no "
            ' The returned table carries the aliases above, so callers can look up cust_type,
            ' inv_amt and the others by name.
            Return (SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strsql))
        Catch ex As Exception
            Dim objException As New fccException
            objException.GetErrorMessage(ex, "in List DataHeader() of clsSerNokiaRepHandler ")
            ' Logged and thrown again like the positional header queries.
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Same as ListDataHeaderNokiaReport, with swap_reason added as the last column.
    ''' </summary>
    Public Function ListDataHeaderNokiaReport2008(ByVal dtfrom As Date, ByVal dtTo As Date) As DataSet
        'Purpose: Returns Dataset for Order
        Try
            ' swap_reason comes after every existing column, so each named column keeps its
            ' position from the base query.
            Dim strsql As String

            ' week_ is DATEPART(week) of logistic_out_dt. It counts weeks from the one containing
            ' the first day of the year and depends on the server's DATEFIRST setting. swap_reason
            ' comes from the LEFT JOIN c, so it is NULL when the order has no swap row.
            strsql = "select  " &
            "(case substring(p.phone1,1,1) when '0' then 'SR' else 'W' end  ) cust_type, " &
            "(select custm_name from tbl_mst_customer where custm_code=a.custm_code) custm_name, " &
            "p.phone1,  " &
            "a.wksp_code, " &
            "a.ord_no, " &
            "a.sympt_code1 cust_sympt , " &
            "b.ser_code, " &
            "a.mobile_vfy,  " &
            "'' transport , " &
            "a.mobile_slno, " &
            "(SELECT TOP 1 product_code FROM tbl_ser_order_alloc WHERE ord_no =a.ord_no)prod_code, " &
            "isnull(g.wty_nol_start_dt,'')wty_nol_start_dt , " &
            "a.billing_type, " &
            "convert(varchar(10),a.trn_dt,103) receiving_dt, " &
            "convert(varchar(10),a.logistic_in_dt,103)service_in,  " &
            "convert(varchar(10),a.logistic_out_dt,103)service_out, " &
            "datepart(week,logistic_out_dt) week_ ,  " &
            "c.swap_dt swap_dt,  " &
            "isnull(c.ser_mobile_slno,'')ser_mobile_slno, " &
            "'' sw_part_code , " &
            "'' sw_prod_code , " &
            "b.ser_level, " &
            "a.model_code, " &
            "DATEDIFF(DAy, a.trn_dt,a.logistic_out_dt) tat_total,  " &
            "DATEDIFF(DAy, a.logistic_in_dt,a.logistic_out_dt) tat_workshop, " &
            "(Select user_name from tbl_mst_user uu where uu.user_code = a.tech_code) tech_name , " &
            "isnull((select user_name from tbl_ser_order_status s , tbl_mst_user uu where uu.user_code = s.user_code and s.ord_no = a.ord_no and s.status = 11 and login_dt = (select max(ss.login_dt) from tbl_ser_order_status ss where ss.ord_no = a.ord_no and ss.status =11 )),'') QC_tech , " &
            "a.qlty_approved_status, " &
            "a.rpt_problem, " &
            "b.tech_rmk, " &
            "a.wksp_rmk, " &
            "isnull((select sum(spares_charge) from tbl_ser_ord_estimate_det d where d.ord_no = a.ord_no and d.chargeable ='N'),'0')spare_charge_total_not_invoiced, " &
            "isnull((select sum(spares_charge) from tbl_ser_ord_estimate_det d where d.ord_no = a.ord_no and d.chargeable ='Y'),'0')spare_charge_total_invoiced, " &
            "isnull(z.labour_charge,'0')labour_charge,  " &
            "isnull(z.labour_charge,'0')labour_charge,  " &
            "isnull(z.maintenance_Disc,'0')maintenance_Disc,  " &
            "isnull(z.shw_disc,'0')shw_disc, " &
            "isnull(z.grand_total ,'0')inv_amt, " &
            "isnull(z.inv_no,'')inv_no, " &
            "'' custm_psno ," &
            "'' swap_psno  ," &
            "'' other_comment  ," &
            "'' nokia_comment  " &
            ", c.swap_reason  " &
            "FROM tbl_ser_order a " &
            "INNER JOIN  	tbl_ser_ord_estimate_hdr b ON a.ord_no = b.ord_no  " &
            "LEFT JOIN 	tbl_gen_warranty g 	   ON a.mobile_slno = g.mobile_slno  " &
            "LEFT OUTER JOIN tbl_ser_swap_isu c 	   ON b.ord_no = c.ord_no  " &
            "LEFT JOIN 	tbl_ser_invoice_hdr z 	   ON a.ord_no = z.ord_no   " &
            "LEFT JOIN 	tbl_mst_customer p 	   ON p.custm_code = a.custm_code " &
            "INNER JOIN 	tbl_mst_location location  ON (location.loc_code = a.wksp_code) "

            ' Same inclusive whole-day test on logistic_out_dt as the base named-column query.
            strsql += "where convert(varchar(10),a.logistic_out_dt,120) >='" & dtfrom.ToString("yyyy-MM-dd") & "'  "
            strsql += "and convert(varchar(10),a.logistic_out_dt,120)   <='" & dtTo.ToString("yyyy-MM-dd") & "' "
            strsql += "and location.loc_type = 'W' "
            strsql += "order by a.ord_no "
            ' The DataSet is returned unchanged; its last column is swap_reason.
            Return (SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strsql))
        Catch ex As Exception
            Dim objException As New fccException
            objException.GetErrorMessage(ex, "in List DataHeader() of clsSerNokiaRepHandler ")
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the active estimate lines for one order.
    ''' </summary>
    Public Function ListDetails(ByVal strOrderNumber As String) As DataSet
        ' Only estimate lines marked active='Y' are returned. The query has no ORDER BY, so line
        ' order is the server's choice.
        Try
            Dim strsql As String
            ' qty_estimate and spares_charge are returned per line, not totalled; callers that
            ' need a total add them up themselves.
            strsql = "select sympt_code,fault_code,key_repair,part_code,CCT,repair_module,qty_estimate,spares_charge"
            strsql += " from tbl_ser_ord_estimate_det where  active='Y'"
            strsql += " and ord_no=@ord_no"
            ' In VB the bound in Dim params(0) is the upper index, so this array holds exactly one
            ' parameter.
            Dim params(0) As SqlClient.SqlParameter
            ' A parameter whose value is Nothing is not sent to SQL Server, and the query then
            ' fails for lack of @ord_no. Passing '' instead makes a missing order number return an
            ' empty table.
            params(0) = New SqlClient.SqlParameter("@ord_no", If(strOrderNumber, String.Empty))
            ' This SqlHelper overload takes the parameter array, so @ord_no in the text is bound
            ' to params(0) by name.
            Return (SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strsql, params))
        Catch ex As Exception
            Dim objException As New fccException
            objException.GetErrorMessage(ex, "in List Details of clsSerNokiaRepHandler ")
            ' Thrown again after GetErrorMessage records it under the ListDetails location text.
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Same query text as ListDetails.
    ''' </summary>
    Public Function ListDetails2008(ByVal strOrderNumber As String) As DataSet
        ' Returns the same active estimate lines for one order as ListDetails.
        Try
            Dim strsql As String
            strsql = "select sympt_code,fault_code,key_repair,part_code,CCT,repair_module,qty_estimate,spares_charge"
            strsql += " from tbl_ser_ord_estimate_det where  active='Y'"
            strsql += " and ord_no=@ord_no"
            Dim params(0) As SqlClient.SqlParameter
            ' Same Nothing-to-empty-string rule as ListDetails, so a missing order number returns
            ' an empty table.
            params(0) = New SqlClient.SqlParameter("@ord_no", If(strOrderNumber, String.Empty))
            Return (SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strsql, params))
        Catch ex As Exception
            Dim objException As New fccException
            objException.GetErrorMessage(ex, "in List Details of clsSerNokiaRepHandler ")
            ' Shares the ListDetails location text in its log entry.
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Like ListDetails, but qty_estimate is returned twice, once as part_replaced. It also adds
    ''' chargeable and an always-empty report_YN column.
    ''' </summary>
    Public Function ListDetailsNokiaReport(ByVal strOrderNumber As String) As DataSet
        ' Reads the same active estimate lines as ListDetails, but with aliases that the
        ' named-column report uses.
        Try
            Dim strsql As String
            ' part_replaced and qty_estimate come from the same column, so they are always equal
            ' on each row. report_YN is '' on every row.
            strsql = "select sympt_code,fault_code,key_repair,part_code,CCT,repair_module,qty_estimate part_replaced,qty_estimate,spares_charge,'' report_YN ,chargeable from tbl_ser_ord_estimate_det where  active='Y' "
            strsql += " and ord_no=@ord_no"
            Dim params(0) As SqlClient.SqlParameter
            ' One parameter, sent with an empty-string fallback for a Nothing order number.
            params(0) = New SqlClient.SqlParameter("@ord_no", If(strOrderNumber, String.Empty))
            Return (SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strsql, params))
        Catch ex As Exception
            Dim objException As New fccException
            objException.GetErrorMessage(ex, "in List Details of clsSerNokiaRepHandler ")
            ' Rethrown after logging, like the other detail queries.
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Same query text as ListDetailsNokiaReport.
    ''' </summary>
    Public Function ListDetailsNokiaReport2008(ByVal strOrderNumber As String) As DataSet
        ' Same columns, filter and parameter handling as ListDetailsNokiaReport.
        Try
            Dim strsql As String
            strsql = "select sympt_code,fault_code,key_repair,part_code,CCT,repair_module,qty_estimate part_replaced,qty_estimate,spares_charge,'' report_YN ,chargeable from tbl_ser_ord_estimate_det where  active='Y' "
            strsql += " and ord_no=@ord_no"
            Dim params(0) As SqlClient.SqlParameter
            params(0) = New SqlClient.SqlParameter("@ord_no", If(strOrderNumber, String.Empty))
            ' Runs on the connection named by the session's DBConnection entry.
            Return (SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strsql, params))
        Catch ex As Exception
            Dim objException As New fccException
            objException.GetErrorMessage(ex, "in List Details of clsSerNokiaRepHandler ")
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Returns the repaired parts of one order, with symptom, fault and part descriptions.
    ''' </summary>
    Public Function ListDetailsNew(ByVal strOrderNumber As String) As DataSet
        ' strsql is declared outside Try, but only code inside Try uses it.
        Dim strsql As String
        Try
            ' strsql starts as Nothing. VB string concatenation treats Nothing as an empty string,
            ' so the first += yields just this text.
            strsql += "select sympt_code,fault_code,key_repair,part_code,CCT,repair_module,qty  "
            ' sympt_desc and fault_Desc both come from gp_desc of tbl_mst_group, read through two
            ' separate aliases.
            strsql += ",SYMP.gp_desc AS sympt_desc "
            strsql += ",FAT.gp_desc AS fault_Desc "
            strsql += ",isnull(STK.stk_desc,'') AS part_desc "
            strsql += "from tbl_ser_repair_parts  SOD "
            ' Inner joins drop any part row whose symptom or fault code has no tbl_mst_group row
            ' of the matching gp_code_def. A code stored twice under the same def repeats the part
            ' row.
            strsql += "INNER JOIN  tbl_mst_group SYMP ON SOD.sympt_code = SYMP.gp_code "
            strsql += "INNER JOIN  tbl_mst_group FAT ON SOD.fault_code = FAT.gp_code "
            ' A part code missing from tbl_mst_stock still returns its row, with part_desc set to
            ' ''.
            strsql += "LEFT OUTER JOIN  tbl_mst_stock STK ON SOD.part_code = STK.stk_code "
            strsql += "where ord_no=@ord_no  "
            ' Because both group joins are INNER, these gp_code_def tests act as part of the join.
            ' A part row survives only when its symptom code exists under 'symp' and its fault
            ' code exists under 'faul'; a symptom code stored only under 'faul' drops the row.
            strsql += "and SYMP.gp_code_def = 'symp' "
            strsql += "AND FAT.gp_code_def = 'faul' "
            ' A single-element parameter array for @ord_no. Unlike ListDetails, this query reads
            ' tbl_ser_repair_parts and does not test active.
            Dim params(0) As SqlClient.SqlParameter
            params(0) = New SqlClient.SqlParameter("@ord_no", If(strOrderNumber, String.Empty))
            ' The DataSet holds one table with ten columns: the seven part fields and the three
            ' descriptions.
            Return (SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strsql, params))
        Catch ex As Exception
            Dim objException As New fccException
            objException.GetErrorMessage(ex, "in List Details of clsSerNokiaRepHandler ")
            ' Rethrown after logging under the ListDetails location text.
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Same query text as ListDetailsNew.
    ''' </summary>
    Public Function ListDetailsNew2008(ByVal strOrderNumber As String) As DataSet
        ' Declared outside Try and starting as Nothing, as in ListDetailsNew.
        Dim strsql As String
        Try
            strsql += "select sympt_code,fault_code,key_repair,part_code,CCT,repair_module,qty  "
            strsql += ",SYMP.gp_desc AS sympt_desc "
            strsql += ",FAT.gp_desc AS fault_Desc "
            strsql += ",isnull(STK.stk_desc,'') AS part_desc "
            strsql += "from tbl_ser_repair_parts  SOD "
            strsql += "INNER JOIN  tbl_mst_group SYMP ON SOD.sympt_code = SYMP.gp_code "
            ' As in ListDetailsNew, the fault join is INNER, so a part whose fault code has no
            ' 'faul' group row is dropped.
            strsql += "INNER JOIN  tbl_mst_group FAT ON SOD.fault_code = FAT.gp_code "
            strsql += "LEFT OUTER JOIN  tbl_mst_stock STK ON SOD.part_code = STK.stk_code "
            strsql += "where ord_no=@ord_no  "
            strsql += "and SYMP.gp_code_def = 'symp' "
            strsql += "AND FAT.gp_code_def = 'faul' "
            Dim params(0) As SqlClient.SqlParameter
            params(0) = New SqlClient.SqlParameter("@ord_no", If(strOrderNumber, String.Empty))
            ' Returns the same ten-column table as ListDetailsNew.
            Return (SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strsql, params))
        Catch ex As Exception
            Dim objException As New fccException
            objException.GetErrorMessage(ex, "in List Details of clsSerNokiaRepHandler ")
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Runs spr_ser_get_sts with the two date strings passed through unchanged. Their format is
    ''' whatever the procedure expects, and SqlParameter sends them as text.
    ''' </summary>
    Public Function GetSTSData(ByVal from_dt As String, ByVal to_dt As String) As DataSet
        ' Unlike the header queries, the dates come in as strings and go out as parameters, not as
        ' text inside the statement.
        Try
            ' params(1) has upper index 1, so the array holds two parameters, one for each date.
            Dim params(1) As SqlClient.SqlParameter
            ' A String value makes SqlParameter infer an nvarchar type. A Nothing argument leaves
            ' the parameter unsent, so the procedure falls back to its own default for it if it
            ' declares one.
            params(0) = New SqlClient.SqlParameter("@from_dt", from_dt)
            params(1) = New SqlClient.SqlParameter("@to_dt", to_dt)
            ' With CommandType.StoredProcedure, the third argument is the procedure name rather
            ' than SQL text, and the two parameters are bound to it by name.
            Return (SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_ser_get_sts", params))
        Catch ex As Exception
            ' No error logging here, unlike the query methods. The exception goes straight back to
            ' the caller.
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Same procedure call as GetSTSData.
    ''' </summary>
    Public Function GetSTSData2008(ByVal from_dt As String, ByVal to_dt As String) As DataSet
        ' Same two string arguments, sent to spr_ser_get_sts in the same way.
        Try
            Dim params(1) As SqlClient.SqlParameter
            params(0) = New SqlClient.SqlParameter("@from_dt", from_dt)
            params(1) = New SqlClient.SqlParameter("@to_dt", to_dt)
            ' Uses the same procedure, parameters and session-chosen connection as GetSTSData.
            Return (SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_ser_get_sts", params))
        Catch ex As Exception
            ' As in GetSTSData, the exception is thrown again with no call to fccException.
            Throw ex
        End Try
    End Function
#End Region

End Class
#End Region
