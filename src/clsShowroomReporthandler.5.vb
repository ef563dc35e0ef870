' Runs showroom report queries against SQL Server and returns each result as a DataSet, mostly by
' calling a named stored procedure through SqlHelper.ExecuteDataset and in a few cases by sending
' inline SQL text. Every query finds its connection the same way: the session value DBConnection
' names an appSettings entry, and that entry's value is used as the connection string, so the
' session must hold that value before any method here is called. The four sales-by-category
' methods first pass cat_code through isCategoryPermitted, which checks it against the class's
' categorySecurity list via isCategoryAllowed. When that check fails they raise
' UnauthorizedAccessException instead of querying. Most public methods come in pairs with
' identical bodies, and each catches and rethrows, so database and configuration errors still
' reach the caller.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Configuration
Imports System.Math
Imports System.Web

Partial Public Class clsShowroomReportHandler

    ''' <summary>
    ''' Gatekeeper for the sales queries. It returns False without looking further when cat_code is
    ''' Nothing or empty, or when categorySecurity has not been set, so a missing security list
    ''' denies every category rather than allowing all. Otherwise the decision is left to
    ''' isCategoryAllowed, checked against categorySecurity.
    ''' </summary>
    Private Function isCategoryPermitted(ByVal cat_code As String) As Boolean
        If String.IsNullOrEmpty(cat_code) OrElse categorySecurity Is Nothing Then
            Return False
        End If
        Return isCategoryAllowed(categorySecurity, cat_code)
    End Function

    ''' <summary>
    ''' True when cat_code is a whole entry of a quoted category list, such as categorySecurity or
    ''' the text built from getCategoryConstraintsCond.
    ''' </summary>
    Private Function isCategoryAllowed(ByVal constraintCategories As String, ByVal cat_code As String) As Boolean
        ' Splitting on both commas and single quotes turns a list such as 'A1','B2' into the
        ' entries A1 and B2. RemoveEmptyEntries drops the empty pieces between a closing quote and
        ' the next comma. A list written with spaces, such as 'A1', 'B2', also yields a lone space
        ' entry. Trim reduces it to an empty string, which can never equal the non-empty cat_code
        ' that isCategoryPermitted passes in.
        For Each allowed As String In constraintCategories.Split(New Char() {","c, "'"c}, StringSplitOptions.RemoveEmptyEntries)
            ' Matching is ordinal and over the whole entry, so it is case-sensitive and a prefix
            ' does not count: with entries A1 and B2, neither A nor a1 matches. A cat_code
            ' containing a comma or quote can never match, because the split removes those
            ' characters from every entry. Only the list side is trimmed, so a cat_code with
            ' surrounding spaces also fails.
            If String.Equals(allowed.Trim(), cat_code, StringComparison.Ordinal) Then
                Return True
            End If
        Next
        ' Reached when no entry matched, including when the list is empty or holds only
        ' separators.
        Return False
    End Function

