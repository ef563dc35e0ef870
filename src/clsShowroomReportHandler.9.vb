' Turns report requests into DataSets of sales and stock figures, mostly by calling stored
' procedures and in two methods by running a query built here, all through
' SqlHelper.ExecuteDataset. Every public method follows the same path: bind the caller's values as
' SqlParameters, look up the connection string, run the command and return the DataSet, so it must
' run inside an HTTP request whose session holds the "DBConnection" key. Most methods have a twin
' with a suffixed name that sends the same command with the same parameters. BuildCodeInList turns
' comma-separated code lists into numbered parameters, adding them to the same list that later
' takes the date parameters.
Imports System.Data.SqlClient
Imports System.Collections.Generic
Imports System.Configuration
Imports System.Web

Partial Public Class clsShowroomReportHandler

#Region "Accessories Purchases"
#End Region

#Region "Accessories Stock"
    ''' <summary>
    ''' Runs the dated accessory stock procedure for one date. With no As clause the declared return
    ''' type is Object, so callers get the DataSet typed as Object and must cast it.
    ''' </summary>
    Public Function accStockOnHandStocksDated2008(ByVal strDate As String)
        Try
            Dim ds As DataSet
            ' prams(0) declares a one-element array, since VB array bounds are upper indexes; the
            ' later prams(1), prams(2) and so on hold two, three and more parameters.
            Dim prams(0) As SqlParameter
            ' The date string goes through clsCommonFunctions.InvertDateMonth before it is bound.
            ' SqlParameter(name, value) infers the SQL type from the value returned.
            prams(0) = New SqlParameter("@date", clsCommonFunctions.InvertDateMonth(strDate))
            ' The session value "DBConnection" is the name of an AppSettings entry, not a
            ' connection string itself. If HttpContext.Current or that session entry is Nothing,
            ' the ToString call throws NullReferenceException before any database work starts.
            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_gen_inventory_acc_stk_dated", prams)
            Return ds
        Catch ex As Exception
            ' Rethrows the caught exception unchanged, so callers see every connection, parameter
            ' or procedure failure as it was raised.
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Returns per-item quantities of accessory stock as at the given date, using the same
    ''' single-parameter pattern as the method above.
    ''' </summary>
    Public Function accStockOnHandDetailsDated(ByVal strDate As String)
        Try
            Dim ds As DataSet
            Dim prams(0) As SqlParameter
            prams(0) = New SqlParameter("@date", clsCommonFunctions.InvertDateMonth(strDate))
            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_gen_inventory_acc_stk_qty_dated", prams)
            Return ds
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Public Function accStockOnHandDetailsDated2008(ByVal strDate As String)
        Try
            Dim ds As DataSet
            Dim prams(0) As SqlParameter
            prams(0) = New SqlParameter("@date", clsCommonFunctions.InvertDateMonth(strDate))
            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_gen_inventory_acc_stk_qty_dated", prams)
            Return ds
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns accessory stock by location as at the given date. The converted date is the only
    ''' parameter.
    ''' </summary>
    Public Function accStockOnHandLocsDated(ByVal strDate As String)
        Try
            Dim ds As DataSet
            Dim prams(0) As SqlParameter
            prams(0) = New SqlParameter("@date", clsCommonFunctions.InvertDateMonth(strDate))
            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_gen_inventory_acc_loc", prams)
            Return ds
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Identical call to accStockOnHandLocsDated. It uses the same procedure and the same
    ''' parameter.
    ''' </summary>
    Public Function accStockOnHandLocsDated2008(ByVal strDate As String)
        Try
            Dim ds As DataSet
            Dim prams(0) As SqlParameter
            prams(0) = New SqlParameter("@date", clsCommonFunctions.InvertDateMonth(strDate))
            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_gen_inventory_acc_loc", prams)
            Return ds
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#Region "Nokia Accessories Sales"
#End Region

