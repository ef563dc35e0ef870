' Wraps a set of showroom sales and stock stored procedures. Each method turns its arguments into
' SqlParameter objects, runs one procedure through SqlHelper.ExecuteDataset and returns the
' DataSet it yields. Every method finds its connection string in two steps: the session value
' under DBConnection names an AppSettings key, and that key's value is the connection string, so
' the session must hold that entry before any call. Only the four acerSalesDetails methods check
' the requested category against the list permitted for the user type, and they throw
' UnauthorizedAccessException when it is refused. Caught exceptions are rethrown with their type
' unchanged.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Configuration
Imports System.Web
Imports Security.com.security.arch
Partial Public Class clsShowroomReportHandler


    ''' <summary>
    ''' Runs spr_shw_saving_bySales_rep for one branch over a date range. No return type is
    ''' declared, so the DataSet comes back typed as Object and callers must cast it.
    ''' </summary>
    Function savingSalesReport(ByVal dateFrom As String, ByVal dateTo As String, ByVal branch_code As String)
        Try
            ' Dim p(2) sets an upper bound of 2, which gives three slots (indexes 0, 1 and 2);
            ' adding a fourth parameter means raising the bound, or assigning p(3) throws
            ' IndexOutOfRangeException.
            Dim p(2) As SqlParameter
            ' Both dates are strings passed through clsCommonFunctions.InvertDateMonth, and
            ' whatever that returns is bound as the value; every dated method here applies the
            ' same call, so all of them expect dates in the same input form. The names @dateFrom
            ' and @dateTo differ from the @fromDate and @toDate used elsewhere in this class, and
            ' each must match its own procedure's declaration or SQL Server rejects the call.
            p(0) = New SqlParameter("@dateFrom", clsCommonFunctions.InvertDateMonth(dateFrom))
            p(1) = New SqlParameter("@dateTo", clsCommonFunctions.InvertDateMonth(dateTo))
            p(2) = New SqlParameter("@branch_code", branch_code)
            ' The session entry DBConnection is not itself the connection string: its text is a
            ' key into AppSettings, and the value found there is what SqlHelper connects with. If
            ' the session lacks that entry, ToString on Nothing throws NullReferenceException,
            ' which the Catch passes on.
            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_saving_bySales_rep", p)
            Return ds
        Catch ex As Exception
            ' Rethrows whatever was caught, so callers see the same exception type that the
            ' conversion, lookup or database call raised.
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' Returns figures from spr_shw_sold_acer_stk_qty for one category and brand over a date range,
    ''' but only after cat_code passes the permitted-category check for userType. No return type is
    ''' declared, so the result is an Object holding the DataSet.
    ''' </summary>
    Function acerSalesDetails(ByVal userCode As String, ByVal userRole As String, ByVal dateFrom As String, ByVal dateTo As String, ByVal cat_code As String, ByVal brand_code As String, ByVal userType As String)
        Dim objAuth As New AuthorizationManager
        Try
            Dim l_CategoryMasterHandler As New clsCategoryMasterHandler
            Dim l_constraintCategories As String
            ' Doubles every single quote in the text from getCategoryConstraintsCond and wraps the
            ' whole in single quotes. For example, a returned value of A'B becomes 'A''B', and
            ' that wrapped string is what isCategoryAllowed receives.
            l_constraintCategories = "'" & l_CategoryMasterHandler.getCategoryConstraintsCond(userType).Replace("'", "''") & "'"

            ' Access depends on cat_code equalling one whole item of the quoted list string, split
            ' on quotes and commas, each item trimmed. Any change to the text format
            ' returned by getCategoryConstraintsCond changes which codes get through.
            If isCategoryAllowed(l_constraintCategories, cat_code) Then
                ' Four slots (upper bound 3) for the two dates, the category and the brand.
                ' SqlClient binds stored procedure parameters by name, so the array order only has
                ' to fit the bounds, not the procedure's declaration order.
                Dim p(3) As SqlParameter
                p(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
                p(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))
                p(2) = New SqlParameter("@cat_code", cat_code)
                p(3) = New SqlParameter("@brand_code", brand_code)
                ' Reached only when the category check passed; it uses the same
                ' session-to-AppSettings connection lookup as every other method here.
                Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_sold_acer_stk_qty", p)
                Return ds

            Else
                ' A refused category ends here. The surrounding Catch receives this exception and
                ' rethrows it, so callers can catch UnauthorizedAccessException to tell a refusal
                ' apart from a database error.
                Dim l_Exception As New UnauthorizedAccessException("Access to the requested category is not allowed.")
                Throw l_Exception
            End If
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Same check, procedure and parameters as acerSalesDetails, so for the same inputs and session
    ''' the two return the same result; a change to one has to be made in the other if they are to
    ''' stay in step.
    ''' </summary>
    Function acerSalesDetails2008(ByVal userCode As String, ByVal userRole As String, ByVal dateFrom As String, ByVal dateTo As String, ByVal cat_code As String, ByVal brand_code As String, ByVal userType As String)
        Dim objAuth As New AuthorizationManager

        Try

            Dim l_CategoryMasterHandler As New clsCategoryMasterHandler
            Dim l_constraintCategories As String
            ' The permitted list is fetched again on every call, and nothing is cached in this
            ' class, so each request sees whatever getCategoryConstraintsCond returns at that
            ' moment.
            l_constraintCategories = "'" & l_CategoryMasterHandler.getCategoryConstraintsCond(userType).Replace("'", "''") & "'"

            If isCategoryAllowed(l_constraintCategories, cat_code) Then

                Dim p(3) As SqlParameter
                p(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
                p(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))
                p(2) = New SqlParameter("@cat_code", cat_code)
                p(3) = New SqlParameter("@brand_code", brand_code)
                Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_sold_acer_stk_qty", p)
                Return ds

            Else
                Dim l_Exception As New UnauthorizedAccessException("Access to the requested category is not allowed.")
                Throw l_Exception
            End If
        Catch ex As Exception
            Throw ex
        End Try


    End Function
    Function acerSalesDetailsByRegion(ByVal userCode As String, ByVal userRole As String, ByVal dateFrom As String, ByVal dateTo As String, ByVal cat_code As String, ByVal brand_code As String, ByVal province_codes As String, ByVal userType As String)
        Dim objAuth As New AuthorizationManager
        Try

            Dim l_CategoryMasterHandler As New clsCategoryMasterHandler
            Dim l_constraintCategories As String
            l_constraintCategories = "'" & l_CategoryMasterHandler.getCategoryConstraintsCond(userType).Replace("'", "''") & "'"

            If isCategoryAllowed(l_constraintCategories, cat_code) Then
                ' Five slots (upper bound 4), with the province codes in the last one.
                Dim p(4) As SqlParameter
                p(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
                p(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))
                p(2) = New SqlParameter("@cat_code", cat_code)
                p(3) = New SqlParameter("@brand_code", brand_code)
                p(4) = New SqlParameter("@province_codes", province_codes)
                Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_sold_acer_stk_qty_by_region", p)
                Return ds

            Else
                Dim l_Exception As New UnauthorizedAccessException("Access to the requested category is not allowed.")
                Throw l_Exception
            End If

        Catch ex As Exception
            Throw ex
        End Try


    End Function

    ''' <summary>
    ''' Matches acerSalesDetailsByRegion in its check, procedure and parameters.
    ''' </summary>
    Function acerSalesDetailsByRegion2008(ByVal userCode As String, ByVal userRole As String, ByVal dateFrom As String, ByVal dateTo As String, ByVal cat_code As String, ByVal brand_code As String, ByVal province_codes As String, ByVal userType As String)
        Dim objAuth As New AuthorizationManager
        Try

            Dim l_CategoryMasterHandler As New clsCategoryMasterHandler
            Dim l_constraintCategories As String
            l_constraintCategories = "'" & l_CategoryMasterHandler.getCategoryConstraintsCond(userType).Replace("'", "''") & "'"

            ' The check covers only cat_code; brand_code and province_codes reach the procedure
            ' without any test in this method.
            If isCategoryAllowed(l_constraintCategories, cat_code) Then
                Dim p(4) As SqlParameter
                p(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
                p(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))
                p(2) = New SqlParameter("@cat_code", cat_code)
                p(3) = New SqlParameter("@brand_code", brand_code)
                p(4) = New SqlParameter("@province_codes", province_codes)
                Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_sold_acer_stk_qty_by_region", p)
                Return ds

            Else
                Dim l_Exception As New UnauthorizedAccessException("Access to the requested category is not allowed.")
                Throw l_Exception
            End If

        Catch ex As Exception
            Throw ex
        End Try


    End Function
    ''' <summary>
    ''' Returns brand sold quantities from spr_shw_sold_brand_stk_qty for a date range and a
    ''' loc_type2 value. It is declared As DataSet, so unlike the untyped methods its callers get a
    ''' typed result without casting.
    ''' </summary>
    Function brandSalesDetails(ByVal userCode As String, ByVal userRole As String, ByVal dateFrom As String, ByVal dateTo As String, ByVal loc_type2 As String, ByVal userType As String) As DataSet
        Dim objAuth As New AuthorizationManager
        Try
            Dim l_CategoryMasterHandler As New clsCategoryMasterHandler
            Dim l_constraintCategories As String
            l_constraintCategories = "'" & l_CategoryMasterHandler.getCategoryConstraintsCond(userType).Replace("'", "''") & "'"

            ' Three slots (upper bound 2) for the two dates and loc_type2; no category or user
            ' value is sent from this method.
            Dim p(2) As SqlParameter
            p(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            p(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))
            p(2) = New SqlParameter("@loc_type2", loc_type2)
            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_sold_brand_stk_qty", p)
            Return ds
        Catch ex As Exception
            Throw ex
        End Try


    End Function

    Function brandSalesDetails2008(ByVal userCode As String, ByVal userRole As String, ByVal dateFrom As String, ByVal dateTo As String, ByVal loc_type2 As String, ByVal userType As String) As DataSet
        Dim objAuth As New AuthorizationManager
        Try

            Dim l_CategoryMasterHandler As New clsCategoryMasterHandler
            Dim l_constraintCategories As String
            l_constraintCategories = "'" & l_CategoryMasterHandler.getCategoryConstraintsCond(userType).Replace("'", "''") & "'"

            Dim p(3) As SqlParameter
            p(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            p(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))
            p(2) = New SqlParameter("@loc_type2", loc_type2)
            p(3) = New SqlParameter("@user_code", userCode)
            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_sold_brand_stk_qty", p)
            Return ds
        Catch ex As Exception
            Throw ex
        End Try


    End Function

    Function brandSalesDetails2008Value(ByVal userCode As String, ByVal userRole As String, ByVal dateFrom As String, ByVal dateTo As String, ByVal loc_type2 As String, ByVal isValue As String, ByVal userType As String) As DataSet
        Dim objAuth As New AuthorizationManager
        Try

            Dim l_CategoryMasterHandler As New clsCategoryMasterHandler
            Dim l_constraintCategories As String
            l_constraintCategories = "'" & l_CategoryMasterHandler.getCategoryConstraintsCond(userType).Replace("'", "''") & "'"

            Dim p(4) As SqlParameter
            p(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            p(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))
            p(2) = New SqlParameter("@loc_type2", loc_type2)
            p(3) = New SqlParameter("@user_code", userCode)
            ' Because isValue is a String, SqlParameter infers a text type for it. If the
            ' procedure declares @IsValue as a numeric or bit type, SQL Server converts the text,
            ' and a value it cannot convert makes the whole call fail.
            p(4) = New SqlParameter("@IsValue", isValue)
            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_sold_brand_stk_qty_Value", p)
            Return ds
        Catch ex As Exception
            Throw ex
        End Try


    End Function
    ''' <summary>
    ''' Takes the same arguments as brandSalesDetails2008Value and binds them the same way, but
    ''' sends them to spr_shw_sold_brand_stk_qty_value_ByDay.
    ''' </summary>
    Function brandSalesDetails2008ValueByDay(ByVal userCode As String, ByVal userRole As String, ByVal dateFrom As String, ByVal dateTo As String, ByVal loc_type2 As String, ByVal isValue As String, ByVal userType As String) As DataSet
        Dim objAuth As New AuthorizationManager

        Try

            Dim l_CategoryMasterHandler As New clsCategoryMasterHandler
            Dim l_constraintCategories As String
            l_constraintCategories = "'" & l_CategoryMasterHandler.getCategoryConstraintsCond(userType).Replace("'", "''") & "'"

            Dim p(4) As SqlParameter
            p(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            p(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))
            p(2) = New SqlParameter("@loc_type2", loc_type2)
            p(3) = New SqlParameter("@user_code", userCode)
            p(4) = New SqlParameter("@IsValue", isValue)
            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_sold_brand_stk_qty_value_ByDay", p)
            Return ds
        Catch ex As Exception
            Throw ex
        End Try


    End Function

    ''' <summary>
    ''' Sends only the two dates to spr_shw_sold_brand_GetDAyInYear and returns its DataSet. No
    ''' category or user input is involved, but the connection still comes from the session.
    ''' </summary>
    Function brandSalesDays(ByVal dateFrom As String, ByVal dateTo As String) As DataSet
        Dim objAuth As New AuthorizationManager
        Try

            ' Two slots (upper bound 1), one for each date.
            Dim p(1) As SqlParameter
            p(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            p(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))
            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_sold_brand_GetDAyInYear", p)
            Return ds
        Catch ex As Exception
            Throw ex
        End Try


    End Function

    ''' <summary>
    ''' Sends regions and brands as single strings to spr_shw_sold_brand_stk_qty_by_region. Each is
    ''' bound as one value, so several codes must already be joined in the form the procedure reads,
    ''' and no category check runs before the call.
    ''' </summary>
    Function brandSalesDetailsByRegions(ByVal userCode As String, ByVal userRole As String, ByVal dateFrom As String, ByVal dateTo As String, ByVal regions As String, ByVal brands As String, ByVal userType As String) As DataSet
        Dim objAuth As New AuthorizationManager
        Try
            Dim l_CategoryMasterHandler As New clsCategoryMasterHandler
            Dim l_constraintCategories As String
            l_constraintCategories = "'" & l_CategoryMasterHandler.getCategoryConstraintsCond(userType).Replace("'", "''") & "'"
            Dim p(3) As SqlParameter
            p(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            p(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))
            p(2) = New SqlParameter("@regions", regions)
            p(3) = New SqlParameter("@brands", brands)
            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_sold_brand_stk_qty_by_region", p)
            Return ds
        Catch ex As Exception
            Throw ex
        End Try


    End Function

    ''' <summary>
    ''' Same procedure and same four parameters as brandSalesDetailsByRegions.
    ''' </summary>
    Function brandSalesDetailsByRegions2008(ByVal userCode As String, ByVal userRole As String, ByVal dateFrom As String, ByVal dateTo As String, ByVal regions As String, ByVal brands As String, ByVal userType As String) As DataSet
        Dim objAuth As New AuthorizationManager
        Try
            Dim l_CategoryMasterHandler As New clsCategoryMasterHandler
            Dim l_constraintCategories As String
            l_constraintCategories = "'" & l_CategoryMasterHandler.getCategoryConstraintsCond(userType).Replace("'", "''") & "'"
            Dim p(3) As SqlParameter
            p(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            p(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))
            p(2) = New SqlParameter("@regions", regions)
            p(3) = New SqlParameter("@brands", brands)
            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_sold_brand_stk_qty_by_region", p)
            Return ds
        Catch ex As Exception
            Throw ex
        End Try


    End Function



    ''' <summary>
    ''' Public and without the isCategoryAllowed step, so any cat_code given reaches
    ''' spr_shw_sold_acer_stk together with the dates and brand.
    ''' </summary>
    Public Function acerSoldStocks(ByVal dateFrom As String, ByVal dateTo As String, ByVal cat_code As String, ByVal brand_code As String)
        Try

            Dim p(3) As SqlParameter
            p(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            p(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))
            p(2) = New SqlParameter("@cat_code", cat_code)
            p(3) = New SqlParameter("@brand_code", brand_code)
            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_sold_acer_stk", p)
            Return ds
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Same procedure and arguments as acerSoldStocks.
    ''' </summary>
    Public Function acerSoldStocks2008(ByVal dateFrom As String, ByVal dateTo As String, ByVal cat_code As String, ByVal brand_code As String)
        Try

            Dim p(3) As SqlParameter
            p(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            p(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))
            p(2) = New SqlParameter("@cat_code", cat_code)
            p(3) = New SqlParameter("@brand_code", brand_code)
            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_sold_acer_stk", p)
            Return ds
        Catch ex As Exception
            Throw ex
        End Try

    End Function



    ''' <summary>
    ''' Takes the same four arguments as acerSoldStocks, with no category check, and sends them to
    ''' spr_shw_sold_nokia_stk instead.
    ''' </summary>
    Public Function NokiaSoldStocks(ByVal dateFrom As String, ByVal dateTo As String, ByVal cat_code As String, ByVal brand_code As String)
        Try

            Dim p(3) As SqlParameter
            p(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            p(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))
            p(2) = New SqlParameter("@cat_code", cat_code)
            p(3) = New SqlParameter("@brand_code", brand_code)
            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_sold_nokia_stk", p)
            Return ds
        Catch ex As Exception
            Throw ex
        End Try

    End Function


    ''' <summary>
    ''' Adds province_codes as a fifth parameter and calls spr_shw_sold_acer_stk_by_region; like
    ''' acerSoldStocks, it has no category check.
    ''' </summary>
    Public Function acerSoldStocksByRegion(ByVal dateFrom As String, ByVal dateTo As String, ByVal cat_code As String, ByVal brand_code As String, ByVal province_codes As String)
        Try

            Dim p(4) As SqlParameter
            p(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            p(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))
            p(2) = New SqlParameter("@cat_code", cat_code)
            p(3) = New SqlParameter("@brand_code", brand_code)
            p(4) = New SqlParameter("@province_codes", province_codes)
            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_sold_acer_stk_by_region", p)
            Return ds
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Same procedure and arguments as acerSoldStocksByRegion.
    ''' </summary>
    Public Function acerSoldStocksByRegion2008(ByVal dateFrom As String, ByVal dateTo As String, ByVal cat_code As String, ByVal brand_code As String, ByVal province_codes As String)
        Try

            Dim p(4) As SqlParameter
            p(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            p(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))
            p(2) = New SqlParameter("@cat_code", cat_code)
            p(3) = New SqlParameter("@brand_code", brand_code)
            p(4) = New SqlParameter("@province_codes", province_codes)
            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_sold_acer_stk_by_region", p)
            Return ds
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' order_by is bound as a parameter value, not spliced into SQL text here, so whatever ordering
    ''' it selects depends entirely on how spr_shw_sold_brand_stk reads it.
    ''' </summary>
    Public Function brandSoldStocks(ByVal dateFrom As String, ByVal dateTo As String, ByVal loc_type2 As String, ByVal order_by As String)
        Try

            Dim p(3) As SqlParameter
            p(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            p(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))
            p(2) = New SqlParameter("@loc_type2", loc_type2)
            p(3) = New SqlParameter("@order_by", order_by)
            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_sold_brand_stk", p)
            Return ds
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Same procedure and arguments as brandSoldStocks.
    ''' </summary>
    Public Function brandSoldStocks2008(ByVal dateFrom As String, ByVal dateTo As String, ByVal loc_type2 As String, ByVal order_by As String)
        Try

            Dim p(3) As SqlParameter
            p(0) = New SqlParameter("@fromDate", clsCommonFunctions.InvertDateMonth(dateFrom))
            p(1) = New SqlParameter("@toDate", clsCommonFunctions.InvertDateMonth(dateTo))
            p(2) = New SqlParameter("@loc_type2", loc_type2)
            p(3) = New SqlParameter("@order_by", order_by)
            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_sold_brand_stk", p)
            Return ds
        Catch ex As Exception
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' Uses the ExecuteDataset overload with no parameter array, so the result of
    ''' spr_get_qty_by_model_code depends only on the database reached through the session's
    ''' connection key.
    ''' </summary>
    Public Function spr_get_qty_by_model_code2008()
        Try

            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_get_qty_by_model_code")
            Return ds
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Parameterless call to spr_get_qty_by_model_code_transit, with the same connection lookup and
    ''' rethrow as the other methods.
    ''' </summary>
    Public Function spr_get_qty_by_model_code_transit2008()
        Try

            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_get_qty_by_model_code_transit")
            Return ds
        Catch ex As Exception
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' Parameterless call to spr_get_qty_by_model_code_OnService.
    ''' </summary>
    Public Function spr_get_qty_by_model_code_OnService2008()
        Try

            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_get_qty_by_model_code_OnService")
            Return ds
        Catch ex As Exception
            Throw ex
        End Try

    End Function


    ''' <summary>
    ''' Parameterless call to spr_get_qty_by_model_code_mainStore.
    ''' </summary>
    Public Function spr_get_qty_by_model_code_mainStore2008()
        Try

            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_get_qty_by_model_code_mainStore")
            Return ds
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Calls spr_get_qty_by_brand_mainStore with no parameters; the procedure name lacks the _code
    ''' segment that the method name has.
    ''' </summary>
    Public Function spr_get_qty_by_brand_code_mainStore2008()
        Try

            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_get_qty_by_brand_mainStore")
            Return ds
        Catch ex As Exception
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' Parameterless call to spr_get_qty_by_brand_transit.
    ''' </summary>
    Public Function spr_get_qty_by_brand_code_transit2008()
        Try

            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_get_qty_by_brand_transit")
            Return ds
        Catch ex As Exception
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' Parameterless call to spr_get_qty_by_brand_OnService.
    ''' </summary>
    Public Function spr_get_qty_by_brand_code_OnService2008()
        Try

            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_get_qty_by_brand_OnService")
            Return ds
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Parameterless call to spr_get_qty_by_brand_Locations; like the other untyped methods, it
    ''' returns the DataSet as Object.
    ''' </summary>
    Public Function spr_get_qty_by_brand_code_Locations2008()
        Try

            Dim ds As DataSet = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_get_qty_by_brand_Locations")
            Return ds
        Catch ex As Exception
            Throw ex
        End Try

    End Function

End Class