#Region "Operator"

    ''' <summary>
    ''' Returns the stored procedure's result for the given offer location type and active flag. No
    ''' As clause is given, so, like the other public methods here, it returns Object holding the
    ''' DataSet and callers must cast it.
    ''' </summary>
    Public Function offerActive(ByVal offer_loc_type As String, ByVal active As String)

        Try
            Dim ds As DataSet
            ' VB array declarations give the upper index, so param(1) holds two parameters at
            ' indices 0 and 1; the same rule sizes every param array in this file.
            Dim param(1) As SqlParameter

            param(0) = New SqlParameter("@offer_loc_type", offer_loc_type)
            param(1) = New SqlParameter("@active", active)

            ' The session value DBConnection is not itself the connection string; it is a key
            ' looked up in appSettings. If the session lacks that value, ToString fails before any
            ' database work and the exception leaves through the Catch below. The same lookup
            ' recurs in every method of this file.
            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_active_offer_rpt", param)

            Return ds

        Catch ex As Exception

            Throw ex

        End Try

    End Function

    ''' <summary>
    ''' Totals offer_discount over the invoice headers of one location on a single calendar day,
    ''' returning one row with a single column, offer_discount.
    ''' </summary>
    Public Function offerDiscountShw(ByVal loc_code As String, ByVal datefrom As Date)

        Try
            Dim ds As DataSet
            Dim StrSQL As String
            Dim param(0) As SqlParameter

            ' Style 120 renders trn_dt as yyyy-mm-dd hh:mi:ss, and keeping the first 10 characters
            ' leaves only the date. That date is compared with datefrom formatted the same way, so
            ' every time on that day matches and the time part of datefrom is ignored. The outer
            ' isnull turns the NULL that SUM gives over zero rows into 0, so a day without
            ' invoices still returns one row valued 0.
            StrSQL = " select isnull(sum(offer_discount),0) offer_discount " _
                   & " from ( select isnull(offer_discount,0) offer_discount from tbl_sal_invoice_hdr" _
                   & " where Convert(VARCHAR(10),trn_dt,120)='" + datefrom.ToString("yyyy-MM-dd") + "' and loc_code = @loc_code) t "

            ' A Nothing location becomes an empty string, so the parameter always carries a value;
            ' it then matches no location with a non-blank code.
            param(0) = New SqlParameter("@loc_code", If(loc_code, String.Empty))

            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, StrSQL, param)

            Return ds

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Totals the offer discount of original invoices that were returned on the given day at the
    ''' given location. It uses the same date comparison and zero default as offerDiscountShw.
    ''' </summary>
    Public Function offerDiscountReturnShw(ByVal loc_code As String, ByVal datefrom As Date)

        Try
            Dim ds As DataSet
            Dim StrSQL As String
            Dim param(0) As SqlParameter

            ' The join ties each return header to its invoice through custm_inv_no, and the day
            ' and location filters apply to the return, not the sale. Each matching return row
            ' adds its invoice's discount, so an invoice with two returns on that day adds its
            ' offer_discount twice. An invoice made at another location or on an earlier day still
            ' counts.
            StrSQL = " select isnull(sum(offer_discount),0) offer_discount" _
                    & " from ( select isnull(offer_discount,0) offer_discount from " _
                    & " tbl_sal_invoice_hdr salHdr inner join tbl_sal_return_hdr retHdr" _
                    & " on (salHdr.inv_no = retHdr.custm_inv_no)" _
                    & " where convert(varchar(10),retHdr.trn_dt,120)= '" + datefrom.ToString("yyyy-MM-dd") + "'" _
                    & " and retHdr.loc_code = @loc_code ) t "

            ' Same Nothing-to-empty handling as offerDiscountShw.
            param(0) = New SqlParameter("@loc_code", If(loc_code, String.Empty))

            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, StrSQL, param)

            Return ds

        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region

#Region "Saving"

    ''' <summary>
    ''' Passes stock_codes to spr_shw_saving_value as one string; no splitting or checking of the
    ''' codes is done here.
    ''' </summary>
    Public Function saving(ByVal stock_codes As String)

        Try
            Dim ds As DataSet
            Dim param(0) As SqlParameter

            param(0) = New SqlParameter("@stock_codes", stock_codes)

            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_saving_value", param)

            Return ds

        Catch ex As Exception
            Throw ex
        End Try

    End Function

#End Region

#Region "Acer Inventory"
    ''' <summary>
    ''' Sends cat_code and brand_code to spr_gen_inventory_acer and returns the procedure's DataSet
    ''' as is.
    ''' </summary>
    Public Function acerInventory(ByVal userCode As String, ByVal rolename As String, ByVal cat_code As String, ByVal brand_code As String)

        Try
            Dim ds As DataSet
            Dim param(1) As SqlParameter

            param(0) = New SqlParameter("@cat_code", cat_code)
            param(1) = New SqlParameter("@brand_code", brand_code)

            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_gen_inventory_acer", param)

            Return ds

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Runs the same procedure with the same two parameters as acerInventory, so both give the same
    ''' result for the same input.
    ''' </summary>
    Public Function acerInventory2008(ByVal userCode As String, ByVal rolename As String, ByVal cat_code As String, ByVal brand_code As String)

        Try
            Dim ds As DataSet
            Dim param(1) As SqlParameter

            param(0) = New SqlParameter("@cat_code", cat_code)
            param(1) = New SqlParameter("@brand_code", brand_code)

            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_gen_inventory_acer", param)

            Return ds

        Catch ex As Exception
            Throw ex
        End Try

    End Function
#End Region

#Region "Showroom Aged Stocks"

    ''' <summary>
    ''' Hands category, brand and location straight to spr_shw_showroom_aged_stocks; this method
    ''' does no filtering of its own.
    ''' </summary>
    Public Function showroomAgedStocks(ByVal cat_code As String, ByVal brand_code As String, ByVal loc_code As String)

        Try
            Dim ds As DataSet
            Dim param(2) As SqlParameter

            param(0) = New SqlParameter("@cat_code", cat_code)
            param(1) = New SqlParameter("@brand_code", brand_code)
            param(2) = New SqlParameter("@loc_code", loc_code)

            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_showroom_aged_stocks", param)

            Return ds

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Same procedure and parameters as showroomAgedStocks.
    ''' </summary>
    Public Function showroomAgedStocks2008(ByVal cat_code As String, ByVal brand_code As String, ByVal loc_code As String)

        Try
            Dim ds As DataSet
            Dim param(2) As SqlParameter

            param(0) = New SqlParameter("@cat_code", cat_code)
            param(1) = New SqlParameter("@brand_code", brand_code)
            param(2) = New SqlParameter("@loc_code", loc_code)

            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_showroom_aged_stocks", param)

            Return ds

        Catch ex As Exception
            Throw ex
        End Try

    End Function
