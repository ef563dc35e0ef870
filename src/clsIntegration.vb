' Builds and runs three SQL queries that return invoice header and detail rows for a date range,
' optionally limited to one workshop, with store, account and customer codes from the tbl_sahli_
' tables. Each method assembles the SQL text, passes only the workshop code as a parameter, and
' runs it through SqlHelper.ExecuteDataset with the connection string whose appSettings key sits
' in Session("DBConnection"), so a live HTTP context with session state is required. The first
' query uses old-style *= joins; the second states them in ANSI form and also admits invoices
' whose estimate has a labour charge; the third divides amounts by that day's rate.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Configuration
Imports System.Web

Public Class clsIntegration
    ''' <summary>
    ''' Rows come one per invoice detail line; from_date and to_date both count as whole days.
    ''' </summary>
    Public Function GetServiceInvoicesToSahli(ByVal from_date As Date, ByVal to_date As Date, ByVal wksp_code As String) As DataSet
        Try
            Dim strsql As String = ""
            Dim sqlParams As New List(Of SqlParameter)
            strsql = " SELECT 	"
            ' A scalar subquery: more than one tbl_sahli_store row for a loc_code makes the whole
            ' query fail, and none gives NULL.
            strsql += "(select sahli_store_code from tbl_sahli_store where loc_code = o.wksp_code) sahli_store_code,"
            strsql += "sahli_account_code,sahli_customer_code,"
            strsql += "service_project_code, "
            'new add 31 mar 2011
            strsql += "(select sahli_store_code from tbl_sahli_store where loc_code = h.loc_code) L_loc_code,"

            strsql += "	h.inv_no,h.ord_no,h.trn_dt,h.maintenance_disc,h.shw_disc,h.wksp_charge,"
            strsql += " h.labour_charge,h.loaner_phone_cost,h.spare_charge_total,h.cash,"
            strsql += " d.stk_code,d.qty,d.price,d.chargeable "
            strsql += " FROM 	tbl_sahli_store ss,tbl_sahli_account sa,tbl_sahli_customer sc,"
            strsql += " tbl_ser_invoice_hdr h,tbl_ser_invoice_det d , tbl_ser_order o "
            strsql += " WHERE	h.ord_no=o.ord_no "
            ' *= keeps the header even when it has no detail lines.
            strsql += " AND	h.inv_no *=d.inv_no"
            ' Picks the store location for each order: W107 uses the order's loc_code; W001 maps
            ' loc S001 to W001 and W021 maps S037 to W021, both otherwise using loc_code; any
            ' other workshop uses its own code. For example, workshop W001 with loc S005 matches
            ' store S005, while workshop W050 matches W050. The =* keeps the order even with no
            ' store row.
            strsql += " AND	ss.loc_code =* (case o.wksp_code when 'W107' then o.loc_code  "
            strsql += " when 'W001' then (case o.loc_code when 'S001' then 'W001' else o.loc_code end) "
            strsql += " when 'W021' then (case o.loc_code when 'S037' then 'W021' else o.loc_code end) "
            strsql += " else o.wksp_code end) "
            ' Customer and account codes come from these outer joins, so they are NULL when no
            ' matching row exists, without dropping the invoice.
            strsql += " AND	o.loc_code 	     *= sc.loc_code"
            strsql += " AND	o.loc_code_deliv *= sa.shw_code"
            strsql += " AND	o.wksp_code 	 *= sa.wksp_code"
            ' CONVERT style 111 turns trn_dt into yyyy/mm/dd text, and the bounds are formatted
            ' the same way with the invariant culture, so the string comparison orders by date and
            ' takes both end days whole, whatever the time part.
            strsql += " AND	CONVERT(varchar(10),h.trn_dt,111) Between '" & from_date.ToString("yyyy/MM/dd", System.Globalization.CultureInfo.InvariantCulture) & "' AND '" & to_date.ToString("yyyy/MM/dd", System.Globalization.CultureInfo.InvariantCulture) & "' "
            ' Keeps an invoice only if it took cash or has at least one detail row.
            strsql += " AND	( (h.cash > 0) or (h.inv_no in (SELECT di.inv_no FROM tbl_ser_invoice_det di WHERE h.inv_no=di.inv_no))) "

            ' In VB, Nothing compares equal to String.Empty, so both Nothing and "" skip this
            ' filter and return every workshop.
            If Not wksp_code = String.Empty Then
                strsql += " AND	 o.wksp_code = @wksp_code"
                sqlParams.Add(New SqlParameter("@wksp_code", wksp_code))
            End If

            ' With the *= join above, this filter on the inner table is applied in the join, not
            ' after it: an invoice with no detail line of positive quantity stays, with empty detail
            ' columns.
            strsql += " AND	 d.qty > 0 "
            ' Sorting by inv_no keeps all detail lines of one invoice together.
            strsql += " ORDER BY h.inv_no"

            ' Session("DBConnection") holds the appSettings key, not the connection string itself;
            ' with no session value, ToString throws before the query runs.
            Dim dsInvoices As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strsql, sqlParams.ToArray())

            Return dsInvoices
        Catch ex As Exception
            Dim objException As New fccException
            objException.GetErrorMessage(ex, ex.Message & " in Get ServiceInvoicesToSahli() of clsIntegration ")
            Throw ex
        End Try
    End Function
    Public Function GetServiceInvoicesToSahli2008(ByVal from_date As Date, ByVal to_date As Date, ByVal wksp_code As String) As DataSet
        Try
            Dim strsql As String = ""
            Dim sqlParams As New List(Of SqlParameter)
            ' Same columns as the first query, plus brand_code and cat_code.
            strsql += " SELECT 	"
            strsql += " (select sahli_store_code from tbl_sahli_store where loc_code = o.wksp_code) sahli_store_code,"
            strsql += " sahli_account_code,sahli_customer_code,"
            strsql += " service_project_code, "
            strsql += " (select sahli_store_code from tbl_sahli_store where loc_code = h.loc_code) L_loc_code,"
            strsql += " h.inv_no,"
            strsql += " h.ord_no,"
            strsql += " h.trn_dt,"
            strsql += " h.maintenance_disc,"
            strsql += " h.shw_disc,"
            strsql += " h.wksp_charge,"
            strsql += " h.labour_charge,"
            strsql += " h.loaner_phone_cost,"
            strsql += " h.spare_charge_total,"
            strsql += " h.cash,"
            strsql += " d.stk_code,"
            strsql += " d.qty,d.price,"
            strsql += " d.chargeable,"
            ' ISNULL turns a missing model or stock row, or a NULL code, into '00'; each subquery
            ' must match at most one row.
            strsql += " isnull((select brand_code from tbl_mst_model where model_code =h.model_code),'00') brand_code,"
            strsql += " isnull((select cat_code from tbl_mst_stock where stk_code=o.stk_code),'00') cat_code "
            strsql += " FROM"
            strsql += " tbl_sahli_store ss"
            ' The right join keeps every order even without a store row, and the inner join below
            ' then narrows the rows to orders that have an invoice header.
            strsql += " Right Join"
            strsql += " tbl_ser_order o on ss.loc_code = (case o.wksp_code when 'W107' then o.loc_code  "
            strsql += " when 'W001' then (case o.loc_code when 'S001' then 'W001' else o.loc_code end) "
            strsql += " when 'W021' then (case o.loc_code when 'S037' then 'W021' else o.loc_code end) "
            strsql += " else o.wksp_code end) "
            strsql += " inner Join"
            strsql += " tbl_ser_invoice_hdr h on h.ord_no=o.ord_no "
            strsql += " Left Join"
            strsql += " tbl_ser_invoice_det d on h.inv_no =d.inv_no"
            strsql += " Left Join"
            strsql += " tbl_sahli_customer sc on o.loc_code = sc.loc_code"
            strsql += " Left Join"
            strsql += " tbl_sahli_account sa on	o.loc_code_deliv = sa.shw_code AND"
            strsql += "	o.wksp_code = sa.wksp_code"
            ' Estimate headers are joined only for the labour-charge test in the final filter.
            strsql += " left join tbl_ser_ord_estimate_hdr eh on  eh.ord_no=o.ord_no "
            strsql += " where	CONVERT(varchar(10),h.trn_dt,111) Between '" & from_date.ToString("yyyy/MM/dd", System.Globalization.CultureInfo.InvariantCulture) & "' AND '" & to_date.ToString("yyyy/MM/dd", System.Globalization.CultureInfo.InvariantCulture) & "' "
            strsql += " AND	( (h.cash > 0) or (h.inv_no in (SELECT di.inv_no FROM tbl_ser_invoice_det di WHERE h.inv_no=di.inv_no))) "

            If Not wksp_code = String.Empty Then
                strsql += " AND	 o.wksp_code = @wksp_code"
                sqlParams.Add(New SqlParameter("@wksp_code", wksp_code))
            End If
            ' Unlike the *= query, this filter sits in WHERE and runs after the joins: detail
            ' lines with zero quantity drop out, and an invoice with no detail row stays only when
            ' its order estimate shows a labour charge, with its detail columns NULL.
            strsql += " and (d.qty > 0 or eh.labour_charge>0 ) "
            strsql += " ORDER BY h.inv_no"
            Dim dsInvoices As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strsql, sqlParams.ToArray())

            Return dsInvoices
        Catch ex As Exception
            Dim objException As New fccException
            objException.GetErrorMessage(ex, ex.Message & " in Get ServiceInvoicesToSahli() of clsIntegration ")
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Same rows and filters as GetServiceInvoicesToSahli2008, but header amounts and detail price
    ''' are divided by the rate recorded on the invoice's day, while qty is left as is; a price of
    ''' 300 with a rate of 3.75 comes out as 80.
    ''' </summary>
    Public Function GetServiceInvoicesToSahli2008DollarValue(ByVal from_date As Date, ByVal to_date As Date, ByVal wksp_code As String) As DataSet
        Try
            Dim strsql As String = ""
            Dim sqlParams As New List(Of SqlParameter)
            strsql = " SELECT 	"
            strsql += "(select sahli_store_code from tbl_sahli_store where loc_code = o.wksp_code) sahli_store_code,"

            strsql += "sahli_account_code,sahli_customer_code,"
            strsql += "service_project_code, "
            'new add 31 mar 2011
            strsql += "(select sahli_store_code from tbl_sahli_store where loc_code = h.loc_code) L_loc_code,"

            ' The rate is converted to float, so its fractional part is kept. A rate of 0 makes
            ' the query fail.
            strsql += " h.inv_no,h.ord_no,h.trn_dt,h.maintenance_disc/convert(float,hes.dolarValue) maintenance_disc,h.shw_disc/convert(float,hes.dolarValue) shw_disc,h.wksp_charge/convert(float,hes.dolarValue) wksp_charge,"
            strsql += " h.labour_charge/convert(float,hes.dolarValue) labour_charge,h.loaner_phone_cost/convert(float,hes.dolarValue) loaner_phone_cost,h.spare_charge_total/convert(float,hes.dolarValue) spare_charge_total,h.cash/convert(float,hes.dolarValue) cash,"
            strsql += " d.stk_code,d.qty,d.price/convert(float,hes.dolarValue) price,d.chargeable ,isnull((select brand_code from tbl_mst_model where model_code =h.model_code),'00') brand_code,isnull((select cat_code from tbl_mst_stock where stk_code=o.stk_code),'00') cat_code "

            strsql += " FROM"
            strsql += " tbl_sahli_store ss"
            strsql += " Right Join"
            strsql += " tbl_ser_order o on ss.loc_code = (case o.wksp_code when 'W107' then o.loc_code  "
            strsql += " when 'W001' then (case o.loc_code when 'S001' then 'W001' else o.loc_code end) "
            strsql += " when 'W021' then (case o.loc_code when 'S037' then 'W021' else o.loc_code end) "
            strsql += " else o.wksp_code end) "
            strsql += " inner Join"
            strsql += " tbl_ser_invoice_hdr h on h.ord_no=o.ord_no "
            strsql += " Left Join"
            strsql += " tbl_ser_invoice_det d on h.inv_no =d.inv_no"
            strsql += " Left Join"
            strsql += " tbl_sahli_customer sc on o.loc_code = sc.loc_code"
            strsql += " Left Join"
            strsql += " tbl_sahli_account sa on	o.loc_code_deliv = sa.shw_code AND"
            strsql += "	o.wksp_code = sa.wksp_code"
            strsql += " left join tbl_ser_ord_estimate_hdr eh on  eh.ord_no=o.ord_no "

            ' Style 120 keeps the first ten characters, yyyy-mm-dd, so any rate row created on the
            ' same calendar day matches; two rate rows on one day would double every line of that
            ' day's invoices.
            strsql += " left join tbl_mst_dolar_history_ser hes on CONVERT(varchar(10), h.trn_dt, 120) =CONVERT(varchar(10), hes.created_dt, 120) "

            strsql += " WHERE "
            strsql += " h.ord_no=o.ord_no "
            ' Repeating the date match in WHERE turns the left join into an inner one: invoices
            ' from a day with no rate row are left out.
            strsql += " and CONVERT(varchar(10), h.trn_dt, 120) =CONVERT(varchar(10), hes.created_dt, 120) "
            strsql += " AND	CONVERT(varchar(10),h.trn_dt,111) Between '" & from_date.ToString("yyyy/MM/dd", System.Globalization.CultureInfo.InvariantCulture) & "' AND '" & to_date.ToString("yyyy/MM/dd", System.Globalization.CultureInfo.InvariantCulture) & "' "
            strsql += " AND	( (h.cash > 0) or (h.inv_no in (SELECT di.inv_no FROM tbl_ser_invoice_det di WHERE h.inv_no=di.inv_no))) "

            If Not wksp_code = String.Empty Then
                strsql += " AND	 o.wksp_code = @wksp_code"
                sqlParams.Add(New SqlParameter("@wksp_code", wksp_code))
            End If

            strsql += " and (d.qty > 0 or eh.labour_charge>0 ) "
            strsql += " ORDER BY h.inv_no"

            Dim dsInvoices As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strsql, sqlParams.ToArray())

            Return dsInvoices
        Catch ex As Exception
            Dim objException As New fccException
            objException.GetErrorMessage(ex, ex.Message & " in Get ServiceInvoicesToSahli() of clsIntegration ")
            Throw ex
        End Try
    End Function

End Class
