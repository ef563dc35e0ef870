' Wraps showroom and inventory stored procedures so that each public function returns a DataSet.
' Each function follows the same path. Some first reformat date strings with
' clsCommonFunctions.InvertDateMonth. Each then fills a fixed-size SqlParameter array, gets the
' connection string by using the session's DBConnection value as an appSettings key, and runs the
' procedure through SqlHelper.ExecuteDataset. Seven functions first match cat_code against the
' categories allowed for the user type and throw UnauthorizedAccessException if it does not match.
' None of the functions reads or writes class fields, so results depend only on the arguments, the
' current session and the configuration.
Imports System.Security.Cryptography
Imports Encryption
Imports Security.com.security.arch

Partial Public Class clsShowroomReportHandler

#Region "Showroom Report"

    ''' <summary>
    ''' Returns the spr_shw_sold_brand_loc result for a date range and a location type. The function
    ''' has no As clause, so its declared return type is Object and callers must cast the result
    ''' back to DataSet. This holds for every function in this file.
    ''' </summary>
    Public Function brandSoldLocs(ByVal dateFrom As String, ByVal dateTo As String, ByVal loc_type2 As String)
        Try

            ' Both range ends go through InvertDateMonth before binding, so callers pass dates in
            ' the form that function accepts, not the form the procedure receives. The results are
            ' bound as text, so any conversion to a date value is left to the database side.
            Dim fromDate As String = clsCommonFunctions.InvertDateMonth(dateFrom)
            Dim toDate As String = clsCommonFunctions.InvertDateMonth(dateTo)
            Dim loc_type11 As String = loc_type2

            ' The number in Dim sqlParam(2) is the upper bound, so the array has three slots, 0 to
            ' 2, one for each parameter below. Adding a parameter means raising this bound, and a
            ' slot left unassigned stays Nothing.
            Dim sqlParam(2) As SqlClient.SqlParameter
            sqlParam(0) = New SqlClient.SqlParameter("@fromDate", fromDate)
            sqlParam(1) = New SqlClient.SqlParameter("@toDate", toDate)
            sqlParam(2) = New SqlClient.SqlParameter("@loc_type2", loc_type11)

            Dim ds As DataSet
            ' The DBConnection session entry holds the name of an appSettings key, not the
            ' connection string itself. If that session entry is missing, calling ToString on
            ' Nothing raises NullReferenceException before any database work starts.
            ds = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_sold_brand_loc", sqlParam)

            ' ExecuteDataset returns a DataSet filled from the procedure's result sets, and it is
            ' handed back unchanged with no filtering or reshaping here.
            Return ds
        Catch ex As Exception
            ' Throw ex passes the caught exception on to the caller unchanged in type and message.
            ' Because it throws the variable rather than using a bare Throw, the reported stack
            ' trace starts again at this line.
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Has the same body as brandSoldLocs, down to the procedure name spr_shw_sold_brand_loc, so
    ''' both run the same procedure with identical parameters.
    ''' </summary>
    Public Function brandSoldLocs2008(ByVal dateFrom As String, ByVal dateTo As String, ByVal loc_type2 As String)
        Try

            Dim fromDate As String = clsCommonFunctions.InvertDateMonth(dateFrom)
            Dim toDate As String = clsCommonFunctions.InvertDateMonth(dateTo)
            Dim loc_type11 As String = loc_type2

            Dim sqlParam(2) As SqlClient.SqlParameter
            sqlParam(0) = New SqlClient.SqlParameter("@fromDate", fromDate)
            sqlParam(1) = New SqlClient.SqlParameter("@toDate", toDate)
            sqlParam(2) = New SqlClient.SqlParameter("@loc_type2", loc_type11)

            Dim ds As DataSet
            ds = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_sold_brand_loc", sqlParam)

            Return ds
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Takes the same three parameters as brandSoldLocs, with the same date reformatting, but runs
    ''' spr_shw_sold_brand_loc_ZONE instead.
    ''' </summary>
    Public Function brandSoldLocsZone(ByVal dateFrom As String, ByVal dateTo As String, ByVal loc_type2 As String)
        Try

            Dim fromDate As String = clsCommonFunctions.InvertDateMonth(dateFrom)
            Dim toDate As String = clsCommonFunctions.InvertDateMonth(dateTo)
            Dim loc_type11 As String = loc_type2

            Dim sqlParam(2) As SqlClient.SqlParameter
            sqlParam(0) = New SqlClient.SqlParameter("@fromDate", fromDate)
            sqlParam(1) = New SqlClient.SqlParameter("@toDate", toDate)
            sqlParam(2) = New SqlClient.SqlParameter("@loc_type2", loc_type11)

            Dim ds As DataSet
            ds = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_sold_brand_loc_ZONE", sqlParam)

            Return ds
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Adds the caller's zone number to the zone query and runs spr_shw_sold_brand_loc_ZONE_User.
    ''' </summary>
    Public Function brandSoldLocsZoneUser(ByVal dateFrom As String, ByVal dateTo As String, ByVal loc_type2 As String, ByVal UserZone As Integer)
        Try

            Dim fromDate As String = clsCommonFunctions.InvertDateMonth(dateFrom)
            Dim toDate As String = clsCommonFunctions.InvertDateMonth(dateTo)
            Dim loc_type11 As String = loc_type2

            Dim sqlParam(3) As SqlClient.SqlParameter
            sqlParam(0) = New SqlClient.SqlParameter("@fromDate", fromDate)
            sqlParam(1) = New SqlClient.SqlParameter("@toDate", toDate)
            sqlParam(2) = New SqlClient.SqlParameter("@loc_type2", loc_type11)
            ' UserZone is an Integer, so SqlParameter infers an integer SQL type for it, while the
            ' three strings are bound as Unicode text. The bound of 3 gives the four slots used
            ' here.
            sqlParam(3) = New SqlClient.SqlParameter("@UserZone", UserZone)

            Dim ds As DataSet
            ds = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_sold_brand_loc_ZONE_User", sqlParam)

            Return ds
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Sends the region and brand lists as two single strings, unchanged. Any splitting of those
    ''' lists into separate values happens inside spr_shw_sold_brand_loc_by_region, not in this
    ''' code.
    ''' </summary>
    Public Function brandSoldLocsByRegions(ByVal dateFrom As String, ByVal dateTo As String, ByVal regions As String, ByVal brands As String)
        Try

            Dim fromDate As String = clsCommonFunctions.InvertDateMonth(dateFrom)
            Dim toDate As String = clsCommonFunctions.InvertDateMonth(dateTo)

            Dim regions1 As String = regions
            Dim brands1 As String = brands

            Dim sqlParam(3) As SqlClient.SqlParameter
            sqlParam(0) = New SqlClient.SqlParameter("@fromDate", fromDate)
            sqlParam(1) = New SqlClient.SqlParameter("@toDate", toDate)
            sqlParam(2) = New SqlClient.SqlParameter("@regions", regions1)
            sqlParam(3) = New SqlClient.SqlParameter("@brands", brands1)

            Dim ds As DataSet
            ' The two date parameters keep the same names as in brandSoldLocs, so the date
            ' handling matches across the showroom functions.
            ds = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_sold_brand_loc_by_region", sqlParam)

            Return ds
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Has the same body as brandSoldLocsByRegions and calls the same procedure with the same four
    ''' parameters.
    ''' </summary>
    Public Function brandSoldLocsByRegions2008(ByVal dateFrom As String, ByVal dateTo As String, ByVal regions As String, ByVal brands As String)
        Try

            Dim fromDate As String = clsCommonFunctions.InvertDateMonth(dateFrom)
            Dim toDate As String = clsCommonFunctions.InvertDateMonth(dateTo)

            Dim regions1 As String = regions
            Dim brands1 As String = brands

            Dim sqlParam(3) As SqlClient.SqlParameter
            sqlParam(0) = New SqlClient.SqlParameter("@fromDate", fromDate)
            sqlParam(1) = New SqlClient.SqlParameter("@toDate", toDate)
            sqlParam(2) = New SqlClient.SqlParameter("@regions", regions1)
            sqlParam(3) = New SqlClient.SqlParameter("@brands", brands1)

            Dim ds As DataSet
            ds = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_shw_sold_brand_loc_by_region", sqlParam)

            Return ds
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#Region "Accessories"

    ''' <summary>
    ''' Returns stock quantities from spr_gen_inventory_acer_stk_qty, but only when cat_code appears
    ''' in the category list that clsCategoryMasterHandler gives for userType. Otherwise it throws
    ''' instead of querying.
    ''' </summary>
    Public Function acerStockOnHandDetails(ByVal userCode As String, ByVal userRole As String, ByVal discard As String, ByVal cat_code As String, ByVal user_locs As String, ByVal brand_code As String, ByVal userType As String)
        Dim authMgr As New AuthorizationManager
        ' The refusal is created before the Try and thrown inside it, so the Catch below catches
        ' it and throws it again. Callers therefore receive an UnauthorizedAccessException with
        ' this message when the category check fails.
        Dim notAllowed As Exception = New UnauthorizedAccessException("The category is not allowed for this user type.")
        Try

            Dim catMaster As New clsCategoryMasterHandler
            ' The category list from getCategoryConstraintsCond has each single quote doubled and
            ' is then wrapped in one pair of quotes. For example, 'X1','X2' becomes '''X1'',''X2'''.
            Dim allowedCat As String = "'" & catMaster.getCategoryConstraintsCond(userType).Replace("'", "''") & "'"

            ' The check splits the quoted string at its quotes and commas, so only a cat_code equal
            ' to one whole entry passes. With the example above, X1 and X2 pass, while an empty,
            ' partial or Nothing code is refused before any query runs.
            If (isCategoryAllowed(allowedCat, cat_code)) Then
                ' This branch runs only after the category check passes. The other three values go
                ' to the procedure as given, so location and brand filtering depends on user_locs
                ' and brand_code, not on userType.
                Dim sqlParam(3) As SqlClient.SqlParameter
                sqlParam(0) = New SqlClient.SqlParameter("@discard", discard)
                sqlParam(1) = New SqlClient.SqlParameter("@cat_code", cat_code)
                sqlParam(2) = New SqlClient.SqlParameter("@userLocation", user_locs)
                sqlParam(3) = New SqlClient.SqlParameter("@brand_code", brand_code)

                Dim ds As DataSet
                ds = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_gen_inventory_acer_stk_qty", sqlParam)
                Return ds
            Else
                ' Reached when the check returns False, before any database call, so no connection
                ' is opened for a refused category.
                Throw notAllowed
            End If
        Catch ex As Exception
            ' Both the refusal above and any database or configuration error leave the function
            ' through this rethrow.
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Uses the same category check and the same four parameters as acerStockOnHandDetails, but
    ''' runs spr_gen_inventory_acer_stk_qty_ready.
    ''' </summary>
    Public Function acerStockOnHandDetailsReady(ByVal userCode As String, ByVal userRole As String, ByVal discard As String, ByVal cat_code As String, ByVal user_locs As String, ByVal brand_code As String, ByVal userType As String)
        Dim authMgr As New AuthorizationManager
        Dim notAllowed As Exception = New UnauthorizedAccessException("The category is not allowed for this user type.")
        Try

            Dim catMaster As New clsCategoryMasterHandler
            ' The allowed list is requested from clsCategoryMasterHandler on every call and not
            ' kept in this class, so each call checks against whatever getCategoryConstraintsCond
            ' returns at that moment.
            Dim allowedCat As String = "'" & catMaster.getCategoryConstraintsCond(userType).Replace("'", "''") & "'"

            If (isCategoryAllowed(allowedCat, cat_code)) Then
                Dim sqlParam(3) As SqlClient.SqlParameter
                sqlParam(0) = New SqlClient.SqlParameter("@discard", discard)
                sqlParam(1) = New SqlClient.SqlParameter("@cat_code", cat_code)
                sqlParam(2) = New SqlClient.SqlParameter("@userLocation", user_locs)
                sqlParam(3) = New SqlClient.SqlParameter("@brand_code", brand_code)

                Dim ds As DataSet
                ds = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_gen_inventory_acer_stk_qty_ready", sqlParam)
                Return ds
            Else
                Throw notAllowed
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Has the same body as acerStockOnHandDetails, including the check and the procedure
    ''' spr_gen_inventory_acer_stk_qty.
    ''' </summary>
    Public Function acerStockOnHandDetails2008(ByVal userCode As String, ByVal userRole As String, ByVal discard As String, ByVal cat_code As String, ByVal user_locs As String, ByVal brand_code As String, ByVal userType As String)
        Dim authMgr As New AuthorizationManager
        Dim notAllowed As Exception = New UnauthorizedAccessException("The category is not allowed for this user type.")
        Try

            Dim catMaster As New clsCategoryMasterHandler
            Dim allowedCat As String = "'" & catMaster.getCategoryConstraintsCond(userType).Replace("'", "''") & "'"

            If (isCategoryAllowed(allowedCat, cat_code)) Then
                Dim sqlParam(3) As SqlClient.SqlParameter
                sqlParam(0) = New SqlClient.SqlParameter("@discard", discard)
                sqlParam(1) = New SqlClient.SqlParameter("@cat_code", cat_code)
                sqlParam(2) = New SqlClient.SqlParameter("@userLocation", user_locs)
                sqlParam(3) = New SqlClient.SqlParameter("@brand_code", brand_code)

                Dim ds As DataSet
                ds = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_gen_inventory_acer_stk_qty", sqlParam)
                Return ds
            Else
                Throw notAllowed
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#Region "Pivot Report"

    ''' <summary>
    ''' Applies the same category check, then returns component stock quantities from
    ''' spr_gen_inventory_components_stk_qty. It uses the same four parameters as the accessories
    ''' functions.
    ''' </summary>
    Public Function PivotReportDetails(ByVal userCode As String, ByVal userRole As String, ByVal discard As String, ByVal cat_code As String, ByVal user_locs As String, ByVal brand_code As String, ByVal userType As String)

        Dim authMgr As New AuthorizationManager
        Dim notAllowed As Exception = New UnauthorizedAccessException("The category is not allowed for this user type.")
        Try
            Dim catMaster As New clsCategoryMasterHandler
            Dim allowedCat As String = "'" & catMaster.getCategoryConstraintsCond(userType).Replace("'", "''") & "'"

            If (isCategoryAllowed(allowedCat, cat_code)) Then
                Dim sqlParam(3) As SqlClient.SqlParameter
                sqlParam(0) = New SqlClient.SqlParameter("@discard", discard)
                sqlParam(1) = New SqlClient.SqlParameter("@cat_code", cat_code)
                sqlParam(2) = New SqlClient.SqlParameter("@userLocation", user_locs)
                sqlParam(3) = New SqlClient.SqlParameter("@brand_code", brand_code)

                Dim ds As DataSet
                ds = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_gen_inventory_components_stk_qty", sqlParam)
                Return ds
            Else
                Throw notAllowed
            End If
        Catch ex As Exception
            Dim str As String = ex.Message
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Uses the same check, procedure and parameters as PivotReportDetails.
    ''' </summary>
    Public Function PivotReportDetails2008(ByVal userCode As String, ByVal userRole As String, ByVal discard As String, ByVal cat_code As String, ByVal user_locs As String, ByVal brand_code As String, ByVal userType As String)

        Dim authMgr As New AuthorizationManager
        Dim notAllowed As Exception = New UnauthorizedAccessException("The category is not allowed for this user type.")
        Try
            Dim catMaster As New clsCategoryMasterHandler
            Dim allowedCat As String = "'" & catMaster.getCategoryConstraintsCond(userType).Replace("'", "''") & "'"

            If (isCategoryAllowed(allowedCat, cat_code)) Then
                Dim sqlParam(3) As SqlClient.SqlParameter
                sqlParam(0) = New SqlClient.SqlParameter("@discard", discard)
                sqlParam(1) = New SqlClient.SqlParameter("@cat_code", cat_code)
                sqlParam(2) = New SqlClient.SqlParameter("@userLocation", user_locs)
                sqlParam(3) = New SqlClient.SqlParameter("@brand_code", brand_code)

                Dim ds As DataSet
                ds = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_gen_inventory_components_stk_qty", sqlParam)
                Return ds
            Else
                Throw notAllowed
            End If
        Catch ex As Exception
            Dim str As String = ex.Message
            Throw ex
        End Try

    End Function

#End Region

#Region "Accessories (Provicne wise Reporting)"

    ''' <summary>
    ''' A category-checked variant that runs spr_gen_inventory_acer_stk_qty2 with the same four
    ''' parameters as acerStockOnHandDetails.
    ''' </summary>
    Public Function acerStockOnHandDetailsByProvince(ByVal userCode As String, ByVal userRole As String, ByVal discard As String, ByVal cat_code As String, ByVal user_locs As String, ByVal brand_code As String, ByVal userType As String)

        Dim authMgr As New AuthorizationManager
        Dim notAllowed As Exception = New UnauthorizedAccessException("The category is not allowed for this user type.")
        Try
            Dim catMaster As New clsCategoryMasterHandler
            Dim allowedCat As String = "'" & catMaster.getCategoryConstraintsCond(userType).Replace("'", "''") & "'"

            If (isCategoryAllowed(allowedCat, cat_code)) Then
                Dim sqlParam(3) As SqlClient.SqlParameter
                sqlParam(0) = New SqlClient.SqlParameter("@discard", discard)
                sqlParam(1) = New SqlClient.SqlParameter("@cat_code", cat_code)
                sqlParam(2) = New SqlClient.SqlParameter("@userLocation", user_locs)
                sqlParam(3) = New SqlClient.SqlParameter("@brand_code", brand_code)

                Dim ds As DataSet
                ds = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_gen_inventory_acer_stk_qty2", sqlParam)
                Return ds
            Else
                Throw notAllowed
            End If
        Catch ex As Exception
            Throw ex
        End Try


    End Function

    ''' <summary>
    ''' Has the same body as acerStockOnHandDetailsByProvince, including the check and the procedure
    ''' spr_gen_inventory_acer_stk_qty2.
    ''' </summary>
    Public Function acerStockOnHandDetailsByProvince2008(ByVal userCode As String, ByVal userRole As String, ByVal discard As String, ByVal cat_code As String, ByVal user_locs As String, ByVal brand_code As String, ByVal userType As String)

        Dim authMgr As New AuthorizationManager
        Dim notAllowed As Exception = New UnauthorizedAccessException("The category is not allowed for this user type.")
        Try
            Dim catMaster As New clsCategoryMasterHandler
            Dim allowedCat As String = "'" & catMaster.getCategoryConstraintsCond(userType).Replace("'", "''") & "'"

            If (isCategoryAllowed(allowedCat, cat_code)) Then
                Dim sqlParam(3) As SqlClient.SqlParameter
                sqlParam(0) = New SqlClient.SqlParameter("@discard", discard)
                sqlParam(1) = New SqlClient.SqlParameter("@cat_code", cat_code)
                sqlParam(2) = New SqlClient.SqlParameter("@userLocation", user_locs)
                sqlParam(3) = New SqlClient.SqlParameter("@brand_code", brand_code)

                Dim ds As DataSet
                ds = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_gen_inventory_acer_stk_qty2", sqlParam)
                Return ds
            Else
                Throw notAllowed
            End If
        Catch ex As Exception
            Throw ex
        End Try


    End Function

#End Region

#Region "Acc All Locs"

    ''' <summary>
    ''' Runs spr_gen_inventory_acer_stk with only a category and a brand. No category check is made
    ''' here, so any cat_code passed in reaches the procedure.
    ''' </summary>
    Public Function acerStockOnHandStocks(ByVal cat_code As String, ByVal brand_code As String)
        Try

            ' Upper bound 1 gives two slots, one for each argument.
            Dim sqlParam(1) As SqlClient.SqlParameter
            sqlParam(0) = New SqlClient.SqlParameter("@cat_code", cat_code)
            sqlParam(1) = New SqlClient.SqlParameter("@brand_code", brand_code)


            Dim ds As DataSet
            ds = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_gen_inventory_acer_stk", sqlParam)

            Return ds
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Has the same body as acerStockOnHandStocks and calls spr_gen_inventory_acer_stk with the
    ''' same two parameters.
    ''' </summary>
    Public Function acerStockOnHandStocks2008(ByVal cat_code As String, ByVal brand_code As String)
        Try

            Dim sqlParam(1) As SqlClient.SqlParameter
            sqlParam(0) = New SqlClient.SqlParameter("@cat_code", cat_code)
            sqlParam(1) = New SqlClient.SqlParameter("@brand_code", brand_code)


            Dim ds As DataSet
            ds = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_gen_inventory_acer_stk", sqlParam)

            Return ds
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#Region "Pivot STKs only"

    ''' <summary>
    ''' Runs spr_gen_inventory_component_stk for a category and a brand. This name uses the singular
    ''' component, unlike spr_gen_inventory_components_stk_qty in PivotReportDetails, so the two are
    ''' separate procedures.
    ''' </summary>
    Public Function pivotReportStk(ByVal cat_code As String, ByVal brand_code As String)
        Try

            Dim ds As DataSet
            Dim sqlParam(1) As SqlClient.SqlParameter
            sqlParam(0) = New SqlClient.SqlParameter("@cat_code", cat_code)
            sqlParam(1) = New SqlClient.SqlParameter("@brand_code", brand_code)

            ds = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_gen_inventory_component_stk", sqlParam)


            Return ds
        Catch ex As Exception
            Dim str As String = ex.Message
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Has the same body as pivotReportStk, including the singular procedure name.
    ''' </summary>
    Public Function pivotReportStk2008(ByVal cat_code As String, ByVal brand_code As String)
        Try

            Dim ds As DataSet
            Dim sqlParam(1) As SqlClient.SqlParameter
            sqlParam(0) = New SqlClient.SqlParameter("@cat_code", cat_code)
            sqlParam(1) = New SqlClient.SqlParameter("@brand_code", brand_code)

            ds = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_gen_inventory_component_stk", sqlParam)


            Return ds
        Catch ex As Exception
            Dim str As String = ex.Message
            Throw ex
        End Try
    End Function

#End Region

#Region "Acc Locs Only"

    ''' <summary>
    ''' Runs spr_gen_inventory_acer_loc with discard, category, location list and brand. No category
    ''' check is made on the way.
    ''' </summary>
    Public Function acerStockOnHandLocs(ByVal discard As String, ByVal cat_code As String, ByVal user_locs As String, ByVal brand_code As String)
        Try


            Dim sqlParam(3) As SqlClient.SqlParameter
            sqlParam(0) = New SqlClient.SqlParameter("@discard", discard)
            sqlParam(1) = New SqlClient.SqlParameter("@cat_code", cat_code)
            sqlParam(2) = New SqlClient.SqlParameter("@userLocation", user_locs)
            sqlParam(3) = New SqlClient.SqlParameter("@brand_code", brand_code)

            Dim ds As DataSet
            ds = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_gen_inventory_acer_loc", sqlParam)
            Return ds
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Takes the same four parameters as acerStockOnHandLocs but runs
    ''' spr_gen_inventory_acer_loc_new, so only the procedure separates the two.
    ''' </summary>
    Public Function acerStockOnHandLocsNew(ByVal discard As String, ByVal cat_code As String, ByVal user_locs As String, ByVal brand_code As String)
        Try


            Dim sqlParam(3) As SqlClient.SqlParameter
            sqlParam(0) = New SqlClient.SqlParameter("@discard", discard)
            sqlParam(1) = New SqlClient.SqlParameter("@cat_code", cat_code)
            sqlParam(2) = New SqlClient.SqlParameter("@userLocation", user_locs)
            sqlParam(3) = New SqlClient.SqlParameter("@brand_code", brand_code)

            Dim ds As DataSet
            ds = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_gen_inventory_acer_loc_new", sqlParam)
            Return ds
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Has the same body as acerStockOnHandLocs and calls spr_gen_inventory_acer_loc.
    ''' </summary>
    Public Function acerStockOnHandLocs2008(ByVal discard As String, ByVal cat_code As String, ByVal user_locs As String, ByVal brand_code As String)
        Try


            Dim sqlParam(3) As SqlClient.SqlParameter
            sqlParam(0) = New SqlClient.SqlParameter("@discard", discard)
            sqlParam(1) = New SqlClient.SqlParameter("@cat_code", cat_code)
            sqlParam(2) = New SqlClient.SqlParameter("@userLocation", user_locs)
            sqlParam(3) = New SqlClient.SqlParameter("@brand_code", brand_code)

            Dim ds As DataSet
            ds = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_gen_inventory_acer_loc", sqlParam)
            Return ds
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#Region "Pivot LOCs only"

    ''' <summary>
    ''' Runs spr_gen_inventory_components_loc, with the plural components unlike pivotReportStk,
    ''' using the four location-filter parameters and no category check.
    ''' </summary>
    Public Function pivotReportLocs(ByVal discard As String, ByVal cat_code As String, ByVal user_locs As String, ByVal brand_code As String)
        Try


            Dim ds As DataSet
            Dim sqlParam(3) As SqlClient.SqlParameter
            sqlParam(0) = New SqlClient.SqlParameter("@discard", discard)
            sqlParam(1) = New SqlClient.SqlParameter("@cat_code", cat_code)
            sqlParam(2) = New SqlClient.SqlParameter("@userLocation", user_locs)
            sqlParam(3) = New SqlClient.SqlParameter("@brand_code", brand_code)


            ds = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_gen_inventory_components_loc", sqlParam)
            Return ds
        Catch ex As Exception
            Dim str As String = ex.Message
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Has the same body as pivotReportLocs and calls the same procedure.
    ''' </summary>
    Public Function pivotReportLocs2008(ByVal discard As String, ByVal cat_code As String, ByVal user_locs As String, ByVal brand_code As String)
        Try


            Dim ds As DataSet
            Dim sqlParam(3) As SqlClient.SqlParameter
            sqlParam(0) = New SqlClient.SqlParameter("@discard", discard)
            sqlParam(1) = New SqlClient.SqlParameter("@cat_code", cat_code)
            sqlParam(2) = New SqlClient.SqlParameter("@userLocation", user_locs)
            sqlParam(3) = New SqlClient.SqlParameter("@brand_code", brand_code)


            ds = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_gen_inventory_components_loc", sqlParam)
            Return ds
        Catch ex As Exception
            Dim str As String = ex.Message
            Throw ex
        End Try
    End Function

#End Region

#Region "Acc Provinces Only"

    ''' <summary>
    ''' Runs spr_gen_inventory_acer_loc2 with the four location-filter parameters and no category
    ''' check.
    ''' </summary>
    Public Function acerStockOnHandProvinces(ByVal discard As String, ByVal cat_code As String, ByVal user_locs As String, ByVal brand_code As String)
        Try

            Dim sqlParam(3) As SqlClient.SqlParameter
            sqlParam(0) = New SqlClient.SqlParameter("@discard", discard)
            sqlParam(1) = New SqlClient.SqlParameter("@cat_code", cat_code)
            sqlParam(2) = New SqlClient.SqlParameter("@userLocation", user_locs)
            sqlParam(3) = New SqlClient.SqlParameter("@brand_code", brand_code)

            Dim ds As DataSet
            ds = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_gen_inventory_acer_loc2", sqlParam)
            Return ds
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Has the same body as acerStockOnHandProvinces and calls spr_gen_inventory_acer_loc2.
    ''' </summary>
    Public Function acerStockOnHandProvinces2008(ByVal discard As String, ByVal cat_code As String, ByVal user_locs As String, ByVal brand_code As String)
        Try

            Dim sqlParam(3) As SqlClient.SqlParameter
            sqlParam(0) = New SqlClient.SqlParameter("@discard", discard)
            sqlParam(1) = New SqlClient.SqlParameter("@cat_code", cat_code)
            sqlParam(2) = New SqlClient.SqlParameter("@userLocation", user_locs)
            sqlParam(3) = New SqlClient.SqlParameter("@brand_code", brand_code)

            Dim ds As DataSet
            ds = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_gen_inventory_acer_loc2", sqlParam)
            Return ds
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#Region "ACC Stock On Hand All Dates"

    ''' <summary>
    ''' Returns quantities for one category over a date range from spr_gen_inventory_acc_stk_qty.
    ''' </summary>
    Public Function accStockOnHandDetails(ByVal cat_code As String, ByVal from_date As String, ByVal to_date As String)
        Try


            Dim sqlParam(2) As SqlClient.SqlParameter
            sqlParam(0) = New SqlClient.SqlParameter("@cat_code", cat_code)
            ' Unlike the showroom functions, from_date and to_date are bound exactly as received,
            ' without InvertDateMonth, so callers must already supply them in the form the
            ' procedure reads. ADO.NET matches stored-procedure parameters by name, so putting
            ' cat_code first in the array does not affect which value each parameter receives.
            sqlParam(1) = New SqlClient.SqlParameter("@fromDate", from_date)
            sqlParam(2) = New SqlClient.SqlParameter("@toDate", to_date)

            Dim ds As DataSet
            ds = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_gen_inventory_acc_stk_qty", sqlParam)
            Return ds
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Has the same body as accStockOnHandDetails, including the unconverted dates and the
    ''' procedure spr_gen_inventory_acc_stk_qty.
    ''' </summary>
    Public Function accStockOnHandDetails2008(ByVal cat_code As String, ByVal from_date As String, ByVal to_date As String)
        Try


            Dim sqlParam(2) As SqlClient.SqlParameter
            sqlParam(0) = New SqlClient.SqlParameter("@cat_code", cat_code)
            sqlParam(1) = New SqlClient.SqlParameter("@fromDate", from_date)
            sqlParam(2) = New SqlClient.SqlParameter("@toDate", to_date)

            Dim ds As DataSet
            ds = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_gen_inventory_acc_stk_qty", sqlParam)
            Return ds
        Catch ex As Exception
            Throw ex
        End Try
    End Function

#End Region

#Region "ACC Stock On Hand Date Wise"

    ''' <summary>
    ''' Returns stock for a single date from spr_gen_inventory_acc_stk_dated.
    ''' </summary>
    Public Function accStockOnHandStocksDated(ByVal strDate As String)
        Try


            ' This single date does go through InvertDateMonth, as in the showroom functions and
            ' unlike the two accStockOnHandDetails functions, so callers pass it in the same form
            ' as brandSoldLocs dates.
            Dim date1 As String = clsCommonFunctions.InvertDateMonth(strDate)

            ' Dim sqlParam(0) declares a one-element array, not an empty one, because the number
            ' is the upper bound and the array index starts at 0.
            Dim sqlParam(0) As SqlClient.SqlParameter
            sqlParam(0) = New SqlClient.SqlParameter("@date", date1)

            Dim ds As DataSet
            ds = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_gen_inventory_acc_stk_dated", sqlParam)

            Return ds
        Catch ex As Exception
            Throw ex
        End Try
    End Function


#End Region

End Class
