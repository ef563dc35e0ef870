' Runs showroom stock and sales reports against the database named by the session's connection
' key. Each method returns a DataSet, or for one method a SqlDataReader. Stock-on-hand methods
' call stored procedures and pass a category code that depends on isCategoryAllowed. Sales methods
' build a text query that adds invoice lines and subtracts returned lines, then groups the totals
' by location and model or stock code. User lists of categories, brands and locations pass through
' AddInListParameters, which turns them into named parameters that share one list per query.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Collections.Generic

Imports Encryption
Imports System.Configuration
Imports System.Web

Partial Public Class clsShowroomReportHandler


    Public Function listTotalStkOnHandReport(ByVal userCode As String, ByVal rolename As String, _
    ByVal strStockCode As String, ByVal strModelCode As String, _
    ByVal strLocation As String, ByRef category As String, _
    ByVal userType As String) As DataSet


        Dim myAuth As New Security.com.security.arch.AuthorizationManager
        Dim appName As String

        Try
            Dim myCatHandler As New clsCategoryMasterHandler
            ' The condition text for the user type is computed once and serves both as the check
            ' for isCategoryAllowed and as the fallback @catCode value.
            Dim strCategory As String = myCatHandler.getCategoryConstraintsCond(userType)
            ' Only a category that is a whole entry of the condition text is passed on alone.
            If Not isCategoryAllowed(strCategory, category) Then
                ' This is the fallback branch: @catCode carries the whole condition text instead
                ' of the caller's single category.
                Dim arParams(4) As SqlParameter
                arParams(0) = New SqlClient.SqlParameter("@strStockCode", strStockCode)
                arParams(1) = New SqlClient.SqlParameter("@strModelCode", strModelCode)
                arParams(2) = New SqlClient.SqlParameter("@strLocation", strLocation)
                arParams(3) = New SqlClient.SqlParameter("@catCode", strCategory)
                arParams(4) = New SqlClient.SqlParameter("@usercode", userCode)
                Dim ds As DataSet
                ' The session value DBConnection is an appSettings key, not a connection string,
                ' and the real connection string is read from that key. This needs
                ' HttpContext.Current and a set session value, because ToString on a missing value
                ' throws inside the Try.
                ds = SqlHelper.ExecuteDataset((System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString())), CommandType.StoredProcedure, "spr_tot_stk_onhand_rpt", arParams)
                Return ds
            Else
                ' The caller's category passed the check, so @catCode holds just that one code.
                Dim arParams(4) As SqlParameter
                arParams(0) = New SqlClient.SqlParameter("@strStockCode", strStockCode)
                arParams(1) = New SqlClient.SqlParameter("@strModelCode", strModelCode)
                arParams(2) = New SqlClient.SqlParameter("@strLocation", strLocation)
                arParams(3) = New SqlClient.SqlParameter("@catCode", category)
                arParams(4) = New SqlClient.SqlParameter("@usercode", userCode)
                Dim ds As DataSet
                ds = SqlHelper.ExecuteDataset((System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString())), CommandType.StoredProcedure, "spr_tot_stk_onhand_rpt", arParams)
                Return ds
            End If

        Catch ex As Exception
            Throw (ex)
        End Try

    End Function

    ''' <summary>
    ''' Returns the showroom sales report from spr_shw_sales_rpt for a date range and showroom type.
    ''' The category condition always comes from userType, with no single-category override.
    ''' </summary>
    Function listSalesRep(ByVal userCode As String, ByVal rolename As String, ByVal dateFrom As Date, _
                                    ByVal dateTo As Date, ByVal shwType As String, ByVal userType As String) As DataSet
        Dim arParams(3) As SqlClient.SqlParameter
        Dim myAuth As New Security.com.security.arch.AuthorizationManager
        Dim appName As String
        Try
            Dim myCatHandler As New clsCategoryMasterHandler
            ' Dates are sent as text in yyyy-MM-dd form, so the time of day on dateFrom and dateTo
            ' is dropped before the procedure sees them.
            arParams(0) = New SqlClient.SqlParameter("@date_from", dateFrom.ToString("yyyy-MM-dd"))
            arParams(1) = New SqlClient.SqlParameter("@date_to", dateTo.ToString("yyyy-MM-dd"))
            arParams(2) = New SqlClient.SqlParameter("@shw_type", shwType)
            ' getCategoryConstraintsCond is called inline here. Its text becomes the @catCode
            ' value unchanged.
            arParams(3) = New SqlClient.SqlParameter("@catCode", myCatHandler.getCategoryConstraintsCond(userType))
            Dim ds As DataSet
            ds = SqlHelper.ExecuteDataset((System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString())), CommandType.StoredProcedure, "spr_shw_sales_rpt", arParams)
            Return ds
        Catch ex As Exception
            Throw (ex)
        End Try
    End Function

    ''' <summary>
    ''' Builds the same four parameters and calls the same procedure as listSalesRep, so for the
    ''' same inputs the two methods return the same result.
    ''' </summary>
    Function listSalesRep2008(ByVal userCode As String, ByVal rolename As String, ByVal dateFrom As Date, _
                                    ByVal dateTo As Date, ByVal shwType As String, ByVal userType As String) As DataSet
        Dim arParams(3) As SqlClient.SqlParameter
        Dim myAuth As New Security.com.security.arch.AuthorizationManager
        Dim appName As String
        Try
            Dim myCatHandler As New clsCategoryMasterHandler
            arParams(0) = New SqlClient.SqlParameter("@date_from", dateFrom.ToString("yyyy-MM-dd"))
            arParams(1) = New SqlClient.SqlParameter("@date_to", dateTo.ToString("yyyy-MM-dd"))
            arParams(2) = New SqlClient.SqlParameter("@shw_type", shwType)
            arParams(3) = New SqlClient.SqlParameter("@catCode", myCatHandler.getCategoryConstraintsCond(userType))
            Dim ds As DataSet
            ds = SqlHelper.ExecuteDataset((System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString())), CommandType.StoredProcedure, "spr_shw_sales_rpt", arParams)
            Return ds
        Catch ex As Exception
            Throw (ex)
        End Try
    End Function
    ''' <summary>
    ''' Builds an ad hoc query that gives net quantity and net price per location and model over a
    ''' date range. Net means invoiced lines minus lines returned in that range. Only locations in
    ''' the comma list are included, and only categories in the user type's condition.
    ''' </summary>
    Function listSalesRep2(ByVal userCode As String, ByVal rolename As String, ByVal dateFrom As Date, _
                                    ByVal dateTo As Date, ByVal locations As String, ByVal userType As String) As DataSet
        Dim myAuth As New Security.com.security.arch.AuthorizationManager
        Dim appName As String
        Try

            Dim myCatHandler As New clsCategoryMasterHandler
            myCatHandler.getCategoryConstraintsCond(userType)
            Dim strCategoried As String = ""
            strCategoried = myCatHandler.getCategoryConstraintsCond(userType)
            Dim strSQL As String
            ' strSQL starts as Nothing, and VB string concatenation treats Nothing as an empty
            ' string, so the first += yields just the literal.
            strSQL += " SELECT	l.loc_name,"
            strSQL &= "    v.model_code,"
            ' The two SUM columns have no alias, so callers must read them by position: loc_name
            ' and model_code first, then quantity, then price.
            strSQL &= "   SUM(v.qty),sum(v.price) "
            strSQL &= "  FROM	("

            strSQL &= "	  SELECT 	hdr.loc_code,"
            strSQL &= "	 model.model_code,"
            strSQL &= "  model.brand_code,"
            ' The net line price is final_price minus offer_save, unless the header's offer_no is
            ' 0 or -1, in which case nothing is subtracted. For example, final_price 1000 with
            ' offer_save 150 and offer_no 7 gives 850. With offer_no 0 it gives 1000. isnull
            ' covers the whole subtraction, so a NULL in either term yields 0.
            strSQL &= "    det.qty ,isnull((det.final_price) - (case hdr.offer_no when 0 then 0 when -1 then 0 else det.offer_save end),0) final_price"
            strSQL &= "	   FROM	tbl_sal_invoice_hdr hdr,"
            strSQL &= "    tbl_sal_invoice_det det,"
            strSQL &= "     tbl_mst_model model  "
            strSQL &= "    WHERE   hdr.inv_no = det.inv_no "
            strSQL &= "    AND 	det.model_code = model.model_code "
            ' The category condition is placed directly into the SQL text as the contents of the
            ' IN list. The text must therefore already be a valid SQL list of values.
            strSQL &= "	   AND	det.cat_code IN  (" & myCatHandler.getCategoryConstraintsCond(userType) & ") "
            ' Style 120 renders trn_dt as yyyy-mm-dd hh:mi:ss, and varchar(10) cuts it to the date
            ' part. The fixed-width, zero-padded text then compares correctly as a string. Any
            ' time on the last day still passes the <= dateTo test.
            strSQL &= "	  AND	CONVERT(varchar(10), hdr.trn_dt, 120) >= '" + dateFrom.ToString("yyyy-MM-dd").ToString + "' "
            strSQL &= "	    AND	CONVERT(varchar(10), hdr.trn_dt, 120) <= '" + dateTo.ToString("yyyy-MM-dd").ToString + "' "
            ' UNION ALL keeps identical rows from both branches. A sale and a return with the same
            ' values must both count toward the totals.
            strSQL &= "       UNION ALL"
            strSQL &= "	   SELECT 	hdr.loc_code,"
            strSQL &= "	   stock.model_code,	"
            ' Return rows negate quantity and price, so the outer SUM nets them against sales. For
            ' example, 5 sold and 2 returned in the range gives 3.
            strSQL &= "    model.brand_code,   invDet.qty * -1 , "
            strSQL &= "     isnull((invDet.final_price) - (case invHdr.offer_no when 0 then 0 when -1 then 0 else invDet.offer_save end),0) * -1 "
            strSQL &= "	  FROM	tbl_sal_invoice_hdr invHdr, "
            strSQL &= "     tbl_sal_invoice_det invDet, "
            strSQL &= "     tbl_sal_return_hdr hdr, "
            strSQL &= "      tbl_sal_return_det det, "
            strSQL &= "      tbl_mst_stock stock , "
            strSQL &= "   tbl_mst_model model "
            ' Each return line is matched to its original invoice line through custm_inv_no and
            ' inv_line_no. The price of a return is therefore the price the item was sold at. The
            ' date filter uses the return header's date, not the invoice date.
            strSQL &= "      WHERE  invHdr.inv_no = hdr.custm_inv_no "

            strSQL &= "     and  invDet.inv_no = invHdr.inv_no  "
            strSQL &= "    and  hdr.ret_no = det.ret_no "

            strSQL &= "   and  invDet.line_no = det.inv_line_no "

            strSQL &= "     and  stock.stk_code = det.stk_code "
            strSQL &= "   and stock.model_code = model.model_code "
            strSQL &= "	   AND	det.cat_code IN  (" & myCatHandler.getCategoryConstraintsCond(userType) & ")"

            strSQL &= "    AND	CONVERT(varchar(10), hdr.trn_dt, 120) >='" + dateFrom.ToString("yyyy-MM-dd").ToString + "' "
            strSQL &= "    AND	CONVERT(varchar(10), hdr.trn_dt, 120) <='" + dateTo.ToString("yyyy-MM-dd").ToString + "' "

            ' The column list names the derived table's columns by position. Both UNION branches
            ' must select exactly these five values in this order, and this also names the
            ' unaliased return expressions.
            strSQL &= "    ) AS v (loc_code, model_code,brand_code, qty,price),"

            strSQL &= "    tbl_mst_location AS l"
            strSQL &= "     WHERE v.loc_code = l.loc_code"
            Dim arParams As New List(Of SqlParameter)
            ' The location codes reach the query only as @loc0, @loc1 and so on, created by
            ' AddInListParameters in this same parameter list.
            strSQL &= "    AND l.loc_code in  ( " & AddInListParameters(locations, "loc", arParams) & " )  "
            ' brand_code is grouped on but not selected, so a model that appears under more than
            ' one brand yields one row per brand.
            strSQL &= "     GROUP BY loc_name, brand_code,model_code  "
            strSQL &= "   ORDER BY loc_name, brand_code,model_code  "


            Dim ds As DataSet
            ' CommandType.Text with the collected parameters. The parameter list is empty only
            ' when the location list produced no items.
            ds = SqlHelper.ExecuteDataset((System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString())), CommandType.Text, strSQL, arParams.ToArray())
            Return ds
        Catch ex As Exception
            Throw (ex)
        End Try
    End Function


    ''' <summary>
    ''' Builds the same SQL and parameters as listSalesRep2, so for the same inputs the two methods
    ''' return the same result.
    ''' </summary>
    Function listSalesRep22008(ByVal userCode As String, ByVal rolename As String, ByVal dateFrom As Date, _
                                ByVal dateTo As Date, ByVal locations As String, ByVal userType As String) As DataSet
        Dim myAuth As New Security.com.security.arch.AuthorizationManager
        Dim appName As String
        Try

            Dim myCatHandler As New clsCategoryMasterHandler
            myCatHandler.getCategoryConstraintsCond(userType)
            Dim strCategoried As String = ""
            strCategoried = myCatHandler.getCategoryConstraintsCond(userType)
            Dim strSQL As String
            strSQL += " SELECT	l.loc_name,"
            strSQL &= "    v.model_code,"
            strSQL &= "   SUM(v.qty),sum(v.price) "
            strSQL &= "  FROM	("

            strSQL &= "	  SELECT 	hdr.loc_code,"
            strSQL &= "	 model.model_code,"
            strSQL &= "  model.brand_code,"
            strSQL &= "    det.qty ,isnull((det.final_price) - (case hdr.offer_no when 0 then 0 when -1 then 0 else det.offer_save end),0) final_price"
            strSQL &= "	   FROM	tbl_sal_invoice_hdr hdr,"
            strSQL &= "    tbl_sal_invoice_det det,"
            strSQL &= "     tbl_mst_model model  "
            strSQL &= "    WHERE   hdr.inv_no = det.inv_no "
            strSQL &= "    AND 	det.model_code = model.model_code "
            strSQL &= "	   AND	det.cat_code IN  (" & myCatHandler.getCategoryConstraintsCond(userType) & ") "
            strSQL &= "	  AND	CONVERT(varchar(10), hdr.trn_dt, 120) >= '" + dateFrom.ToString("yyyy-MM-dd").ToString + "' "
            strSQL &= "	    AND	CONVERT(varchar(10), hdr.trn_dt, 120) <= '" + dateTo.ToString("yyyy-MM-dd").ToString + "' "
            strSQL &= "       UNION ALL"
            strSQL &= "	   SELECT 	hdr.loc_code,"
            strSQL &= "	   stock.model_code,	"
            strSQL &= "    model.brand_code,   invDet.qty * -1 , "
            strSQL &= "     isnull((invDet.final_price) - (case invHdr.offer_no when 0 then 0 when -1 then 0 else invDet.offer_save end),0) * -1 "
            strSQL &= "	  FROM	tbl_sal_invoice_hdr invHdr, "
            strSQL &= "     tbl_sal_invoice_det invDet, "
            strSQL &= "     tbl_sal_return_hdr hdr, "
            strSQL &= "      tbl_sal_return_det det, "
            strSQL &= "      tbl_mst_stock stock , "
            strSQL &= "   tbl_mst_model model "
            strSQL &= "      WHERE  invHdr.inv_no = hdr.custm_inv_no "

            strSQL &= "     and  invDet.inv_no = invHdr.inv_no  "
            strSQL &= "    and  hdr.ret_no = det.ret_no "

            strSQL &= "   and  invDet.line_no = det.inv_line_no "

            strSQL &= "     and  stock.stk_code = det.stk_code "
            strSQL &= "   and stock.model_code = model.model_code "
            strSQL &= "	   AND	det.cat_code IN  (" & myCatHandler.getCategoryConstraintsCond(userType) & ")"

            strSQL &= "    AND	CONVERT(varchar(10), hdr.trn_dt, 120) >='" + dateFrom.ToString("yyyy-MM-dd").ToString + "' "
            strSQL &= "    AND	CONVERT(varchar(10), hdr.trn_dt, 120) <='" + dateTo.ToString("yyyy-MM-dd").ToString + "' "

            strSQL &= "    ) AS v (loc_code, model_code,brand_code, qty,price),"

            strSQL &= "    tbl_mst_location AS l"
            strSQL &= "     WHERE v.loc_code = l.loc_code"
            Dim arParams As New List(Of SqlParameter)
            strSQL &= "    AND l.loc_code in  ( " & AddInListParameters(locations, "loc", arParams) & " )  "
            strSQL &= "     GROUP BY loc_name, brand_code,model_code  "
            strSQL &= "   ORDER BY loc_name, brand_code,model_code  "


            Dim ds As DataSet
            ds = SqlHelper.ExecuteDataset((System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString())), CommandType.Text, strSQL, arParams.ToArray())
            Return ds
        Catch ex As Exception
            Throw (ex)
        End Try
    End Function

    ''' <summary>
    ''' Gives net sold quantity per location, model and stock code over a date range, with no price
    ''' column. Categories, brands and locations all come from caller lists. The user type's
    ''' condition is computed but does not filter the query.
    ''' </summary>
    Function listSalesRep3stock(ByVal StrCategoried As String, ByVal StrBrand As String, _
                                ByVal userCode As String, ByVal rolename As String,
                                ByVal dateFrom As Date, ByVal dateTo As Date, _
                                ByVal locations As String, ByVal userType As String) As DataSet
        Dim myAuth As New Security.com.security.arch.AuthorizationManager
        Dim appName As String
        Try

            Dim myCatHandler As New clsCategoryMasterHandler
            myCatHandler.getCategoryConstraintsCond(userType)
            Dim strCategoryCond As String = ""
            strCategoryCond = myCatHandler.getCategoryConstraintsCond(userType)
            Dim arParams As New List(Of SqlParameter)
            ' All three lists add their parameters to one list, and each uses a different prefix.
            ' AddInListParameters numbers names from zero on every call, so reusing a prefix here
            ' would create duplicate parameter names.
            Dim catList As String = AddInListParameters(StrCategoried, "cat", arParams)
            Dim brandList As String = AddInListParameters(StrBrand, "brand", arParams)
            Dim locList As String = AddInListParameters(locations, "loc", arParams)
            Dim strSQL As String = ""
            strSQL += "SELECT	l.loc_name,    "
            strSQL &= "v.model_code,    "
            strSQL &= "v.stk_code,	"
            ' Only quantity is summed. v.stk_desc is grouped, so stock codes with the same
            ' description still get their own rows.
            strSQL &= "SUM(v.qty) ,  "
            strSQL &= "v.stk_desc      "


            strSQL &= "from (	SELECT 	hdr.loc_code,	 model.model_code,   "
            strSQL &= "stock.stk_code	stk_code,  "
            strSQL &= "det.qty ,"
            strSQL &= "stock.stk_desc  stk_desc   	"

            strSQL &= "FROM	tbl_sal_invoice_hdr hdr,    	"
            strSQL &= "tbl_sal_invoice_det det,     	"
            strSQL &= "tbl_mst_model model,"
            strSQL &= "tbl_mst_stock stock    	"

            strSQL &= "WHERE   hdr.inv_no = det.inv_no     	"
            ' In the sales branch, stock joins the invoice line through stk_code (below) and the
            ' model through model_code. The model join is case-sensitive or not according to the
            ' database collation.
            strSQL &= "AND 	stock.model_code = model.model_code 	   	"
            strSQL &= "AND	det.cat_code IN  (" & catList & ")	"
            strSQL &= "AND CONVERT(varchar(10), hdr.trn_dt, 120) >= '" + dateFrom.ToString("yyyy-MM-dd").ToString + "' "
            strSQL &= "AND	CONVERT(varchar(10), hdr.trn_dt, 120) <=  '" + dateTo.ToString("yyyy-MM-dd").ToString + "'  "
            strSQL &= "AND	model.brand_code IN (" + brandList + ")  "
            strSQL &= "and 	stock.stk_code = det.stk_code "

            strSQL &= "UNION ALL   	"
            strSQL &= "SELECT 	hdr.loc_code,  stock.model_code,  "
            strSQL &= "stock.stk_code  stk_code,  "
            strSQL &= "invDet.qty * -1 ,  "
            strSQL &= "stock.stk_desc  stk_desc   	"
            strSQL &= "FROM	tbl_sal_invoice_hdr invHdr,      	"
            strSQL &= "tbl_sal_invoice_det invDet,      	"
            strSQL &= "tbl_sal_return_hdr hdr,       	"
            strSQL &= "tbl_sal_return_det det,       	"
            strSQL &= "tbl_mst_stock stock ,    	"
            strSQL &= "tbl_mst_model model       	"
            strSQL &= "WHERE  invHdr.inv_no = hdr.custm_inv_no      	"
            strSQL &= "and  invDet.inv_no = invHdr.inv_no      	"
            strSQL &= "and  hdr.ret_no = det.ret_no    	"
            strSQL &= "and  invDet.line_no = det.inv_line_no      	"
            strSQL &= "and  stock.stk_code = det.stk_code    	"
            strSQL &= "and  stock.model_code = model.model_code 	   	"
            ' The return branch filters on the return line's category. This is separate from the
            ' sales branch's filter on the invoice line's category.
            strSQL &= "AND  det.cat_code IN  (" + catList + ")	"
            strSQL &= "AND CONVERT(varchar(10), hdr.trn_dt, 120) >= '" + dateFrom.ToString("yyyy-MM-dd").ToString + "' "
            strSQL &= "AND	CONVERT(varchar(10), hdr.trn_dt, 120) <=  '" + dateTo.ToString("yyyy-MM-dd").ToString + "'  "

            strSQL &= "AND  model.brand_code IN (" + brandList + ")"
            ' Only the return branch also requires the stock master's category to match the return
            ' line's category. A return whose stock category differs is dropped while the matching
            ' sale still counts.
            strSQL &= "and  stock.cat_code = det.cat_code) 	"
            strSQL &= "AS v (loc_code, model_code,stk_code, qty, stk_desc ) "

            strSQL &= ", tbl_mst_location AS l     "
            strSQL &= "WHERE v.loc_code = l.loc_code    "
            ' The location filter is applied after the UNION, on the outer query, so it restricts
            ' sales and returns alike.
            strSQL &= "AND l.loc_code in (" & locList & ") "
            strSQL &= "GROUP BY loc_name, model_code  ,stk_code  ,stk_desc  "
            strSQL &= "ORDER BY loc_name, model_code  ,stk_code  ,stk_desc "

            Dim ds As DataSet
            ds = SqlHelper.ExecuteDataset((System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString())), CommandType.Text, strSQL, arParams.ToArray())
            Return ds
        Catch ex As Exception
            Throw (ex)
        End Try
    End Function

    Function listSalesRep3stock2008(ByVal StrCategoried As String, ByVal StrBrand As String, _
                                ByVal userCode As String, ByVal rolename As String,
                                ByVal dateFrom As Date, ByVal dateTo As Date, _
                                ByVal locations As String, ByVal stkDesc As String, ByVal userType As String) As DataSet
        Dim myAuth As New Security.com.security.arch.AuthorizationManager
        Dim appName As String
        Try

            Dim myCatHandler As New clsCategoryMasterHandler
            Dim arParams As New List(Of SqlParameter)
            Dim catList As String = AddInListParameters(StrCategoried, "cat", arParams)
            Dim brandList As String = AddInListParameters(StrBrand, "brand", arParams)
            Dim locList As String = AddInListParameters(locations, "loc", arParams)
            Dim strCategoryCond As String = ""
            strCategoryCond = myCatHandler.getCategoryConstraintsCond(userType)
            Dim strSQL As String = ""
            strSQL += "SELECT	l.loc_name,    "
            strSQL &= "v.model_code,    "
            strSQL &= "v.stk_code,	"
            strSQL &= "SUM(v.qty) qty,  "
            strSQL &= "v.stk_desc,v.brand_code,SUM(v.final_price) final_price      "


            strSQL &= "from (	SELECT 	hdr.loc_code,	 model.model_code,   "
            strSQL &= "stock.stk_code	stk_code,  "
            ' The sales branch's price expression has no alias. Its column name comes from the
            ' position of final_price in the v column list.
            strSQL &= "det.qty,isnull((det.final_price) - (case hdr.offer_no when 0 then 0 when -1 then 0 else det.offer_save end),0) ,"
            strSQL &= "stock.stk_desc  stk_desc,model.brand_code   	"

            strSQL &= "FROM	tbl_sal_invoice_hdr hdr,    	"
            strSQL &= "tbl_sal_invoice_det det,     	"
            strSQL &= "tbl_mst_model model,"
            strSQL &= "tbl_mst_stock stock    	"

            strSQL &= "WHERE   hdr.inv_no = det.inv_no     	"
            ' Model codes are matched with LOWER on both sides, so stock and model codes that
            ' differ only in letter case still join, whatever the collation.
            strSQL &= "AND 	LOWER(stock.model_code) = LOWER(model.model_code) 	   	"
            strSQL &= "AND	det.cat_code IN  (" & catList & ")	"
            strSQL &= "AND CONVERT(varchar(10), hdr.trn_dt, 120) >= '" + dateFrom.ToString("yyyy-MM-dd").ToString + "' "
            strSQL &= "AND	CONVERT(varchar(10), hdr.trn_dt, 120) <=  '" + dateTo.ToString("yyyy-MM-dd").ToString + "'  "
            strSQL &= "AND	model.brand_code IN (" + brandList + ")  "
            strSQL &= "and 	stock.stk_code = det.stk_code "
            ' @stkDesc is placed inside '%' wildcards, so any description containing it matches.
            ' Characters like % or _ in the value still act as LIKE wildcards.
            strSQL &= "and 	stock.stk_desc like '%' + @stkDesc + '%' "
            strSQL &= "UNION ALL   	"
            strSQL &= "SELECT 	hdr.loc_code,  stock.model_code,  "
            strSQL &= "stock.stk_code  stk_code,  "
            strSQL &= "invDet.qty * -1,  "
            strSQL &= "isnull((invDet.final_price) - (case invHdr.offer_no when 0 then 0 when -1 then 0 else invDet.offer_save end),0) * -1 final_price ,  "
            strSQL &= "stock.stk_desc  stk_desc ,model.brand_code  	"
            strSQL &= "FROM	tbl_sal_invoice_hdr invHdr,      	"
            strSQL &= "tbl_sal_invoice_det invDet,      	"
            strSQL &= "tbl_sal_return_hdr hdr,       	"
            strSQL &= "tbl_sal_return_det det,       	"
            strSQL &= "tbl_mst_stock stock ,    	"
            strSQL &= "tbl_mst_model model       	"
            strSQL &= "WHERE  invHdr.inv_no = hdr.custm_inv_no      	"
            strSQL &= "and  invDet.inv_no = invHdr.inv_no      	"
            strSQL &= "and  hdr.ret_no = det.ret_no    	"
            strSQL &= "and  invDet.line_no = det.inv_line_no      	"
            strSQL &= "and  stock.stk_code = det.stk_code    	"
            strSQL &= "and  LOWER(stock.model_code) = LOWER(model.model_code) 	   	"
            strSQL &= "AND  det.cat_code IN  (" + catList + ")	"
            strSQL &= "AND CONVERT(varchar(10), hdr.trn_dt, 120) >= '" + dateFrom.ToString("yyyy-MM-dd").ToString + "' "
            strSQL &= "AND	CONVERT(varchar(10), hdr.trn_dt, 120) <=  '" + dateTo.ToString("yyyy-MM-dd").ToString + "'  "

            strSQL &= "AND  model.brand_code IN (" + brandList + ")"
            strSQL &= "and 	stock.stk_desc like '%' + @stkDesc + '%' "
            strSQL &= "and  stock.cat_code = det.cat_code) 	"
            ' The order here fixes which value in each branch is qty, final_price, stk_desc and
            ' brand_code. Both branches list price before description to match it.
            strSQL &= "AS v (loc_code, model_code,stk_code, qty,final_price, stk_desc,brand_code  ) "

            strSQL &= ", tbl_mst_location AS l     "
            strSQL &= "WHERE v.loc_code = l.loc_code    "
            strSQL &= "AND l.loc_code in (" & locList & ") "
            strSQL &= "GROUP BY loc_name, model_code  ,stk_code  ,stk_desc,brand_code  "
            ' Rows are grouped by location but ordered by brand first, so rows for one model at
            ' different locations appear together.
            strSQL &= "ORDER BY brand_code, model_code  ,stk_code  ,stk_desc "

            ' A Nothing description becomes an empty string, which turns the filter into LIKE
            ' '%%'. That matches every non-NULL stk_desc.
            arParams.Add(New SqlClient.SqlParameter("@stkDesc", If(stkDesc, "")))
            Dim ds As DataSet
            ds = SqlHelper.ExecuteDataset((System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString())), CommandType.Text, strSQL, arParams.ToArray())
            Return ds
        Catch ex As Exception
            Throw (ex)
        End Try
    End Function
    Function ListStkOnHandReader(ByVal userCode As String, ByVal rolename As String, ByVal strStockCode As String, ByVal strModelCode As String, ByVal strLocation As String, ByVal category As String, ByVal userType As String) As SqlDataReader
        Dim myAuth As New Security.com.security.arch.AuthorizationManager
        Dim arParams(3) As SqlClient.SqlParameter
        Dim appName As String
        Try
            Dim myCatHandler As New clsCategoryMasterHandler
            Dim strCategory As String = myCatHandler.getCategoryConstraintsCond(userType)
            If Not isCategoryAllowed(strCategory, category) Then
                arParams(0) = New SqlClient.SqlParameter("@strStockCode", strStockCode)
                arParams(1) = New SqlClient.SqlParameter("@strModelCode", strModelCode)
                arParams(2) = New SqlClient.SqlParameter("@strLocation", strLocation)
                arParams(3) = New SqlClient.SqlParameter("@catCode", strCategory)

            Else
                arParams(0) = New SqlClient.SqlParameter("@strStockCode", strStockCode)
                arParams(1) = New SqlClient.SqlParameter("@strModelCode", strModelCode)
                arParams(2) = New SqlClient.SqlParameter("@strLocation", strLocation)
                arParams(3) = New SqlClient.SqlParameter("@catCode", category)
            End If

            ' ExecuteReader runs outside any Using block here, so closing the reader is left to
            ' the caller.
            Return SqlHelper.ExecuteReader((System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString())), CommandType.StoredProcedure, "spr_list_stock_on_hand", arParams)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Function ListStkOnHandDataSetHistory(ByVal userCode As String, ByVal rolename As String, ByVal strStockCode As String, ByVal strModelCode As String, ByVal strLocation As String, ByVal category As String, ByVal strDate As String, ByVal userType As String) As DataSet

        Dim myAuth As New Security.com.security.arch.AuthorizationManager
        Dim arParams(5) As SqlClient.SqlParameter
        Dim appName As String

        Try
            Dim myCatHandler As New clsCategoryMasterHandler
            Dim strCategory As String = myCatHandler.getCategoryConstraintsCond(userType)
            If Not isCategoryAllowed(strCategory, category) Then
                arParams(0) = New SqlClient.SqlParameter("@strStockCode", strStockCode)
                arParams(1) = New SqlClient.SqlParameter("@strModelCode", strModelCode)
                arParams(2) = New SqlClient.SqlParameter("@strLocation", strLocation)
                arParams(3) = New SqlClient.SqlParameter("@catCode", strCategory)
                arParams(4) = New SqlClient.SqlParameter("@userCode", userCode)
                ' strDate goes through clsCommonFunctions.InvertDateMonth before it is sent, so
                ' the caller passes it in the form that method expects, not in the procedure's
                ' form.
                arParams(5) = New SqlClient.SqlParameter("@stkDate", clsCommonFunctions.InvertDateMonth(strDate))
            Else
                arParams(0) = New SqlClient.SqlParameter("@strStockCode", strStockCode)
                arParams(1) = New SqlClient.SqlParameter("@strModelCode", strModelCode)
                arParams(2) = New SqlClient.SqlParameter("@strLocation", strLocation)
                arParams(3) = New SqlClient.SqlParameter("@catCode", category)
                arParams(4) = New SqlClient.SqlParameter("@userCode", userCode)
                arParams(5) = New SqlClient.SqlParameter("@stkDate", clsCommonFunctions.InvertDateMonth(strDate))
            End If

            Dim dsStkOnhand As DataSet
            dsStkOnhand = SqlHelper.ExecuteDataset((System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString())), CommandType.StoredProcedure, "spr_list_stock_on_hand_history", arParams)
            Return dsStkOnhand

        Catch ex As Exception
            Throw (ex)
        End Try
    End Function
    ''' <summary>
    ''' Sends the same six parameters to the same history procedure as ListStkOnHandDataSetHistory,
    ''' so for the same inputs the two methods return the same result.
    ''' </summary>
    Public Function ListStkOnHandDataSetHistory2008(ByVal userCode As String, ByVal rolename As String, ByVal strStockCode As String, ByVal strModelCode As String, ByVal strLocation As String, ByVal category As String, ByVal strDate As String, ByVal userType As String) As DataSet

        Dim myAuth As New Security.com.security.arch.AuthorizationManager
        Dim arParams(5) As SqlClient.SqlParameter
        Dim appName As String

        Try
            Dim myCatHandler As New clsCategoryMasterHandler
            Dim strCategory As String = myCatHandler.getCategoryConstraintsCond(userType)
            If Not isCategoryAllowed(strCategory, category) Then
                arParams(0) = New SqlClient.SqlParameter("@strStockCode", strStockCode)
                arParams(1) = New SqlClient.SqlParameter("@strModelCode", strModelCode)
                arParams(2) = New SqlClient.SqlParameter("@strLocation", strLocation)
                arParams(3) = New SqlClient.SqlParameter("@catCode", strCategory)
                arParams(4) = New SqlClient.SqlParameter("@userCode", userCode)
                arParams(5) = New SqlClient.SqlParameter("@stkDate", clsCommonFunctions.InvertDateMonth(strDate))
            Else
                arParams(0) = New SqlClient.SqlParameter("@strStockCode", strStockCode)
                arParams(1) = New SqlClient.SqlParameter("@strModelCode", strModelCode)
                arParams(2) = New SqlClient.SqlParameter("@strLocation", strLocation)
                arParams(3) = New SqlClient.SqlParameter("@catCode", category)
                arParams(4) = New SqlClient.SqlParameter("@userCode", userCode)
                arParams(5) = New SqlClient.SqlParameter("@stkDate", clsCommonFunctions.InvertDateMonth(strDate))
            End If

            Dim dsStkOnhand As DataSet
            dsStkOnhand = SqlHelper.ExecuteDataset((System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString())), CommandType.StoredProcedure, "spr_list_stock_on_hand_history", arParams)
            Return dsStkOnhand

        Catch ex As Exception
            Throw (ex)
        End Try
    End Function
    Public Function ListStkOnHandDataSet(ByVal userCode As String, ByVal rolename As String, ByVal strStockCode As String, ByVal strModelCode As String, ByVal strLocation As String, ByVal category As String, ByVal userType As String) As DataSet

        Dim myAuth As New Security.com.security.arch.AuthorizationManager
        Dim arParams(4) As SqlClient.SqlParameter
        Dim appName As String
        Try
            Dim myCatHandler As New clsCategoryMasterHandler
            Dim strCategory As String = myCatHandler.getCategoryConstraintsCond(userType)
            If Not isCategoryAllowed(strCategory, category) Then
                arParams(0) = New SqlClient.SqlParameter("@strStockCode", strStockCode)
                arParams(1) = New SqlClient.SqlParameter("@strModelCode", strModelCode)
                arParams(2) = New SqlClient.SqlParameter("@strLocation", strLocation)
                arParams(3) = New SqlClient.SqlParameter("@catCode", strCategory)
                arParams(4) = New SqlClient.SqlParameter("@userCode", userCode)
            Else
                arParams(0) = New SqlClient.SqlParameter("@strStockCode", strStockCode)
                arParams(1) = New SqlClient.SqlParameter("@strModelCode", strModelCode)
                arParams(2) = New SqlClient.SqlParameter("@strLocation", strLocation)
                arParams(3) = New SqlClient.SqlParameter("@catCode", category)
                arParams(4) = New SqlClient.SqlParameter("@userCode", userCode)
            End If

            Dim dsStkOnhand As DataSet
            dsStkOnhand = SqlHelper.ExecuteDataset((System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString())), CommandType.StoredProcedure, "spr_list_stock_on_hand", arParams)
            Return dsStkOnhand

        Catch ex As Exception
            Throw (ex)
        End Try
    End Function

    Private Shared Function AddInListParameters(ByVal list As String, ByVal prefix As String, ByVal params As List(Of SqlParameter)) As String
        Dim names As New List(Of String)
        Dim item As New System.Text.StringBuilder()
        ' A Nothing list is treated as empty, so the loop runs once at i = 0 and adds nothing.
        Dim text As String = If(list, "")
        Dim inQuote As Boolean = False
        Dim quoted As Boolean = False
        Dim i As Integer = 0
        ' The loop runs one step past the last character, where i = text.Length. That extra step
        ' flushes the final item, so no item after the last comma is lost.
        While i <= text.Length
            ' A comma ends an item only outside quotes. For example, A, 'B,C' ,'it''s' gives three
            ' items: A, B,C, and it's.
            If i = text.Length OrElse (Not inQuote AndAlso text(i) = ","c) Then
                ' Quoted values keep their inner spaces exactly, while unquoted values are
                ' trimmed.
                Dim value As String = If(quoted, item.ToString(), item.ToString().Trim())
                ' An empty quoted item ('') still becomes a parameter with an empty value. An
                ' empty unquoted item, such as between two commas, is skipped.
                If quoted OrElse value.Length > 0 Then
                    ' Numbering comes from this call's names count, not from params.Count. Callers
                    ' that share one params list must give each call a different prefix.
                    Dim name As String = "@" & prefix & names.Count.ToString()
                    params.Add(New SqlParameter(name, value))
                    names.Add(name)
                End If
                ' The buffer and the quoted flag are reset for the next item. inQuote is already
                ' False whenever this branch is taken.
                item.Length = 0
                quoted = False
            ElseIf inQuote Then
                If text(i) = "'"c Then
                    ' A doubled quote inside a quoted item adds one quote, and i skips the second
                    ' one. Any other quote closes the item.
                    If i + 1 < text.Length AndAlso text(i + 1) = "'"c Then
                        item.Append("'"c)
                        i += 1
                    Else
                        inQuote = False
                    End If
                Else
                    item.Append(text(i))
                End If
            ElseIf text(i) = "'"c Then
                ' An opening quote discards anything collected before it in the same item. So
                ' x'abc' yields abc.
                item.Length = 0
                inQuote = True
                quoted = True
            ElseIf Not quoted Then
                item.Append(text(i))
            End If
            i += 1
        End While
        ' The names come back in list order, such as @loc0,@loc1,@loc2, ready to place inside IN (
        ' ).
        Return String.Join(",", names.ToArray())
    End Function

End Class
