' Serves showroom, Nokia stock and sales, device profit, visit and customer-sales reports. Each
' public function packs its arguments into SqlParameter objects, runs one named stored procedure
' through SqlHelper.ExecuteDataset and returns the DataSet it gets back. Every method finds its
' connection string the same way: the current ASP.NET session's DBConnection value is used as a
' key into the application's appSettings, so each user session decides which database a report
' reads. Every date argument passes through clsCommonFunctions.InvertDateMonth before it is bound.
' The methods share no fields and need no call order, and several pairs differ only in name while
' running the same procedure with the same parameters.
Imports System.Data.SqlClient

Partial Public Class clsShowroomReportHandler

    Public Function nokiaDailyStocksProvince(ByVal dateFrom As String, _
                                  ByVal dateTo As String, _
                                   ByVal limit As Integer, _
                                   ByVal brand_code As String, _
                                   ByVal cat_code As String, _
                                   ByVal province_code As String)

        Try
            ' VB declares arrays by upper bound, so sqlParams(5) has six slots, indices 0 to 5,
            ' one per procedure parameter. Adding a parameter means raising the bound and filling
            ' the new slot.
            Dim sqlParams(5) As SqlParameter
            ' The procedure receives the converted value from InvertDateMonth, not the caller's
            ' text. Both dateFrom and dateTo must therefore be in whatever format that helper
            ' accepts.
            sqlParams(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            sqlParams(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))
            ' limit is an Integer, so this parameter is inferred as an int. The string arguments
            ' around it become text parameters.
            sqlParams(2) = New SqlParameter("@limit", limit)
            ' A brand_code of Nothing leaves the parameter value as a null reference, and ADO.NET
            ' does not send such a value. The procedure then falls back on its own default for
            ' @brand_code, or fails if it has none; pass DBNull.Value to send an explicit SQL
            ' null.
            sqlParams(3) = New SqlParameter("@brand_code", brand_code)
            sqlParams(4) = New SqlParameter("@cat_code", cat_code)
            ' For a stored procedure call, parameters are matched by name. The array order need
            ' not follow the procedure's declaration, but each name, including the plural
            ' @province_codes, must match exactly.
            sqlParams(5) = New SqlParameter("@province_codes", province_code)
            Dim dsResult As DataSet
            ' The session entry DBConnection holds the appSettings key, not the connection string
            ' itself. This line throws if there is no current HTTP context or session, or if the
            ' session lacks that entry, because ToString is called on the lookup result. A key
            ' that is absent from appSettings makes Get return Nothing as the connection string.
            dsResult = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString),
                                                 CommandType.StoredProcedure,
                                                 "spr_shw_daile_nokia_stk_by_province", sqlParams)

            ' The DataSet is handed back unchanged; checking for rows and shaping the data are
            ' left to the caller.
            Return dsResult
        Catch ex As Exception
            ' Failures from converting dates, reading the session or running the query all reach
            ' the caller, so an error never turns into a silent Nothing result here.
            Throw ex
        End Try


    End Function

    ''' <summary>
    ''' Same procedure, same six parameters and same date conversion as nokiaDailyStocksProvince, so
    ''' both give the same result for the same arguments only while their bodies stay identical.
    ''' </summary>
    Public Function nokiaDailyStocksProvince2008(ByVal dateFrom As String, _
                                  ByVal dateTo As String, _
                                   ByVal limit As Integer, _
                                   ByVal brand_code As String, _
                                   ByVal cat_code As String, _
                                   ByVal province_code As String)

        Try
            Dim sqlParams(5) As SqlParameter
            sqlParams(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            sqlParams(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))
            sqlParams(2) = New SqlParameter("@limit", limit)
            sqlParams(3) = New SqlParameter("@brand_code", brand_code)
            sqlParams(4) = New SqlParameter("@cat_code", cat_code)
            sqlParams(5) = New SqlParameter("@province_codes", province_code)
            Dim dsResult As DataSet
            dsResult = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString),
                                                 CommandType.StoredProcedure,
                                                 "spr_shw_daile_nokia_stk_by_province", sqlParams)

            Return dsResult
        Catch ex As Exception
            Throw ex
        End Try


    End Function

    ''' <summary>
    ''' Runs spr_shw_daile_nokia_sales_only_zenvatra with five text parameters. discard has no limit
    ''' counterpart here and is passed through as given.
    ''' </summary>
    Public Function nokiaDailySalesOnlyZenvatra(ByVal dateFrom As String, _
                                  ByVal dateTo As String, _
                                   ByVal discard As String, _
                                   ByVal brand_code As String, _
                                   ByVal cat_code As String)

        ' The body follows the same pattern as the stock methods, with five parameters instead of
        ' six.
        Try
            ' An upper bound of 4 gives five slots, indices 0 to 4, and every slot is filled
            ' below.
            Dim sqlParams(4) As SqlParameter
            sqlParams(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            sqlParams(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))
            ' discard is bound unchanged as text. Where the stock methods put an Integer @limit in
            ' this slot, any numeric meaning of this value is left to the procedure.
            sqlParams(2) = New SqlParameter("@discard", discard)
            sqlParams(3) = New SqlParameter("@brand_code", brand_code)
            sqlParams(4) = New SqlParameter("@cat_code", cat_code)
            Dim dsResult As DataSet
            ' Same connection lookup as every other method here: the session value picks which
            ' appSettings entry supplies the connection string.
            dsResult = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString),
                                                 CommandType.StoredProcedure,
                                                 "spr_shw_daile_nokia_sales_only_zenvatra", sqlParams)

            Return dsResult
        Catch ex As Exception
            Throw ex
        End Try


    End Function

    ''' <summary>
    ''' Runs the same procedure with the same five parameters as nokiaDailySalesOnlyZenvatra.
    ''' </summary>
    Public Function nokiaDailySalesOnlyZenvatra2008(ByVal dateFrom As String, _
                                  ByVal dateTo As String, _
                                   ByVal discard As String, _
                                   ByVal brand_code As String, _
                                   ByVal cat_code As String)

        ' Nothing in this body differs from nokiaDailySalesOnlyZenvatra; only the method name
        ' tells the two apart.
        Try
            Dim sqlParams(4) As SqlParameter
            sqlParams(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            sqlParams(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))
            sqlParams(2) = New SqlParameter("@discard", discard)
            sqlParams(3) = New SqlParameter("@brand_code", brand_code)
            sqlParams(4) = New SqlParameter("@cat_code", cat_code)
            Dim dsResult As DataSet
            ' The procedure name must stay the same string as in nokiaDailySalesOnlyZenvatra for
            ' the two methods to keep returning the same data.
            dsResult = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString),
                                                 CommandType.StoredProcedure,
                                                 "spr_shw_daile_nokia_sales_only_zenvatra", sqlParams)

            Return dsResult
        Catch ex As Exception
            Throw ex
        End Try


    End Function

    ''' <summary>
    ''' Runs spr_shw_daile_nokia_sales_only_zenvatraWithMainStore. It differs from
    ''' nokiaDailySalesOnlyZenvatra2008 only by the extra store argument, so the array grows to six.
    ''' </summary>
    Public Function nokiaDailySalesOnlyZenvatra2008WithMainStore(ByVal dateFrom As String, _
                                  ByVal dateTo As String, _
                                   ByVal discard As String, _
                                   ByVal brand_code As String, _
                                   ByVal cat_code As String, ByVal store As String)

        ' Apart from the extra slot for @store, the body repeats nokiaDailySalesOnlyZenvatra2008
        ' step for step.
        Try
            Dim sqlParams(5) As SqlParameter
            sqlParams(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            sqlParams(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))
            sqlParams(2) = New SqlParameter("@discard", discard)
            sqlParams(3) = New SqlParameter("@brand_code", brand_code)
            sqlParams(4) = New SqlParameter("@cat_code", cat_code)
            ' store is bound as text with no conversion; a Nothing value is left out of the call,
            ' as with the other string arguments.
            sqlParams(5) = New SqlParameter("@store", store)
            Dim dsResult As DataSet
            ' This procedure name is the only one in the file with the WithMainStore suffix. The
            ' stock counterpart uses WithStore, so the two suffixes cannot be swapped.
            dsResult = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString),
                                                 CommandType.StoredProcedure,
                                                 "spr_shw_daile_nokia_sales_only_zenvatraWithMainStore", sqlParams)

            Return dsResult
        Catch ex As Exception
            Throw ex
        End Try


    End Function

    ''' <summary>
    ''' Runs spr_shw_daile_nokia_stk_only_zenvatra. The limit argument is an Integer here, where the
    ''' sales methods take a discard string in that slot.
    ''' </summary>
    Public Function nokiaDailyStocksOnlyZenvatra(ByVal dateFrom As String, _
                                  ByVal dateTo As String, _
                                   ByVal limit As Integer, _
                                   ByVal brand_code As String, _
                                   ByVal cat_code As String)

        ' Only dates, limit, brand and category are sent; this procedure takes no province, region
        ' or store filter.
        Try
            Dim sqlParams(4) As SqlParameter
            sqlParams(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            sqlParams(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))
            ' The Integer limit becomes an int parameter here, unlike the text @discard that the
            ' sales methods put in the same slot.
            sqlParams(2) = New SqlParameter("@limit", limit)
            sqlParams(3) = New SqlParameter("@brand_code", brand_code)
            sqlParams(4) = New SqlParameter("@cat_code", cat_code)
            Dim dsResult As DataSet
            dsResult = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString),
                                                 CommandType.StoredProcedure,
                                                 "spr_shw_daile_nokia_stk_only_zenvatra", sqlParams)

            Return dsResult
        Catch ex As Exception
            Throw ex
        End Try


    End Function

    ''' <summary>
    ''' Runs the same procedure with the same five parameters as nokiaDailyStocksOnlyZenvatra.
    ''' </summary>
    Public Function nokiaDailyStocksOnlyZenvatra2008(ByVal dateFrom As String, _
                                  ByVal dateTo As String, _
                                   ByVal limit As Integer, _
                                   ByVal brand_code As String, _
                                   ByVal cat_code As String)

        ' Like its twin, this body builds five parameters and calls
        ' spr_shw_daile_nokia_stk_only_zenvatra unchanged.
        Try
            Dim sqlParams(4) As SqlParameter
            sqlParams(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            sqlParams(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))
            sqlParams(2) = New SqlParameter("@limit", limit)
            sqlParams(3) = New SqlParameter("@brand_code", brand_code)
            sqlParams(4) = New SqlParameter("@cat_code", cat_code)
            Dim dsResult As DataSet
            ' The procedure name repeats the one in nokiaDailyStocksOnlyZenvatra, which keeps the
            ' pair interchangeable.
            dsResult = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString),
                                                 CommandType.StoredProcedure,
                                                 "spr_shw_daile_nokia_stk_only_zenvatra", sqlParams)

            Return dsResult
        Catch ex As Exception
            Throw ex
        End Try


    End Function

    ''' <summary>
    ''' Extends the nokiaDailyStocksOnlyZenvatra2008 call with a sixth text parameter and switches
    ''' to spr_shw_daile_nokia_stk_only_zenvatraWithStore. Without the suffix, the five-parameter
    ''' procedure would be called and the store filter lost.
    ''' </summary>
    Public Function nokiaDailyStocksOnlyZenvatra2008WithStore(ByVal dateFrom As String, _
                                  ByVal dateTo As String, _
                                   ByVal limit As Integer, _
                                   ByVal brand_code As String, _
                                   ByVal cat_code As String, ByVal Store As String)

        Try
            Dim sqlParams(5) As SqlParameter
            sqlParams(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            sqlParams(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))
            sqlParams(2) = New SqlParameter("@limit", limit)
            sqlParams(3) = New SqlParameter("@brand_code", brand_code)
            sqlParams(4) = New SqlParameter("@cat_code", cat_code)
            ' The argument Store (capital S) is bound to @store. Only the SQL name has to match
            ' the procedure, not the VB argument name.
            sqlParams(5) = New SqlParameter("@store", Store)
            Dim dsResult As DataSet
            dsResult = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString),
                                                 CommandType.StoredProcedure,
                                                 "spr_shw_daile_nokia_stk_only_zenvatraWithStore", sqlParams)

            Return dsResult
        Catch ex As Exception
            Throw ex
        End Try


    End Function

    ''' <summary>
    ''' Runs spr_gen_daile_nokia_stocks_by_region, whose name spells out stocks.
    ''' nokiaDailygenregional sends the same five parameters to spr_gen_daile_nokia_stk_by_region,
    ''' so the two methods call different procedures despite the matching arguments.
    ''' </summary>
    Public Function nokiaDailyGenStocksregional(ByVal dateFrom As String, _
                                 ByVal dateTo As String, _
                                  ByVal brand_code As String, _
                                   ByVal cat_code As String, _
                                    ByVal region_code As String)

        Try
            ' This procedure takes no @limit, so the array has five slots: two dates, brand,
            ' category and region codes.
            Dim sqlParams(4) As SqlParameter
            sqlParams(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            sqlParams(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))
            sqlParams(2) = New SqlParameter("@brand_code", brand_code)
            sqlParams(3) = New SqlParameter("@cat_code", cat_code)
            ' region_code is sent whole to the plural @region_codes; any list of regions must
            ' already be one string.
            sqlParams(4) = New SqlParameter("@region_codes", region_code)
            Dim dsResult As DataSet
            dsResult = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString),
                                                 CommandType.StoredProcedure,
                                                 "spr_gen_daile_nokia_stocks_by_region", sqlParams)

            Return dsResult
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Same procedure and same five parameters as nokiaDailyGenStocksregional; only the method name
    ''' differs.
    ''' </summary>
    Public Function nokiaDailyGenStocksregional2008(ByVal dateFrom As String, _
                                ByVal dateTo As String, _
                                 ByVal brand_code As String, _
                                  ByVal cat_code As String, _
                                   ByVal region_code As String)

        Try
            Dim sqlParams(4) As SqlParameter
            sqlParams(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            sqlParams(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))
            sqlParams(2) = New SqlParameter("@brand_code", brand_code)
            sqlParams(3) = New SqlParameter("@cat_code", cat_code)
            sqlParams(4) = New SqlParameter("@region_codes", region_code)
            Dim dsResult As DataSet
            ' The name must stay spr_gen_daile_nokia_stocks_by_region, not the stk form used by
            ' the regional methods below, for this pair to match.
            dsResult = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString),
                                                CommandType.StoredProcedure,
                                                "spr_gen_daile_nokia_stocks_by_region", sqlParams)

            Return dsResult
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Sends dates, brand, category and regionCodes to spr_gen_daile_nokia_stk_by_region.
    ''' regionCodes is passed through unchanged as one text value.
    ''' </summary>
    Public Function nokiaDailygenregional(ByVal dateFrom As String, _
                                ByVal dateTo As String, _
                                 ByVal brand_code As String, _
                                  ByVal cat_code As String, _
                                   ByVal regionCodes As String)

        Try
            Dim sqlParams(4) As SqlParameter
            sqlParams(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            sqlParams(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))
            sqlParams(2) = New SqlParameter("@brand_code", brand_code)
            sqlParams(3) = New SqlParameter("@cat_code", cat_code)
            sqlParams(4) = New SqlParameter("@region_codes", regionCodes)
            Dim dsResult As DataSet
            ' The stk spelling here is what separates this method's data from
            ' nokiaDailyGenStocksregional, which uses the stocks spelling.
            dsResult = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString),
                                                 CommandType.StoredProcedure,
                                                 "spr_gen_daile_nokia_stk_by_region", sqlParams)

            Return dsResult
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' A twin of nokiaDailygenregional: same procedure, same parameters, same conversions.
    ''' </summary>
    Public Function nokiaDailygenregional2008(ByVal dateFrom As String, _
                                ByVal dateTo As String, _
                                 ByVal brand_code As String, _
                                  ByVal cat_code As String, _
                                   ByVal regionCodes As String)

        Try
            Dim sqlParams(4) As SqlParameter
            sqlParams(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            sqlParams(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))
            sqlParams(2) = New SqlParameter("@brand_code", brand_code)
            sqlParams(3) = New SqlParameter("@cat_code", cat_code)
            sqlParams(4) = New SqlParameter("@region_codes", regionCodes)
            Dim dsResult As DataSet
            dsResult = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString),
                                                CommandType.StoredProcedure,
                                                "spr_gen_daile_nokia_stk_by_region", sqlParams)

            Return dsResult
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' The third method on spr_gen_daile_nokia_stk_by_region with the same five parameters as
    ''' nokiaDailygenregional. All three return the same data for the same arguments.
    ''' </summary>
    Public Function nokiaDailyNewRegional(ByVal dateFrom As String, _
                                ByVal dateTo As String, _
                                 ByVal brand_code As String, _
                                  ByVal cat_code As String, _
                                   ByVal regionCodes As String)

        Try
            Dim sqlParams(4) As SqlParameter
            sqlParams(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            sqlParams(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))
            sqlParams(2) = New SqlParameter("@brand_code", brand_code)
            sqlParams(3) = New SqlParameter("@cat_code", cat_code)
            sqlParams(4) = New SqlParameter("@region_codes", regionCodes)
            Dim dsResult As DataSet
            dsResult = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString),
                                                 CommandType.StoredProcedure,
                                                 "spr_gen_daile_nokia_stk_by_region", sqlParams)

            Return dsResult
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Public Function devicePureProfit(ByVal searchBy As String, _
                                 ByVal mobile_slno As String, _
                                 ByVal dateFrom As String, _
                                 ByVal dateTo As String, _
                                 ByVal loc_code As String)

        Try
            Dim sqlParams(4) As SqlParameter
            sqlParams(0) = New SqlParameter("@mobile_slno", mobile_slno)
            sqlParams(1) = New SqlParameter("@searchBy", searchBy)
            ' This procedure's start date is @dateFrom while its end date is @toDate, unlike the
            ' @fromDate used elsewhere in this file. Each name must match spr_pure_profit's own
            ' parameter exactly.
            sqlParams(2) = New SqlParameter("@dateFrom", clsCommonFunctions.InvertDateMonth(dateFrom))
            sqlParams(3) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))
            ' loc_code is the only location filter and is sent as text.
            sqlParams(4) = New SqlParameter("@loc_code", loc_code)

            Dim dsResult As DataSet
            dsResult = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString),
                                                CommandType.StoredProcedure,
                                                "spr_pure_profit", sqlParams)

            Return dsResult
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Public Function devicePureProfit2008(ByVal searchBy As String, _
                               ByVal mobile_slno As String, _
                               ByVal dateFrom As String, _
                               ByVal dateTo As String, _
                               ByVal loc_code As String)

        Try
            Dim sqlParams(4) As SqlParameter
            sqlParams(0) = New SqlParameter("@mobile_slno", mobile_slno)
            sqlParams(1) = New SqlParameter("@searchBy", searchBy)
            sqlParams(2) = New SqlParameter("@dateFrom", clsCommonFunctions.InvertDateMonth(dateFrom))
            sqlParams(3) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))
            sqlParams(4) = New SqlParameter("@loc_code", loc_code)

            Dim dsResult As DataSet
            ' Same spr_pure_profit call; keeping the names in step with devicePureProfit keeps the
            ' pair equivalent.
            dsResult = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString),
                                                CommandType.StoredProcedure,
                                                "spr_pure_profit", sqlParams)

            Return dsResult
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Returns the result of spr_shw_Showrooms_Acc_Sales for a date range. The Boolean allSales is
    ''' turned into a one-character text flag before binding.
    ''' </summary>
    Public Function AccShowroomsSales(ByVal dateFrom As String, _
                               ByVal dateTo As String, ByVal allSales As Boolean)

        Try
            Dim isAll As String
            ' Worked example: allSales True binds @isAll = "Y", and False binds "N". The flag
            ' reaches the procedure as text, not as a bit, and no third value can be produced.
            If allSales = True Then
                isAll = "Y"
            Else
                isAll = "N"
            End If

            Dim sqlParams(2) As SqlParameter
            sqlParams(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            sqlParams(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))
            ' Three slots (upper bound 2): two converted dates and the flag.
            sqlParams(2) = New SqlParameter("@isAll", isAll)

            Dim dsResult As DataSet
            dsResult = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString),
                                                CommandType.StoredProcedure,
                                                "spr_shw_Showrooms_Acc_Sales", sqlParams)

            Return dsResult
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Same flag mapping, procedure and parameters as AccShowroomsSales, so both return the same
    ''' data.
    ''' </summary>
    Public Function AccShowroomsSales2008(ByVal dateFrom As String, _
                               ByVal dateTo As String, ByVal allSales As Boolean)

        Try
            Dim isAll As String
            ' As in AccShowroomsSales, True becomes "Y" and anything else "N".
            If allSales = True Then
                isAll = "Y"
            Else
                isAll = "N"
            End If

            Dim sqlParams(2) As SqlParameter
            sqlParams(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            sqlParams(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))
            sqlParams(2) = New SqlParameter("@isAll", isAll)

            Dim dsResult As DataSet
            dsResult = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString),
                                                CommandType.StoredProcedure,
                                                "spr_shw_Showrooms_Acc_Sales", sqlParams)

            Return dsResult
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Public Function visitsDurs(ByVal dateFrom As String, _
                               ByVal dateTo As String, ByVal branches As String)

        Try
            Dim sqlParams(2) As SqlParameter
            sqlParams(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            sqlParams(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))
            ' Unlike the regional methods, the filter here is named @branches.
            sqlParams(2) = New SqlParameter("@branches", branches)

            Dim dsResult As DataSet
            dsResult = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString),
                                                CommandType.StoredProcedure,
                                                "spr_shw_Visits_Durs", sqlParams)

            Return dsResult
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Same procedure and three parameters as visitsDurs.
    ''' </summary>
    Public Function visitsDurs2008(ByVal dateFrom As String, _
                               ByVal dateTo As String, ByVal branches As String)

        Try
            Dim sqlParams(2) As SqlParameter
            sqlParams(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            sqlParams(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))
            sqlParams(2) = New SqlParameter("@branches", branches)

            Dim dsResult As DataSet
            dsResult = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString),
                                                CommandType.StoredProcedure,
                                                "spr_shw_Visits_Durs", sqlParams)

            Return dsResult
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Public Function visitsSalesWatch(ByVal dateFrom As String, _
                               ByVal dateTo As String, ByVal regions As String)

        Try
            Dim sqlParams(2) As SqlParameter
            sqlParams(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            sqlParams(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))
            ' regions is sent unchanged as text; an empty string is sent as an empty value, while
            ' Nothing leaves the parameter unsent.
            sqlParams(2) = New SqlParameter("@regions", regions)

            Dim dsResult As DataSet
            dsResult = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString),
                                                CommandType.StoredProcedure,
                                                "spr_shw_visits_sales_watch", sqlParams)

            Return dsResult
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Same procedure and parameters as visitsSalesWatch.
    ''' </summary>
    Public Function visitsSalesWatch2008(ByVal dateFrom As String, _
                               ByVal dateTo As String, ByVal regions As String)

        Try
            Dim sqlParams(2) As SqlParameter
            sqlParams(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            sqlParams(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))
            sqlParams(2) = New SqlParameter("@regions", regions)

            Dim dsResult As DataSet
            dsResult = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString),
                                                CommandType.StoredProcedure,
                                                "spr_shw_visits_sales_watch", sqlParams)

            Return dsResult
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Takes the same three arguments as visitsDurs but calls spr_shw_visits_durs_segma. The choice
    ''' between the two reports is made by which method is called, not by any argument.
    ''' </summary>
    Public Function visitsDursSegma(ByVal dateFrom As String, _
                               ByVal dateTo As String, ByVal branches As String)

        Try
            Dim sqlParams(2) As SqlParameter
            sqlParams(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            sqlParams(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))
            sqlParams(2) = New SqlParameter("@branches", branches)

            Dim dsResult As DataSet
            dsResult = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString),
                                                CommandType.StoredProcedure,
                                                "spr_shw_visits_durs_segma", sqlParams)

            Return dsResult
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Same procedure and parameters as visitsDursSegma.
    ''' </summary>
    Public Function visitsDursSegma2008(ByVal dateFrom As String, _
                           ByVal dateTo As String, ByVal branches As String)

        Try
            Dim sqlParams(2) As SqlParameter
            sqlParams(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            sqlParams(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))
            sqlParams(2) = New SqlParameter("@branches", branches)

            Dim dsResult As DataSet
            ' Keeping this name equal to the one in visitsDursSegma is what keeps the two methods
            ' equivalent.
            dsResult = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString),
                                                CommandType.StoredProcedure,
                                                "spr_shw_visits_durs_segma", sqlParams)

            Return dsResult
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Calls spr_customer_sales_statistics with the same three parameters that visitsSalesWatch
    ''' sends, so one regions string serves either report.
    ''' </summary>
    Public Function visitsSalesStatistics(ByVal dateFrom As String, _
                               ByVal dateTo As String, ByVal regions As String)

        Try
            Dim sqlParams(2) As SqlParameter
            sqlParams(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            sqlParams(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))
            sqlParams(2) = New SqlParameter("@regions", regions)

            Dim dsResult As DataSet
            dsResult = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString),
                                                CommandType.StoredProcedure,
                                                "spr_customer_sales_statistics", sqlParams)

            Return dsResult
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Same procedure and parameters as visitsSalesStatistics.
    ''' </summary>
    Public Function visitsSalesStatistics2008(ByVal dateFrom As String, _
                               ByVal dateTo As String, ByVal regions As String)

        Try
            Dim sqlParams(2) As SqlParameter
            sqlParams(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            sqlParams(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))
            sqlParams(2) = New SqlParameter("@regions", regions)

            Dim dsResult As DataSet
            dsResult = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString),
                                                CommandType.StoredProcedure,
                                                "spr_customer_sales_statistics", sqlParams)

            Return dsResult
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Runs spr_customer_sales_details with two converted dates and a regions string. This method
    ''' has no 2008 twin.
    ''' </summary>
    Public Function visitsSalesDetails(ByVal dateFrom As String, _
                              ByVal dateTo As String, ByVal regions As String)

        Try
            Dim sqlParams(2) As SqlParameter
            sqlParams(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            sqlParams(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))
            sqlParams(2) = New SqlParameter("@regions", regions)

            Dim dsResult As DataSet
            ' Uses the same session-selected connection and error rethrow as every other method in
            ' this class.
            dsResult = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString),
                                                CommandType.StoredProcedure,
                                                "spr_customer_sales_details", sqlParams)

            Return dsResult
        Catch ex As Exception
            Throw ex
        End Try

    End Function


End Class