#End Region

#Region "Accessories Availability"
    ''' <summary>
    ''' Sends category and brand to spr_shw_Acc_availability and returns its DataSet.
    ''' </summary>
    Public Function showroomAccAvailability(ByVal cat_code As String, ByVal brand_code As String)

        Try
            Dim ds As DataSet
            Dim param(1) As SqlParameter

            param(0) = New SqlParameter("@cat_code", cat_code)
            param(1) = New SqlParameter("@brand_code", brand_code)

            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_Acc_availability", param)

            Return ds

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Same procedure and parameters as showroomAccAvailability.
    ''' </summary>
    Public Function showroomAccAvailability2008(ByVal cat_code As String, ByVal brand_code As String)

        Try
            Dim ds As DataSet
            Dim param(1) As SqlParameter

            param(0) = New SqlParameter("@cat_code", cat_code)
            param(1) = New SqlParameter("@brand_code", brand_code)

            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_Acc_availability", param)

            Return ds

        Catch ex As Exception
            Throw ex
        End Try

    End Function
#End Region

#Region "Acer Inventory V2"
    ''' <summary>
    ''' Adds province_codes, passed as a single string, to the category and brand lookup of
    ''' spr_gen_inventory_acer_v2. Stored procedure parameters are bound by name, so each name here
    ''' must match the one the procedure declares.
    ''' </summary>
    Public Function acerInventoryV2(ByVal userCode As String, ByVal rolename As String, ByVal cat_code As String, ByVal brand_code As String, ByVal province_codes As String)

        Try
            Dim ds As DataSet
            Dim param(2) As SqlParameter

            param(0) = New SqlParameter("@cat_code", cat_code)
            param(1) = New SqlParameter("@brand_code", brand_code)
            param(2) = New SqlParameter("@province_codes", province_codes)
            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_gen_inventory_acer_v2", param)

            Return ds

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Identical to acerInventoryV2 in procedure and parameters.
    ''' </summary>
    Public Function acerInventoryV22008(ByVal userCode As String, ByVal rolename As String, ByVal cat_code As String, ByVal brand_code As String, ByVal province_codes As String)

        Try
            Dim ds As DataSet
            Dim param(2) As SqlParameter

            param(0) = New SqlParameter("@cat_code", cat_code)
            param(1) = New SqlParameter("@brand_code", brand_code)
            param(2) = New SqlParameter("@province_codes", province_codes)
            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_gen_inventory_acer_v2", param)

            Return ds

        Catch ex As Exception
            Throw ex
        End Try

    End Function
