' Wraps the showroom report queries. Each public method packs its arguments into SqlParameter
' objects and runs either a stored procedure or a parameterized SQL text through SqlHelper, then
' returns a DataSet, a DataTable or an open SqlDataReader. Every database call gets its connection
' string by reading the session item DBConnection and using it as an appSettings key, so these
' methods only work inside an ASP.NET request that has a session. The stock-on-hand variants pick
' @catCode either from the caller's category or from the shared categorySecurity field, depending
' on isCategoryPermitted. Each method with a 2008 suffix runs the same procedure or query with the
' same parameters as its partner without the suffix.
Imports System
Imports System.Data
Imports System.Math
Imports System.Data.SqlClient
Imports System.Collections.Generic
Imports RenleTec.SqlHelper
Imports RenleTec.clsUtilities
Imports System.Security.Cryptography.MD5CryptoServiceProvider
Imports System.Web

Partial Public Class clsShowroomReportHandler

    Private categorySecurity As String
    Private brands As String

#Region "Cash Book Block"
    ''' <summary>
    ''' Both dates are parsed with CDate and re-emitted as yyyy-MM-dd text, so the procedure gets
    ''' one fixed date layout whatever format the caller's culture used.
    ''' </summary>
    Public Function listDailyMTC(ByVal strDateFrom As String, ByVal strDateTo As String, ByVal strLocation As String) As DataSet

        Try


            Dim sqlParams(2) As SqlParameter
            ' CDate parses using the current culture; text it cannot read as a date throws
            ' InvalidCastException before any database work, and that exception reaches the caller
            ' through the rethrow below.
            sqlParams(0) = New SqlParameter("@strDateFrom", CDate(strDateFrom).ToString("yyyy-MM-dd"))
            sqlParams(1) = New SqlParameter("@strDateTo", CDate(strDateTo).ToString("yyyy-MM-dd"))
            sqlParams(2) = New SqlParameter("@strLocation", strLocation)

            Dim dsMain As DataSet
            ' The session value is not the connection string itself but the name of an appSettings
            ' entry that holds it; outside a request HttpContext.Current is Nothing and this line
            ' throws.
            dsMain = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session.Item("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_daily_MTC", sqlParams)

            Return dsMain

        Catch ex As Exception
            ' The catch block adds no handling; any parse, session or SQL error goes back to the
            ' caller, as in every method of this class.
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Passes serial number, quantity, price and offer number as string parameters to ApplayOffers
    ''' and returns only the first result table.
    ''' </summary>
    Public Function applayOffers(ByVal inputSlno As String, ByVal inputQty As String, ByVal inputPrice As String, ByVal offerNo As String) As DataTable

        Try
            Dim sqlParams(3) As SqlParameter
            sqlParams(0) = New SqlParameter("@inputSlno", inputSlno)
            sqlParams(1) = New SqlParameter("@inputQty", inputQty)
            sqlParams(2) = New SqlParameter("@inputPrice", inputPrice)
            sqlParams(3) = New SqlParameter("@offerNo", offerNo)

            Dim ds As DataSet = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session.Item("DBConnection").ToString), CommandType.StoredProcedure, "ApplayOffers", sqlParams)

            ' Tables(0) requires the procedure to produce at least one result set; if it produces
            ' none, the index fails and that error is rethrown.
            Return ds.Tables(0)

        Catch ex As Exception

            Throw ex

        End Try


    End Function


    ''' <summary>
    ''' Same inputs as applayOffers minus the offer number, sent to GetOffers; returns only the
    ''' first result table.
    ''' </summary>
    Public Function getOffers(ByVal inputSlno As String, ByVal inputQty As String, ByVal inputPrice As String) As DataTable

        Try
            Dim sqlParams(2) As SqlParameter
            sqlParams(0) = New SqlParameter("@inputSlno", inputSlno)
            sqlParams(1) = New SqlParameter("@inputQty", inputQty)
            sqlParams(2) = New SqlParameter("@inputPrice", inputPrice)


            Dim ds As DataSet = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session.Item("DBConnection").ToString), CommandType.StoredProcedure, "GetOffers", sqlParams)

            Return ds.Tables(0)

        Catch ex As Exception
            Throw ex

        End Try


    End Function

    ''' <summary>
    ''' Same date normalization and location filter as listDailyMTC, but runs the daily journal
    ''' procedure.
    ''' </summary>
    Public Function listDailyJournalReport(ByVal strDateFrom As String, ByVal strDateTo As String, ByVal strLocation As String) As DataSet

        Try

            Dim sqlParams(2) As SqlParameter
            sqlParams(0) = New SqlParameter("@strDateFrom", CDate(strDateFrom).ToString("yyyy-MM-dd"))
            sqlParams(1) = New SqlParameter("@strDateTo", CDate(strDateTo).ToString("yyyy-MM-dd"))
            sqlParams(2) = New SqlParameter("@strLocation", strLocation)

            Dim dsMain As DataSet
            dsMain = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session.Item("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_daily_joural_rpt", sqlParams)

            Return dsMain

        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Builds one of four text queries chosen by strRowType, all shaped to the same eight columns
    ''' (date, document number, customer, user, total, category, final_price, RowType), so callers
    ''' can read any document type the same way.
    ''' </summary>
    Public Function ListInvoiceDetail(ByVal strInvoice As String, ByVal strRowType As String) As SqlDataReader
        Try
            Dim strSql As String
            Dim sqlDReader As SqlDataReader

            ' Matching is on the trimmed text and is case-sensitive: " I " selects the invoice
            ' query, but "i" matches nothing, and neither does any value other than I, R, G or
            ' SER. Then strSql stays Nothing, the reader call has no command text, and the failure
            ' is rethrown.
            If Trim(strRowType) = "I" Then
                ' Invoice: one row per category on the invoice, with final_price summing the
                ' detail final_price plus disc. For example, two lines in one category with final
                ' prices 90 and 45 and discounts 10 and 5 give 150.
                strSql = "SELECT H.trn_dt, H.inv_no, H. custm_code, H. user_code, H.total_final_price, D.cat_code, sum(D.final_price + disc) final_price, 'I' as RowType   FROM tbl_sal_invoice_hdr AS H  INNER JOIN tbl_sal_invoice_det AS D ON H.inv_no=D.inv_no  WHERE D.inv_no = @strInvoice Group By H.trn_dt, H.inv_no, H. custm_code, H. user_code, H.total_final_price, D.cat_code"
            ElseIf Trim(strRowType) = "R" Then
                ' Return: one row per category, with final_price summing rev_amt and the header
                ' total_rev_amt in the total column.
                strSql = "SELECT H.trn_dt, H.ret_no, H.custm_code, H.user_code, H.total_rev_amt, D.cat_code, sum(D.rev_amt) final_price, 'R' as RowType  FROM tbl_sal_return_hdr AS H  INNER JOIN tbl_sal_return_det AS D ON H.ret_no = D.ret_no  WHERE H.ret_no = @strInvoice Group By H.trn_dt, H.ret_no, H. custm_code, H.user_code, H.total_rev_amt, D.cat_code"
            ElseIf Trim(strRowType) = "G" Then
                ' This type has no detail join, so it returns a single header row with an empty
                ' category and final_price = pmt_amt + cash.
                strSql = "SELECT H.trn_dt, H.gsm_no, H.custm_code, H.user_code, H.total_paid_amt, '' as cat_code, (H.pmt_amt + H.cash) final_price, 'G' as RowType  FROM tbl_sal_gsm_hdr AS H  WHERE H.gsm_no = @strInvoice"
            ElseIf Trim(strRowType) = "SER" Then
                ' Service invoice: a single header row, with empty total and category columns and
                ' final_price = pmt_amt + cash.
                strSql = "SELECT trn_dt, inv_no, custm_code, user_code, '' as total_paid_amt, '' as cat_code, (pmt_amt + cash) final_price, 'SER' as RowType  FROM tbl_ser_invoice_hdr  WHERE inv_no = @strInvoice"

            End If

            ' Each of the four queries names its key @strInvoice, so one parameter serves
            ' whichever branch was chosen.
            Dim sqlParams(0) As SqlParameter
            sqlParams(0) = New SqlParameter("@strInvoice", strInvoice)

            ' The reader is returned open; the caller owns it and must close it to release the
            ' underlying connection.
            sqlDReader = SqlHelper.ExecuteReader(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session.Item("DBConnection").ToString), CommandType.Text, strSql, sqlParams)
            Return sqlDReader
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#Region "Others"
    ''' <summary>
    ''' Sends stock, model, showroom location and location codes to the product-wise report
    ''' procedure.
    ''' </summary>
    Public Function listShwProdWiseReport(ByVal strStockCode As String, ByVal strModelCode As String, ByVal strShwLocCode As String, ByVal strLocation As String) As DataSet
        Try


            Dim sqlParams(3) As SqlParameter
            sqlParams(0) = New SqlParameter("@strStockCode", strStockCode)
            sqlParams(1) = New SqlParameter("@strModelCode", strModelCode)
            sqlParams(2) = New SqlParameter("@strShwLocCode", strShwLocCode)
            sqlParams(3) = New SqlParameter("@strLocation", strLocation)

            Dim dsMain As DataSet
            dsMain = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session.Item("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_prod_wise_rpt", sqlParams)

            Return dsMain

        Catch ex As Exception

            Throw ex

        End Try
    End Function
    ''' <summary>
    ''' Calls spr_shw_prod_wise_rpt with exactly the same parameters as listShwProdWiseReport, so
    ''' both return the same data.
    ''' </summary>
    Public Function listShwProdWiseReport2008(ByVal strStockCode As String, ByVal strModelCode As String, ByVal strShwLocCode As String, ByVal strLocation As String) As DataSet
        Try


            Dim sqlParams(3) As SqlParameter
            sqlParams(0) = New SqlParameter("@strStockCode", strStockCode)
            sqlParams(1) = New SqlParameter("@strModelCode", strModelCode)
            sqlParams(2) = New SqlParameter("@strShwLocCode", strShwLocCode)
            sqlParams(3) = New SqlParameter("@strLocation", strLocation)

            Dim dsMain As DataSet
            dsMain = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session.Item("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_prod_wise_rpt", sqlParams)

            Return dsMain

        Catch ex As Exception

            Throw ex

        End Try
    End Function

    Public Function listShwStockOnHand(ByVal userCode As String, ByVal rolename As String, ByVal strStockCode As String, ByVal strModelCode As String, ByVal strShwLocCode As String, ByVal strLocation As String, ByVal category As String, ByVal strBrand As String) As DataSet
        Dim sqlParams(6) As SqlParameter
        Try
            Dim brandCode As String
            ' Captures categorySecurity so it can be sent in place of the requested category.
            brandCode = Me.categorySecurity
            ' A category that is a whole entry of categorySecurity is sent on its own. Otherwise,
            ' an empty category included, the whole categorySecurity text is sent as @catCode.
            If Not isCategoryPermitted(category) Then

                ' Rejected category: @catCode carries the categorySecurity text instead of the
                ' caller's value.
                sqlParams(0) = New SqlParameter("@strStockCode", strStockCode)
                sqlParams(1) = New SqlParameter("@strModelCode", strModelCode)
                sqlParams(2) = New SqlParameter("@strShwLocCode", strShwLocCode)
                sqlParams(3) = New SqlParameter("@strLocation", strLocation)
                sqlParams(4) = New SqlParameter("@catCode", brandCode)
                sqlParams(5) = New SqlParameter("@usercode", userCode)
                sqlParams(6) = New SqlParameter("@strBrand", strBrand)
            Else
                ' Accepted category: @catCode carries the caller's category unchanged.
                sqlParams(0) = New SqlParameter("@strStockCode", strStockCode)
                sqlParams(1) = New SqlParameter("@strModelCode", strModelCode)
                sqlParams(2) = New SqlParameter("@strShwLocCode", strShwLocCode)
                sqlParams(3) = New SqlParameter("@strLocation", strLocation)
                sqlParams(4) = New SqlParameter("@catCode", category)
                sqlParams(5) = New SqlParameter("@usercode", userCode)
                sqlParams(6) = New SqlParameter("@strBrand", strBrand)
            End If

            Dim dsMain As DataSet
            ' The parameter names must match the procedure's declared parameters, because they are
            ' bound by name.
            dsMain = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session.Item("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_stock_on_hand_rpt", sqlParams)

            Return dsMain

        Catch ex As Exception

            Throw ex

        End Try
    End Function

    Public Function listShwStockOnHandWithoutService(ByVal userCode As String, ByVal rolename As String, ByVal strStockCode As String, ByVal strModelCode As String, ByVal strShwLocCode As String, ByVal strLocation As String, ByVal category As String, ByVal strBrand As String, ByVal strOption As String, Optional ByRef nonZero As Integer = 0) As DataSet
        Dim sqlParams(8) As SqlParameter
        Try
            Dim brandCode As String
            brandCode = Me.categorySecurity
            ' The result decides only @catCode: False sends categorySecurity, True sends the
            ' caller's category.
            If Not isCategoryPermitted(category) Then

                sqlParams(0) = New SqlParameter("@strStockCode", strStockCode)
                sqlParams(1) = New SqlParameter("@strModelCode", strModelCode)
                sqlParams(2) = New SqlParameter("@strShwLocCode", strShwLocCode)
                sqlParams(3) = New SqlParameter("@strLocation", strLocation)
                sqlParams(4) = New SqlParameter("@catCode", brandCode)
                sqlParams(5) = New SqlParameter("@usercode", userCode)
                sqlParams(6) = New SqlParameter("@strBrand", strBrand)
                sqlParams(7) = New SqlParameter("@strOption", strOption)
                ' nonZero is declared ByRef but only read here; it goes in as an input value (0
                ' when omitted), and this method never writes back to the caller's variable.
                sqlParams(8) = New SqlParameter("@nonZero", nonZero)
            Else
                sqlParams(0) = New SqlParameter("@strStockCode", strStockCode)
                sqlParams(1) = New SqlParameter("@strModelCode", strModelCode)
                sqlParams(2) = New SqlParameter("@strShwLocCode", strShwLocCode)
                sqlParams(3) = New SqlParameter("@strLocation", strLocation)
                sqlParams(4) = New SqlParameter("@catCode", category)
                sqlParams(5) = New SqlParameter("@usercode", userCode)
                sqlParams(6) = New SqlParameter("@strBrand", strBrand)
                sqlParams(7) = New SqlParameter("@strOption", strOption)
                sqlParams(8) = New SqlParameter("@nonZero", nonZero)
            End If

            Dim dsMain As DataSet
            dsMain = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session.Item("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_stock_on_hand_rpt_without_service_option", sqlParams)

            Return dsMain

        Catch ex As Exception

            Throw ex

        End Try
    End Function
    ''' <summary>
    ''' Unsold serial numbers for one location and category, taken from spr_shw_not_sold_SLNO.
    ''' </summary>
    Public Function listShwNotSoldSLNO(ByVal strLocation As String, ByVal strcat_code As String) As DataSet
        Dim sqlParams(1) As SqlParameter
        Try
            sqlParams(0) = New SqlParameter("@loc_code", strLocation)
            sqlParams(1) = New SqlParameter("@cat_code", strcat_code)
            Dim dsMain As DataSet
            dsMain = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session.Item("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_not_sold_SLNO", sqlParams)
            Return dsMain
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Unsold serial numbers filtered by category, brand and model through a procedure.
    ''' </summary>
    Public Function listShwNotSoldSLNOByModel(ByVal strCat As String, ByVal strBrand As String, ByVal strModel As String) As DataSet
        Dim sqlParams(2) As SqlParameter
        Try
            sqlParams(0) = New SqlParameter("@cat_code", strCat)
            sqlParams(1) = New SqlParameter("@brand_code", strBrand)
            sqlParams(2) = New SqlParameter("@model_code", strModel)
            Dim dsMain As DataSet
            dsMain = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session.Item("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_not_sold_SLNO_ByModel", sqlParams)
            Return dsMain
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Public Function listShwNotSoldSLNOByModelNoProcedure(ByVal strCat As String, ByVal strBrand() As String) As DataSet
        Dim sqlParams(2) As SqlParameter
        Try

            Dim strSql As String
            ' The comma-style join lists four tables, with the join conditions written in the
            ' WHERE clause alongside the filters.
            strSql = "select    "
            strSql = strSql & "location.loc_name ,warranty.loc_code ,warranty.mobile_slno ,warranty.stk_code ,warranty.model_code ,"
            strSql = strSql & "stock.stk_desc ,convert (varchar(10),warranty.created_dt,102) created_dt,datediff(day , warranty.created_dt,getdate()) dif "
            strSql = strSql & "from tbl_gen_warranty warranty, tbl_mst_stock stock,tbl_mst_location location,tbl_mst_model model  where "
            strSql = strSql & "location.loc_code = warranty .loc_code and warranty.stk_code = stock.stk_code and model.model_code = stock.model_code "
            strSql = strSql & "and warranty.mobile_type = 'SL' and stock.cat_code = @strCat and model.brand_code in ("
            Dim catParams As New List(Of SqlParameter)
            catParams.Add(New SqlParameter("@strCat", strCat))
            ' The array elements are joined with no separator, so callers must supply their own
            ' commas: {"A1,", "B2"} becomes "A1,B2" and yields two brands, but {"A1", "B2"}
            ' becomes "A1B2" and yields one.
            Dim brandList As String = String.Concat(strBrand)
            Dim brandValues As List(Of String) = splitBrandList(brandList)
            Dim idx As Integer
            ' Each brand gets its own numbered placeholder. For brands "A1" and "B2", the text
            ' gains "@brand0,@brand1" and two matching parameters are added; the values never
            ' enter the SQL text.
            For idx = 0 To brandValues.Count - 1
                If idx > 0 Then
                    strSql = strSql & ","
                End If
                strSql = strSql & "@brand" & idx.ToString()
                catParams.Add(New SqlParameter("@brand" & idx.ToString(), brandValues(idx)))
            Next
            ' With zero parsed brands, the IN list is left as "()", which SQL Server rejects, so
            ' at least one brand is needed.
            strSql = strSql & ") and location.int7<>9999 order by warranty.created_dt"
            Dim dsMain As DataSet
            ' The list is converted to an array because ExecuteDataset takes the parameters as an
            ' array.
            dsMain = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session.Item("DBConnection").ToString), CommandType.Text, strSql, catParams.ToArray())
            Return dsMain
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Splits a comma-separated list into values, honouring single-quoted sections. Nothing returns
    ''' an empty list. Example: " 'X, Y' , Z " gives "X, Y" and "Z": the quoted comma and space are
    ''' kept, while unquoted spaces are dropped.
    ''' </summary>
    Private Shared Function splitBrandList(ByVal strList As String) As List(Of String)
        Dim items As New List(Of String)
        If strList Is Nothing Then
            Return items
        End If
        Dim current As New System.Text.StringBuilder()
        Dim inQuote As Boolean = False
        Dim hasValue As Boolean = False
        Dim i As Integer = 0
        While i < strList.Length
            Dim c As Char = strList(i)
            ' Inside quotes, every character, including commas and spaces, is kept literally until
            ' an unpaired closing quote.
            If inQuote Then
                If c = "'"c Then
                    ' A doubled quote inside a quoted section stands for one literal quote:
                    ' "'A''B'" yields "A'B".
                    If i + 1 < strList.Length AndAlso strList(i + 1) = "'"c Then
                        current.Append("'"c)
                        i += 1
                    Else
                        inQuote = False
                    End If
                Else
                    current.Append(c)
                End If
            ElseIf c = "'"c Then
                ' Opening a quote marks the item as present, so "''" produces one empty-string
                ' value instead of nothing.
                inQuote = True
                hasValue = True
            ElseIf c = ","c Then
                ' A comma only emits an item if something was seen since the last comma, so "a,,b"
                ' gives just "a" and "b".
                If hasValue Then
                    items.Add(current.ToString())
                End If
                current.Length = 0
                hasValue = False
            ElseIf Not Char.IsWhiteSpace(c) Then
                current.Append(c)
                hasValue = True
            End If
            i += 1
        End While
        ' Emits the last value, which has no trailing comma. If a quote was never closed,
        ' everything after it, commas included, ends up in this one value.
        If hasValue Then
            items.Add(current.ToString())
        End If
        Return items
    End Function

    ''' <summary>
    ''' Same location and category inputs as listShwNotSoldSLNO, sent to spr_shw_not_sold_SLNO2.
    ''' </summary>
    Public Function listShwNotSoldSLNO2(ByVal strLocation As String, ByVal strcat_code As String) As DataSet
        Dim sqlParams(1) As SqlParameter
        Try
            sqlParams(0) = New SqlParameter("@loc_code", strLocation)
            sqlParams(1) = New SqlParameter("@cat_code", strcat_code)
            Dim dsMain As DataSet
            dsMain = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session.Item("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_not_sold_SLNO2", sqlParams)
            Return dsMain
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Calls spr_shw_not_sold_SLNO2 with the same parameters as listShwNotSoldSLNO2.
    ''' </summary>
    Public Function listShwNotSoldSLNO22008(ByVal strLocation As String, ByVal strcat_code As String) As DataSet
        Dim sqlParams(1) As SqlParameter
        Try
            sqlParams(0) = New SqlParameter("@loc_code", strLocation)
            sqlParams(1) = New SqlParameter("@cat_code", strcat_code)
            Dim dsMain As DataSet
            dsMain = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session.Item("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_not_sold_SLNO2", sqlParams)
            Return dsMain
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Lists recent sales lines at one location: date, customer name and phone, user name and
    ''' model, one row per invoice detail line. An invoice with three lines therefore appears three
    ''' times.
    ''' </summary>
    Public Function receptionReport(ByVal strLocation As String) As DataSet
        Try
            Dim dsMain As DataSet
            Dim strSql As String
            strSql = ""
            strSql = strSql & " select    hdr.trn_dt,customer.custm_name , customer.phone1 , usr.user_name , det.model_code "
            strSql = strSql & "   from    tbl_sal_invoice_hdr hdr inner join "
            strSql = strSql & "           tbl_sal_invoice_det det on (hdr.inv_no = det.inv_no) inner join "
            ' The location join selects no column; like the customer and user joins, it only
            ' removes invoices whose related row is missing.
            strSql = strSql & "           tbl_mst_location location on (location.loc_code = hdr.loc_code) inner join "
            strSql = strSql & "           tbl_mst_customer customer on (customer.custm_code = hdr.custm_code) inner join "
            strSql = strSql & "           tbl_mst_user usr on (usr.user_code = hdr.user_code) "
            strSql = strSql & "   where  hdr.loc_code = @strLocation and "
            ' Because getdate() includes the time of day, the window is the 48 hours ending now,
            ' not two whole calendar days.
            strSql = strSql & "          hdr.trn_dt between dateadd(day,-2,getdate()) and  getdate() "
            strSql = strSql & "   order by hdr.trn_dt "

            Dim sqlParams(0) As SqlParameter
            sqlParams(0) = New SqlParameter("@strLocation", strLocation)

            dsMain = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session.Item("DBConnection").ToString), CommandType.Text, strSql, sqlParams)

            Return dsMain
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Runs the same text and parameter as receptionReport.
    ''' </summary>
    Public Function receptionReport2008(ByVal strLocation As String) As DataSet
        Try
            Dim dsMain As DataSet
            Dim strSql As String
            strSql = ""
            strSql = strSql & " select    hdr.trn_dt,customer.custm_name , customer.phone1 , usr.user_name , det.model_code "
            strSql = strSql & "   from    tbl_sal_invoice_hdr hdr inner join "
            strSql = strSql & "           tbl_sal_invoice_det det on (hdr.inv_no = det.inv_no) inner join "
            strSql = strSql & "           tbl_mst_location location on (location.loc_code = hdr.loc_code) inner join "
            strSql = strSql & "           tbl_mst_customer customer on (customer.custm_code = hdr.custm_code) inner join "
            strSql = strSql & "           tbl_mst_user usr on (usr.user_code = hdr.user_code) "
            strSql = strSql & "   where  hdr.loc_code = @strLocation and "
            strSql = strSql & "          hdr.trn_dt between dateadd(day,-2,getdate()) and  getdate() "
            strSql = strSql & "   order by hdr.trn_dt "

            Dim sqlParams(0) As SqlParameter
            sqlParams(0) = New SqlParameter("@strLocation", strLocation)

            dsMain = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session.Item("DBConnection").ToString), CommandType.Text, strSql, sqlParams)

            Return dsMain
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Public Function MovementSlno(ByVal slno As String) As DataSet
        Dim sqlParams(0) As SqlParameter
        Try
            sqlParams(0) = New SqlParameter("@mobile_slno", slno)
            Dim dsMain As DataSet
            dsMain = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session.Item("DBConnection").ToString), CommandType.StoredProcedure, "spr_mst_movement_SLNO", sqlParams)
            Return dsMain
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Same category selection and seven parameters as listShwStockOnHand, but runs the
    ''' not-available procedure.
    ''' </summary>
    Public Function listShwStockOnHandNot(ByVal userCode As String, ByVal rolename As String, ByVal strStockCode As String, ByVal strModelCode As String, ByVal strShwLocCode As String, ByVal strLocation As String, ByVal category As String, ByVal strBrand As String) As DataSet
        Dim sqlParams(6) As SqlParameter
        Try
            Dim brandCode As String
            brandCode = Me.categorySecurity
            If Not isCategoryPermitted(category) Then

                sqlParams(0) = New SqlParameter("@strStockCode", strStockCode)
                sqlParams(1) = New SqlParameter("@strModelCode", strModelCode)
                sqlParams(2) = New SqlParameter("@strShwLocCode", strShwLocCode)
                sqlParams(3) = New SqlParameter("@strLocation", strLocation)
                sqlParams(4) = New SqlParameter("@catCode", brandCode)
                sqlParams(5) = New SqlParameter("@usercode", userCode)
                sqlParams(6) = New SqlParameter("@strBrand", strBrand)
            Else
                sqlParams(0) = New SqlParameter("@strStockCode", strStockCode)
                sqlParams(1) = New SqlParameter("@strModelCode", strModelCode)
                sqlParams(2) = New SqlParameter("@strShwLocCode", strShwLocCode)
                sqlParams(3) = New SqlParameter("@strLocation", strLocation)
                sqlParams(4) = New SqlParameter("@catCode", category)
                sqlParams(5) = New SqlParameter("@usercode", userCode)
                sqlParams(6) = New SqlParameter("@strBrand", strBrand)
            End If

            Dim dsMain As DataSet
            dsMain = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session.Item("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_stock_on_hand_not_avail", sqlParams)

            Return dsMain

        Catch ex As Exception

            Throw ex

        End Try
    End Function

    Public Function listShwStockOnHandNotWithoutServiceOption(ByVal userCode As String, ByVal rolename As String, ByVal strStockCode As String, ByVal strModelCode As String, ByVal strShwLocCode As String, ByVal strLocation As String, ByVal category As String, ByVal strBrand As String, ByVal strOption As String) As DataSet
        Dim sqlParams(7) As SqlParameter
        Try
            Dim brandCode As String
            brandCode = Me.categorySecurity
            If Not isCategoryPermitted(category) Then

                sqlParams(0) = New SqlParameter("@strStockCode", strStockCode)
                sqlParams(1) = New SqlParameter("@strModelCode", strModelCode)
                sqlParams(2) = New SqlParameter("@strShwLocCode", strShwLocCode)
                sqlParams(3) = New SqlParameter("@strLocation", strLocation)
                sqlParams(4) = New SqlParameter("@catCode", brandCode)
                sqlParams(5) = New SqlParameter("@usercode", userCode)
                sqlParams(6) = New SqlParameter("@strBrand", strBrand)
                sqlParams(7) = New SqlParameter("@strOption", strOption)
            Else
                sqlParams(0) = New SqlParameter("@strStockCode", strStockCode)
                sqlParams(1) = New SqlParameter("@strModelCode", strModelCode)
                sqlParams(2) = New SqlParameter("@strShwLocCode", strShwLocCode)
                sqlParams(3) = New SqlParameter("@strLocation", strLocation)
                sqlParams(4) = New SqlParameter("@catCode", category)
                sqlParams(5) = New SqlParameter("@usercode", userCode)
                sqlParams(6) = New SqlParameter("@strBrand", strBrand)
                sqlParams(7) = New SqlParameter("@strOption", strOption)
            End If

            Dim dsMain As DataSet
            dsMain = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session.Item("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_stock_on_hand_not_avail_without_service_option", sqlParams)

            Return dsMain

        Catch ex As Exception

            Throw ex

        End Try
    End Function

    Public Function listShwStockOnHandLoaner(ByVal userCode As String, ByVal rolename As String, ByVal strStockCode As String, ByVal strModelCode As String, ByVal strShwLocCode As String, ByVal strLocation As String, ByVal userType As String) As DataSet
        Dim objAuthMan As New Security.com.security.arch.AuthorizationManager()
        Try
            Dim objCategory As New clsCategoryMasterHandler
            Dim sqlParams(4) As SqlParameter
            sqlParams(0) = New SqlParameter("@strStockCode", strStockCode)
            sqlParams(1) = New SqlParameter("@strModelCode", strModelCode)
            sqlParams(2) = New SqlParameter("@strShwLocCode", strShwLocCode)
            sqlParams(3) = New SqlParameter("@strLocation", strLocation)
            ' The category condition is fetched before the procedure runs; an error raised while
            ' fetching it is rethrown like any SQL error.
            sqlParams(4) = New SqlParameter("@catCode", objCategory.getCategoryConstraintsCond(userType))
            Dim dsMain As DataSet
            dsMain = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session.Item("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_stock_on_hand_Loaner_rpt", sqlParams)

            Return dsMain

        Catch ex As Exception

            Throw ex

        End Try
    End Function

    ''' <summary>
    ''' Same parameters and procedure as listShwStockOnHandLoaner.
    ''' </summary>
    Public Function listShwStockOnHandLoaner2008(ByVal userCode As String, ByVal rolename As String, ByVal strStockCode As String, ByVal strModelCode As String, ByVal strShwLocCode As String, ByVal strLocation As String, ByVal userType As String) As DataSet
        Dim objAuthMan As New Security.com.security.arch.AuthorizationManager()
        Try
            Dim objCategory As New clsCategoryMasterHandler
            Dim sqlParams(4) As SqlParameter
            sqlParams(0) = New SqlParameter("@strStockCode", strStockCode)
            sqlParams(1) = New SqlParameter("@strModelCode", strModelCode)
            sqlParams(2) = New SqlParameter("@strShwLocCode", strShwLocCode)
            sqlParams(3) = New SqlParameter("@strLocation", strLocation)
            sqlParams(4) = New SqlParameter("@catCode", objCategory.getCategoryConstraintsCond(userType))
            Dim dsMain As DataSet
            dsMain = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session.Item("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_stock_on_hand_Loaner_rpt", sqlParams)

            Return dsMain

        Catch ex As Exception

            Throw ex

        End Try
    End Function


#End Region

End Class
