' Builds report queries over service orders, users, locations and sold stock, and returns each
' result as a DataSet. Every method follows the same path: gather inputs into SQL text or
' SqlParameter values, look up the connection string, run it through SqlHelper.ExecuteDataset, and
' return the DataSet or rethrow any error. The connection string is found in two steps: the
' session value "DBConnection" is used as a key into appSettings, so each call needs a live
' HttpContext with that session entry set. Most date inputs go through
' clsCommonFunctions.InvertDateMonth before binding, and the hand-written queries widen the end
' date by one day with DATEADD. None of the methods keep state between calls.
Imports System.Data.SqlClient
Imports System.Configuration
Imports System.Web

Partial Public Class clsShowroomReportHandler


    ''' <summary>
    ''' Builds the report SQL inline with no parameters; it returns one row per order and estimate
    ''' line. The function has no As clause, so its declared return type is Object and callers must
    ''' cast the result to DataSet.
    ''' </summary>
    Public Function dailyAcerReport(ByVal dateFrom As String, ByVal dateTo As String)
        Try
            Dim dssearch As DataSet
            Dim strSQL As String = ""

            strSQL += "select tbl_ser_order.ord_no,tbl_mst_customer.custm_name,tbl_mst_customer.phone1,"
            strSQL += " tbl_ser_order.model_code,tbl_ser_order.mobile_slno,logistic_in_dt,logistic_out_dt,"
            strSQL += " tbl_ser_invoice_hdr.trn_dt,rpt_problem ,grand_total,tbl_ser_order.billing_type,tbl_mst_stock.stk_desc,"
            strSQL += " tbl_mst_user.user_name, tbl_mst_location.loc_name, tbl_gen_warranty.fcc_set"
            strSQL += " from"
            strSQL += " tbl_ser_order left join tbl_mst_customer "
            strSQL += " on tbl_ser_order.custm_code=tbl_mst_customer.custm_code"
            strSQL += " left join tbl_ser_invoice_hdr on tbl_ser_order.ord_no=tbl_ser_invoice_hdr.ord_no"
            ' These two joins are left joins, so one order can give several rows. An order with
            ' three estimate lines appears three times, once per part, while an order with no
            ' estimate lines appears once with stk_desc null.
            strSQL += " left join tbl_ser_ord_estimate_det on tbl_ser_order.ord_no=tbl_ser_ord_estimate_det.ord_no "
            strSQL += " left join tbl_mst_stock on tbl_mst_stock.stk_code=tbl_ser_ord_estimate_det.part_code"
            ' Unlike the joins above, these three are inner joins. An order is dropped entirely if
            ' its tech_code has no user row, its loc_code has no location row, or its mobile_slno
            ' has no tbl_gen_warranty row. Several warranty rows for one serial would multiply the
            ' order's rows again.
            strSQL += " inner join tbl_mst_user on tbl_mst_user.user_code=tbl_ser_order.tech_code"
            strSQL += " inner join tbl_mst_location on tbl_mst_location.loc_code=tbl_ser_order.loc_code"
            strSQL += " inner join tbl_gen_warranty on tbl_gen_warranty.mobile_slno=tbl_ser_order.mobile_slno"
            ' Both dates are parsed with the current thread culture, so the input must be valid in
            ' that culture. An unparsable value throws FormatException before any query is sent.
            ' BETWEEN runs to midnight after dateTo, so the whole last day is included.
            strSQL += " where tbl_ser_order.trn_dt between '" & DateTime.Parse(dateFrom).ToString("MM/dd/yyyy") & "' and DATEADD(DAY, 1, '" & DateTime.Parse(dateTo).ToString("MM/dd/yyyy") & "') and"
            ' Keeps only orders whose own stk_code belongs to a stock item in category '04' or
            ' '07'. The GROUP BY only removes repeated codes and does not change which orders
            ' match.
            strSQL += " tbl_ser_order.stk_code in ( select stk_code from tbl_mst_stock where cat_code in ('04','07') group by  stk_code)"
            ' The order is by the order's transaction date. Rows of the same order, such as
            ' several estimate lines, have no further order among themselves.
            strSQL += " order by tbl_ser_order.trn_dt"
            ' The session value is an appSettings key, not a connection string. If the session
            ' entry is missing, calling ToString on Nothing throws, and the Catch below rethrows
            ' that exception.
            dssearch = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL)
            Return (dssearch)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Runs the stored procedure spr_shw_sold_brand_stk_by_region with a date range and the regions
    ''' and brands strings exactly as given. How those strings are split or matched is up to the
    ''' procedure.
    ''' </summary>
    Public Function brandSoldStocksByRegion(ByVal dateFrom As String, ByVal dateTo As String, ByVal regions As String, ByVal brands As String)

        Try
            Dim dssearch As DataSet

            ' In VB, params(3) declares upper bound 3, so the array holds four parameters, indexes
            ' 0 to 3. Each index must be filled, or a Nothing element goes to SqlHelper.
            Dim params(3) As SqlParameter
            ' Both dates go through clsCommonFunctions.InvertDateMonth and are bound as
            ' parameters, not concatenated into text. The procedure receives whatever value that
            ' helper returns.
            params(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            params(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))
            params(2) = New SqlParameter("@regions", regions)
            params(3) = New SqlParameter("@brands", brands)


            dssearch = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_sold_brand_stk_by_region", params)

            Return (dssearch)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Same stored procedure, same four parameters and same conversions as brandSoldStocksByRegion.
    ''' For equal inputs both methods return the same result, so a change to one has to be copied to
    ''' the other to keep them alike.
    ''' </summary>
    Public Function brandSoldStocksByRegion2008(ByVal dateFrom As String, ByVal dateTo As String, ByVal regions As String, ByVal brands As String)

        Try
            Dim dssearch As DataSet

            Dim params(3) As SqlParameter
            params(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            params(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))
            params(2) = New SqlParameter("@regions", regions)
            params(3) = New SqlParameter("@brands", brands)


            dssearch = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_sold_brand_stk_by_region", params)

            Return (dssearch)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Calls spr_shw_sold_nokia_SE_stk with only the converted from and to dates. This
    ''' two-parameter pattern repeats, with different procedure names, through NokiaSESoldPrice2008.
    ''' </summary>
    Public Function NokiaSESoldStocks(ByVal dateFrom As String, ByVal dateTo As String)
        Try
            Dim dssearch As DataSet

            Dim params(1) As SqlParameter
            params(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            params(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))

            dssearch = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_sold_nokia_SE_stk", params)

            Return (dssearch)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Identical to NokiaSESoldStocks: same procedure, same parameters. Only the method name
    ''' differs.
    ''' </summary>
    Public Function NokiaSESoldStocks2008(ByVal dateFrom As String, ByVal dateTo As String)
        Try
            Dim dssearch As DataSet

            Dim params(1) As SqlParameter
            params(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            params(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))

            dssearch = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_sold_nokia_SE_stk", params)

            Return (dssearch)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Differs from NokiaSESoldStocks only in the procedure it runs, spr_shw_sold_nokia_SE_stk2.
    ''' The numbered methods that follow map in the same way, number n calling
    ''' spr_shw_sold_nokia_SE_stk followed by n.
    ''' </summary>
    Public Function NokiaSESoldStocks2(ByVal dateFrom As String, ByVal dateTo As String)
        Try
            Dim dssearch As DataSet

            Dim params(1) As SqlParameter
            params(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            params(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))

            dssearch = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_sold_nokia_SE_stk2", params)

            Return (dssearch)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Same call as NokiaSESoldStocks2, running spr_shw_sold_nokia_SE_stk2 with the same two date
    ''' parameters.
    ''' </summary>
    Public Function NokiaSESoldStocks22008(ByVal dateFrom As String, ByVal dateTo As String)
        Try
            Dim dssearch As DataSet

            Dim params(1) As SqlParameter
            params(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            params(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))

            dssearch = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_sold_nokia_SE_stk2", params)

            Return (dssearch)
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Runs spr_shw_sold_nokia_SE_stk3. The parameters and their conversion are the same as in the
    ''' other numbered variants.
    ''' </summary>
    Public Function NokiaSESoldStocks3(ByVal dateFrom As String, ByVal dateTo As String)
        Try
            Dim dssearch As DataSet

            Dim params(1) As SqlParameter
            params(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            params(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))

            dssearch = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_sold_nokia_SE_stk3", params)

            Return (dssearch)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Runs spr_shw_sold_nokia_SE_stk4 with the converted date range.
    ''' </summary>
    Public Function NokiaSESoldStocks4(ByVal dateFrom As String, ByVal dateTo As String)
        Try
            Dim dssearch As DataSet

            Dim params(1) As SqlParameter
            params(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            params(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))

            dssearch = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_sold_nokia_SE_stk4", params)

            Return (dssearch)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Runs spr_shw_sold_nokia_SE_stk5 with the converted date range.
    ''' </summary>
    Public Function NokiaSESoldStocks5(ByVal dateFrom As String, ByVal dateTo As String)
        Try
            Dim dssearch As DataSet

            Dim params(1) As SqlParameter
            params(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            params(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))

            dssearch = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_sold_nokia_SE_stk5", params)

            Return (dssearch)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs spr_shw_sold_nokia_SE_stk6 with the converted date range.
    ''' </summary>
    Public Function NokiaSESoldStocks6(ByVal dateFrom As String, ByVal dateTo As String)
        Try
            Dim dssearch As DataSet

            Dim params(1) As SqlParameter
            params(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            params(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))

            dssearch = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_sold_nokia_SE_stk6", params)

            Return (dssearch)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Runs spr_shw_sold_nokia_SE_loc for the date range. NokiaSESoldLocs2008 below makes exactly
    ''' the same call.
    ''' </summary>
    Public Function NokiaSESoldLocs(ByVal dateFrom As String, ByVal dateTo As String)
        Try
            Dim dssearch As DataSet

            Dim params(1) As SqlParameter
            params(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            params(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))

            dssearch = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_sold_nokia_SE_loc", params)

            Return (dssearch)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Same procedure and parameters as NokiaSESoldLocs.
    ''' </summary>
    Public Function NokiaSESoldLocs2008(ByVal dateFrom As String, ByVal dateTo As String)
        Try
            Dim dssearch As DataSet

            Dim params(1) As SqlParameter
            params(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            params(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))

            dssearch = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_sold_nokia_SE_loc", params)

            Return (dssearch)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Function NokiaSoldLocs2(ByVal LocCode As String, ByVal dateFrom As String, ByVal dateTo As String)
        Try
            Dim dssearch As DataSet

            Dim params(2) As SqlParameter
            params(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            params(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))
            params(2) = New SqlParameter("@locCode", LocCode)

            dssearch = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_sold_nokia_loc_code", params)

            Return (dssearch)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Runs spr_shw_sold_nokia_SE_qty. NokiaSESoldQty2008 makes the same call.
    ''' </summary>
    Public Function NokiaSESoldQty(ByVal dateFrom As String, ByVal dateTo As String)
        Try
            Dim dssearch As DataSet

            Dim params(1) As SqlParameter
            params(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            params(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))

            dssearch = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_sold_nokia_SE_qty", params)

            Return (dssearch)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Same procedure and parameters as NokiaSESoldQty.
    ''' </summary>
    Public Function NokiaSESoldQty2008(ByVal dateFrom As String, ByVal dateTo As String)
        Try
            Dim dssearch As DataSet

            Dim params(1) As SqlParameter
            params(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            params(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))

            dssearch = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_sold_nokia_SE_qty", params)

            Return (dssearch)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs spr_shw_sold_nokia_SE_value for the date range. NokiaSESoldPrice2008 makes the same
    ''' call.
    ''' </summary>
    Public Function NokiaSESoldPrice(ByVal dateFrom As String, ByVal dateTo As String)
        Try
            Dim dssearch As DataSet

            Dim params(1) As SqlParameter
            params(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            params(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))

            dssearch = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_sold_nokia_SE_value", params)

            Return (dssearch)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Same procedure and parameters as NokiaSESoldPrice.
    ''' </summary>
    Public Function NokiaSESoldPrice2008(ByVal dateFrom As String, ByVal dateTo As String)
        Try
            Dim dssearch As DataSet

            Dim params(1) As SqlParameter
            params(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            params(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))

            dssearch = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_sold_nokia_SE_value", params)

            Return (dssearch)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Counts qualifying orders per technician per day for one workshop. An order counts when its
    ''' status is 14 or 15 and its qlty_approved_status is 'P'. The technician is found through the
    ''' order's tech_code.
    ''' </summary>
    Public Function techScore2008(ByVal dateFrom As String, ByVal dateTo As String, ByVal wksCode As String)
        Try
            Dim dssearch As DataSet
            Dim strSQL As String
            ' CONVERT style 103 turns trn_dt into dd/mm/yyyy text, so all orders of one calendar
            ' day fall into one group whatever their time. For example, two orders on the same day
            ' for the same technician and workshop give one row with qtys 2.
            strSQL = "select CONVERT(varchar,trn_dt,103) as dt,user_name,COUNT(*) as qtys,wksp_code,tbl_mst_user.user_code"
            strSQL += " from tbl_ser_order inner join tbl_mst_user on tbl_ser_order.tech_code=tbl_mst_user.user_code"
            strSQL += " where (status=15 or status=14) and tbl_ser_order.qlty_approved_status='P'"
            ' As in dailyAcerReport, the range ends at midnight after @toDate, so the whole last
            ' day is counted. Only orders whose wksp_code equals @wksCode are kept.
            strSQL += " and trn_dt between @fromDate and DATEADD(DAY, 1, @toDate) and tbl_ser_order.wksp_code=@wksCode "
            strSQL += " group by user_name,CONVERT(varchar,trn_dt,103),wksp_code,tbl_mst_user.user_code"
            ' The sort is on the dd/mm/yyyy text, not on a date value. Rows therefore sort by day
            ' of month first: the 2nd of a later month comes before the 15th of an earlier one.
            strSQL += " order by CONVERT(varchar,trn_dt,103)"
            Dim params(2) As SqlParameter
            params(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            params(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))
            ' Nothing becomes an empty string, so the parameter always has a value. In that case
            ' the query matches only orders whose wksp_code is ''.
            params(2) = New SqlParameter("@wksCode", If(wksCode, ""))
            dssearch = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL, params)
            Return (dssearch)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Counts qualifying orders per day, per user of type 'U005', per order location, using the
    ''' same status and approval filter as techScore2008. Here the user is joined through the
    ''' order's user_code, not tech_code.
    ''' </summary>
    Public Function careScore2008(ByVal dateFrom As String, ByVal dateTo As String, ByVal wksCode As String)
        Try
            Dim dssearch As DataSet
            Dim strSQL As String
            strSQL = "select CONVERT(varchar,trn_dt,103) as dt,user_name,COUNT(*) as qtys,tbl_ser_order.loc_code,tbl_mst_user.user_code"
            strSQL += " from tbl_ser_order inner join tbl_mst_user on tbl_ser_order.user_code=tbl_mst_user.user_code"
            strSQL += " where (status=15 or status=14) and tbl_ser_order.qlty_approved_status='P'  and user_type='U005'"
            ' This query has no workshop filter. Every location in the date range appears, and
            ' rows are sorted by day text and then location code.
            strSQL += " and trn_dt between @fromDate and DATEADD(DAY, 1, @toDate)"
            strSQL += " group by user_name,CONVERT(varchar,trn_dt,103),tbl_ser_order.loc_code,tbl_mst_user.user_code"
            strSQL += " order by CONVERT(varchar,trn_dt,103),tbl_ser_order.loc_code"
            Dim params(1) As SqlParameter
            params(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            params(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))
            dssearch = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL, params)
            Return (dssearch)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Lists active users of type 'U006' whose own loc_code equals the given code, with their
    ''' user_code. These codes are the same kind of value that techScore2008 returns per row, so its
    ''' rows can be matched to this list by user_code.
    ''' </summary>
    Public Function getTechnician2008(ByVal wksCode As String)
        Try
            Dim dssearch As DataSet
            Dim strSQL As String
            strSQL = "select loc_code,user_name,user_code from tbl_mst_user where loc_code= @wksCode and user_type='U006' and active='Y'"
            Dim params(0) As SqlParameter
            ' A Nothing code becomes '', which matches only users whose loc_code is empty.
            params(0) = New SqlParameter("@wksCode", If(wksCode, ""))

            dssearch = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL, params)

            Return (dssearch)
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Lists active 'U005' users at locations whose code starts with 'S', sorted by location. The
    ''' query runs without parameters.
    ''' </summary>
    Public Function getCare2008(ByVal wksCode As String)
        Try
            Dim dssearch As DataSet
            Dim strSQL As String
            strSQL = "select loc_code,user_name,user_code from tbl_mst_user where user_type='U005' and active='Y' and loc_code like 'S%' order by loc_code "

            dssearch = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL)

            Return (dssearch)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns every row and column of tbl_tech_target as it is. The column order follows the table
    ''' definition, so callers that read columns by position depend on that definition.
    ''' </summary>
    Public Function getTechnicianTarget2008()
        Try
            Dim dssearch As DataSet
            Dim strSQL As String
            strSQL = "select * from tbl_tech_target"

            dssearch = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL)

            Return (dssearch)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns each location that has at least one order passing the careScore2008 filter in the
    ''' range, each location once because of the GROUP BY. Orders whose loc_code has no
    ''' tbl_mst_location row are left out here, although careScore2008 still counts them.
    ''' </summary>
    Public Function getCareLoc2008(ByVal dateFrom As String, ByVal dateTo As String)
        Try
            Dim dssearch As DataSet
            Dim strSQL As String
            strSQL = "Select tbl_ser_order.loc_code,loc_name "
            strSQL += " from tbl_ser_order inner join tbl_mst_user on tbl_ser_order.user_code=tbl_mst_user.user_code"
            strSQL += " inner join tbl_mst_location on tbl_ser_order.loc_code=tbl_mst_location.loc_code"
            strSQL += " where (status=15 or status=14) and tbl_ser_order.qlty_approved_status='P'  and user_type='U005'"
            strSQL += " and trn_dt between @fromDate and DATEADD(DAY, 1, @toDate)"
            strSQL += " group by tbl_ser_order.loc_code,loc_name "
            Dim params(1) As SqlParameter
            params(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            params(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))
            dssearch = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL, params)
            Return (dssearch)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs spr_shw_sold_acer_loc with the converted date range plus category and brand codes,
    ''' passed exactly as given. A Nothing code gives a parameter with no value, unlike the
    ''' If(...,"") handling in techScore2008.
    ''' </summary>
    Public Function acerSoldLocs(ByVal dateFrom As String, ByVal dateTo As String, ByVal cat_code As String, ByVal brand_code As String)

        Try
            Dim dssearch As DataSet

            Dim params(3) As SqlParameter
            params(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            params(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))
            params(2) = New SqlParameter("@cat_code", cat_code)
            params(3) = New SqlParameter("@brand_code", brand_code)


            dssearch = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_sold_acer_loc", params)

            Return (dssearch)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Same procedure and parameters as acerSoldLocs.
    ''' </summary>
    Public Function acerSoldLocs2008(ByVal dateFrom As String, ByVal dateTo As String, ByVal cat_code As String, ByVal brand_code As String)

        Try
            Dim dssearch As DataSet

            Dim params(3) As SqlParameter
            params(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            params(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))
            params(2) = New SqlParameter("@cat_code", cat_code)
            params(3) = New SqlParameter("@brand_code", brand_code)


            dssearch = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_sold_acer_loc", params)

            Return (dssearch)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Extends acerSoldLocs with a province_codes string for spr_shw_sold_acer_loc_by_region.
    ''' params(4) holds five parameters, indexes 0 to 4.
    ''' </summary>
    Public Function acerSoldLocsByRegion(ByVal dateFrom As String, ByVal dateTo As String, ByVal cat_code As String, ByVal brand_code As String, ByVal province_codes As String)

        Try
            Dim dssearch As DataSet

            Dim params(4) As SqlParameter
            params(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            params(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))
            params(2) = New SqlParameter("@cat_code", cat_code)
            params(3) = New SqlParameter("@brand_code", brand_code)
            params(4) = New SqlParameter("@province_codes", province_codes)


            dssearch = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_sold_acer_loc_by_region", params)

            Return (dssearch)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Same procedure and parameters as acerSoldLocsByRegion, so both methods give the same result
    ''' for the same inputs.
    ''' </summary>
    Public Function acerSoldLocsByRegion2008(ByVal dateFrom As String, ByVal dateTo As String, ByVal cat_code As String, ByVal brand_code As String, ByVal province_codes As String)

        Try
            Dim dssearch As DataSet

            Dim params(4) As SqlParameter
            params(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            params(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))
            params(2) = New SqlParameter("@cat_code", cat_code)
            params(3) = New SqlParameter("@brand_code", brand_code)
            params(4) = New SqlParameter("@province_codes", province_codes)


            dssearch = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_sold_acer_loc_by_region", params)

            Return (dssearch)
        Catch ex As Exception
            Throw ex
        End Try

    End Function

End Class