#End Region

#Region "Acer Sales"

    ''' <summary>
    ''' Returns sales for one category and brand within a date range, but only when
    ''' isCategoryPermitted accepts cat_code; a Nothing or empty cat_code is always refused.
    ''' </summary>
    Public Function acerSales(ByVal userCode As String, ByVal userRole As String, ByVal dateFrom As String, ByVal dateTo As String, ByVal cat_code As String, ByVal brand_code As String)

        Try
            Dim ds As DataSet
            Dim param(3) As SqlParameter
            ' Created on every call but thrown only when the category is refused. The Catch below
            ' rethrows it, so the caller receives the UnauthorizedAccessException itself and no
            ' query is run.
            Dim noPermission As Exception = New UnauthorizedAccessException("The requested category is not permitted.")

            If isCategoryPermitted(cat_code) Then

                ' Both dates are bound as the strings returned by
                ' clsCommonFunctions.InvertDateMonth, not as typed dates, so the procedure
                ' receives whatever text that method produces.
                param(0) = New SqlParameter("@dateFrom", clsCommonFunctions.InvertDateMonth(dateFrom))
                param(1) = New SqlParameter("@dateTo", clsCommonFunctions.InvertDateMonth(dateTo))
                param(2) = New SqlParameter("@cat_code", cat_code)
                param(3) = New SqlParameter("@brand_code", brand_code)

                ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_Acer_Sales", param)

                Return ds

            Else
                Throw noPermission
            End If

        Catch ex As Exception

            Throw (ex)

        End Try

    End Function

    ''' <summary>
    ''' Same permission check, procedure and parameters as acerSales.
    ''' </summary>
    Public Function acerSales2008(ByVal userCode As String, ByVal userRole As String, ByVal dateFrom As String, ByVal dateTo As String, ByVal cat_code As String, ByVal brand_code As String)

        Try
            Dim ds As DataSet
            Dim param(3) As SqlParameter
            Dim noPermission As Exception = New UnauthorizedAccessException("The requested category is not permitted.")

            If isCategoryPermitted(cat_code) Then

                param(0) = New SqlParameter("@dateFrom", clsCommonFunctions.InvertDateMonth(dateFrom))
                param(1) = New SqlParameter("@dateTo", clsCommonFunctions.InvertDateMonth(dateTo))
                param(2) = New SqlParameter("@cat_code", cat_code)
                param(3) = New SqlParameter("@brand_code", brand_code)

                ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_Acer_Sales", param)

                Return ds

            Else
                Throw noPermission
            End If

        Catch ex As Exception

            Throw (ex)

        End Try

    End Function
#End Region

#Region "JSC Sales"
    ''' <summary>
    ''' Lists every tbl_sal_jsc_card row created within the date range, newest first, using inline
    ''' SQL with bound date parameters.
    ''' </summary>
    Public Function jscSales(ByVal dateFrom As String, ByVal dateTo As String)
        Dim ds As DataSet
        Dim StrSQL As String
        Dim param(1) As SqlParameter
        Try

            StrSQL = ""
            ' Style 102 reads the text as yyyy.mm.dd. Adding 1 to the upper datetime moves it to
            ' midnight one day later, so rows from any time on the dateTo day are included.
            ' Because BETWEEN is inclusive, a row stamped exactly at midnight of the following day
            ' is included as well. The trailing tabs are only whitespace before the ORDER BY
            ' clause.
            StrSQL += " select * from tbl_sal_jsc_card where" _
                   + " convert(datetime,created_dt,102) between convert(datetime,@dateFrom,102)" _
                   + " and convert(datetime,@dateTo,102) + 1" & vbTab & vbTab
            StrSQL += " order by created_dt desc "

            ' If InvertDateMonth returns Nothing, an empty string is bound so each parameter still
            ' has a value.
            param(0) = New SqlParameter("@dateFrom", If(clsCommonFunctions.InvertDateMonth(dateFrom), String.Empty))
            param(1) = New SqlParameter("@dateTo", If(clsCommonFunctions.InvertDateMonth(dateTo), String.Empty))

            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, StrSQL, param)

            Return ds

        Catch ex As Exception
            Throw (ex)
        End Try

    End Function

    ''' <summary>
    ''' Same query and parameters as jscSales.
    ''' </summary>
    Public Function jscSales2008(ByVal dateFrom As String, ByVal dateTo As String)
        Dim ds As DataSet
        Dim StrSQL As String
        Dim param(1) As SqlParameter
        Try

            StrSQL = ""
            StrSQL += " select * from tbl_sal_jsc_card where" _
                   + " convert(datetime,created_dt,102) between convert(datetime,@dateFrom,102)" _
                   + " and convert(datetime,@dateTo,102) + 1" & vbTab & vbTab
            StrSQL += " order by created_dt desc "

            param(0) = New SqlParameter("@dateFrom", If(clsCommonFunctions.InvertDateMonth(dateFrom), String.Empty))
            param(1) = New SqlParameter("@dateTo", If(clsCommonFunctions.InvertDateMonth(dateTo), String.Empty))

            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, StrSQL, param)

            Return ds

        Catch ex As Exception
            Throw (ex)
        End Try

    End Function

    ''' <summary>
    ''' Lists cards still marked with checked = 'N', with customer details, price, subscription type
    ''' and the matching stock description, newest first; it takes no parameters.
    ''' </summary>
    Public Function jscSalesCheck()
        Dim ds As DataSet
        Dim StrSQL As String
        Try

            StrSQL = ""
            StrSQL += " select card.custm_name,card.custm_phone,card.custm_mobile,card.custm_address,"
            StrSQL += "card.custm_id,card.custm_city,card.device_type,"
            StrSQL += "card.price,card.subs_type,card.created_dt,"
            ' The output smart_slno is chosen per row: for subs_type New it is the card's own
            ' smart_slno, and otherwise it is custm_card_slno. The next line returns the raw
            ' smart_slno again as update_slno, so the caller keeps the joining serial even when
            ' the displayed one differs.
            StrSQL += "(case subs_type when 'New' then smart_slno else custm_card_slno end) smart_slno,"
            StrSQL += vbTab & "smart_slno update_slno,"
            StrSQL += vbTab & "stock.stk_desc"
            ' Both joins are inner, so a card is left out when its smart_slno has no warranty row
            ' or its warranty's stock code has no stock row. A serial with several warranty rows
            ' repeats the card once per row.
            StrSQL += " from tbl_sal_jsc_card card inner join tbl_gen_warranty wty on (card.smart_slno = wty.mobile_slno)"
            StrSQL += " inner join tbl_mst_stock stock on (stock.stk_code = wty.stk_code)"
            StrSQL += " where checked = 'N' "
            StrSQL += " order by card.created_dt desc "

            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, StrSQL)

            Return ds

        Catch ex As Exception
            Throw (ex)
        End Try

    End Function

    ''' <summary>
    ''' Same query as jscSalesCheck.
    ''' </summary>
    Public Function jscSalesCheck2008()
        Dim ds As DataSet
        Dim StrSQL As String
        Try

            StrSQL = ""
            StrSQL += " select card.custm_name,card.custm_phone,card.custm_mobile,card.custm_address,"
            StrSQL += "card.custm_id,card.custm_city,card.device_type,"
            StrSQL += "card.price,card.subs_type,card.created_dt,"
            StrSQL += "(case subs_type when 'New' then smart_slno else custm_card_slno end) smart_slno,"
            StrSQL += vbTab & "smart_slno update_slno,"
            StrSQL += vbTab & "stock.stk_desc"
            StrSQL += " from tbl_sal_jsc_card card inner join tbl_gen_warranty wty on (card.smart_slno = wty.mobile_slno)"
            StrSQL += " inner join tbl_mst_stock stock on (stock.stk_code = wty.stk_code)"
            StrSQL += " where checked = 'N' "
            StrSQL += " order by card.created_dt desc "

            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, StrSQL)

            Return ds

        Catch ex As Exception
            Throw (ex)
        End Try

    End Function
#End Region

#Region "Coupons"

    Public Function soldCoupons(ByVal dateFrom As String, ByVal dateTo As String)

        Try
            Dim ds As DataSet
            Dim param(1) As SqlParameter

            param(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            param(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))

            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_sold_coupons", param)

            Return ds
        Catch ex As Exception
            Throw (ex)
        End Try
    End Function

    ''' <summary>
    ''' Same procedure and parameters as soldCoupons.
    ''' </summary>
    Public Function soldCoupons2008(ByVal dateFrom As String, ByVal dateTo As String)

        Try
            Dim ds As DataSet
            Dim param(1) As SqlParameter

            param(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            param(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))

            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_sold_coupons", param)

            Return ds
        Catch ex As Exception
            Throw (ex)
        End Try
    End Function
    ''' <summary>
    ''' Returns coupons exchanged within the date range from spr_shw_ex_coupons, with the dates
    ''' prepared the same way as in soldCoupons.
    ''' </summary>
    Public Function exchangedCoupons(ByVal dateFrom As String, ByVal dateTo As String)

        Try
            Dim ds As DataSet
            Dim param(1) As SqlParameter

            param(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            param(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))

            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_ex_coupons", param)

            Return ds
        Catch ex As Exception
            Throw (ex)
        End Try

    End Function

    ''' <summary>
    ''' Same procedure and parameters as exchangedCoupons.
    ''' </summary>
    Public Function exchangedCoupons2008(ByVal dateFrom As String, ByVal dateTo As String)

        Try
            Dim ds As DataSet
            Dim param(1) As SqlParameter

            param(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            param(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))

            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_ex_coupons", param)

            Return ds
        Catch ex As Exception
            Throw (ex)
        End Try

    End Function
#End Region

#Region "SE Iphone, Mobiles and Gamming Stock on Hand"

    Public Function SEIphoneStockOnHand(ByVal fromDate As String, ByVal toDate As String)

        Try
            Dim ds As DataSet
            Dim param(1) As SqlParameter

            param(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(fromDate))
            param(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(toDate))

            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_gen_inventory_SE_Iphone_Mobiles", param)

            Return ds
        Catch ex As Exception
            Throw (ex)
        End Try

    End Function

    ''' <summary>
    ''' Same procedure and parameters as SEIphoneStockOnHand.
    ''' </summary>
    Public Function SEIphoneStockOnHand2008(ByVal fromDate As String, ByVal toDate As String)

        Try
            Dim ds As DataSet
            Dim param(1) As SqlParameter

            param(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(fromDate))
            param(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(toDate))

            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_gen_inventory_SE_Iphone_Mobiles", param)

            Return ds
        Catch ex As Exception
            Throw (ex)
        End Try

    End Function
    ''' <summary>
    ''' Same date handling as SEIphoneStockOnHand, but against spr_gen_inventory_Gamming.
    ''' </summary>
    Public Function GammingStockOnHand(ByVal fromDate As String, ByVal toDate As String)

        Try
            Dim ds As DataSet
            Dim param(1) As SqlParameter

            param(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(fromDate))
            param(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(toDate))

            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_gen_inventory_Gamming", param)

            Return ds
        Catch ex As Exception
            Throw (ex)
        End Try

    End Function

    ''' <summary>
    ''' Same procedure and parameters as GammingStockOnHand.
    ''' </summary>
    Public Function GammingStockOnHand2008(ByVal fromDate As String, ByVal toDate As String)

        Try
            Dim ds As DataSet
            Dim param(1) As SqlParameter

            param(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(fromDate))
            param(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(toDate))

            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_gen_inventory_Gamming", param)

            Return ds
        Catch ex As Exception
            Throw (ex)
        End Try

    End Function

