' Fetches showroom report data from SQL Server stored procedures and returns it as DataSets. Every
' method follows the same path: it builds a SqlParameter array sized to the procedure's inputs,
' uses the session's DBConnection value as an appSettings key to find the connection string, runs
' the procedure through SqlHelper.ExecuteDataset and returns the result by assigning it to the
' function name. Date ranges pass through clsCommonFunctions.InvertDateMonth before binding, while
' location, branch and region lists are passed as single strings. The methods share no state with
' each other, and the constructors only store category and brand values in the class's fields.
Imports System.Web
Imports System.Configuration
Imports System.Data
Imports System.Data.SqlClient
Partial Public Class clsShowroomReportHandler
    ''' <summary>
    ''' Returns spr_customer_sales_details for the date range and regions; with no As clause the
    ''' return type is Object, so callers receive the DataSet as Object and cast it themselves.
    ''' </summary>
    Public Function visitsSalesDetails2008(ByVal dateFrom As String, ByVal dateTo As String, ByVal regions As String)
        Try
            Dim objDataSet As DataSet
            ' Bound 2 gives three slots, one per procedure input; the bound has to grow with any
            ' new parameter, or the extra assignment throws IndexOutOfRangeException.
            Dim sqlInParams(2) As SqlParameter

            ' Both dates go through InvertDateMonth, so the procedure receives that function's
            ' output rather than the caller's raw string.
            sqlInParams(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            sqlInParams(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))
            sqlInParams(2) = New SqlParameter("@regions", regions)


            ' The session value is not the connection string itself but the name of the
            ' appSettings key that holds it; if the session lacks DBConnection, ToString on
            ' Nothing throws NullReferenceException, and HttpContext.Current is Nothing outside a
            ' web request.
            objDataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_customer_sales_details", sqlInParams)
            visitsSalesDetails2008 = objDataSet
        Catch ex As Exception
            ' Rethrows, so the caller sees any SQL or configuration failure; nothing is logged or
            ' swallowed here.
            Throw ex
        End Try
    End Function
    Public Function monthlySales(ByVal dateFrom As String, ByVal dateTo As String, ByVal branches As String)
        Try
            Dim objDataSet As DataSet
            Dim sqlInParams(2) As SqlParameter

            sqlInParams(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            sqlInParams(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))
            sqlInParams(2) = New SqlParameter("@branches", branches)


            objDataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_month_sales", sqlInParams)
            monthlySales = objDataSet
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs the same procedure with the same three parameters as monthlySales, so both return the
    ''' same data for the same inputs.
    ''' </summary>
    Public Function monthlySales2008(ByVal dateFrom As String, ByVal dateTo As String, ByVal branches As String)
        Try
            Dim objDataSet As DataSet
            Dim sqlInParams(2) As SqlParameter

            sqlInParams(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            sqlInParams(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))
            sqlInParams(2) = New SqlParameter("@branches", branches)


            objDataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_month_sales", sqlInParams)
            monthlySales2008 = objDataSet
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Function AccLocationGroupingSales(ByVal dateFrom As String, ByVal dateTo As String)
        Try
            Dim objDataSet As DataSet
            Dim sqlInParams(1) As SqlParameter

            sqlInParams(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            sqlInParams(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))

            objDataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_locationGrouping_Acc_Sales", sqlInParams)
            AccLocationGroupingSales = objDataSet
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Function AccLocationGroupingSales2008(ByVal dateFrom As String, ByVal dateTo As String, ByVal cat As String, ByVal brand As String)
        Try
            Dim objDataSet As DataSet
            ' Bound 3 gives four slots: the two converted dates plus the category and brand
            ' strings.
            Dim sqlInParams(3) As SqlParameter

            sqlInParams(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            sqlInParams(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))
            ' Category and brand go to the procedure unchanged, with no conversion like the dates
            ' get.
            sqlInParams(2) = New SqlParameter("@cat", cat)
            sqlInParams(3) = New SqlParameter("@brand", brand)

            objDataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_locationGrouping_Acc_Sales", sqlInParams)
            AccLocationGroupingSales2008 = objDataSet
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Shop-level sales for the date range from spr_shw_shops_Acc_Sales; AccShopsSales2008 issues
    ''' the identical call.
    ''' </summary>
    Public Function AccShopsSales(ByVal dateFrom As String, ByVal dateTo As String)
        Try
            Dim objDataSet As DataSet
            Dim sqlInParams(1) As SqlParameter

            sqlInParams(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            sqlInParams(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))


            objDataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_shops_Acc_Sales", sqlInParams)
            AccShopsSales = objDataSet
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Function AccShopsSales2008(ByVal dateFrom As String, ByVal dateTo As String)
        Try
            Dim objDataSet As DataSet
            Dim sqlInParams(1) As SqlParameter

            sqlInParams(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            sqlInParams(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))


            objDataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_shops_Acc_Sales", sqlInParams)
            AccShopsSales2008 = objDataSet
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Wholesale credit data for a location list; with a single input, the array is declared with
    ''' bound 0.
    ''' </summary>
    Public Function creditWholesales(ByVal locations As String)
        ' This empty DataSet is replaced by the procedure's result on success; on failure the
        ' exception leaves the method, so the empty instance is never returned.
        Dim objDataSet As New DataSet
        Try
            Dim sqlInParams(0) As SqlParameter
            sqlInParams(0) = New SqlParameter("@locations", locations)
            objDataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_credit_wholesales", sqlInParams)
            creditWholesales = objDataSet
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Function creditWholesales2008(ByVal locations As String)
        Dim objDataSet As New DataSet
        Try
            Dim sqlInParams(0) As SqlParameter
            sqlInParams(0) = New SqlParameter("@locations", locations)
            objDataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_credit_wholesales", sqlInParams)
            creditWholesales2008 = objDataSet
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Models not sold within numDays at the given locations; numDays is bound as an Integer, so it
    ''' reaches the procedure typed, unlike the string filters.
    ''' </summary>
    Public Function notSoldModels(ByVal numDays As Integer, ByVal locations As String)
        Dim objDataSet As New DataSet
        Try
            Dim sqlInParams(1) As SqlParameter
            ' The array order differs from the method's argument order, which does not matter
            ' because stored procedure parameters are matched by name.
            sqlInParams(0) = New SqlParameter("@locations", locations)
            sqlInParams(1) = New SqlParameter("@numDays", numDays)
            objDataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_notSold_models", sqlInParams)
            notSoldModels = objDataSet
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Function notSoldModels2008(ByVal numDays As Integer, ByVal locations As String)
        Dim objDataSet As New DataSet
        Try
            Dim sqlInParams(1) As SqlParameter
            sqlInParams(0) = New SqlParameter("@locations", locations)
            sqlInParams(1) = New SqlParameter("@numDays", numDays)
            objDataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_notSold_models", sqlInParams)
            notSoldModels2008 = objDataSet
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Stock held by salesmen for the location list via spr_shw_salesmen_stocks; salesmenStocks2008
    ''' makes the same call.
    ''' </summary>
    Public Function salesmenStocks(ByVal locations As String)
        Dim objDataSet As New DataSet
        Try
            Dim sqlInParams(0) As SqlParameter
            sqlInParams(0) = New SqlParameter("@locations", locations)
            objDataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_salesmen_stocks", sqlInParams)
            salesmenStocks = objDataSet
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Function salesmenStocks2008(ByVal locations As String)
        Dim objDataSet As New DataSet
        Try
            Dim sqlInParams(0) As SqlParameter
            sqlInParams(0) = New SqlParameter("@locations", locations)
            objDataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_salesmen_stocks", sqlInParams)
            salesmenStocks2008 = objDataSet
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Stores the category and brand values in the class's fields; the report methods in this file
    ''' take their filters as arguments and read neither field.
    ''' </summary>
    Public Sub New(ByVal categories As String, ByVal brands As String)
        categorySecurity = categories
        Me.brands = brands
    End Sub

    ''' <summary>
    ''' Sets only the category field; brands is left unassigned by this overload.
    ''' </summary>
    Public Sub New(ByVal category As String)
        categorySecurity = category
    End Sub
End Class
