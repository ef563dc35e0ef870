Imports System.Collections.Generic
Imports System.Configuration
Imports System.Web.UI.WebControls
Imports Security.com.security.util

''' <summary>
''' Groups the showroom data-access routines and helper arithmetic. The queries cover sales,
''' returns, services, coupons, expenses and offers. Other members bind location drop-downs and
''' compute loyalty points. Every database call finds its connection string the same way: the
''' session value "DBConnection" is used as a key into AppSettings. Each such method therefore needs
''' a live HTTP context with that session entry set. The class is NotInheritable and declares no
''' fields, so calls share no state and the Shared members can be used without an instance.
''' </summary>
Public NotInheritable Class clsShowroom
    ''' <summary>
    ''' Carries transaction identifiers, a details text and a return value as plain strings. It has
    ''' no constructor or checks, so each field stays Nothing until assigned.
    ''' </summary>
    Public Structure structDetails
        Public trn_type As String
        Public trn_no As String
        Public inv_ref As String
        Public cash_custm_code As String
        Public details As String
        Public return_value As String
    End Structure
    ''' <summary>
    ''' Chooses the arithmetic TotalValue uses: int adds the items as whole numbers, dec adds them
    ''' as decimals.
    ''' </summary>
    Public Enum enumValType
        int = 0
        dec = 1
    End Enum
    ''' <summary>
    ''' Selects which table family LoadDailySalesSummary and LoadDailySalesSummary2008 query. Sales
    ''' reads the sales invoice tables, Services reads tbl_ser_invoice_hdr and SalesReturn reads the
    ''' return tables.
    ''' </summary>
    Public Enum enumSalesSummaryDescription
        Sales = 0
        Services = 1
        SalesReturn = 2
    End Enum

    '//**************************************************************************************
    '//	FUNCTION NAME		:	LoadDailySalesDetailsSummary
    '//	CREATION DATE		:	01/29/2006
    '//	CREATED FOR			:	Show Room
    '//	PURPOSE				:	Daily sales Sumamry
    '//	INPUT PARAMETERS	:	user code, rolename, str loc, cur date
    '//***************************************************************************************
    Public Function LoadDailySalesDetailsSummary(ByVal userCode As String, ByVal rolename As String, ByVal strLoc As String, ByVal strDate As String, ByVal userType As String) As DataSet
        Dim securityChecker As New Security.com.security.arch.AuthorizationManager
        ' Runs spr_ser_daily_sales with the three values built below and returns its result set
        ' unchanged. The array bound is 2, which in VB means three slots, indexes 0 to 2.
        Dim parameters() As SqlClient.SqlParameter = New SqlClient.SqlParameter(2) {}

        Try
            ' clsCategoryMasterHandler supplies the category condition for the given user type.
            ' Its text is sent as the @catCode value rather than being written into any query
            ' here.
            Dim clsCatMaster As New clsCategoryMasterHandler

            ' Substring(1, 4) keeps the four characters after the first, so "L0123x" gives "0123".
            ' strLoc must have at least five characters or an ArgumentOutOfRangeException is
            ' thrown, and Nothing throws a NullReferenceException.
            parameters(0) = New SqlClient.SqlParameter("@strLoc", strLoc.Substring(1, 4))
            ' CDate parses strDate with the current culture, so whether day or month comes first
            ' depends on the server's settings. The parsed value is then re-sent as year-month-day
            ' text, which does not depend on culture.
            parameters(1) = New SqlClient.SqlParameter("@strDate", CDate(strDate).ToString("yyyy-MM-dd"))
            parameters(2) = New SqlClient.SqlParameter("@catCode", clsCatMaster.getCategoryConstraintsCond(userType))
            ' The connection string is found in two steps: the session entry "DBConnection" names
            ' an AppSettings key, and that key's value is the connection string. A missing session
            ' entry throws on ToString before any query runs.
            Return SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_ser_daily_sales", parameters)
        Catch ex As Exception
            ' Rethrows, as every Catch block in this class does, so each failure reaches the
            ' caller instead of being turned into a return value.
            Throw ex
        End Try
    End Function

    Private Shared Function BuildInList(ByVal prefix As String, ByVal list As String, ByVal parameters As List(Of SqlClient.SqlParameter)) As String
        Dim names As New List(Of String)
        ' If(list, "") maps Nothing to an empty string, whose Split gives one empty item that the
        ' next check skips.
        For Each item As String In If(list, "").Split(","c)
            Dim value As String = item.Trim()
            ' Empty items from doubled or trailing commas, such as the middle of "a,,b", are
            ' dropped rather than sent as empty-string parameters.
            If value.Length = 0 Then Continue For
            ' The length test keeps a lone quote from counting as a quoted pair: "'" both starts
            ' and ends with a quote, and Substring(1, -1) would throw.
            If value.Length >= 2 AndAlso value.StartsWith("'") AndAlso value.EndsWith("'") Then
                ' Strips one pair of surrounding quotes and turns doubled quotes back into single
                ' ones, so the SQL-style literal "'it''s'" becomes it's. Unquoted items are sent
                ' as they are after trimming.
                value = value.Substring(1, value.Length - 2).Replace("''", "'")
            End If
            ' Names are numbered by the list's current Count, not by position in this call.
            ' Several calls sharing one list therefore never repeat a name: a "loc" call after two
            ' "reg" items starts at @loc2.
            Dim name As String = "@" & prefix & parameters.Count.ToString()
            parameters.Add(New SqlClient.SqlParameter(name, value))
            names.Add(name)
        Next
        ' Callers place this text inside IN (...). With no items it is empty, so the caller must
        ' add something after it for the list to be valid SQL.
        Return String.Join(",", names.ToArray())
    End Function

    ''' <summary>
    ''' Reports invoiced quantity per region, customer and day for the given regions and date range.
    ''' Any invoice line that appears as inv_line_no in tbl_sal_return_det is left out. Region codes
    ''' travel as parameters built by BuildInList; the two dates are formatted and written into the
    ''' query text.
    ''' </summary>
    Public Function LoadWholeSales(ByVal userCode As String, ByVal strReg As String, ByVal strFromDate As String, ByVal strToDate As String) As DataSet
        Try
            Dim parameters As New List(Of SqlClient.SqlParameter)
            ' Region placeholders are named @reg0, @reg1 and so on, in list order.
            Dim regList As String = BuildInList("reg", strReg, parameters)
            ' A trailing comma is added because the query closes the list with an empty-string
            ' literal. Two regions give "in (@reg0,@reg1,'')" and no regions give "in ('')". The
            ' IN list is therefore never empty, and the no-region case only matches a region code
            ' equal to ''.
            strReg = If(regList.Length > 0, regList & ",", "")
            Dim strSql As String = ""
            ' Style 111 renders trn_dt as year/month/day text. Grouping and ordering by it
            ' collapse each day's invoices into one row per region and customer, and the date
            ' column comes back as a string.
            strSql &= "select 	g.region_name region,c.custm_name customer,sum(d.qty) quantity,convert(varchar(20),h.trn_dt ,111) date"
            ' The tables are listed with commas and joined by the WHERE conditions that follow. A
            ' customer appears only with a matching region, invoice header and detail line.
            strSql &= " from	tbl_mst_customer 	c, 	tbl_mst_region 		g, 	tbl_sal_invoice_hdr 	h,tbl_sal_invoice_det d "
            strSql &= " where(c.region_code = g.region_code) "
            strSql &= " and	c.custm_code	= h.custm_code "
            strSql &= " and	h.inv_no	=d.inv_no "
            ' Adding 1 to a datetime adds one day, so the range runs from midnight of the from
            ' date up to and including midnight after the to date. Both bounds are parsed by CDate
            ' with the current culture and written as yyyy-MM-dd text.
            strSql &= " and	convert(datetime,h.trn_dt) between convert(datetime,'" & CDate(strFromDate).ToString("yyyy-MM-dd") & "') and  convert(datetime,'" & CDate(strToDate).ToString("yyyy-MM-dd") & "') + 1 and 	c.region_code in (" & strReg & "'')and 	d.line_no not in (select inv_line_no from tbl_sal_return_det)"
            ' The GROUP BY repeats the converted date expression exactly, so the date column in
            ' the SELECT is a grouped expression.
            strSql &= " group	by g.region_name,c.custm_name,convert(varchar(20),h.trn_dt ,111)"
            strSql &= " order	by g.region_name,c.custm_name,convert(varchar(20),h.trn_dt ,111)"
            ' Only the region parameters are passed; the dates need none because they are already
            ' in the text.
            Return SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSql, parameters.ToArray())
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Builds exactly the same query text and parameters as LoadWholeSales. The two are separate
    ''' copies, so a change to one does not reach the other.
    ''' </summary>
    Public Function LoadWholeSales2008(ByVal userCode As String, ByVal strReg As String, ByVal strFromDate As String, ByVal strToDate As String) As DataSet
        Try
            Dim parameters As New List(Of SqlClient.SqlParameter)
            Dim regList As String = BuildInList("reg", strReg, parameters)
            ' As in LoadWholeSales, the trailing comma lets the query's closing '' literal follow
            ' the placeholders.
            strReg = If(regList.Length > 0, regList & ",", "")
            Dim strSql As String = ""
            strSql &= "select 	g.region_name region,c.custm_name customer,sum(d.qty) quantity,convert(varchar(20),h.trn_dt ,111) date"
            strSql &= " from	tbl_mst_customer 	c, 	tbl_mst_region 		g, 	tbl_sal_invoice_hdr 	h,tbl_sal_invoice_det d "
            strSql &= " where(c.region_code = g.region_code) "
            strSql &= " and	c.custm_code	= h.custm_code "
            strSql &= " and	h.inv_no	=d.inv_no "
            ' Same date window as LoadWholeSales: from midnight of the from date up to and
            ' including midnight after the to date.
            strSql &= " and	convert(datetime,h.trn_dt) between convert(datetime,'" & CDate(strFromDate).ToString("yyyy-MM-dd") & "') and  convert(datetime,'" & CDate(strToDate).ToString("yyyy-MM-dd") & "') + 1 and 	c.region_code in (" & strReg & "'')and 	d.line_no not in (select inv_line_no from tbl_sal_return_det)"
            strSql &= " group	by g.region_name,c.custm_name,convert(varchar(20),h.trn_dt ,111)"
            strSql &= " order	by g.region_name,c.custm_name,convert(varchar(20),h.trn_dt ,111)"
            Return SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSql, parameters.ToArray())
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the total coupon_amount of coupons with status sold or exchanged whose sold_loc_code
    ''' is the given location and whose sold date falls on the given day. isnull turns an empty
    ''' match into 0, so the scalar is never NULL.
    ''' </summary>
    Public Function getLocationSoldCoupons(ByVal loc_code As String, ByVal today As String) As String
        Try
            Dim result As String
            Dim sql As String = ""
            sql &= " select isnull(sum(coupon_amount),0) "
            sql &= " FROM tbl_sal_coupon where status in ('sold','exchanged') and sold_loc_code = @loc_code "
            ' @today is read with style 103, so it must be day/month/year text. The window runs
            ' from that midnight to the next midnight inclusive, so a coupon sold exactly at the
            ' following midnight counts for both days.
            sql &= " and convert(datetime,sold_dt,102) between convert(datetime,@today,103) and convert(datetime,@today,103) + 1		  "
            ' ExecuteScalar returns an Object that is converted to String on assignment, so
            ' callers get the sum as text. Nothing arguments are sent as empty strings rather than
            ' left out.
            result = SqlHelper.ExecuteScalar(ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, sql, _
                New SqlClient.SqlParameter("@loc_code", If(loc_code, "")), New SqlClient.SqlParameter("@today", If(today, "")))
            Return result
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the total coupon_amount of coupons linked by inv_no to invoice headers dated on the
    ''' given day. Unlike getLocationSoldCoupons, the day comes from the invoice header and no
    ''' coupon status is tested.
    ''' </summary>
    Public Function getLocationExchangedCoupons(ByVal loc_code As String, ByVal today As String) As String
        Try
            Dim result As String
            Dim sql As String = ""
            sql &= " select  isnull(sum (coupon_amount),0) coupon_amount  "
            sql &= " from tbl_sal_invoice_hdr hdr inner join tbl_sal_coupon coupons on (hdr.inv_no = coupons.inv_no)"
            ' @today is again day/month/year text under style 103, and the window includes the
            ' next midnight.
            sql &= " where convert(datetime,hdr.trn_dt,102) between convert(datetime,@today,103) and convert(datetime,@today,103) + 1 and loc_code = @loc_code		"
            ' The parameters are listed in a different order from their use in the text; SqlClient
            ' matches them by name, so order does not matter.
            result = SqlHelper.ExecuteScalar(ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, sql, _
                New SqlClient.SqlParameter("@today", If(today, "")), New SqlClient.SqlParameter("@loc_code", If(loc_code, "")))
            Return result
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    '//**************************************************************************************
    '//	FUNCTION NAME		:	LoadDailySalesSummary
    '//	CREATION DATE		:	12/29/2005
    '//	CREATED FOR			:	Show Room
    '//***************************************************************************************
    Public Function LoadDailySalesSummary(ByRef oClsData As clsDailySalesSummary, _
    ByVal eSalesSummaryDescription As enumSalesSummaryDescription, _
    ByVal blnShowroomDiscount As Boolean, _
    ByVal blnBreakUp As Boolean) As Boolean

        ' Builds one SQL text in _StrSql from the summary kind and the two flags. In break-up mode
        ' it fills oClsData.breakup_list with a DataSet; otherwise it fills the scalar totals on
        ' oClsData from the first row. Filters come from oClsData: an empty location code selects
        ' every active location of type 'S', cat_code_in wins over cat_code_not_in, and
        ' daily_sales_summary_dt fixes a single calendar day.
        Dim _StrSql As New Text.StringBuilder
        Dim _StrWhere As String
        ' The result starts as False and becomes True only after the query has run. Failures are
        ' rethrown instead of returned, so a caller that gets a value back always gets True.
        LoadDailySalesSummary = False

        ' Records this method and class name through SecurityInfo before any query is built.
        SecurityInfo.setMethodName("LoadDailySalesSummary")
        SecurityInfo.setClsName("clsShowroom")

        Try
            ' Every branch appends to the same builder, and only the Services break-up path clears
            ' it first. The branches must therefore stay mutually exclusive for the builder to
            ' hold a single statement.
            Select Case eSalesSummaryDescription
                Case enumSalesSummaryDescription.Sales
                    ' Without the discount flag, Sales totals come from invoice detail lines. With
                    ' it, the block further down sums discount columns from the invoice headers
                    ' instead.
                    If blnShowroomDiscount = False Then

                        If blnBreakUp = False Then
                            ' Non-break-up mode wraps the inner aggregate so the reader's first
                            ' column is sumTotal. Break-up mode wraps a UNION of sales and returns
                            ' that is grouped by stock code.
                            _StrSql.Append("SELECT DSS.sumTotal FROM (")
                        Else
                            _StrSql.Append("SELECT distinct Final.stk_code,Final.stock_desc,sum(Final.stock_qty) stock_qty,sum(Final.sumTotal) sumTotal FROM(")
                        End If

                        _StrSql.Append("SELECT ")
                        If blnBreakUp = True Then
                            ' The stock description comes from a correlated subquery per stock
                            ' code rather than a join, so a code missing from tbl_mst_stock still
                            ' appears, with a NULL description.
                            _StrSql.Append("D.stk_code, (SELECT S.stk_desc FROM tbl_mst_stock AS S WHERE S.stk_code=D.stk_code) stock_desc ,")
                        End If
                        _StrSql.Append("SUM(D.qty) stock_qty , ")
                        If blnBreakUp = False Then
                            ' The non-break-up total is price times quantity with no discount
                            ' taken off; the break-up total subtracts D.disc. A line of 2 units at
                            ' 10 with disc 3 adds 20 here and 17 in break-up mode.
                            _StrSql.Append("SUM(D.price*D.qty) sumTotal ")
                        Else
                            _StrSql.Append("SUM(D.price*D.qty-D.disc) sumTotal ")
                        End If

                        _StrSql.Append("FROM tbl_sal_invoice_det AS D ")

                        ' WHERE 1=1 lets each later condition begin with AND, whichever ones are
                        ' added. Those conditions test H columns, so detail lines with no header
                        ' fail them despite the LEFT JOIN.
                        _StrSql.Append("LEFT JOIN tbl_sal_invoice_hdr AS H ON D.inv_no=H.inv_no WHERE 1=1 ")

                        ' The filter is kept in _StrWhere rather than appended directly. The
                        ' break-up query can then repeat the same conditions against the return
                        ' tables, whose aliases are also D and H.
                        _StrWhere = ""
                        ' VB string comparison treats Nothing as equal to String.Empty, so both
                        ' Nothing and "" take the all-showrooms branch. Any other code is bound
                        ' through @loc_code.
                        If oClsData.daily_sales_summary_loc_code <> String.Empty Then
                            _StrWhere &= " AND H.loc_code=@loc_code"
                        Else
                            ' All-locations case: only locations marked active 'Y' and of type 'S'
                            ' in tbl_mst_location are counted.
                            _StrWhere &= " AND H.loc_code IN (SELECT loc_code FROM tbl_mst_location WHERE active='Y' AND loc_type='S') "
                        End If

                        ' cat_code_in and cat_code_not_in are written into the IN lists verbatim,
                        ' so they must already be comma-separated SQL literals such as '00','01'.
                        ' When both are set, only cat_code_in is used.
                        If oClsData.cat_code_in <> String.Empty Then
                            _StrWhere += " AND D.cat_code IN (" & (oClsData.cat_code_in) & ")"
                        Else
                            If oClsData.cat_code_not_in <> String.Empty Then
                                _StrWhere += " AND D.cat_code NOT IN (" & (oClsData.cat_code_not_in) & ")"
                            End If
                        End If

                        ' Style 120 turns trn_dt into yyyy-mm-dd text, and daily_sales_summary_dt
                        ' is formatted the same way. The comparison therefore matches every time
                        ' of day on that date.
                        _StrWhere &= " AND Convert(VARCHAR(10),H.trn_dt,120)='" & (oClsData.daily_sales_summary_dt).ToString("yyyy-MM-dd") & "'"
                        _StrSql.Append(_StrWhere)

                        If blnBreakUp = False Then
                            ' Closing the derived table DSS leaves one row with the single column
                            ' sumTotal. That value is NULL when no lines match, and the reader
                            ' then keeps 0.
                            _StrSql.Append(") AS DSS")
                        Else
                            ' Break-up mode groups sales by stock code, then appends that code's
                            ' returns under the same filters as negative quantity and amount. The
                            ' outer GROUP BY nets them: 5 sold and 2 returned with amounts 50 and
                            ' 20 give quantity 3 and total 30.
                            _StrSql.Append(" GROUP BY D.stk_code")
                            _StrSql.Append(" UNION ")
                            ' Return quantities and amounts are wrapped in isnull and negated, so
                            ' a stock code with returns yields numbers rather than NULL.
                            _StrSql.Append(" SELECT D.stk_code, (SELECT S.stk_desc FROM tbl_mst_stock AS S WHERE S.stk_code=D.stk_code) stock_desc , ")
                            _StrSql.Append(" -(isnull(SUM(D.inv_qty),0) ) stock_qty , -(isnull(SUM(D.rev_amt),0) ) sumTotal ")
                            _StrSql.Append(" FROM tbl_sal_return_det AS D LEFT JOIN tbl_sal_return_hdr AS H ON D.ret_no=H.ret_no WHERE 1=1 ")
                            ' Reusing _StrWhere applies the same location, category and day
                            ' filters to the return header and detail columns.
                            _StrSql.Append(_StrWhere)
                            ' The outer query sums the sales and return rows of each stock code
                            ' and description into one row.
                            _StrSql.Append(" GROUP BY D.stk_code) as Final GROUP BY Final.stk_code,Final.stock_desc")
                        End If
                    End If

                    ' Discount totals exist only outside break-up mode. The three columns are read
                    ' by position into shw_disc_total, redeem_total and tot_disc_total.
                    If blnBreakUp = False And blnShowroomDiscount = True Then
                        _StrSql.Append("SELECT SUM(shw_disc) shw_disc, SUM(redeem) redeem,sum(total_disc) tot_disc  FROM tbl_sal_invoice_hdr")
                        _StrSql.Append(" WHERE ")
                        ' Same location rule as above, on tbl_sal_invoice_hdr without an alias. No
                        ' category filter applies because the discounts are read from headers.
                        If oClsData.daily_sales_summary_loc_code <> String.Empty Then
                            _StrSql.Append("loc_code=@loc_code")
                        Else
                            _StrSql.Append("loc_code IN (SELECT loc_code FROM tbl_mst_location WHERE active='Y' AND loc_type='S')")
                        End If
                        _StrSql.Append(" AND Convert(VARCHAR(10),trn_dt,120)='" & (oClsData.daily_sales_summary_dt).ToString("yyyy-MM-dd") & "' ")
                    End If

                ' Returns mirror Sales. Without the discount flag the total is rev_amt over return
                ' detail lines; with it, three reversal sums come from the return headers.
                Case enumSalesSummaryDescription.SalesReturn
                    If blnShowroomDiscount = False Then
                        ' Wrapping the SUM in DSS gives the reader one column, revTotal, which
                        ' goes into sum_total.
                        _StrSql.Append("SELECT DSS.revTotal FROM (SELECT SUM(D.rev_amt) revTotal ")
                        _StrSql.Append("FROM tbl_sal_return_det AS D ")
                        _StrSql.Append("LEFT JOIN tbl_sal_return_hdr AS H ON D.ret_no=H.ret_no WHERE 1=1 ")
                        If oClsData.daily_sales_summary_loc_code <> String.Empty Then
                            _StrSql.Append(" AND H.loc_code=@loc_code")
                        Else
                            _StrSql.Append(" AND H.loc_code IN (SELECT loc_code FROM tbl_mst_location WHERE active='Y' AND loc_type='S')")
                        End If

                        ' Same category rule as for Sales: cat_code_in is preferred, and both
                        ' lists are inserted verbatim.
                        If oClsData.cat_code_in <> String.Empty Then
                            _StrSql.Append(" AND D.cat_code IN (" & (oClsData.cat_code_in) & ")")
                        Else
                            If oClsData.cat_code_not_in <> String.Empty Then
                                _StrSql.Append(" AND D.cat_code NOT IN (" & (oClsData.cat_code_not_in) & ")")
                            End If
                        End If

                        ' The date filter also closes the DSS derived table, so the parenthesis
                        ' opened with the SELECT ends here.
                        _StrSql.Append(" AND Convert(VARCHAR(10),H.trn_dt,120)='" & (oClsData.daily_sales_summary_dt).ToString("yyyy-MM-dd") & "') AS DSS")

                    ElseIf blnShowroomDiscount = True Then
                        ' The column order shw_disc_reversal, unredeem, total_disc_reversal must
                        ' stay as it is, because the reader maps columns 0, 1 and 2 to
                        ' shw_disc_total, redeem_total and tot_disc_total.
                        _StrSql.Append("SELECT SUM(shw_disc_reversal) shw_disc_reversal, SUM(unredeem) unredeem , SUM(total_disc_reversal) total_disc_reversal FROM tbl_sal_return_hdr")
                        _StrSql.Append(" WHERE ")
                        If oClsData.daily_sales_summary_loc_code <> String.Empty Then
                            _StrSql.Append("loc_code=@loc_code")
                        Else
                            _StrSql.Append("loc_code IN (SELECT loc_code FROM tbl_mst_location WHERE active='Y' AND loc_type='S')")
                        End If
                        _StrSql.Append(" AND Convert(VARCHAR(10),trn_dt,120)='" & (oClsData.daily_sales_summary_dt).ToString("yyyy-MM-dd") & "' ")
                    End If

                ' Service totals read tbl_ser_invoice_hdr only, and the category fields are not
                ' used as filters. Instead cat_code_not_in acts as a switch: the value
                ' "loaner_phone_cost" sums that column in place of the charge formula.
                Case enumSalesSummaryDescription.Services
                    If blnShowroomDiscount = False Then
                        _StrSql.Append("SELECT SUM(")
                        If oClsData.cat_code_not_in = "loaner_phone_cost" Then
                            _StrSql.Append("loaner_phone_cost")
                        Else
                            ' Charge formula: spare parts plus workshop plus labour minus
                            ' maintenance discount, for example 30 + 10 + 15 - 5 = 50 for one
                            ' invoice.
                            _StrSql.Append("spare_charge_total+wksp_charge+labour_charge-maintenance_disc")
                        End If
                        _StrSql.Append(") FROM tbl_ser_invoice_hdr WHERE ")

                        If oClsData.daily_sales_summary_loc_code <> String.Empty Then
                            _StrSql.Append("loc_code=@loc_code")
                        Else
                            _StrSql.Append("loc_code IN (SELECT loc_code FROM tbl_mst_location WHERE active='Y' AND  loc_type='S')")
                        End If

                        _StrSql.Append(" AND (Convert(VARCHAR(10),trn_dt,120)='" & (oClsData.daily_sales_summary_dt).ToString("yyyy-MM-dd") & "')")

                    ElseIf blnShowroomDiscount = True Then
                        ' The third column is the constant 0, so the shared reader can still read
                        ' three columns.
                        _StrSql.Append("SELECT SUM(shw_disc) shw_disc, SUM(redeem_amt) redeem_amt , 0 item_disc FROM tbl_ser_invoice_hdr WHERE ")
                        If oClsData.daily_sales_summary_loc_code <> String.Empty Then
                            _StrSql.Append("loc_code=@loc_code")
                        Else
                            _StrSql.Append("loc_code IN (SELECT loc_code FROM tbl_mst_location WHERE active='Y' AND  loc_type='S')")
                        End If
                        _StrSql.Append(" AND (Convert(VARCHAR(10),trn_dt,120)='" & (oClsData.daily_sales_summary_dt).ToString("yyyy-MM-dd") & "')")
                    End If

                    ' Services break-up discards the total query built above and replaces it with
                    ' one row per qualifying service invoice.
                    If blnBreakUp = True Then
                        _StrSql.Remove(0, _StrSql.Length)

                        ' Style 8 renders trn_dt as hh:mi:ss, so trn_time holds only the time of
                        ' day.
                        _StrSql.Append("SELECT     a.inv_no,b.user_name,convert(varchar(10),a.trn_dt,8) as trn_time , c.custm_name, a.model_code, ")

                        If oClsData.cat_code_not_in = "loaner_phone_cost" Then
                            _StrSql.Append("(a.loaner_phone_cost)")
                        Else
                            _StrSql.Append("(a.spare_charge_total + a.wksp_charge + a.labour_charge - a.maintenance_disc)")
                        End If

                        ' amt follows the loaner switch, but total is always the charge formula
                        ' minus shw_disc. total and cash are converted to int, which drops the
                        ' fraction: charges 50.8 and shw_disc 7 give 43.
                        _StrSql.Append(" AS amt  ,a.shw_disc , a.maintenance_disc,convert(int,((a.spare_charge_total + a.wksp_charge + a.labour_charge - a.maintenance_disc)-a.shw_disc)) as total , convert(int,cash) as cash ")
                        ' The comma joins plus the WHERE conditions below require a matching user
                        ' and customer, so an invoice without either is not listed.
                        _StrSql.Append(" FROM tbl_ser_invoice_hdr a ,tbl_mst_user b,tbl_mst_customer c ")
                        _StrSql.Append(" WHERE  c.custm_code=a.custm_code and a.user_code=b.user_code and ")

                        If oClsData.daily_sales_summary_loc_code <> String.Empty Then
                            _StrSql.Append("(a.loc_code=@loc_code) ")
                        Else
                            _StrSql.Append(" (a.loc_code IN (SELECT loc_code FROM tbl_mst_location WHERE active='Y' AND  loc_type='S')) ")
                        End If

                        _StrSql.Append(" AND (Convert(VARCHAR(10),a.trn_dt,120)='" & (oClsData.daily_sales_summary_dt).ToString("yyyy-MM-dd") & "') ")

                        ' Only invoices with a positive amount for the chosen measure are listed,
                        ' so zero or negative invoices never appear in the break-up.
                        If oClsData.cat_code_not_in = "loaner_phone_cost" Then
                            _StrSql.Append("AND (a.loaner_phone_cost > 0)")
                        Else
                            _StrSql.Append("AND ((a.spare_charge_total + a.wksp_charge + a.labour_charge - a.maintenance_disc) > 0 ) ")
                        End If
                    End If

            End Select

            ' The @loc_code parameter is created on every path, even when the text uses the
            ' all-locations subquery and never names it. Nothing is sent as an empty string.
            Dim locParam As New SqlClient.SqlParameter("@loc_code", If(oClsData.daily_sales_summary_loc_code, ""))

            ' Break-up results go into breakup_list as a DataSet, and the scalar totals are left
            ' untouched in that mode.
            If blnBreakUp = True Then
                oClsData.breakup_list = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, _StrSql.ToString, locParam)
            Else
                Dim _SR As SqlClient.SqlDataReader

                ' The four totals are zeroed first, so a missing row or a NULL sum leaves 0 rather
                ' than a value from an earlier call on the same object.
                oClsData.sum_total = 0
                oClsData.shw_disc_total = 0
                oClsData.redeem_total = 0
                oClsData.tot_disc_total = 0

                If blnShowroomDiscount = False Then
                    _SR = SqlHelper.ExecuteReader(ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, _StrSql.ToString, locParam)
                    ' Only the first row is read. A SUM with no matching rows still returns one
                    ' row holding NULL, which the IsDBNull test turns into the zero set above.
                    If _SR.Read() = True Then
                        If Not IsDBNull(_SR(0)) Then oClsData.sum_total = CDec(_SR(0))
                    End If
                    _SR.Close()
                ElseIf blnShowroomDiscount = True Then
                    _SR = SqlHelper.ExecuteReader(ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, _StrSql.ToString, locParam)
                    If _SR.Read() = True Then
                        ' The three columns are read by position, so every discount query must
                        ' keep its select-list order.
                        If Not IsDBNull(_SR(0)) Then oClsData.shw_disc_total = CDec(_SR(0))
                        If Not IsDBNull(_SR(1)) Then oClsData.redeem_total = CDec(_SR(1))
                        If Not IsDBNull(_SR(2)) Then oClsData.tot_disc_total = CDec(_SR(2))
                    End If
                    _SR.Close()
                End If
                _SR = Nothing
            End If
            ' Reached only when the query ran without an exception.
            LoadDailySalesSummary = True

        Catch ex As Exception

            Throw ex
        End Try
    End Function

    Public Function LoadDailySalesTotal(ByRef curdt As String, ByRef locCode As String) As DataSet
        Try
            Dim _parameters() As SqlClient.SqlParameter
            ' Bound 1 gives two slots, one per parameter.
            _parameters = New SqlClient.SqlParameter(1) {}

            _parameters(0) = New SqlClient.SqlParameter("@dt", curdt)
            _parameters(1) = New SqlClient.SqlParameter("@locCoe ", locCode)

            Dim _DataSet As DataSet
            _DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_dailySalesTotalByCatCod", _parameters)
            Return _DataSet

        Catch ex As Exception

            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Same call shape as LoadDailySalesTotal, against spr_shw_dailySalesDetailsByCatCod. The date
    ''' text is passed as received, so its format is whatever the procedure expects.
    ''' </summary>
    Public Function LoadDailySalesDetails(ByRef curdt As String, ByRef locCode As String) As DataSet
        Try
            Dim _parameters() As SqlClient.SqlParameter
            _parameters = New SqlClient.SqlParameter(1) {}

            _parameters(0) = New SqlClient.SqlParameter("@dt", curdt)
            _parameters(1) = New SqlClient.SqlParameter("@locCoe ", locCode)

            Dim _DataSet As DataSet
            _DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_dailySalesDetailsByCatCod", _parameters)
            Return _DataSet

        Catch ex As Exception

            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Same call shape, against spr_shw_dailySalesOnlyDetailsByCatCod, with the same two parameter
    ''' names.
    ''' </summary>
    Public Function LoadDailySalesOnlyDetails(ByRef curdt As String, ByRef locCode As String) As DataSet
        Try
            Dim _parameters() As SqlClient.SqlParameter
            _parameters = New SqlClient.SqlParameter(1) {}

            _parameters(0) = New SqlClient.SqlParameter("@dt", curdt)
            _parameters(1) = New SqlClient.SqlParameter("@locCoe ", locCode)

            Dim _DataSet As DataSet
            _DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_dailySalesOnlyDetailsByCatCod", _parameters)
            Return _DataSet

        Catch ex As Exception

            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Same call shape for returns, against spr_shw_dailyREturnsOnlyDetailsByCatCod, with the same
    ''' two parameter names.
    ''' </summary>
    Public Function LoadDailyReturnsOnlyDetails(ByRef curdt As String, ByRef locCode As String) As DataSet
        Try
            Dim _parameters() As SqlClient.SqlParameter
            _parameters = New SqlClient.SqlParameter(1) {}

            _parameters(0) = New SqlClient.SqlParameter("@dt", curdt)
            _parameters(1) = New SqlClient.SqlParameter("@locCoe ", locCode)

            Dim _DataSet As DataSet
            _DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_dailyREturnsOnlyDetailsByCatCod", _parameters)
            Return _DataSet

        Catch ex As Exception

            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Same call shape, against spr_shw_dailySalesDescByCatCod; the DataSet is returned unchanged.
    ''' </summary>
    Public Function LoadDailySalesDesc(ByRef curdt As String, ByRef locCode As String) As DataSet
        Try
            Dim _parameters() As SqlClient.SqlParameter
            _parameters = New SqlClient.SqlParameter(1) {}

            _parameters(0) = New SqlClient.SqlParameter("@dt", curdt)
            _parameters(1) = New SqlClient.SqlParameter("@locCoe ", locCode)

            Dim _DataSet As DataSet
            _DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_dailySalesDescByCatCod", _parameters)
            Return _DataSet

        Catch ex As Exception

            Throw ex
        End Try
    End Function

    Public Function LoadDailySalesExpense(ByRef curdt As String, ByRef locCode As String) As String
        Try
            Dim _sum As String
            Dim _strSql As String
            ' isnull turns an empty match into 0, so the scalar is never NULL.
            _strSql = "select  isnull(SUM(expense_value),0) from tbl_gen_expense where DATEDIFF(day,CONVERT(datetime,expense_dt,103),convert(datetime,@curdt,103))=0 and loc_code=@locCode"
            _sum = SqlHelper.ExecuteScalar(ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, _strSql, _
                New SqlClient.SqlParameter("@curdt", If(curdt, "")), New SqlClient.SqlParameter("@locCode", If(locCode, "")))
            Return _sum
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Same shape over tbl_sal_coupon: coupons whose sold_dt falls on the day at sold_loc_code.
    ''' Unlike getLocationSoldCoupons, no status filter is applied.
    ''' </summary>
    Public Function LoadDailySalesSoldCopon(ByRef curdt As String, ByRef locCode As String) As String
        Try
            Dim _sum As String
            Dim _strSql As String
            _strSql = "select  isnull(SUM(coupon_amount),0) from tbl_sal_coupon where DATEDIFF(day,CONVERT(datetime,sold_dt,103),convert(datetime,@curdt,103))=0 and sold_loc_code=@locCode"
            _sum = SqlHelper.ExecuteScalar(ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, _strSql, _
                New SqlClient.SqlParameter("@curdt", If(curdt, "")), New SqlClient.SqlParameter("@locCode", If(locCode, "")))
            Return _sum
        Catch ex As Exception
            Throw ex
        End Try

    End Function


    ''' <summary>
    ''' Same shape, but the day comes from created_dt and the location from ex_loc_code. A coupon
    ''' can therefore count here on a different day, and at a different place, than in
    ''' LoadDailySalesSoldCopon.
    ''' </summary>
    Public Function LoadDailySalesExCopon(ByRef curdt As String, ByRef locCode As String) As String
        Try
            Dim _sum As String
            Dim _strSql As String
            _strSql = "select  isnull(SUM(coupon_amount),0) from tbl_sal_coupon where DATEDIFF(day,CONVERT(datetime,created_dt,103),convert(datetime,@curdt,103))=0 and ex_loc_code=@locCode"
            _sum = SqlHelper.ExecuteScalar(ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, _strSql, _
                New SqlClient.SqlParameter("@curdt", If(curdt, "")), New SqlClient.SqlParameter("@locCode", If(locCode, "")))
            Return _sum
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Returns a day's net service charges as text: spare plus workshop plus labour, minus
    ''' maintenance discount and shw_disc. For example 30 + 10 + 15 - 5 - 7 = 43 for one invoice. It
    ''' covers the given location and every child listed for it as parent in tbl_Rel_Loc.
    ''' </summary>
    Public Function LoadDailySalesService(ByRef curdt As String, ByRef locCode As String) As String
        Try
            Dim _sum As String
            Dim _strSql As String
            ' The location test accepts the location itself or any of its children, so a parent
            ' without tbl_Rel_Loc rows still gets its own invoices.
            _strSql = "SELECT isnull(SUM(spare_charge_total+wksp_charge+labour_charge-maintenance_disc-tbl_ser_invoice_hdr.shw_disc),0) FROM tbl_ser_invoice_hdr LEFT JOIN tbl_Rel_Loc ON tbl_ser_invoice_hdr.loc_code=tbl_Rel_Loc.parent " & _
            " WHERE (tbl_ser_invoice_hdr.loc_code in (select child from tbl_Rel_Loc where parent=@locCode) " & _
            " or tbl_ser_invoice_hdr.loc_code=@locCode ) AND DATEDIFF(day,Convert(datetime,trn_dt,103),convert(datetime,@curdt,103))=0"
            ' Both parameters are matched by name; Nothing arguments are sent as empty strings.
            _sum = SqlHelper.ExecuteScalar(ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, _strSql, _
                New SqlClient.SqlParameter("@locCode", If(locCode, "")), New SqlClient.SqlParameter("@curdt", If(curdt, "")))
            Return _sum

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Builds a text list of name,amount pairs, one pair per child location of
    ''' daily_sales_summary_loc_code, with grand_total summed for daily_sales_summary_dt. Rows ("A",
    ''' 100.500) and ("B", NULL) give "A,100,B,0". It also sets the four totals on oClsData to 0 and
    ''' leaves them at 0.
    ''' </summary>
    Public Function LoadDailySalesSummaryChild(ByRef oClsData As clsDailySalesSummary) As String
        Dim _StrSql As New Text.StringBuilder
        Dim result As String = ""

        ' Registers the name "LoadDailySalesSummary" with SecurityInfo, the same name the summary
        ' method uses.
        SecurityInfo.setMethodName("LoadDailySalesSummary")
        SecurityInfo.setClsName("clsShowroom")
        Dim _SR As SqlClient.SqlDataReader
        Try

            _StrSql.Append("SELECT loc_name,")
            _StrSql.Append(" SUM(grand_total)")
            _StrSql.Append(" FROM tbl_ser_invoice_hdr inner join tbl_mst_location on tbl_ser_invoice_hdr.loc_code = tbl_mst_location.loc_code")
            ' Only child locations of the given parent are summed, so the parent's own invoices
            ' count only if it is listed as its own child.
            _StrSql.Append(" WHERE tbl_ser_invoice_hdr.loc_code IN (SELECT child FROM tbl_Rel_Loc WHERE parent=@loc_code)")
            ' Style 120 compares the date part only, so every invoice time on that day is
            ' included.
            _StrSql.Append(" AND (Convert(VARCHAR(10),trn_dt,120)='" & (oClsData.daily_sales_summary_dt).ToString("yyyy-MM-dd") & "')")
            ' Grouping by loc_name merges locations that share a name into a single pair.
            _StrSql.Append(" group by loc_name  ")

            oClsData.sum_total = 0
            oClsData.shw_disc_total = 0
            oClsData.redeem_total = 0
            oClsData.tot_disc_total = 0

            _SR = SqlHelper.ExecuteReader(ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, _StrSql.ToString, _
                New SqlClient.SqlParameter("@loc_code", If(oClsData.daily_sales_summary_loc_code, "")))
            ' Rows whose loc_name is NULL are skipped entirely, adding neither name nor amount.
            While _SR.Read()
                If Not IsDBNull(_SR(0)) Then
                    result = result + _SR(0).ToString + ","
                    If (Not IsDBNull(_SR(1))) Then
                        ' The amount is added only when its text holds a comma, or a dot after the
                        ' first character. The last four characters are then dropped, which
                        ' removes a separator and three decimals, so "100.500" becomes "100".
                        If _SR(1).ToString.IndexOf(",") >= 0 Or _SR(1).ToString.IndexOf(".") > 0 Then
                            result = result + _SR(1).ToString.Remove(_SR(1).ToString.Length - 4, 4) + ","
                        End If

                    Else
                        ' A NULL sum is written as 0 after the location's name.
                        result += "0,"
                    End If
                End If

            End While
            _SR.Close()
            If result.Length > 0 Then
                ' Drops the final trailing comma; with no rows the result stays "".
                result = result.Remove(result.Length - 1, 1)
            End If
            Return result

        Catch ex As Exception

            Throw ex
        End Try
    End Function

    '//**************************************************************************************
    '//	FUNCTION NAME		:	LoadDailySalesSummary2008
    '//	CREATION DATE		:	12/29/2005
    '//	CREATED FOR			:	Show Room
    '//***************************************************************************************
    Public Function LoadDailySalesSummary2008(ByRef oClsData As clsDailySalesSummary, _
    ByVal eSalesSummaryDescription As enumSalesSummaryDescription, _
    ByVal blnShowroomDiscount As Boolean, _
    ByVal blnBreakUp As Boolean) As Boolean

        ' Builds the same query shapes as LoadDailySalesSummary and fills oClsData the same way.
        ' The difference is the sales amount: here it is SUM(D.price) in both normal and break-up
        ' mode, with no quantity factor and no discount. A line of 2 units at 10 with disc 3 adds
        ' 10 here, against 20 or 17 there.
        Dim _StrSql As New Text.StringBuilder
        Dim _StrWhere As String
        ' Set to True only after the query runs; exceptions are rethrown, so a returned value is
        ' always True.
        LoadDailySalesSummary2008 = False

        ' Registers the name "LoadDailySalesSummary" with SecurityInfo, not this method's own
        ' name.
        SecurityInfo.setMethodName("LoadDailySalesSummary")
        SecurityInfo.setClsName("clsShowroom")

        Try
            Select Case eSalesSummaryDescription
                Case enumSalesSummaryDescription.Sales
                    If blnShowroomDiscount = False Then

                        If blnBreakUp = False Then
                            _StrSql.Append("SELECT DSS.sumTotal FROM (")
                        Else
                            _StrSql.Append("SELECT distinct Final.stk_code,Final.stock_desc,sum(Final.stock_qty) stock_qty,sum(Final.sumTotal) sumTotal FROM(")
                        End If

                        _StrSql.Append("SELECT ")
                        If blnBreakUp = True Then
                            _StrSql.Append("D.stk_code, (SELECT S.stk_desc FROM tbl_mst_stock AS S WHERE S.stk_code=D.stk_code) stock_desc ,")
                        End If
                        _StrSql.Append("SUM(D.qty) stock_qty , ")

                        ' Price is summed once per line; qty is not applied, and D.disc is not
                        ' subtracted in either mode.
                        _StrSql.Append("SUM(D.price) sumTotal ")

                        _StrSql.Append("FROM tbl_sal_invoice_det AS D ")

                        _StrSql.Append("LEFT JOIN tbl_sal_invoice_hdr AS H ON D.inv_no=H.inv_no WHERE 1=1 ")

                        _StrWhere = ""
                        ' Nothing or "" selects every active location of type 'S'; any other value
                        ' is bound through @loc_code.
                        If oClsData.daily_sales_summary_loc_code <> String.Empty Then
                            _StrWhere &= " AND H.loc_code=@loc_code"
                        Else
                            _StrWhere &= " AND H.loc_code IN (SELECT loc_code FROM tbl_mst_location WHERE active='Y' AND loc_type='S') "
                        End If

                        ' Both category lists are inserted verbatim and must already be SQL
                        ' literal lists; cat_code_in wins when both are set.
                        If oClsData.cat_code_in <> String.Empty Then
                            _StrWhere += " AND D.cat_code IN (" & (oClsData.cat_code_in) & ")"
                        Else
                            If oClsData.cat_code_not_in <> String.Empty Then
                                _StrWhere += " AND D.cat_code NOT IN (" & (oClsData.cat_code_not_in) & ")"
                            End If
                        End If

                        ' Same one-day match on the yyyy-mm-dd text of trn_dt.
                        _StrWhere &= " AND Convert(VARCHAR(10),H.trn_dt,120)='" & (oClsData.daily_sales_summary_dt).ToString("yyyy-MM-dd") & "'"
                        _StrSql.Append(_StrWhere)

                        If blnBreakUp = False Then
                            _StrSql.Append(") AS DSS")
                        Else
                            ' Returns are netted per stock code as in LoadDailySalesSummary. Sales
                            ' amounts are SUM(D.price) here, while return amounts remain rev_amt.
                            _StrSql.Append(" GROUP BY D.stk_code")
                            _StrSql.Append(" UNION ")
                            _StrSql.Append(" SELECT D.stk_code, (SELECT S.stk_desc FROM tbl_mst_stock AS S WHERE S.stk_code=D.stk_code) stock_desc , ")
                            _StrSql.Append(" -(isnull(SUM(D.inv_qty),0) ) stock_qty , -(isnull(SUM(D.rev_amt),0) ) sumTotal ")
                            _StrSql.Append(" FROM tbl_sal_return_det AS D LEFT JOIN tbl_sal_return_hdr AS H ON D.ret_no=H.ret_no WHERE 1=1 ")
                            _StrSql.Append(_StrWhere)
                            _StrSql.Append(" GROUP BY D.stk_code) as Final GROUP BY Final.stk_code,Final.stock_desc")
                        End If
                    End If

                    ' Discount columns from invoice headers, read by position into the three
                    ' discount totals.
                    If blnBreakUp = False And blnShowroomDiscount = True Then
                        _StrSql.Append("SELECT SUM(shw_disc) shw_disc, SUM(redeem) redeem,sum(total_disc) tot_disc  FROM tbl_sal_invoice_hdr")
                        _StrSql.Append(" WHERE ")
                        If oClsData.daily_sales_summary_loc_code <> String.Empty Then
                            _StrSql.Append("loc_code=@loc_code")
                        Else
                            _StrSql.Append("loc_code IN (SELECT loc_code FROM tbl_mst_location WHERE active='Y' AND loc_type='S')")
                        End If
                        _StrSql.Append(" AND Convert(VARCHAR(10),trn_dt,120)='" & (oClsData.daily_sales_summary_dt).ToString("yyyy-MM-dd") & "' ")
                    End If

                ' The SalesReturn branch builds the same text as in LoadDailySalesSummary.
                Case enumSalesSummaryDescription.SalesReturn
                    If blnShowroomDiscount = False Then
                        _StrSql.Append("SELECT DSS.revTotal FROM (SELECT SUM(D.rev_amt) revTotal ")
                        _StrSql.Append("FROM tbl_sal_return_det AS D ")
                        _StrSql.Append("LEFT JOIN tbl_sal_return_hdr AS H ON D.ret_no=H.ret_no WHERE 1=1 ")
                        If oClsData.daily_sales_summary_loc_code <> String.Empty Then
                            _StrSql.Append(" AND H.loc_code=@loc_code")
                        Else
                            _StrSql.Append(" AND H.loc_code IN (SELECT loc_code FROM tbl_mst_location WHERE active='Y' AND loc_type='S')")
                        End If

                        If oClsData.cat_code_in <> String.Empty Then
                            _StrSql.Append(" AND D.cat_code IN (" & (oClsData.cat_code_in) & ")")
                        Else
                            If oClsData.cat_code_not_in <> String.Empty Then
                                _StrSql.Append(" AND D.cat_code NOT IN (" & (oClsData.cat_code_not_in) & ")")
                            End If
                        End If

                        _StrSql.Append(" AND Convert(VARCHAR(10),H.trn_dt,120)='" & (oClsData.daily_sales_summary_dt).ToString("yyyy-MM-dd") & "') AS DSS")

                    ElseIf blnShowroomDiscount = True Then
                        _StrSql.Append("SELECT SUM(shw_disc_reversal) shw_disc_reversal, SUM(unredeem) unredeem , SUM(total_disc_reversal) total_disc_reversal FROM tbl_sal_return_hdr")
                        _StrSql.Append(" WHERE ")
                        If oClsData.daily_sales_summary_loc_code <> String.Empty Then
                            _StrSql.Append("loc_code=@loc_code")
                        Else
                            _StrSql.Append("loc_code IN (SELECT loc_code FROM tbl_mst_location WHERE active='Y' AND loc_type='S')")
                        End If
                        _StrSql.Append(" AND Convert(VARCHAR(10),trn_dt,120)='" & (oClsData.daily_sales_summary_dt).ToString("yyyy-MM-dd") & "' ")
                    End If

                Case enumSalesSummaryDescription.Services
                    If blnShowroomDiscount = False Then
                        _StrSql.Append("SELECT SUM(")
                        ' The value "loaner_phone_cost" in cat_code_not_in switches the measure to
                        ' the loaner column, as in LoadDailySalesSummary.
                        If oClsData.cat_code_not_in = "loaner_phone_cost" Then
                            _StrSql.Append("loaner_phone_cost")
                        Else
                            _StrSql.Append("spare_charge_total+wksp_charge+labour_charge-maintenance_disc")
                        End If
                        _StrSql.Append(") FROM tbl_ser_invoice_hdr WHERE ")

                        If oClsData.daily_sales_summary_loc_code <> String.Empty Then
                            _StrSql.Append("loc_code=@loc_code")
                        Else
                            _StrSql.Append("loc_code IN (SELECT loc_code FROM tbl_mst_location WHERE active='Y' AND  loc_type='S')")
                        End If

                        _StrSql.Append(" AND (Convert(VARCHAR(10),trn_dt,120)='" & (oClsData.daily_sales_summary_dt).ToString("yyyy-MM-dd") & "')")

                    ElseIf blnShowroomDiscount = True Then
                        _StrSql.Append("SELECT SUM(shw_disc) shw_disc, SUM(redeem_amt) redeem_amt , 0 item_disc FROM tbl_ser_invoice_hdr WHERE ")
                        If oClsData.daily_sales_summary_loc_code <> String.Empty Then
                            _StrSql.Append("loc_code=@loc_code")
                        Else
                            _StrSql.Append("loc_code IN (SELECT loc_code FROM tbl_mst_location WHERE active='Y' AND  loc_type='S')")
                        End If
                        _StrSql.Append(" AND (Convert(VARCHAR(10),trn_dt,120)='" & (oClsData.daily_sales_summary_dt).ToString("yyyy-MM-dd") & "')")
                    End If

                    ' Services break-up clears the builder and lists one row per invoice with a
                    ' positive amount.
                    If blnBreakUp = True Then
                        _StrSql.Remove(0, _StrSql.Length)

                        _StrSql.Append("SELECT     a.inv_no,b.user_name,convert(varchar(10),a.trn_dt,8) as trn_time , c.custm_name, a.model_code, ")

                        If oClsData.cat_code_not_in = "loaner_phone_cost" Then
                            _StrSql.Append("(a.loaner_phone_cost)")
                        Else
                            _StrSql.Append("(a.spare_charge_total + a.wksp_charge + a.labour_charge - a.maintenance_disc)")
                        End If

                        ' total always uses the charge formula minus shw_disc, and total and cash
                        ' are truncated to int.
                        _StrSql.Append(" AS amt  ,a.shw_disc , a.maintenance_disc,convert(int,((a.spare_charge_total + a.wksp_charge + a.labour_charge - a.maintenance_disc)-a.shw_disc)) as total , convert(int,cash) as cash ")
                        _StrSql.Append(" FROM tbl_ser_invoice_hdr a ,tbl_mst_user b,tbl_mst_customer c ")
                        _StrSql.Append(" WHERE  c.custm_code=a.custm_code and a.user_code=b.user_code and ")

                        If oClsData.daily_sales_summary_loc_code <> String.Empty Then
                            _StrSql.Append("(a.loc_code=@loc_code) ")
                        Else
                            _StrSql.Append(" (a.loc_code IN (SELECT loc_code FROM tbl_mst_location WHERE active='Y' AND  loc_type='S')) ")
                        End If

                        _StrSql.Append(" AND (Convert(VARCHAR(10),a.trn_dt,120)='" & (oClsData.daily_sales_summary_dt).ToString("yyyy-MM-dd") & "') ")

                        If oClsData.cat_code_not_in = "loaner_phone_cost" Then
                            _StrSql.Append("AND (a.loaner_phone_cost > 0)")
                        Else
                            _StrSql.Append("AND ((a.spare_charge_total + a.wksp_charge + a.labour_charge - a.maintenance_disc) > 0 ) ")
                        End If
                    End If

            End Select

            ' Created on every path; when the text does not name @loc_code, the parameter is
            ' simply not referenced.
            Dim locParam As New SqlClient.SqlParameter("@loc_code", If(oClsData.daily_sales_summary_loc_code, ""))

            If blnBreakUp = True Then
                oClsData.breakup_list = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, _StrSql.ToString, locParam)
            Else
                Dim _SR As SqlClient.SqlDataReader

                ' Zeroing first makes a missing row or NULL sum read as 0.
                oClsData.sum_total = 0
                oClsData.shw_disc_total = 0
                oClsData.redeem_total = 0
                oClsData.tot_disc_total = 0

                If blnShowroomDiscount = False Then
                    _SR = SqlHelper.ExecuteReader(ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, _StrSql.ToString, locParam)
                    ' Only the first row is read, and a NULL leaves the zero.
                    If _SR.Read() = True Then
                        If Not IsDBNull(_SR(0)) Then oClsData.sum_total = CDec(_SR(0))
                    End If
                    _SR.Close()
                ElseIf blnShowroomDiscount = True Then
                    _SR = SqlHelper.ExecuteReader(ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, _StrSql.ToString, locParam)
                    If _SR.Read() = True Then
                        If Not IsDBNull(_SR(0)) Then oClsData.shw_disc_total = CDec(_SR(0))
                        If Not IsDBNull(_SR(1)) Then oClsData.redeem_total = CDec(_SR(1))
                        If Not IsDBNull(_SR(2)) Then oClsData.tot_disc_total = CDec(_SR(2))
                    End If
                    _SR.Close()
                End If
                _SR = Nothing
            End If
            ' Reached only after the query ran without an exception.
            LoadDailySalesSummary2008 = True

        Catch ex As Exception

            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns a one-row, one-column DataSet: a day's total of one measure for one location and one
    ''' product type, net of returns. The sales side sums the chosen column from invoice lines, and
    ''' the return side sums the matching reversal column, negated. The outer SELECT adds the two
    ''' rows, so sales of 500 and returns of 120 give 380.
    ''' </summary>
    Public Function LoadDailySalesSummaryNew(ByVal type As String, ByVal column As String, ByVal loc_code As String, ByVal from_dt As Date) As DataSet

        Try
            'show total sales of a small category for a given day
            Dim result As DataSet
            Dim sql As String

            sql = ""
            sql &= "select sum(data.sumTotal) from( "

            sql &= "SELECT "

            'fill total_value,discount or offer_discount
            If column = "total_value" Then
                ' column must be total_value, offer_disc, total_disc, or shw_disc paired with the
                ' type tested first below; only these cases add a select expression. total_value
                ' sums D.price per line without qty, and the '0' default is converted implicitly
                ' to the column's type.
                sql &= "ISNULL(SUM(D.price),'0') sumTotal "
            ElseIf column = "shw_disc" And type = "nokia" Then
                sql &= "ISNULL(SUM(H.shw_disc),'0') sumTotal "
            ElseIf column = "offer_disc" Then
                sql &= "ISNULL(SUM(D.offer_save),'0') sumTotal "
            ElseIf column = "total_disc" Then
                sql &= "ISNULL(SUM(D.disc),'0') sumTotal "
            End If

            ' Detail rows drive the sales side. The model join that follows keeps only lines whose
            ' model_code has a model row, and the location test on H keeps only lines with a
            ' header.
            sql &= "FROM tbl_sal_invoice_det AS D "

            'fill table
            sql &= "LEFT OUTER JOIN tbl_sal_invoice_hdr AS H ON D.inv_no=H.inv_no "

            'join with model table
            sql &= "inner join tbl_mst_model as M on M.model_code = D.model_code "

            'fill location
            sql &= "WHERE H.loc_code=@loc_code "

            'fill invoice date
            sql &= "AND Convert(VARCHAR(10),H.trn_dt,120)='" & from_dt.ToString("yyyy-MM-dd") & "' "

            'filling categories
            If type = "nokia" Then
                ' The type tested first needs category '00' and brand '00', "acc" needs category
                ' '01' with any brand, and the third type needs category '04' and brand '01'.
                sql &= "AND D.cat_code IN ('00') "
                sql &= "AND M.brand_code IN ('00')  "
            ElseIf type = "acc" Then
                sql &= "AND D.cat_code IN ('01') "
            ElseIf type = "acer" Then
                sql &= "AND D.cat_code IN ('04') "
                sql &= "AND M.brand_code IN ('01')  "
            ElseIf type = "other" Then
                ' The "other" type takes category '00' lines whose brand is not '00', category
                ' '04' lines whose brand is not '01', and every line in categories '07' and '08'.
                ' Any type value not listed here adds no category filter at all.
                sql &= "AND((D.cat_code IN ('00') and M.brand_code NOT IN ('00'))"   'include HTC, Sony Ericson, Motorola, Other
                sql &= "OR  (D.cat_code IN ('04') AND M.brand_code NOT IN ('01'))"   'include Samsung, LG, Motorola, Siemens, Sharp and nth for Cat 04 (Sumsung)
                sql &= "OR  (D.cat_code IN ('07','08')))"
            End If


            ' The return side produces a second single-row result that the outer sum nets against
            ' the sales row.
            sql &= "union all "  'return data

            sql &= "Select "

            If column = "total_value" Then
                ' Each return measure is multiplied by -1, so returns of 120 become -120. Amounts
                ' come from rev_amt, shw_disc_reversal and disc_reversal; offer_disc instead
                ' reuses offer_save from the linked invoice line.
                sql &= " -1 * ISNULL(SUM(rev_amt),'0') sumTotal "
            ElseIf column = "shw_disc" And type = "nokia" Then
                sql &= " -1 * ISNULL(SUM(shw_disc_reversal),'0') sumTotal "
            ElseIf column = "offer_disc" Then
                sql &= " -1 * ISNULL(SUM(sd.offer_save),'0') sumTotal "
            ElseIf column = "total_disc" Then
                sql &= " -1 * ISNULL(SUM(disc_reversal),'0') sumTotal "
            End If

            sql &= "from tbl_sal_return_hdr rh "
            sql &= "inner join tbl_sal_return_det rd on (rh.ret_no = rd.ret_no) "
            ' A return reaches its invoice header through custm_inv_no and its invoice line
            ' through inv_line_no.
            sql &= "left outer join tbl_sal_invoice_hdr sh on (sh.inv_no = rh.custm_inv_no) "
            ' The model comes from the linked invoice line, so the inner join on sd.model_code
            ' keeps only return lines whose invoice line and model are both found.
            sql &= "left outer join tbl_sal_invoice_det sd on (sd.line_no = rd.inv_line_no) "

            'join with model table
            sql &= "inner join tbl_mst_model M on (M.model_code = sd.model_code) "

            'fill location
            sql &= "where rh.loc_code=@loc_code "

            'fill invoice date
            sql &= "AND Convert(VARCHAR(10),rh.trn_dt,120)='" & from_dt.ToString("yyyy-MM-dd") & "' "

            'filling categories
            If type = "nokia" Then
                ' The category and brand rules repeat those of the sales side, applied to
                ' rd.cat_code and the model's brand_code.
                sql &= "AND rd.cat_code IN ('00') "
                sql &= "AND M.brand_code IN ('00') "
            ElseIf type = "acc" Then
                sql &= "AND rd.cat_code IN ('01') "
            ElseIf type = "acer" Then
                sql &= "AND rd.cat_code IN ('04') "
                sql &= "AND M.brand_code IN ('01')  "
            ElseIf type = "other" Then
                sql &= "AND((rd.cat_code IN ('00') and M.brand_code NOT IN ('00'))"   'include HTC, Sony Ericson, Motorola, Other
                sql &= "OR  (rd.cat_code IN ('04') AND M.brand_code NOT IN ('01'))"   'include Samsung, LG, Motorola, Siemens, Sharp and nth for Cat 04 (Sumsung)
                sql &= "OR  (rd.cat_code IN ('07','08')))"
            End If

            ' Closing the derived table lets the outer sum add both rows. Its result column has no
            ' name, so callers must read it by position.
            sql &= ")as data "

            ' Only @loc_code is a parameter. The date is formatted as yyyy-MM-dd and written into
            ' the text, where it matches trn_dt through style 120.
            result = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, sql, _
                New SqlClient.SqlParameter("@loc_code", If(loc_code, "")))
            Return result

        Catch ex As Exception

            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Fills a drop-down from clsLocationMasterHandler.ListLocations_arranged_province and puts
    ''' "All", with an empty value, first. Each bound item is then rewritten so its value is column
    ''' 0 and its text column 1 of the source table. Finally it selects the item whose value equals
    ''' SelectedValue, or falls back to "All". The rewrite uses late binding on DataSource.Tables,
    ''' so the source must be a DataSet.
    ''' </summary>
    Public Sub GetLocationDropDownList_arranged_province(ByRef ctrlDropDownList As Web.UI.WebControls.DropDownList, _
                ByVal SelectedValue As String, _
                ByVal LocationType As String, _
                ByVal user_code As String)

        Dim clsLocationMaster As New clsLocationMasterHandler

        With ctrlDropDownList
            ' The list comes from the Shared method on the class, called with an empty second
            ' argument.
            .DataSource = clsLocationMasterHandler.ListLocations_arranged_province(LocationType, "", user_code)
            ' With only DataValueField set, DataBind uses loc_name for both text and value; the
            ' loop below overwrites both.
            .DataValueField = "loc_name"

            .DataBind()
            ' Inserting "All" after binding shifts each bound item up by one, which is why item i
            ' reads row i - 1.
            .Items.Insert(0, New ListItem("All", String.Empty))
            .SelectedIndex = 0

            ' The count includes "All", so items 1 to Count - 1 map to rows 0 to Count - 2.
            Dim ds_length As Object = ctrlDropDownList.Items.Count
            For i As Integer = 1 To ds_length - 1
                ctrlDropDownList.Items(i).Text = ctrlDropDownList.DataSource.Tables(0).Rows(i - 1).Item(1)
                ctrlDropDownList.Items(i).Value = ctrlDropDownList.DataSource.Tables(0).Rows(i - 1).Item(0)
            Next

            Dim j1 As Integer = 0
            ' Walks forward from index 0 until a value matches or the last item is reached. A
            ' SelectedValue of Nothing equals the empty "All" value under VB rules, so the walk
            ' stops at once.
            While .SelectedItem.Value <> SelectedValue
                If .SelectedIndex < ctrlDropDownList.Items.Count - 1 Then
                    .SelectedIndex = .SelectedIndex + 1
                    j1 = j1 + 1
                Else
                    Exit While
                End If
            End While

            ' A walk that reached the end without a match goes back to "All" rather than staying
            ' on the last item.
            If .SelectedItem.Value <> SelectedValue Then
                .SelectedIndex = 0
            End If
        End With

        clsLocationMaster = Nothing

    End Sub

    ''' <summary>
    ''' Binds a drop-down to the first table from clsLocationMaster.listLocation for the type and
    ''' user, showing loc_name and storing loc_code. It adds "All", with an empty value, at the top
    ''' and selects the item whose value matches SelectedValue, falling back to "All". user_code is
    ''' ByRef but not assigned.
    ''' </summary>
    Public Sub GetLocationDropDownList(ByRef user_code As String, ByRef ctrlDropDownList As Web.UI.WebControls.DropDownList, _
                                            ByVal SelectedValue As String, _
                                            ByVal LocationType As String)

        Dim clsLocationMaster As New clsLocationMasterHandler
        With ctrlDropDownList
            ' Binding uses the table's DefaultView, so its row order and any filter set on that
            ' view decide the list order.
            .DataSource = clsLocationMaster.listLocation(LocationType, user_code).Tables(0).DefaultView()
            .DataTextField = "loc_name"
            .DataValueField = "loc_code"
            .DataBind()
            .Items.Insert(0, New ListItem("All", String.Empty))
            .SelectedIndex = 0

            Dim j As Integer = 0
            ' Same linear search as the province version, taking at most Items.Count - 1 steps.
            While .SelectedItem.Value <> SelectedValue
                If .SelectedIndex < ctrlDropDownList.Items.Count - 1 Then
                    .SelectedIndex = .SelectedIndex + 1
                    j = j + 1
                Else
                    Exit While
                End If
            End While

            If .SelectedItem.Value <> SelectedValue Then
                .SelectedIndex = 0
            End If
        End With

        clsLocationMaster = Nothing

    End Sub


    ''' <summary>
    ''' Returns one character of a location's type, read from loc_type + loc_type2. When the
    ''' combined text starts with "S" the second character is returned, otherwise the first: "SM"
    ''' gives "M" and "GM" gives "G".
    ''' </summary>
    Public Shared Function GetLocationType(ByVal loc_code As String) As String
        Try
            Dim ds As DataSet
            Dim str As String
            Dim sSQL As String
            sSQL = ""
            sSQL &= " SELECT loc_type + loc_type2"
            sSQL &= " FROM tbl_mst_location"
            sSQL &= " WHERE loc_code = @loc_code"
            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, sSQL, _
                New SqlClient.SqlParameter("@loc_code", If(loc_code, "")))
            ' A code with no row returns Nothing rather than throwing.
            If ds.Tables(0).Rows.Count = 0 Then
                Return Nothing
            End If
            str = ds.Tables(0).Rows(0).Item(0)
            ' The S case needs at least two characters, or Substring(1, 1) throws.
            If str(0) = "S" Then
                str = str.Substring(1, 1)
            Else
                str = str.Substring(0, 1)
            End If
            Return str
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    'This function returns the location name that corresponds to the location code passed as a parameter
    Public Shared Function GetLocationName(ByVal loc_code As String) As String
        ' Returns loc_name for the code, or Nothing when no row matches; if several rows match,
        ' only the first is read.
        Try
            Dim ds As DataSet
            Dim str As String
            Dim sSQL As String
            sSQL = ""
            sSQL &= " SELECT loc_name"
            sSQL &= " FROM tbl_mst_location"
            sSQL &= " WHERE loc_code = @loc_code"
            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, sSQL, _
                New SqlClient.SqlParameter("@loc_code", If(loc_code, "")))
            If ds.Tables(0).Rows.Count = 0 Then
                Return Nothing
            End If
            ' Item(0) is converted to String on assignment.
            str = ds.Tables(0).Rows(0).Item(0)

            Return str
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    '//**************************************************************************************
    '//	FUNCTION NAME		:	GetMainStore
    '//	CREATION DATE		:	08/02/2007
    '//	CREATED FOR			:	Show room
    '//	PURPOSE				:	to retrive the main store
    '//***************************************************************************************
    Public Shared Function GetMainStore() As DataSet
        ' Returns the code and name of every location with loc_type 'G' and loc_type2 'M'. The
        ' query has no limit, so several rows can come back.
        Try
            Dim strSql As String
            strSql = ""
            strSql &= " select loc_code,loc_name  from tbl_mst_location where loc_type='G' and loc_type2='M'"

            Return SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSql)

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    '//**************************************************************************************
    '//	FUNCTION NAME		:	GenerateJavascriptErrMessages
    '//	CREATION DATE		:	12/23/2005
    '//	CREATED FOR			:	Showroom
    '//	PURPOSE				:	This function is used to generate the javascript code
    '//							to dynamically add the Javascript code to show the error
    '//							message in the footer.
    '//	INPUT PARAMETERS	:	ArrayList arrErrorList - List with error messages.
    '//							HtmlTable tblTable - table control.
    '//***************************************************************************************
    Public Shared Sub GenerateJavascriptErrMessages( _
                        ByVal arrErrorList As ArrayList, _
                        ByRef tblTable As System.Web.UI.WebControls.Table)
        ' Writes into the first cell of tblTable a hidden div with id tipDiv and a script that
        ' declares a JavaScript array named messages. Each error gets one six-element entry, with
        ' its text as the second element. The table must already have a row and a cell, and the
        ' cell's Text replaces whatever it held.
        Try
            Dim strError As String
            Dim strBuildError As System.Text.StringBuilder = New System.Text.StringBuilder
            ' The index is an Int16, so more than 32767 messages would overflow.
            Dim inti As Int16 = 0

            'Generating the Div tag and Javascript tag
            strBuildError.Append(vbCrLf & "<div id=""tipDiv"" style=""position:absolute; visibility:hidden; z-index:2""></div>" & vbCrLf)
            strBuildError.Append("<script language=""javascript"">" & vbCrLf)
            ' The script body sits inside an HTML comment marker, closed by "//-->" below, so
            ' browsers that do not run scripts do not show it as text.
            strBuildError.Append("<!--" & vbCrLf)
            strBuildError.Append("var messages = new Array();" & vbCrLf)

            'Dynamically adding the javascripts code with error messages 
            For Each strError In arrErrorList
                ' Each entry reads like messages[0] = new Array('','text','','','250','25'); only
                ' the index and the second slot change between entries. The For Each converts list
                ' items to String, so non-string items must be convertible.
                strBuildError.Append("messages[" & CStr(inti) & "] = new Array('','" & strError & "','','','250','25');" & vbCrLf)
                inti = inti + 1
            Next

            strBuildError.Append("//-->" & vbCrLf)
            strBuildError.Append("</script>" & vbCrLf)

            ' TableCell.Text is written out without HTML encoding, so the div and script become
            ' live page markup.
            tblTable.Rows(0).Cells(0).Text = strBuildError.ToString
            strBuildError = Nothing
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    '//**************************************************************************
    '//	FUNCTION NAME		:	Conversion
    '//	CREATION DATE		:	10/10/2006
    '//	CREATED FOR			:	Loyalty
    '//  PURPOSE				:	Rate Creation
    '//	INPUT PARAMETERS	:	Integer - Base Point, Decimal - Conversion Rate
    '//	OUTPUT PARAMETERS	:	Decimal
    '//	MODIFY DATE			:	16/06/2007
    '//***************************************************************************
    Public Shared Function Conversion(ByVal intBasePoint As Integer, ByVal decRate As Decimal) As Decimal
        ' Divides the rate by the base point count: base 100 and rate 5 give 0.05. A base of 0
        ' throws DivideByZeroException.
        Return CDec(decRate / intBasePoint)
    End Function

    '//***************************************************************************
    '//	FUNCTION NAME		:	TotalValue
    '//	CREATION DATE		:	10/10/2006
    '//	CREATED FOR			:	Loyalty
    '//  PURPOSE				:	Total Value presentation
    '//	INPUT PARAMETERS	:	ArrayList - Total Value
    '//	OUTPUT PARAMETERS	:	String
    '//	MODIFY DATE			:	16/06/2007
    '//***************************************************************************
    Public Shared Function TotalValue(ByVal arrValues As ArrayList, ByVal valueType As enumValType) As String
        ' Adds up the list's values and returns the sum as text. An empty list returns Nothing,
        ' because neither branch then assigns strValTotal.
        Try
            Dim dblValTotal As Decimal
            Dim intValTotal As Integer
            Dim strValTotal As String
            If arrValues.Count > 0 Then
                For Each val As Object In arrValues
                    Select Case valueType
                        Case enumValType.dec
                            ' Decimals are scaled by 1000 before summing and divided back
                            ' afterwards: 1.5 and 2.25 total 1500 + 2250 = 3750, which becomes
                            ' 3.75. Decimal arithmetic is exact, so the scaling does not change
                            ' the sum.
                            dblValTotal += Convert.ToDecimal(val) * 1000
                        Case enumValType.int
                            ' Each value goes through Convert.ToInt64 but is added to an Integer,
                            ' so a total outside the Integer range throws OverflowException.
                            ' Decimal items are rounded half to even, and text items must hold
                            ' whole numbers.
                            intValTotal += Convert.ToInt64(val)
                    End Select
                Next
                Select Case valueType
                    Case enumValType.dec
                        dblValTotal = dblValTotal / 1000
                        strValTotal = dblValTotal.ToString
                    Case enumValType.int
                        strValTotal = intValTotal.ToString
                End Select
            End If
            Return strValTotal
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    '//******************************************************************************
    '//	FUNCTION NAME		:	FinalValue
    '//	CREATION DATE		:	10/10/2006
    '//	CREATED FOR			:	Loyalty
    '//  PURPOSE				:	Final price after discount.
    '//	INPUT PARAMETERS	:	Integer - Quantity, Deciema - Unit Price, String -
    '//							Discount, Integer - Discount Type ( 0 = Constant
    '//							/1 Percentage)
    '//	OUTPUT PARAMETERS	:	Decimal
    '//	MODIFY DATE			:	16/06/2007
    '//***********************************************************************************
    Public Shared Function FinalValue(ByVal intQty As Integer, ByVal decPrice As Decimal, ByVal strDiscount As String, _
        ByVal intDiscountType As Integer) As Decimal
        ' Returns quantity times price less a discount. Type 0 subtracts the discount as an
        ' amount, type 1 subtracts it as a percentage, and any other type returns the undiscounted
        ' total. For 3 units at 10 with discount "15", type 0 gives 15 and type 1 gives 30 - 4.5 =
        ' 25.5.
        Try
            ' A discount that IsNumeric rejects, including Nothing and "", counts as 0.
            If Not IsNumeric(strDiscount) Then
                strDiscount = "0"
            End If
            Dim decTotalPrice As Decimal
            ' Integer times Decimal yields a Decimal, so no precision is lost before the discount.
            decTotalPrice = intQty * decPrice
            Select Case intDiscountType
                Case 0
                    ' A fixed discount larger than the total makes the result negative; nothing
                    ' clamps it.
                    decTotalPrice -= Convert.ToDecimal(strDiscount)
                Case 1
                    decTotalPrice -= (decTotalPrice * Convert.ToDecimal(strDiscount)) / 100
                Case Else
            End Select
            Return decTotalPrice
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    '//***************************************************************************
    '//	FUNCTION NAME		:	EarnedPoints
    '//	CREATION DATE		:	10/10/2006
    '//	CREATED FOR			:	Loyalty
    '//  PURPOSE				:	Earned Points of the customer
    '//	INPUT PARAMETERS	:	Decimal - Loyalty Percentage, Decimal - Final Price
    '//							Value
    '//	OUTPUT PARAMETERS	:	Integer
    '//	MODIFY DATE			:	16/06/2007
    '//***************************************************************************
    Public Shared Function EarnedPoints(ByVal decLoyaltyPercentage As Decimal, ByVal decFinalPriceValue As Decimal) As Integer
        ' Turns a loyalty percentage of a final price into whole points, moving a first decimal
        ' digit of 5 upward. 4% of 62.5 is 2.5, which becomes "2.6" and so 3 points, where
        ' Math.Round alone would give 2. Other values go straight to Math.Round, so 3.45 gives 3
        ' and 3.75 gives 4.
        Dim strTemp As String = CDec(decLoyaltyPercentage * decFinalPriceValue / 100).ToString
        Dim intPoint As Integer
        Dim decPoint As Integer
        ' The text comes from the current culture. If that culture writes a separator other than
        ' ".", the tie adjustment is skipped.
        If InStr(1, strTemp, ".", CompareMethod.Text) > 0 Then
            intPoint = Convert.ToInt32(Mid(strTemp, 1, InStr(1, strTemp, ".", CompareMethod.Text) - 1))
            ' Only the first digit after the separator is checked, so 2.51 also becomes 2.6 before
            ' rounding; the result is 3 either way.
            decPoint = Convert.ToInt32(Mid(strTemp, InStr(1, strTemp, ".", CompareMethod.Text) + 1, 1))
            If decPoint = 5 Then
                strTemp = intPoint.ToString & ".6"
            End If
        End If
        ' Math.Round on a Decimal rounds halves to even by default, which the adjustment above
        ' avoids for ties at one decimal.
        Return Convert.ToInt32(Math.Round(Convert.ToDecimal(strTemp)))
    End Function

    '//**************************************************************************
    '//	FUNCTION NAME		:	TotalPoints
    '//	CREATION DATE		:	10/10/2006
    '//	CREATED FOR			:	Loyalty
    '//  PURPOSE				:	Total Point
    '//	INPUT PARAMETERS	:	Integer - Previous Points, Integer - Earned Points
    '//	OUTPUT PARAMETERS	:	Integer
    '//	MODIFY DATE			:	16/06/2007
    '//***************************************************************************
    Public Shared Function TotalPoints(ByVal intPreviousPoints As Integer, ByVal intEarnedPoints As Integer) As Integer
        ' Adds previous and earned points. A sum past the Integer range throws OverflowException,
        ' unless the project turns off integer overflow checks.
        Return (intPreviousPoints + intEarnedPoints)
    End Function

    '//***************************************************************************
    '//	FUNCTION NAME		:	KDAvailable
    '//	CREATION DATE		:	10/10/2006
    '//	CREATED FOR			:	Loyalty
    '//  PURPOSE				:	KD Available
    '//	INPUT PARAMETERS	:	Integer - Total Points, Decimal - Coversion Rate
    '//	OUTPUT PARAMETERS	:	Decimal
    '//	MODIFY DATE			:	16/06/2007
    '//***************************************************************************
    Public Shared Function KDAvailable(ByVal intTotalPoints As Integer, _
    ByVal decConversion As Decimal) As Decimal
        ' Multiplies points by the conversion rate: 250 points at 0.02 give 5.00.
        Return CDec(intTotalPoints * decConversion)
    End Function

    '//**************************************************************************
    '//	FUNCTION NAME		:	LoyaltyPointsAccured
    '//	CREATION DATE		:	10/10/2006
    '//	CREATED FOR			:	Loyalty
    '//  PURPOSE				:	Loyalty Points Available
    '//	INPUT PARAMETERS	:	Decimal - KD Available, Decimal - Redeem value,
    '//							Decimal Conversion Rate, Integer - Total Points
    '//	OUTPUT PARAMETERS	:	Integer
    '//	MODIFY DATE			:	16/06/2007
    '//***************************************************************************
    Public Shared Function LoyaltyPointsAccured(ByVal decKDAvailable As Decimal, _
        ByVal decRedeemValue As Decimal, _
        ByVal decConversion As Decimal, _
        ByVal intTotalPoints As Integer) As Integer
        ' When something is redeemed, the remaining points are recomputed from the remaining value
        ' as (available - redeemed) / conversion, rounded half to even. 10 available and 4
        ' redeemed at 0.5 give 12. With a redeem value of 0 or less, the total is returned
        ' unchanged, and a zero conversion throws only when the redeem value is positive.
        Dim intNewPoints As Integer = intTotalPoints
        If decRedeemValue > 0 Then
            intNewPoints = Convert.ToInt32(Math.Round(CDec((decKDAvailable - _
            decRedeemValue) / decConversion)))
        End If
        Return intNewPoints
    End Function

    '//**************************************************************************
    '//	FUNCTION NAME		:	RedeemKD
    '//	CREATION DATE		:	10/10/2006
    '//	CREATED FOR			:	Loyalty
    '//  PURPOSE				:	Redeem Kd
    '//	INPUT PARAMETERS	:	Integer Redeem Points, Decimal Conversion Rate
    '//	OUTPUT PARAMETERS	:	Decimal
    '//	MODIFY DATE			:	16/06/2007
    '//***************************************************************************
    Public Shared Function RedeemKD(ByVal intRedeemPoints As Integer, ByVal decConversion As Decimal) As Decimal
        ' Same product as KDAvailable, applied to redeemed points: 100 points at 0.02 give 2.00.
        Return CDec(intRedeemPoints * decConversion)
    End Function

    '//**************************************************************************************
    '//	FUNCTION NAME		:	getSCTHomePackages
    '//	CREATION DATE		:	03/04/2008
    '//	CREATED FOR			:	show room
    '//	PURPOSE				:	get home packages
    '//***************************************************************************************

    Public Function GetSCTHomePackages() As DataSet
        Dim result As DataSet


        Try
            Dim sSQL As String

            sSQL = ""
            ' Returns the tbl_mst_group rows whose gp_code_def is 'apph', sorted by gp_desc. The
            ' sibling lookups below have no ORDER BY, so their row order is whatever the server
            ' returns.
            sSQL &= " SELECT gp_code_def , gp_code, gp_desc  FROM tbl_mst_group where gp_code_def = 'apph' order by gp_desc "
            result = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, sSQL)
            Return result

        Catch ex As Exception

            Throw ex
        End Try


    End Function

    '//**************************************************************************************
    '//	FUNCTION NAME		:	GetSCTCorporatePackages2
    '//	CREATION DATE		:	03/04/2008
    '//	CREATED FOR			:	show room
    '//	PURPOSE				:	get corporate packages2
    '//***************************************************************************************
    Public Function GetSCTCorporatePackages2() As DataSet
        Dim result As DataSet


        Try
            Dim sSQL As String

            sSQL = ""
            ' Returns gp_code_def, gp_code and gp_desc for gp_code_def 'apc2', unordered.
            sSQL &= "SELECT gp_code_def , gp_code, gp_desc FROM  dbo.tbl_mst_group WHERE gp_code_def = 'apc2'"
            result = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, sSQL)
            Return result

        Catch ex As Exception

            Throw ex
        End Try


    End Function

    '//**************************************************************************************
    '//	FUNCTION NAME		:	GetSCTCHomePackageName
    '//	CREATION DATE		:	03/04/2008
    '//	CREATED FOR			:	show room
    '//	PURPOSE				:	get home package name
    '//***************************************************************************************
    Public Function GetSCTCHomePackageName() As DataSet
        Dim result As DataSet


        Try
            Dim sSQL As String

            sSQL = ""
            ' Returns the same three columns for gp_code_def 'hpna', unordered.
            sSQL &= "SELECT gp_code_def , gp_code, gp_desc FROM  dbo.tbl_mst_group WHERE gp_code_def = 'hpna'"
            result = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, sSQL)
            Return result

        Catch ex As Exception

            Throw ex
        End Try


    End Function

    '//**************************************************************************************
    '//	FUNCTION NAME		:	GetSCTCCorporatePackageName
    '//	CREATION DATE		:	03/04/2008
    '//	CREATED FOR			:	show room
    '//	PURPOSE				:	get Corporate Package Name
    '//***************************************************************************************
    Public Function GetSCTCCorporatePackageName() As DataSet
        Dim result As DataSet


        Try
            Dim sSQL As String

            sSQL = ""
            ' Returns the same three columns for gp_code_def 'cpna', unordered.
            sSQL &= "SELECT gp_code_def , gp_code, gp_desc FROM  dbo.tbl_mst_group WHERE gp_code_def = 'cpna'"
            result = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, sSQL)
            Return result

        Catch ex As Exception

            Throw ex
        End Try


    End Function

    '//**************************************************************************************
    '//	FUNCTION NAME		:	GetSCTCHomeSpeedDownload
    '//	CREATION DATE		:	03/04/2008
    '//	CREATED FOR			:	show room
    '//	PURPOSE				:	get Home Speed Downloads
    '//***************************************************************************************
    Public Function GetSCTCHomeSpeedDownload() As DataSet
        Dim result As DataSet


        Try
            Dim sSQL As String

            sSQL = ""
            ' Returns the same three columns for gp_code_def 'hpsp', unordered.
            sSQL &= "SELECT gp_code_def , gp_code, gp_desc FROM  dbo.tbl_mst_group WHERE gp_code_def = 'hpsp'"
            result = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, sSQL)
            Return result

        Catch ex As Exception

            Throw ex
        End Try


    End Function

    '//**************************************************************************************
    '//	FUNCTION NAME		:	GetSCTCHomeDay
    '//	CREATION DATE		:	03/04/2008
    '//	CREATED FOR			:	show room
    '//	PURPOSE				:	GetSCTCHomeDay
    '//***************************************************************************************

    Public Function GetSCTCHomeDay() As DataSet
        Dim result As DataSet


        Try
            Dim sSQL As String

            sSQL = ""
            ' Returns the same three columns for gp_code_def 'hday', unordered.
            sSQL &= "SELECT gp_code_def , gp_code, gp_desc FROM  dbo.tbl_mst_group WHERE gp_code_def = 'hday'"
            result = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, sSQL)
            Return result

        Catch ex As Exception

            Throw ex
        End Try


    End Function

    '//**************************************************************************************
    '//	FUNCTION NAME		:	GetSCTCCorporateDay
    '//	CREATION DATE		:	03/04/2008
    '//	CREATED FOR			:	show room
    '//	PURPOSE				:	bg#358
    '//***************************************************************************************

    Public Function GetSCTCCorporateDay() As DataSet
        Dim result As DataSet


        Try
            Dim sSQL As String

            sSQL = ""
            ' Returns the same three columns for gp_code_def 'cday', unordered.
            sSQL &= "SELECT gp_code_def , gp_code, gp_desc FROM  dbo.tbl_mst_group WHERE gp_code_def = 'cday'"
            result = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, sSQL)
            Return result

        Catch ex As Exception

            Throw ex
        End Try


    End Function

    '//**************************************************************************
    '//	FUNCTION NAME		:	addNewOffer
    '//	CREATION DATE		:	03/04/2008
    '//	CREATED FOR			:	Offer
    '//	PURPOSE				:	add offer header and details
    '//***************************************************************************

    Public Function addNewOffer(ByVal user_code As String, _
                                 ByVal offer_loc_type As String, _
                                 ByVal offer_name As String, _
                                 ByVal offer_desc As String, _
                                 ByVal offer_start_dt As String, _
                                 ByVal offer_end_dt As String, _
                                 ByVal active As String, _
                                 ByVal det_offer_type As String, _
                                 ByVal det_offer_item As String, _
                                 ByVal det_discount_perc As String, _
                                 ByVal det_qty As String, _
                                 ByVal det_cat_codes As String) As Integer
        ' Inserts an offer through spr_shw_insert_offer with twelve parameters, header fields
        ' first and detail fields after. It returns the value of SqlHelper.ExecuteNonQuery, an
        ' affected-row count as reported by the server.
        Try
            Dim parameters() As SqlClient.SqlParameter = New SqlClient.SqlParameter(11) {}

            parameters(0) = New SqlClient.SqlParameter("@offer_loc_type", offer_loc_type)
            parameters(1) = New SqlClient.SqlParameter("@offer_name", offer_name)
            parameters(2) = New SqlClient.SqlParameter("@offer_desc", offer_desc)
            ' Both dates pass through clsCommonFunctions.InvertDateMonth before binding; every
            ' other value is sent exactly as received, as a string.
            parameters(3) = New SqlClient.SqlParameter("@offer_start_dt", clsCommonFunctions.InvertDateMonth(offer_start_dt))
            parameters(4) = New SqlClient.SqlParameter("@offer_end_dt", clsCommonFunctions.InvertDateMonth(offer_end_dt))
            parameters(5) = New SqlClient.SqlParameter("@user_code", user_code)
            parameters(6) = New SqlClient.SqlParameter("@active", active)
            parameters(7) = New SqlClient.SqlParameter("@det_offer_type", det_offer_type)
            parameters(8) = New SqlClient.SqlParameter("@det_offer_item", det_offer_item)
            parameters(9) = New SqlClient.SqlParameter("@det_discount_perc", det_discount_perc)
            parameters(10) = New SqlClient.SqlParameter("@det_qty", det_qty)
            parameters(11) = New SqlClient.SqlParameter("@det_cat_codes", det_cat_codes)

            Return SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_insert_offer", parameters)

        Catch ex As Exception

            Throw ex
        End Try


    End Function


    Public Function addOffer(ByVal desc As String, ByVal start As String, ByVal endhdr As String, ByVal offerType As String, ByVal itemCount As String, ByVal typehdr As String, ByVal valhdr As String, ByVal cathdr As String, ByVal brandhdr As String, ByVal modelhdr As String, ByVal stkhdr As String, ByVal counthdr As String, ByVal giftVal As String, ByVal stkdet As String, ByVal catdet As String, ByVal modeldet As String, ByVal branddet As String, ByVal qtydet As String, ByVal fromdet As String, ByVal todet As String, ByVal typedet As String, ByVal valdet As String) As Integer
        Try
            ' Bound 21 gives 22 slots, one for each argument.
            Dim parameters() As SqlClient.SqlParameter = New SqlClient.SqlParameter(21) {}

            parameters(0) = New SqlClient.SqlParameter("@desc", desc)
            parameters(1) = New SqlClient.SqlParameter("@offerType", offerType)
            parameters(2) = New SqlClient.SqlParameter("@ItemCount", itemCount)
            parameters(3) = New SqlClient.SqlParameter("@IsGift", giftVal)
            parameters(4) = New SqlClient.SqlParameter("@cathdr", cathdr)
            parameters(5) = New SqlClient.SqlParameter("@brandhdr", brandhdr)
            parameters(6) = New SqlClient.SqlParameter("@modelhdr", modelhdr)
            parameters(7) = New SqlClient.SqlParameter("@stkhdr", stkhdr)
            parameters(8) = New SqlClient.SqlParameter("@typehdr", typehdr)
            parameters(9) = New SqlClient.SqlParameter("@valuehdr", valhdr)
            ' Unlike addNewOffer, the header and detail dates are sent unchanged, with no
            ' InvertDateMonth step.
            parameters(10) = New SqlClient.SqlParameter("@fromhdr", start)
            parameters(11) = New SqlClient.SqlParameter("@tohdr", endhdr)
            parameters(12) = New SqlClient.SqlParameter("@qtyhdr", counthdr)
            parameters(13) = New SqlClient.SqlParameter("@cat", catdet)
            parameters(14) = New SqlClient.SqlParameter("@brand", branddet)
            parameters(15) = New SqlClient.SqlParameter("@model", modeldet)
            parameters(16) = New SqlClient.SqlParameter("@stk", stkdet)
            parameters(17) = New SqlClient.SqlParameter("@type", typedet)
            parameters(18) = New SqlClient.SqlParameter("@value", valdet)
            parameters(19) = New SqlClient.SqlParameter("@from", fromdet)
            parameters(20) = New SqlClient.SqlParameter("@to", todet)
            parameters(21) = New SqlClient.SqlParameter("@qty", qtydet)

            Return SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Insert_tbl_mst_new_offer", parameters)

        Catch ex As Exception

            Throw ex
        End Try


    End Function


    '//**************************************************************************
    '//	FUNCTION NAME		:	updateOffer
    '//	CREATION DATE		:	03/04/2008
    '//	CREATED FOR			:	Offer
    '//	PURPOSE				:	update offer header
    '//***************************************************************************
    Public Function updateOffer(ByVal user_code As String, _
                                ByVal offer_no As String, _
                                ByVal offer_name As String, _
                                ByVal offer_description As String, _
                                ByVal offer_loc_type As String, _
                                ByVal offer_start_date As String, _
                                ByVal offer_end_date As String, _
                                ByVal offer_activation As String) As Integer
        ' Updates one offer, identified by @offer_no, through spr_shw_update_offer. It converts
        ' the dates as addNewOffer does and returns the value of ExecuteNonQuery.
        Try
            Dim parameters() As SqlClient.SqlParameter = New SqlClient.SqlParameter(7) {}

            parameters(0) = New SqlClient.SqlParameter("@offer_loc_type", offer_loc_type)
            parameters(1) = New SqlClient.SqlParameter("@offer_name", offer_name)
            parameters(2) = New SqlClient.SqlParameter("@offer_desc", offer_description)
            parameters(3) = New SqlClient.SqlParameter("@offer_start_dt", clsCommonFunctions.InvertDateMonth(offer_start_date))
            parameters(4) = New SqlClient.SqlParameter("@offer_end_dt", clsCommonFunctions.InvertDateMonth(offer_end_date))
            parameters(5) = New SqlClient.SqlParameter("@user_code", user_code)
            parameters(6) = New SqlClient.SqlParameter("@active", offer_activation)
            parameters(7) = New SqlClient.SqlParameter("@offer_no", offer_no)

            Return SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_update_offer", parameters)

        Catch ex As Exception

            Throw ex
        End Try


    End Function


    ''' <summary>
    ''' Counts, per location and offer, the invoices in the date range that used that offer, for
    ''' locations in the given provinces, newest offer number first. BuildInList turns the province
    ''' list into placeholders, and the dates become parameters after InvertDateMonth.
    ''' </summary>
    Public Function EffictiveOffersReport(ByVal fromDate As String, ByVal toDate As String, ByVal provinces As String) As DataSet
        Try
            Dim parameters As New List(Of SqlClient.SqlParameter)
            Dim sql As String = ""
            sql &= " select * from "
            sql &= " ("
            sql &= " select  l.loc_name [loc_name],offerHeader.offer_no , "
            sql &= "         offerHeader.offer_desc offer_name , "
            ' loc_type 'R' is shown as Retails and 'V' as Wholesales; any other value gives an
            ' empty string.
            sql &= "         (case offerHeader.loc_type when 'R' then 'Retails' when 'V' then 'Wholesales' else '' end ) offer_loc_type, "
            sql &= "         convert(varchar(10),offerHeader.start_dt,120) offer_start_dt, "
            sql &= "         convert(varchar(10),offerHeader.end_dt,120) offer_end_dt, "
            sql &= "         offerHeader.active , "
            ' The inner join requires a matching offer header, so each counted invoice has a
            ' non-null offer_no and the count equals the number of invoices in the group.
            sql &= "         count(invoiceHeader.offer_no) offer_usage "
            sql &= " from    tbl_sal_invoice_hdr invoiceHeader inner join "
            sql &= "            tbl_mst_location l on invoiceHeader.loc_code=l.loc_code inner join "
            sql &= "         tbl_mst_new_offer_hdr offerHeader     on (invoiceHeader.offer_no = offerHeader.offer_no) "
            ' The dates are read with style 102, so InvertDateMonth's output must be text that
            ' style accepts. The window includes the midnight after the to date.
            sql &= " where convert(datetime,trn_dt,102) between convert(datetime,@fromDate,102) and convert(datetime,@toDate,102) + 1 "
            ' BuildInList runs while the text is built, before the date parameters are added, so
            ' its names start at @prov0. An empty provinces value leaves "in ()", so at least one
            ' province is required.
            sql &= "   and invoiceHeader.loc_code in (select loc_code from tbl_mst_location where province_code in (" & BuildInList("prov", provinces, parameters) & ")) "
            ' Grouping includes loc_name, so one offer used at three locations yields three rows.
            sql &= " group by l.loc_name,offerHeader.offer_no ,  offerHeader.offer_desc , offerHeader.loc_type , offerHeader.start_dt , offerHeader.end_dt , offerHeader.active "
            sql &= " ) t "
            sql &= " order by offer_no  desc "
            ' If(..., "") sends an empty string whenever InvertDateMonth returns Nothing.
            parameters.Add(New SqlClient.SqlParameter("@fromDate", If(clsCommonFunctions.InvertDateMonth(fromDate), "")))
            parameters.Add(New SqlClient.SqlParameter("@toDate", If(clsCommonFunctions.InvertDateMonth(toDate), "")))
            Return SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, sql, parameters.ToArray())

        Catch ex As Exception

            Throw ex

        End Try
    End Function

    ''' <summary>
    ''' Runs spr_shw_hidden_offer_discs_info for one date, branch and offer location type. Only the
    ''' date is converted, with InvertDateMonth.
    ''' </summary>
    Public Function hiddenOfferDiscounts(ByVal fromDate As String, ByVal branch_code As String, ByVal offer_loc_type As String) As DataSet
        Try
            Dim parameters() As SqlClient.SqlParameter = New SqlClient.SqlParameter(2) {}

            parameters(0) = New SqlClient.SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(fromDate))
            parameters(1) = New SqlClient.SqlParameter("@branch_code", branch_code)
            parameters(2) = New SqlClient.SqlParameter("@offer_loc_type", offer_loc_type)

            Return SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_hidden_offer_discs_info", parameters)

        Catch ex As Exception

            Throw ex

        End Try
    End Function

    ''' <summary>
    ''' Multiplies by 100 and drops the fraction by cutting the text just after the decimal point.
    ''' 0.12345 becomes 12.34500, then "12.", then 12; -0.125 gives -12, so negatives move toward
    ''' zero. When the current culture's separator is not ".", no cut is made and the whole value is
    ''' returned.
    ''' </summary>
    Public Shared Function DiscountValue(ByVal Discount As Decimal) As Decimal
        Discount = Discount * 100
        Dim sDiscount As String = Discount.ToString
        If InStr(1, sDiscount, ".") <> 0 Then
            sDiscount = Mid(sDiscount, 1, InStr(1, sDiscount, "."))
        End If
        Return Convert.ToDecimal(sDiscount)
    End Function

    '//**************************************************************************************
    '//	FUNCTION NAME		:	AddNewExpens
    '//	CREATION DATE		:	05/10/2007
    '//	CREATED FOR			:	bg#116
    '//	PURPOSE				:	to add Expense
    '//***************************************************************************************
    Public Function AddNewExpens(ByVal loc_code As String, ByVal value As Integer, ByVal reson As String) As Boolean

        ' Calls spr_insert_expense with the location, a whole-number value and a reason. It
        ' returns True only when the reported affected-row count is above 0, so a count of 0 or -1
        ' gives False.
        Try
            Dim parameters() As SqlClient.SqlParameter = New SqlClient.SqlParameter(2) {}

            parameters(0) = New SqlClient.SqlParameter("@loc_code", loc_code)
            parameters(1) = New SqlClient.SqlParameter("@value", value)
            parameters(2) = New SqlClient.SqlParameter("@reson", reson)

            Dim res As Integer = SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_insert_expense", parameters)
            If res > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    '//**************************************************************************************
    '//	FUNCTION NAME		:	AddWMgrCheck
    '//	CREATION DATE		:	25/06/2008
    '//	CREATED FOR			:	bg#116
    '//	PURPOSE				:	to add the manager check of a location
    '//***************************************************************************************
    Public Function AddWMgrCheck(ByVal loc_code As String, ByVal note As String, ByVal dt As String) As Boolean

        Dim SqlStr As String


        Try
            ' Inserts a row holding the location, date and note. @dt is read with style 104
            ' (day.month.year) and stored without a time; AddCashMgrCheck and getCheck later match
            ' that stored value.
            SqlStr = "insert into tbl_mst_cach (loc_code,WMgrCheck_dt,WMgrNote) values (@loc_code,convert(datetime,@dt,104),@note)"
            Dim res As Integer = SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, SqlStr, _
                New SqlClient.SqlParameter("@loc_code", If(loc_code, "")), _
                New SqlClient.SqlParameter("@dt", If(dt, "")), _
                New SqlClient.SqlParameter("@note", If(note, "")))
            ' True when the insert reports at least one row added.
            If res > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    '//**************************************************************************************
    '//	FUNCTION NAME		:	AddCashMgrCheck
    '//	CREATION DATE		:	25/06/2008
    '//	CREATED FOR			:	bg#116
    '//	PURPOSE				:	to add the cash manager check of a location
    '//***************************************************************************************
    Public Function AddCashMgrCheck(ByVal loc_code As String, ByVal note As String, ByVal dt As String) As Boolean

        Dim SqlStr As String


        Try
            ' Sets the cash check date and note on the row AddWMgrCheck created for the same
            ' location and @dt, so AddWMgrCheck must run first for that day. With no such row
            ' nothing is updated and False is returned. Every row with that location and date is
            ' updated.
            SqlStr = "update tbl_mst_cach set CashMgrCheck_dt=(convert(datetime,@dt,104)),CashNote=@note where loc_code=@loc_code " + " and convert(datetime, WMgrCheck_dt,104)=convert(datetime,@dt,104)"
            Dim res As Integer = SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, SqlStr, _
                New SqlClient.SqlParameter("@dt", If(dt, "")), _
                New SqlClient.SqlParameter("@note", If(note, "")), _
                New SqlClient.SqlParameter("@loc_code", If(loc_code, "")))
            ' True when at least one row matched the location and date.
            If res > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns both notes for a location and date, matched as in AddCashMgrCheck. A missing note
    ''' comes back as a fixed placeholder text instead of NULL, and no row gives an empty table.
    ''' </summary>
    Public Function getCheck(ByVal loc_code As String, ByVal dt As String) As DataSet
        Try

            Dim ds As DataSet
            Dim strSql As String
            strSql = "select isnull(WMgrNote,'hiJordan'),isnull(CashNote,'hiJordan') " & _
                     " from tbl_mst_cach where tbl_mst_cach.loc_code=@loc_code and convert(datetime, WMgrCheck_dt,104)=convert(datetime, @dt,104)"
            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSql, _
                New SqlClient.SqlParameter("@loc_code", If(loc_code, "")), _
                New SqlClient.SqlParameter("@dt", If(dt, "")))

            Return ds
        Catch ex As Exception
            Throw ex

        End Try
    End Function

    ''' <summary>
    ''' Inserts an expense with technician status and code through spr_Insert_tbl_gen_expense. Like
    ''' AddNewExpens, it returns True only for a positive affected-row count.
    ''' </summary>
    Public Function AddExpenseUsedPhone(ByVal loc_code As String, ByVal value As Integer, ByVal reason As String, ByVal tech_status As String, ByVal tech_code As String) As Boolean

        Try
            Dim parameters() As SqlClient.SqlParameter = New SqlClient.SqlParameter(4) {}

            parameters(0) = New SqlClient.SqlParameter("@loc_code", loc_code)
            parameters(1) = New SqlClient.SqlParameter("@value", value)
            parameters(2) = New SqlClient.SqlParameter("@reason", reason)
            parameters(3) = New SqlClient.SqlParameter("@tech_status", tech_status)
            parameters(4) = New SqlClient.SqlParameter("@tech_code", tech_code)

            Dim res As Integer = SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Insert_tbl_gen_expense", parameters)
            If res > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    '//**************************************************************************************
    '//	FUNCTION NAME		:	GetExpense
    '//	CREATION DATE		:	01/29/2006
    '//	CREATED FOR			:	Show Room
    '//	PURPOSE				:	Expense Report
    '//***************************************************************************************

    Public Function GetExpense(ByVal strloc As String, ByVal start_dt As String, ByVal end_dt As String) As DataSet

        ' Returns every column of the expenses at the listed locations between two day/month/year
        ' dates, ordered by expense_dt. BuildInList splits the location list into @loc0, @loc1 and
        ' so on, so each code may be bare or quoted.
        Dim sSql As String
        Try
            Dim parameters As New List(Of SqlClient.SqlParameter)
            sSql = ""

            sSql &= "SELECT * FROM  tbl_gen_expense  "
            ' An empty location list leaves "IN ()", so at least one code is required.
            sSql &= "WHERE loc_code IN (" & BuildInList("loc", strloc, parameters) & ")  "
            ' The upper bound adds one day to end_dt, so the window covers the whole end day plus
            ' the following midnight.
            sSql &= "AND CONVERT(datetime, expense_dt, 103) BETWEEN CONVERT(datetime, @start_dt, 103) AND CONVERT(datetime,@end_dt, 103) +1"
            sSql &= "Order by expense_dt "

            ' The date parameters are added after BuildInList and keep their fixed names @start_dt
            ' and @end_dt; Nothing is sent as "".
            parameters.Add(New SqlClient.SqlParameter("@start_dt", If(start_dt, "")))
            parameters.Add(New SqlClient.SqlParameter("@end_dt", If(end_dt, "")))
            Return SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, sSql, parameters.ToArray())
        Catch ex As Exception

            Throw ex
        End Try


    End Function
    '//**************************************************************************************
    '//	FUNCTION NAME		:	GetExpense2008
    '//	CREATION DATE		:	01/29/2006
    '//	CREATED FOR			:	Show Room
    '//	PURPOSE				:	Expense Report
    '//***************************************************************************************
    Public Function GetExpense2008(ByVal strloc As String, ByVal start_dt As String, ByVal end_dt As String) As DataSet

        ' Builds the same text and parameters as GetExpense, as a separate copy.
        Dim sSql As String
        Try
            Dim parameters As New List(Of SqlClient.SqlParameter)
            sSql = ""

            sSql &= "SELECT * FROM  tbl_gen_expense  "
            sSql &= "WHERE loc_code IN (" & BuildInList("loc", strloc, parameters) & ")  "
            sSql &= "AND CONVERT(datetime, expense_dt, 103) BETWEEN CONVERT(datetime, @start_dt, 103) AND CONVERT(datetime,@end_dt, 103) +1"
            sSql &= "Order by expense_dt "

            parameters.Add(New SqlClient.SqlParameter("@start_dt", If(start_dt, "")))
            parameters.Add(New SqlClient.SqlParameter("@end_dt", If(end_dt, "")))
            Return SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, sSql, parameters.ToArray())
        Catch ex As Exception

            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns one row whose column s holds a location's expense total from midnight of exp_date to
    ''' the following midnight inclusive. The lower bound is a parameter read with style 103. The
    ''' upper bound is computed in .NET: exp_date is parsed as d/M/yyyy, a day is added, and the
    ''' result is written as dd/MM/yyyy, so day 31 of month 1 becomes 01/02 of that year.
    ''' </summary>
    Public Function GetLocationExpense(ByVal loc_code As String, ByVal exp_date As String) As DataSet
        Try
            Dim strSQL As String
            strSQL = ""
            strSQL &= "select isnull(sum(expense_value),0) as s "
            strSQL &= " from tbl_gen_expense where loc_code = @loc_code "
            ' exp_date must match d/M/yyyy exactly: other text throws FormatException and Nothing
            ' throws ArgumentNullException, before the query runs.
            strSQL &= "and convert(datetime,expense_dt,103) between " & _
                        " convert(datetime,@exp_date,103) and " & _
                        "convert(datetime,'" & Date.ParseExact(exp_date, "d/M/yyyy", Globalization.CultureInfo.InvariantCulture).AddDays(1).ToString("dd/MM/yyyy") & "',103)"

            Return SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL, _
                New SqlClient.SqlParameter("@loc_code", If(loc_code, "")), _
                New SqlClient.SqlParameter("@exp_date", If(exp_date, "")))

        Catch ex As Exception

            Throw ex
        End Try
    End Function

    '''''''''''''''''''''' Reports''''''''''''''''''''''''''''''''
    Public Function GetSCTInvoices(ByVal dtFrom As Date, ByVal dtTo As Date) As DataSet
        ' Lists the sct_id, fname, last_name and location of tbl_sal_inv_sct records created in
        ' the date range, with each stock item whose code starts with "sct" on the linked invoice.
        ' GROUP BY without aggregates makes each combination appear once.
        Try
            Dim strSql As String = ""

            'creat query 
            strSql &= "select  sct_id , fname , last_name , loc_name , k.stk_code, k.stk_desc "
            strSql &= "from tbl_mst_location as l  "
            strSql &= "inner join tbl_sal_inv_sct as s  "
            strSql &= "on  s.loc_code = l.loc_code  "
            strSql &= "inner join tbl_sal_invoice_hdr as h  "
            ' The invoice must share both customer and location with the sct row. The later
            ' s.inv_no = h.inv_no condition then ties it to that exact invoice.
            strSql &= "on (h.custm_code = s.custm_code and h.loc_code = s.loc_code) "
            strSql &= "inner join tbl_sal_invoice_det as d  "
            strSql &= "on d.inv_no = h.inv_no  "
            strSql &= "inner join tbl_mst_stock k "
            strSql &= "on k.stk_code = d.stk_code "
            ' LIKE 'sct%' matches stock codes beginning with those three letters; whether letter
            ' case matters depends on the column's collation.
            strSql &= "where  k.stk_code like 'sct%' "
            strSql &= "and s.inv_no = h.inv_no "
            strSql &= "and convert(datetime , s.created_dt , 103) between "
            ' The Date arguments become text in the current culture's format, including any time
            ' part, and are read back with style 103, day/month/year. The server culture must
            ' therefore write day-first dates. The upper bound adds one day.
            strSql &= "convert(datetime , '" & dtFrom & "' , 103) and  convert(datetime , '" & dtTo & "' , 103) + 1 "
            strSql &= "group by sct_id , fname , last_name ,  loc_name ,k.stk_code , k.stk_desc "

            Return SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSql)

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    '''''''''''''''''''''' Reports''''''''''''''''''''''''''''''''
    Public Function GetSCTInvoices2008(ByVal dtFrom As Date, ByVal dtTo As Date) As DataSet
        ' Builds the same query as GetSCTInvoices, as a separate copy.
        Try
            Dim strSql As String = ""

            'creat query 
            strSql &= "select  sct_id , fname , last_name , loc_name , k.stk_code, k.stk_desc "
            strSql &= "from tbl_mst_location as l  "
            strSql &= "inner join tbl_sal_inv_sct as s  "
            strSql &= "on  s.loc_code = l.loc_code  "
            strSql &= "inner join tbl_sal_invoice_hdr as h  "
            strSql &= "on (h.custm_code = s.custm_code and h.loc_code = s.loc_code) "
            strSql &= "inner join tbl_sal_invoice_det as d  "
            strSql &= "on d.inv_no = h.inv_no  "
            strSql &= "inner join tbl_mst_stock k "
            strSql &= "on k.stk_code = d.stk_code "
            strSql &= "where  k.stk_code like 'sct%' "
            strSql &= "and s.inv_no = h.inv_no "
            strSql &= "and convert(datetime , s.created_dt , 103) between "
            ' Same date handling: culture-formatted text read with style 103, with one day added
            ' to the upper bound.
            strSql &= "convert(datetime , '" & dtFrom & "' , 103) and  convert(datetime , '" & dtTo & "' , 103) + 1 "
            strSql &= "group by sct_id , fname , last_name ,  loc_name ,k.stk_code , k.stk_desc "

            Return SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSql)

        Catch ex As Exception
            Throw ex
        End Try
    End Function

End Class