#End Region

#Region "Acer Sales By REgion"

    ''' <summary>
    ''' Adds province_codes to the acerSales lookup and calls spr_shw_Acer_Sales_by_region. The
    ''' category check runs first, so a refused cat_code raises UnauthorizedAccessException before
    ''' any parameter is built or the database is contacted.
    ''' </summary>
    Public Function acerSalesByRegion(ByVal userCode As String, ByVal userRole As String, ByVal dateFrom As String, ByVal dateTo As String, ByVal cat_code As String, ByVal brand_code As String, ByVal province_codes As String)

        Try
            Dim ds As DataSet
            ' Five slots, indices 0 to 4, one for each bound parameter below.
            Dim param(4) As SqlParameter
            Dim noPermission As Exception = New UnauthorizedAccessException("The requested category is not permitted.")

            If isCategoryPermitted(cat_code) Then

                param(0) = New SqlParameter("@dateFrom", clsCommonFunctions.InvertDateMonth(dateFrom))
                param(1) = New SqlParameter("@dateTo", clsCommonFunctions.InvertDateMonth(dateTo))
                param(2) = New SqlParameter("@cat_code", cat_code)
                param(3) = New SqlParameter("@brand_code", brand_code)
                param(4) = New SqlParameter("@province_codes", province_codes)

                ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_Acer_Sales_by_region", param)

                Return ds

            Else
                Throw noPermission
            End If

        Catch ex As Exception

            Throw (ex)

        End Try

    End Function

    ''' <summary>
    ''' Same check, procedure and parameters as acerSalesByRegion.
    ''' </summary>
    Public Function acerSalesByRegion2008(ByVal userCode As String, ByVal userRole As String, ByVal dateFrom As String, ByVal dateTo As String, ByVal cat_code As String, ByVal brand_code As String, ByVal province_codes As String)

        Try
            Dim ds As DataSet
            Dim param(4) As SqlParameter
            Dim noPermission As Exception = New UnauthorizedAccessException("The requested category is not permitted.")

            If isCategoryPermitted(cat_code) Then

                param(0) = New SqlParameter("@dateFrom", clsCommonFunctions.InvertDateMonth(dateFrom))
                param(1) = New SqlParameter("@dateTo", clsCommonFunctions.InvertDateMonth(dateTo))
                param(2) = New SqlParameter("@cat_code", cat_code)
                param(3) = New SqlParameter("@brand_code", brand_code)
                param(4) = New SqlParameter("@province_codes", province_codes)

                ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_Acer_Sales_by_region", param)

                Return ds

            Else
                Throw noPermission
            End If

        Catch ex As Exception

            Throw (ex)

        End Try

    End Function