#Region "Shwroom Reports "
    ''' <summary>
    ''' Sold quantities for a date range and one category. cat_code is bound as a single string
    ''' value, not split, so a comma list reaches the procedure as one parameter value.
    ''' </summary>
    Public Function nokiaSalesDetails(ByVal dateFrom As String, ByVal dateTo As String, ByVal cat_code As String)
        Try
            Dim ds As DataSet
            ' Three slots, for @fromDate, @toDate and @cat_code in that order. Stored-procedure
            ' parameters are matched by name, so the order does not affect binding.
            Dim prams(2) As SqlParameter
            prams(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            prams(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))
            prams(2) = New SqlParameter("@cat_code", cat_code)
            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_sold_nokia_stk_qty", prams)
            Return ds
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Same procedure and parameters as the method above.
    ''' </summary>
    Public Function nokiaSalesDetails2008(ByVal dateFrom As String, ByVal dateTo As String, ByVal cat_code As String)
        Try
            Dim ds As DataSet
            Dim prams(2) As SqlParameter
            prams(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            prams(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))
            prams(2) = New SqlParameter("@cat_code", cat_code)
            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_sold_nokia_stk_qty", prams)
            Return ds
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Builds and runs a text query that returns one row per showroom location, with net quantity
    ''' sold and summed price for the chosen categories and brands. Unlike the procedure-based
    ''' methods, dates are bound as raw strings and converted in SQL with style 103 (dd/mm/yyyy).
    ''' cat_code and brand_code are comma-separated lists whose items may be single-quoted.
    ''' </summary>
    Public Function nokiaSalesDetails2(ByVal dateFrom As String, ByVal dateTo As String, ByVal cat_code As String, ByVal brand_code As String) As DataSet
        Try
            Dim ds As DataSet
            Dim strSql As String
            ' A growable list, because the number of code parameters depends on how many items the
            ' two lists hold. The date parameters are added after the code parameters.
            Dim prams As New List(Of SqlParameter)
            strSql = ""

            strSql = strSql + " select  location.loc_code "
            ' Returned quantity is subtracted per location. isnull turns the NULL retQty of lines
            ' with no matching return into 0, so unreturned lines count in full. Example: lines of
            ' 5 and 3 with the 3 returned give 8 - 3 = 5.
            strSql = strSql + " ,sum(invoiceDetails.qty) - sum(isnull(retQty , 0)) qty "
            ' The price sum has no return adjustment: returned lines still add their full
            ' final_price.
            strSql = strSql + " ,sum(invoiceDetails.final_price) price"
            strSql = strSql + ""

            ' Inner joins keep only invoice lines whose header and location both exist.
            strSql = strSql + "  from  tbl_sal_invoice_hdr invoiceHeader "
            strSql = strSql + "  inner join "
            strSql = strSql + "      tbl_sal_invoice_det invoiceDetails on (invoiceHeader.inv_no = invoiceDetails.inv_no ) "
            strSql = strSql + "  inner join"
            strSql = strSql + "      tbl_mst_location location on (invoiceHeader.loc_code = location.loc_code ) "
            ' The left outer join keeps every invoice line even when no return matches it. Lines
            ' without a return get NULL in the salesReturns columns.
            strSql = strSql + "  left outer join "
            strSql = strSql + "   ("
            strSql = strSql + "    select tbl_sal_return_hdr.custm_inv_no    invNo     , "
            strSql = strSql + vbTab + "   tbl_sal_return_det.inv_line_no     invlineNo , "
            ' The subquery takes the returned quantity from the original invoice line's qty
            ' (tbl_sal_invoice_det), found through the return's invoice number and line number,
            ' not from a quantity on the return itself.
            strSql = strSql + vbTab + "   tbl_sal_invoice_det.qty retQty,"
            strSql = strSql + vbTab + "   tbl_sal_invoice_det.stk_code "
            strSql = strSql + "      from tbl_sal_return_hdr,"
            strSql = strSql + vbTab + "   tbl_sal_return_det,"
            strSql = strSql + vbTab + "   tbl_sal_invoice_det  "
            strSql = strSql + "     where tbl_sal_return_hdr.ret_no = tbl_sal_return_det.ret_no"
            strSql = strSql + "       and tbl_sal_invoice_det.inv_no = tbl_sal_return_hdr.custm_inv_no "
            strSql = strSql + "       and tbl_sal_invoice_det.line_no = tbl_sal_return_det.inv_line_no "
            strSql = strSql + "   ) salesReturns on (invoiceHeader.inv_no   = salesReturns.invNo "
            strSql = strSql + vbTab + vbTab + "  and invoiceDetails.line_no = salesReturns.invLineNo) "
            strSql = strSql + "   "

            ' BuildCodeInList appends @cat_code0, @cat_code1 and so on to prams and returns their
            ' names for the IN list. An empty or blank cat_code gives IN (NULL), which matches no
            ' row, so the result is empty.
            strSql = strSql + " where   invoiceDetails.cat_code IN ( " + BuildCodeInList(cat_code, "@cat_code", prams) + " )"
            ' The brand list is matched through the brand of the line's model. An empty brand_code
            ' list empties the whole result.
            strSql = strSql + " and   invoiceDetails.model_code IN (select model_code from tbl_mst_model where brand_code IN ( " + BuildCodeInList(brand_code, "@brand_code", prams) + " )) "
            ' Only locations whose loc_type is 's' are counted.
            strSql = strSql + " and   location.loc_type = 's' "
            strSql = strSql + " and   convert(datetime,trn_dt,103) >= "
            ' Adding 1 moves the upper bound to midnight after dateTo, which is left out, so sales
            ' at any time on dateTo are included and none of the next day. Example: 01/03/2010 to
            ' 31/03/2010 covers 2010-03-01 00:00 up to, not including, 2010-04-01 00:00.
            strSql = strSql + " convert(datetime,@dateFrom,103) and convert(datetime,trn_dt,103) < convert(datetime,@dateTo,103) + 1 "
            ' Grouping by loc_code gives one row per location that had at least one matching line.
            ' Locations with no sales in range do not appear, rather than showing zero.
            strSql = strSql + " group by location.loc_code "
            strSql = strSql + " order by location.loc_code "

            ' If() replaces a Nothing date with an empty string, so the parameter always carries a
            ' string value. The SQL conversion with style 103 then decides how that string is
            ' read.
            prams.Add(New SqlParameter("@dateFrom", If(dateFrom, "")))
            prams.Add(New SqlParameter("@dateTo", If(dateTo, "")))
            ' CommandType.Text with prams.ToArray() sends every collected parameter, category
            ' codes first, then brand codes, then the two dates. Their names are all distinct
            ' because each list has its own prefix.
            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSql, prams.ToArray())
            Return ds
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Builds the same query text and parameters as nokiaSalesDetails2. The returned DataSet has
    ''' the same location, qty and price columns.
    ''' </summary>
    Public Function nokiaSalesDetails22008(ByVal dateFrom As String, ByVal dateTo As String, ByVal cat_code As String, ByVal brand_code As String) As DataSet
        Try
            Dim ds As DataSet
            Dim strSql As String
            Dim prams As New List(Of SqlParameter)
            strSql = ""

            strSql = strSql + " select  location.loc_code "
            strSql = strSql + " ,sum(invoiceDetails.qty) - sum(isnull(retQty , 0)) qty "
            strSql = strSql + " ,sum(invoiceDetails.final_price) price"
            strSql = strSql + ""

            strSql = strSql + "  from  tbl_sal_invoice_hdr invoiceHeader "
            strSql = strSql + "  inner join "
            strSql = strSql + "      tbl_sal_invoice_det invoiceDetails on (invoiceHeader.inv_no = invoiceDetails.inv_no ) "
            strSql = strSql + "  inner join"
            strSql = strSql + "      tbl_mst_location location on (invoiceHeader.loc_code = location.loc_code ) "
            strSql = strSql + "  left outer join "
            strSql = strSql + "   ("
            strSql = strSql + "    select tbl_sal_return_hdr.custm_inv_no    invNo     , "
            strSql = strSql + vbTab + "   tbl_sal_return_det.inv_line_no     invlineNo , "
            strSql = strSql + vbTab + "   tbl_sal_invoice_det.qty retQty,"
            strSql = strSql + vbTab + "   tbl_sal_invoice_det.stk_code "
            strSql = strSql + "      from tbl_sal_return_hdr,"
            strSql = strSql + vbTab + "   tbl_sal_return_det,"
            strSql = strSql + vbTab + "   tbl_sal_invoice_det  "
            strSql = strSql + "     where tbl_sal_return_hdr.ret_no = tbl_sal_return_det.ret_no"
            strSql = strSql + "       and tbl_sal_invoice_det.inv_no = tbl_sal_return_hdr.custm_inv_no "
            strSql = strSql + "       and tbl_sal_invoice_det.line_no = tbl_sal_return_det.inv_line_no "
            strSql = strSql + "   ) salesReturns on (invoiceHeader.inv_no   = salesReturns.invNo "
            strSql = strSql + vbTab + vbTab + "  and invoiceDetails.line_no = salesReturns.invLineNo) "
            strSql = strSql + "   "

            ' The category and brand lists fill the same prams list, @cat_code* first and then
            ' @brand_code*. The separate prefixes keep the generated names from colliding.
            strSql = strSql + " where   invoiceDetails.cat_code IN ( " + BuildCodeInList(cat_code, "@cat_code", prams) + " )"
            strSql = strSql + " and   invoiceDetails.model_code IN (select model_code from tbl_mst_model where brand_code IN ( " + BuildCodeInList(brand_code, "@brand_code", prams) + " )) "
            strSql = strSql + " and   location.loc_type = 's' "
            strSql = strSql + " and   convert(datetime,trn_dt,103) >= "
            strSql = strSql + " convert(datetime,@dateFrom,103) and convert(datetime,trn_dt,103) < convert(datetime,@dateTo,103) + 1 "
            strSql = strSql + " group by location.loc_code "
            strSql = strSql + " order by location.loc_code "

            prams.Add(New SqlParameter("@dateFrom", If(dateFrom, "")))
            prams.Add(New SqlParameter("@dateTo", If(dateTo, "")))
            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSql, prams.ToArray())
            Return ds
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Locations that sold in the date range. Both converted dates are the only inputs.
    ''' </summary>
    Public Function nokiaSoldLocs(ByVal dateFrom As String, ByVal dateTo As String)
        Try
            Dim ds As DataSet
            Dim prams(1) As SqlParameter
            prams(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            prams(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))
            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_sold_nokia_loc", prams)
            Return ds
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Same procedure and parameters as nokiaSoldLocs.
    ''' </summary>
    Public Function nokiaSoldLocs2008(ByVal dateFrom As String, ByVal dateTo As String)
        Try
            Dim ds As DataSet
            Dim prams(1) As SqlParameter
            prams(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            prams(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))
            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_sold_nokia_loc", prams)
            Return ds
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Calls the procedure with no parameters, so whatever range or filter it applies is decided
    ''' entirely inside the database.
    ''' </summary>
    Public Function NokiaSoldLocs2()
        Try
            Dim ds As DataSet
            ' This ExecuteDataset overload takes no parameter array.
            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_sold_nokia_loc2")
            Return ds
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Same parameterless call as NokiaSoldLocs2.
    ''' </summary>
    Public Function nokiaSoldLocs22008()
        Try
            Dim ds As DataSet
            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_sold_nokia_loc2")
            Return ds
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "ACCESSORIES DETAILS REPORTS"
    ''' <summary>
    ''' Accessory quantities sold over the date range, with no category or brand filter passed.
    ''' </summary>
    Public Function accSalesDetails(ByVal dateFrom As String, ByVal dateTo As String)
        Try
            Dim ds As DataSet
            Dim prams(1) As SqlParameter
            prams(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            prams(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))
            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_sold_acc_stk_qty", prams)
            Return ds
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Same procedure and parameters as accSalesDetails.
    ''' </summary>
    Public Function accSalesDetails2008(ByVal dateFrom As String, ByVal dateTo As String)
        Try
            Dim ds As DataSet
            Dim prams(1) As SqlParameter
            prams(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            prams(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))
            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_sold_acc_stk_qty", prams)
            Return ds
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Locations with accessory sales in the date range.
    ''' </summary>
    Public Function accSoldLocs(ByVal dateFrom As String, ByVal dateTo As String)
        Try
            Dim ds As DataSet
            Dim prams(1) As SqlParameter
            prams(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            prams(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))
            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_sold_acc_loc", prams)
            Return ds
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Same procedure and parameters as accSoldLocs.
    ''' </summary>
    Public Function accSoldLocs2008(ByVal dateFrom As String, ByVal dateTo As String)
        Try
            Dim ds As DataSet
            Dim prams(1) As SqlParameter
            prams(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            prams(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))
            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_sold_acc_loc", prams)
            Return ds
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