#End Region

#Region "Saving Reports"

    ''' <summary>
    ''' Returns saving figures for a branch over a date range from spr_shw_saving_rep, with dates
    ''' converted by clsCommonFunctions.InvertDateMonth as in the sales methods.
    ''' </summary>
    Public Function savingReport(ByVal dateFrom As String, ByVal dateTo As String, ByVal branch_code As String)

        Try
            Dim ds As DataSet
            Dim param(2) As SqlParameter

            param(0) = New SqlParameter("@dateFrom", clsCommonFunctions.InvertDateMonth(dateFrom))
            param(1) = New SqlParameter("@dateTo", clsCommonFunctions.InvertDateMonth(dateTo))
            param(2) = New SqlParameter("@branch_code", branch_code)

            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_saving_rep", param)

            Return ds

        Catch ex As Exception

            Throw ex

        End Try

    End Function

    ''' <summary>
    ''' Same procedure and parameters as savingReport.
    ''' </summary>
    Public Function savingReport2008(ByVal dateFrom As String, ByVal dateTo As String, ByVal branch_code As String)

        Try
            Dim ds As DataSet
            Dim param(2) As SqlParameter

            param(0) = New SqlParameter("@dateFrom", clsCommonFunctions.InvertDateMonth(dateFrom))
            param(1) = New SqlParameter("@dateTo", clsCommonFunctions.InvertDateMonth(dateTo))
            param(2) = New SqlParameter("@branch_code", branch_code)

            ds = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_saving_rep", param)

            Return ds

        Catch ex As Exception

            Throw ex

        End Try

    End Function

#End Region


End Class