#Region "NOKIA DAILY SALES & STOCK REPORT"
    ''' <summary>
    ''' Daily sales over a range, filtered by brand and category. brand_code and cat_code are passed
    ''' through as single strings, not split into parameters as BuildCodeInList does, so any list
    ''' parsing happens in the procedure.
    ''' </summary>
    Public Function nokiaDailySales(ByVal dateFrom As String, ByVal dateTo As String, ByVal discard As String, ByVal brand_code As String, ByVal cat_code As String)
        Try
            Dim ds As DataSet
            Dim prams(4) As SqlParameter
            prams(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            prams(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))
            ' discard is bound as a string exactly as given. Its meaning is set by the procedure.
            prams(2) = New SqlParameter("@discard", discard)
            prams(3) = New SqlParameter("@brand_code", brand_code)
            prams(4) = New SqlParameter("@cat_code", cat_code)
            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_daile_nokia_sales", prams)
            Return ds
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Same procedure and five parameters as nokiaDailySales.
    ''' </summary>
    Public Function nokiaDailySales2008(ByVal dateFrom As String, ByVal dateTo As String, ByVal discard As String, ByVal brand_code As String, ByVal cat_code As String)
        Try
            Dim ds As DataSet
            Dim prams(4) As SqlParameter
            prams(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            prams(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))
            prams(2) = New SqlParameter("@discard", discard)
            prams(3) = New SqlParameter("@brand_code", brand_code)
            prams(4) = New SqlParameter("@cat_code", cat_code)
            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_daile_nokia_sales", prams)
            Return ds
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Public Function nokiaDailyStocks(ByVal dateFrom As String, ByVal dateTo As String, ByVal limit As Int32, ByVal brand_code As String, ByVal cat_code As String)
        Try
            Dim ds As DataSet
            Dim prams(4) As SqlParameter
            prams(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            prams(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))
            ' limit is a value type, so @limit always carries a number. A caller that passes no
            ' value sends 0.
            prams(2) = New SqlParameter("@limit", limit)
            prams(3) = New SqlParameter("@brand_code", brand_code)
            prams(4) = New SqlParameter("@cat_code", cat_code)
            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_daile_nokia_stk", prams)
            Return ds
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Same procedure and five parameters as nokiaDailyStocks.
    ''' </summary>
    Public Function nokiaDailyStocks2008(ByVal dateFrom As String, ByVal dateTo As String, ByVal limit As Int32, ByVal brand_code As String, ByVal cat_code As String)
        Try
            Dim ds As DataSet
            Dim prams(4) As SqlParameter
            prams(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            prams(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))
            prams(2) = New SqlParameter("@limit", limit)
            prams(3) = New SqlParameter("@brand_code", brand_code)
            prams(4) = New SqlParameter("@cat_code", cat_code)
            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_daile_nokia_stk", prams)
            Return ds
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Regional version of the daily sales call. It adds a sixth parameter and uses a different
    ''' procedure, while the first five are built the same way.
    ''' </summary>
    Public Function nokiaDailySalesregional(ByVal dateFrom As String, ByVal dateTo As String, ByVal discard As String, ByVal brand_code As String, ByVal cat_code As String, ByVal regionCodes As String)
        Try
            Dim ds As DataSet
            Dim prams(5) As SqlParameter
            prams(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            prams(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))
            prams(2) = New SqlParameter("@discard", discard)
            prams(3) = New SqlParameter("@brand_code", brand_code)
            prams(4) = New SqlParameter("@cat_code", cat_code)
            ' The argument regionCodes is bound under the plural name @region_codes. That name
            ' must match the procedure's parameter, whatever the argument is called.
            prams(5) = New SqlParameter("@region_codes", regionCodes)
            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_daile_nokia_sales_by_region", prams)
            Return ds
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Same procedure and six parameters as nokiaDailySalesregional.
    ''' </summary>
    Public Function nokiaDailySalesregional2008(ByVal dateFrom As String, ByVal dateTo As String, ByVal discard As String, ByVal brand_code As String, ByVal cat_code As String, ByVal regionCodes As String)
        Try
            Dim ds As DataSet
            Dim prams(5) As SqlParameter
            prams(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            prams(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))
            prams(2) = New SqlParameter("@discard", discard)
            prams(3) = New SqlParameter("@brand_code", brand_code)
            prams(4) = New SqlParameter("@cat_code", cat_code)
            prams(5) = New SqlParameter("@region_codes", regionCodes)
            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_daile_nokia_sales_by_region", prams)
            Return ds
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Public Function nokiaDailyStocksregional(ByVal dateFrom As String, ByVal dateTo As String, ByVal limit As Int32, ByVal brand_code As String, ByVal cat_code As String, ByVal region_code As String)
        Try
            Dim ds As DataSet
            Dim prams(5) As SqlParameter
            prams(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            prams(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))
            prams(2) = New SqlParameter("@limit", limit)
            prams(3) = New SqlParameter("@brand_code", brand_code)
            prams(4) = New SqlParameter("@cat_code", cat_code)
            ' The singular argument region_code still binds to @region_codes, the same name the
            ' regional sales methods use.
            prams(5) = New SqlParameter("@region_codes", region_code)
            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_daile_nokia_stk_by_region", prams)
            Return ds
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Same procedure and six parameters as nokiaDailyStocksregional.
    ''' </summary>
    Public Function nokiaDailyStocksregional2008(ByVal dateFrom As String, ByVal dateTo As String, ByVal limit As Int32, ByVal brand_code As String, ByVal cat_code As String, ByVal region_code As String)
        Try
            Dim ds As DataSet
            Dim prams(5) As SqlParameter
            prams(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            prams(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))
            prams(2) = New SqlParameter("@limit", limit)
            prams(3) = New SqlParameter("@brand_code", brand_code)
            prams(4) = New SqlParameter("@cat_code", cat_code)
            prams(5) = New SqlParameter("@region_codes", region_code)
            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_daile_nokia_stk_by_region", prams)
            Return ds
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Public Function nokiaDailySalesProvince(ByVal dateFrom As String, ByVal dateTo As String, ByVal discard As String, ByVal brand_code As String, ByVal cat_code As String, ByVal province_code As String)
        Try
            Dim ds As DataSet
            Dim prams(5) As SqlParameter
            prams(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            prams(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))
            prams(2) = New SqlParameter("@discard", discard)
            prams(3) = New SqlParameter("@brand_code", brand_code)
            prams(4) = New SqlParameter("@cat_code", cat_code)
            ' Bound as one string, so a list of provinces is passed whole for the procedure to
            ' parse.
            prams(5) = New SqlParameter("@province_codes", province_code)
            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_daile_nokia_sales_by_province", prams)
            Return ds
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Same procedure and six parameters as nokiaDailySalesProvince.
    ''' </summary>
    Public Function nokiaDailySalesProvince2008(ByVal dateFrom As String, ByVal dateTo As String, ByVal discard As String, ByVal brand_code As String, ByVal cat_code As String, ByVal province_code As String)
        Try
            Dim ds As DataSet
            Dim prams(5) As SqlParameter
            prams(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            prams(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))
            prams(2) = New SqlParameter("@discard", discard)
            prams(3) = New SqlParameter("@brand_code", brand_code)
            prams(4) = New SqlParameter("@cat_code", cat_code)
            prams(5) = New SqlParameter("@province_codes", province_code)
            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_daile_nokia_sales_by_province", prams)
            Return ds
        Catch ex As Exception
            Throw ex
        End Try
    End Function
#End Region

    Friend Shared Function BuildCodeInList(ByVal values As String, ByVal prefix As String, ByVal prams As List(Of SqlParameter)) As String
        Dim names As New List(Of String)
        ' A Nothing list is treated as empty. Splitting happens on every comma, even one inside
        ' quotes, so "'A,B'" becomes the pieces 'A and B', and neither of them is unquoted.
        For Each item As String In If(values, "").Split(","c)
            Dim v As String = item.Trim()
            ' Removes one pair of surrounding single quotes and turns each doubled quote into a
            ' single one. An item of just one quote is shorter than 2 characters, so it is kept as
            ' the literal "'". The item "''" unquotes to empty.
            If v.Length >= 2 AndAlso v.StartsWith("'") AndAlso v.EndsWith("'") Then
                v = v.Substring(1, v.Length - 2).Replace("''", "'")
            End If
            ' Empty items are skipped before a name is made, so the numbering stays contiguous
            ' even when the input has blank entries.
            If v.Length = 0 Then Continue For
            ' The suffix is the count of names made so far, so the first kept item gets 0, the
            ' next gets 1, and so on.
            Dim name As String = prefix & names.Count.ToString()
            names.Add(name)
            prams.Add(New SqlParameter(name, v))
        Next
        ' With no usable item, "NULL" is returned so the caller's IN ( ) stays valid SQL. IN
        ' (NULL) matches no row, so the query returns no rows instead of failing.
        If names.Count = 0 Then Return "NULL"
        ' Only generated parameter names reach the SQL text. The code values themselves travel in
        ' the SqlParameters added to prams.
        Return String.Join(", ", names.ToArray())
    End Function

End Class
