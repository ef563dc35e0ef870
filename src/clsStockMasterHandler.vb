Imports System.Data.SqlClient
Imports System.DBNull
Imports System.Text
Imports TA.Utility
Imports Security.com.security.util
Imports Security.com.security.arch
Imports System.Web

''' <summary>
''' Keeps no instance fields, so one instance can serve many calls; each call resolves the
''' connection string again from the current session.
''' </summary>
Public Class clsStockMasterHandler

    ''' <summary>
    ''' Runs spr_get_labour_charge_2 for a model and level and hands back the output parameter
    ''' itself rather than its value, so the caller reads .Value, which may be DBNull if the
    ''' procedure assigns nothing.
    ''' </summary>
    Public Function GetLabourCharge(ByVal model_code As String, ByVal level_perc As String) As SqlParameter

        Try
            Dim cmd As SqlCommand
            Dim conn As SqlConnection
            ' VB array bounds are inclusive, so parms(2) holds three parameters: two inputs and
            ' one output.
            Dim parms(2) As SqlParameter
            parms(0) = New SqlParameter("@model_code", model_code)
            parms(1) = New SqlParameter("@level_perc", level_perc)
            ' The -1 only gives the parameter an inferred Int32 type; once the direction is
            ' Output, the result comes from the procedure and not from this starting value.
            parms(2) = New SqlParameter("@labour", -1)
            parms(2).Direction = ParameterDirection.Output


            ' Session("DBConnection") holds an appSettings key, not a connection string; the key's
            ' configured value is the actual connection string. A missing session value makes
            ' ToString throw before any database work starts.
            conn = New SqlConnection(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString))
            cmd = conn.CreateCommand
            cmd.CommandText = "spr_get_labour_charge_2"
            cmd.CommandType = CommandType.StoredProcedure
            cmd.Parameters.AddRange(parms)
            conn.Open()
            ' The inner Try/Finally disposes the connection even when the procedure raises an
            ' error, so no connection is left open. Output values are already copied into parms(2)
            ' when ExecuteNonQuery returns, so reading them after Dispose is fine.
            Try
                cmd.ExecuteNonQuery()
            Finally
                conn.Dispose()
            End Try



            Return parms(2)

        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Public Function GetSoftwareCharge(ByVal model_code As String) As SqlParameter

        Try
            Dim parms(1) As SqlParameter
            parms(0) = New SqlParameter("@model_code", model_code)

            ' The starting value 1 is overridden as a type hint by the DbType, Precision and Scale
            ' set next. With Decimal(18,3), a charge comes back with up to 15 integer digits and
            ' three decimals, for example 1250.125.
            parms(1) = New SqlParameter("@software", 1)
            parms(1).DbType = DbType.Decimal
            parms(1).Precision = 18
            parms(1).Scale = 3
            parms(1).Direction = ParameterDirection.Output


            SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_ser_software", parms)
            Return parms(1)

        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Runs once per AppDomain, before the first use of the class, and records the class name with
    ''' SecurityInfo for later security or logging calls.
    ''' </summary>
    Shared Sub New()
        SecurityInfo.setClsName("clsStockMasterHandler")
    End Sub
    ''' <summary>
    ''' Inserts one stock row through spr_Insert_tbl_mst_stock, passing eighteen fields of objDClass
    ''' by name. Only the names must match the procedure, not the array order.
    ''' </summary>
    Public Function InsertData(ByVal objDClass As clsStockMaster) As Boolean
        Try

            Dim parms(17) As SqlParameter

            parms(0) = New SqlParameter("@stk_code", objDClass.stk_code)
            parms(1) = New SqlParameter("@stk_desc", objDClass.stk_desc)
            parms(2) = New SqlParameter("@cat_code", objDClass.cat_code)
            parms(3) = New SqlParameter("@model_code", objDClass.model_code)
            parms(4) = New SqlParameter("@sel_price", objDClass.sel_price)
            parms(5) = New SqlParameter("@prmt_code", objDClass.prmt_code)
            parms(6) = New SqlParameter("@gp_price", objDClass.gp_price)
            parms(7) = New SqlParameter("@active", objDClass.active)
            parms(8) = New SqlParameter("@upd_by", objDClass.upd_by)
            parms(9) = New SqlParameter("@upd_dt", objDClass.upd_dt)
            parms(10) = New SqlParameter("@status", objDClass.status_code)
            parms(11) = New SqlParameter("@created_by", objDClass.created_by)
            parms(12) = New SqlParameter("@created_dt", objDClass.created_dt)
            parms(13) = New SqlParameter("@lty_per", objDClass.lty_per)
            parms(14) = New SqlParameter("@sel_price2", objDClass.sel_price2)
            parms(15) = New SqlParameter("@sel_price3", objDClass.sel_price3)
            parms(16) = New SqlParameter("@source", objDClass.source)
            parms(17) = New SqlParameter("@shelf_price", objDClass.shelf_price)

            Dim rowsAffected As Integer
            rowsAffected = SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Insert_tbl_mst_stock", parms)
            ' The Integer row count is narrowed to the Boolean return type: zero becomes False and
            ' any other count, such as 1, becomes True.
            Return rowsAffected

        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Same insert as InsertData, plus the second and third show and wholesale prices and the
    ''' AddToDollar flag, sent to spr_Insert_tbl_mst_stock_new. addToDollar is passed ByRef, but its
    ''' parameter is input-only, so this method never changes the caller's variable.
    ''' </summary>
    Public Function InsertDataNew(ByVal objDClass As clsStockMaster, ByRef addToDollar As Integer) As Boolean
        Try

            Dim parms(22) As SqlParameter

            parms(0) = New SqlParameter("@stk_code", objDClass.stk_code)
            parms(1) = New SqlParameter("@stk_desc", objDClass.stk_desc)
            parms(2) = New SqlParameter("@cat_code", objDClass.cat_code)
            parms(3) = New SqlParameter("@model_code", objDClass.model_code)
            parms(4) = New SqlParameter("@sel_price", objDClass.sel_price)
            parms(5) = New SqlParameter("@prmt_code", objDClass.prmt_code)
            parms(6) = New SqlParameter("@gp_price", objDClass.gp_price)
            parms(7) = New SqlParameter("@active", objDClass.active)
            parms(8) = New SqlParameter("@upd_by", objDClass.upd_by)
            parms(9) = New SqlParameter("@upd_dt", objDClass.upd_dt)
            parms(10) = New SqlParameter("@status", objDClass.status_code)
            parms(11) = New SqlParameter("@created_by", objDClass.created_by)
            parms(12) = New SqlParameter("@created_dt", objDClass.created_dt)
            parms(13) = New SqlParameter("@lty_per", objDClass.lty_per)
            parms(14) = New SqlParameter("@sel_price2", objDClass.sel_price2)
            parms(15) = New SqlParameter("@sel_price3", objDClass.sel_price3)
            parms(16) = New SqlParameter("@source", objDClass.source)
            parms(17) = New SqlParameter("@shelf_price", objDClass.shelf_price)
            parms(18) = New SqlParameter("@shw_price2", objDClass.shw_price2)
            parms(19) = New SqlParameter("@shw_price3", objDClass.shw_price3)
            parms(20) = New SqlParameter("@ws_price2", objDClass.ws_price2)
            parms(21) = New SqlParameter("@ws_price3", objDClass.ws_price3)
            parms(22) = New SqlParameter("@AddToDollar", addToDollar)



            Dim rowsAffected As Integer
            rowsAffected = SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Insert_tbl_mst_stock_new", parms)
            Return rowsAffected

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Function UpdateData(ByVal objDClass As clsStockMaster) As Boolean
        Try
            Dim parms(14) As SqlParameter

            parms(0) = New SqlParameter("@stk_code", objDClass.stk_code)
            parms(1) = New SqlParameter("@stk_desc", objDClass.stk_desc)
            parms(2) = New SqlParameter("@cat_code", objDClass.cat_code)
            parms(3) = New SqlParameter("@model_code", objDClass.model_code)
            parms(4) = New SqlParameter("@sel_price", objDClass.sel_price)
            parms(5) = New SqlParameter("@prmt_code", objDClass.prmt_code)
            parms(6) = New SqlParameter("@gp_price", objDClass.gp_price)
            parms(7) = New SqlParameter("@active", objDClass.active)
            parms(8) = New SqlParameter("@upd_by", objDClass.upd_by)
            parms(9) = New SqlParameter("@upd_dt", objDClass.upd_dt)
            parms(10) = New SqlParameter("@status", objDClass.status_code)
            parms(11) = New SqlParameter("@lty_per", objDClass.lty_per)
            parms(12) = New SqlParameter("@sel_price2", objDClass.sel_price2)
            parms(13) = New SqlParameter("@sel_price3", objDClass.sel_price3)
            parms(14) = New SqlParameter("@shelf_price", objDClass.shelf_price)

            Dim rowsAffected As Integer
            rowsAffected = SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Update_tbl_mst_stock", parms)

            Return rowsAffected

        Catch ex As Exception
            Throw ex
        End Try


    End Function

    ''' <summary>
    ''' Extended update that adds the show and wholesale second and third prices and the AddToDollar
    ''' flag, sent to spr_Update_tbl_mst_stock_new_SolveError. The Integer row count is narrowed to
    ''' Boolean as in the other writers.
    ''' </summary>
    Public Function UpdateDataNew(ByVal objDClass As clsStockMaster, ByVal addToDollar As Integer) As Boolean
        Try
            Dim parms(19) As SqlParameter

            parms(0) = New SqlParameter("@stk_code", objDClass.stk_code)
            parms(1) = New SqlParameter("@stk_desc", objDClass.stk_desc)
            parms(2) = New SqlParameter("@cat_code", objDClass.cat_code)
            parms(3) = New SqlParameter("@model_code", objDClass.model_code)
            parms(4) = New SqlParameter("@sel_price", objDClass.sel_price)
            parms(5) = New SqlParameter("@prmt_code", objDClass.prmt_code)
            parms(6) = New SqlParameter("@gp_price", objDClass.gp_price)
            parms(7) = New SqlParameter("@active", objDClass.active)
            parms(8) = New SqlParameter("@upd_by", objDClass.upd_by)
            parms(9) = New SqlParameter("@upd_dt", objDClass.upd_dt)
            parms(10) = New SqlParameter("@status", objDClass.status_code)
            parms(11) = New SqlParameter("@lty_per", objDClass.lty_per)
            parms(12) = New SqlParameter("@sel_price2", objDClass.sel_price2)
            parms(13) = New SqlParameter("@sel_price3", objDClass.sel_price3)
            parms(14) = New SqlParameter("@shelf_price", objDClass.shelf_price)

            parms(15) = New SqlParameter("@shw_price2", objDClass.shw_price2)
            parms(16) = New SqlParameter("@shw_price3", objDClass.shw_price3)
            parms(17) = New SqlParameter("@ws_price2", objDClass.ws_price2)
            parms(18) = New SqlParameter("@ws_price3", objDClass.ws_price3)
            parms(19) = New SqlParameter("@AddToDollar", addToDollar)
            Dim rowsAffected As Integer
            rowsAffected = SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Update_tbl_mst_stock_new_SolveError", parms)

            Return rowsAffected

        Catch ex As Exception
            Throw ex
        End Try


    End Function
    ''' <summary>
    ''' Sends a stock code and an integer disc value to spr_Update_tbl_mst_stock_disc; True when any
    ''' row is reported affected.
    ''' </summary>
    Public Function UpdateOldModel(ByVal stk_code As String, ByVal disc As Integer) As Boolean
        Try
            Dim parms(1) As SqlParameter

            parms(0) = New SqlParameter("@stk_code", stk_code)
            parms(1) = New SqlParameter("@disc", disc)
            Dim rowsAffected As Integer
            rowsAffected = SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Update_tbl_mst_stock_disc", parms)
            Return rowsAffected

        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Calls the same procedure with the same two parameters as UpdateOldModel, so both methods
    ''' give the same result for the same input.
    ''' </summary>
    Public Function UpdateOldModel2008(ByVal stk_code As String, ByVal disc As Integer) As Boolean
        Try
            Dim parms(1) As SqlParameter

            parms(0) = New SqlParameter("@stk_code", stk_code)
            parms(1) = New SqlParameter("@disc", disc)
            Dim rowsAffected As Integer
            rowsAffected = SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Update_tbl_mst_stock_disc", parms)
            Return rowsAffected

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Deletes a stock row through spr_Delete_tbl_mst_stock and returns the procedure's text
    ''' message rather than a row count, so callers decide success by the message content.
    ''' </summary>
    Public Function DeleteData(ByVal objDClass As clsStockMaster) As String

        Try


            Dim parms(1) As SqlParameter
            Dim result As String

            parms(0) = New SqlParameter("@stk_code", objDClass.stk_code)
            ' The output is declared VarChar(10), so any message the procedure writes is cut to
            ' its first ten characters on the way back.
            parms(1) = New SqlParameter("@message", SqlDbType.VarChar, 10)
            parms(1).Direction = ParameterDirection.Output

            SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Delete_tbl_mst_stock", parms)


            ' If the procedure leaves @message NULL, its DBNull value turns into an empty string
            ' here, so the method never returns Nothing after a successful call.
            result = parms(1).Value.ToString()

            Return result

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Writes only the price fields and the saving for one model and stock code through
    ''' spr_Update_tbl_mst_stock_Prices and returns the raw row count.
    ''' </summary>
    Public Function UpdatePricesData(ByVal objDClass As clsStockMaster) As Integer
        Dim clsAuth As New AuthorizationManager
        Try

            Dim parms(7) As SqlParameter

            parms(0) = New SqlParameter("@model_code", objDClass.model_code)
            parms(1) = New SqlParameter("@stk_code", objDClass.stk_code)
            ' The category is always sent as the fixed code "00", whatever objDClass.cat_code
            ' holds.
            parms(2) = New SqlParameter("@cat_code", "00")
            parms(3) = New SqlParameter("@sel_price", objDClass.sel_price)
            parms(4) = New SqlParameter("@sel_price2", objDClass.sel_price2)
            parms(5) = New SqlParameter("@sel_price3", objDClass.sel_price3)
            parms(6) = New SqlParameter("@saving", objDClass.saving)
            parms(7) = New SqlParameter("@shelf_price", objDClass.shelf_price)

            Dim rowsAffected As Integer
            rowsAffected = SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Update_tbl_mst_stock_Prices", parms)
            Return rowsAffected

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Hands sender, recipient, subject and body to the sp_SQLNotify procedure, which does the
    ''' sending; the return value is the row count the procedure reports, not a delivery result.
    ''' </summary>
    Public Function SendMail(ByVal frm As String, ByVal too As String, ByVal subject As String, ByVal body As String) As Integer
        Dim clsAuth As New AuthorizationManager
        Try

            Dim parms(3) As SqlParameter


            parms(0) = New SqlParameter("@From", frm)
            parms(1) = New SqlParameter("@To", too)
            parms(2) = New SqlParameter("@Subject", subject)
            parms(3) = New SqlParameter("@Body", body)

            Dim rowsAffected As Integer
            rowsAffected = SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "sp_SQLNotify", parms)
            Return rowsAffected

        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Returns the DataSet from spr_mst_GetPriceList filtered by brand, category, model and
    ''' location. The cn value is forwarded untouched, and how empty filters are treated is up to
    ''' the procedure.
    ''' </summary>
    Public Function GetPricsList(ByVal catCode As String, ByVal brandCode As String, ByVal modelCode As String, ByVal locCode As String, ByVal withSpecs As Boolean, ByVal cn As String) As DataSet

        Try

            Dim parms(5) As SqlParameter

            parms(0) = New SqlParameter("@BrandCode", brandCode)
            parms(1) = New SqlParameter("@CatCode", catCode)
            ' A Boolean value makes the parameter a SQL bit, so True is sent as 1 and False as 0.
            parms(2) = New SqlParameter("@withSpecs", withSpecs)
            parms(3) = New SqlParameter("@locCode", locCode)
            parms(4) = New SqlParameter("@modelCode", modelCode)
            parms(5) = New SqlParameter("@cn", cn)

            Dim ds As DataSet

            ds = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_mst_GetPriceList", parms)
            Return ds

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Looks up the location of a warranty record whose serial number matches and whose mobile_type
    ''' is 'SL'. A null serial is sent as an empty string, so it can match only rows stored with an
    ''' empty serial.
    ''' </summary>
    Public Function GetLocationBySL(ByVal mobile_slno As String) As String

        Try
            Dim sqlQ As String
            Dim obj As Object
            sqlQ = "select loc_code from tbl_gen_warranty  where mobile_slno=@mobile_slno and mobile_type='SL'"
            obj = SqlHelper.ExecuteScalar(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, sqlQ, New SqlParameter("@mobile_slno", If(mobile_slno, "")))
            ' ExecuteScalar gives Nothing when no row matches, which is reported as the string
            ' "-1". A matching row with NULL loc_code gives DBNull instead, which becomes an empty
            ' string.
            If obj Is Nothing Then
                Return "-1"
            Else
                Return obj.ToString()
            End If

        Catch ex As Exception
            Throw ex
        End Try

    End Function
    Public Function GetPricsListForSpares(ByVal catCode As String, ByVal brandCode As String, ByVal modelCode As String, ByVal locCode As String, ByVal withSpecs As Boolean) As DataSet

        Try

            Dim parms(4) As SqlParameter

            parms(0) = New SqlParameter("@BrandCode", brandCode)
            parms(1) = New SqlParameter("@CatCode", catCode)
            parms(2) = New SqlParameter("@withSpecs", withSpecs)
            parms(3) = New SqlParameter("@locCode", locCode)
            parms(4) = New SqlParameter("@modelCode", modelCode)

            Dim ds As DataSet
            ds = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_mst_GetPriceListapares", parms)
            Return ds

        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Sets the three rows of tbl_dolar_value, keyed by type 'S', 'W' and 'V', in one batch and one
    ''' round trip. The values travel as strings, so SQL Server converts them to the column type and
    ''' rejects any that are not numeric.
    ''' </summary>
    Public Function UpdateDollarValue(ByVal dollarVal As String, ByVal dollarValW As String, ByVal dollarValV As String) As Integer
        Try
            Dim result As Integer = -1
            Dim sqlQ As String = ""
            sqlQ &= "Update tbl_dolar_value set dolar_value=@dollarVal where [type]='S';"
            sqlQ &= " Update tbl_dolar_value set dolar_value=@dollarValW where [type]='W';"
            sqlQ &= " Update tbl_dolar_value set dolar_value=@dollarValV where [type]='V';"
            Dim parms(2) As SqlParameter
            parms(0) = New SqlParameter("@dollarVal", dollarVal)
            parms(1) = New SqlParameter("@dollarValW", dollarValW)
            parms(2) = New SqlParameter("@dollarValV", dollarValV)
            result = SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, sqlQ, parms)

            ' The combined row count is discarded, so the method returns 0 whenever the batch
            ' finishes without an exception.
            Return 0
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Sets warranty_with_change for one stock code and stamps upd_by and upd_dt; upd_dt takes the
    ''' database server's clock through getdate(), not the web server's.
    ''' </summary>
    Public Function UpdateWarrantyWithChange(ByVal stk_code As String, ByVal value As String, ByVal user_code As String)
        Try
            Dim sqlQ As String = ""
            sqlQ = "Update tbl_mst_stock set warranty_with_change=@value , upd_by=@user_code , upd_dt=getdate() where stk_code =@stk_code "

            Dim parms(2) As SqlParameter
            ' Null value and user code are stored as empty strings, and the stock code is trimmed,
            ' so " AB1 " updates the row for "AB1".
            parms(0) = New SqlParameter("@value", If(value, ""))
            parms(1) = New SqlParameter("@user_code", If(user_code, ""))
            parms(2) = New SqlParameter("@stk_code", Trim(stk_code))
            SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, sqlQ, parms)


        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Public Function UpdatePricesDataNew(ByVal objDClass As clsStockMaster) As Integer

        Try

            Dim parms(12) As SqlParameter

            parms(0) = New SqlParameter("@model_code", objDClass.model_code)
            parms(1) = New SqlParameter("@stk_code", objDClass.stk_code)
            parms(2) = New SqlParameter("@cat_code", "00")
            parms(3) = New SqlParameter("@sel_price", objDClass.sel_price)
            parms(4) = New SqlParameter("@sel_price2", objDClass.ws_price)
            parms(5) = New SqlParameter("@sel_price3", objDClass.agent_price)
            parms(6) = New SqlParameter("@saving", objDClass.saving)
            parms(7) = New SqlParameter("@shelf_price", objDClass.shelf_price)

            parms(8) = New SqlParameter("@shw_price2", objDClass.shw_price2)
            parms(9) = New SqlParameter("@shw_price3", objDClass.shw_price3)
            parms(10) = New SqlParameter("@ws_price", objDClass.ws_price)
            parms(11) = New SqlParameter("@ws_price2", objDClass.ws_price2)
            parms(12) = New SqlParameter("@ws_price3", objDClass.ws_price3)

            Dim rowsAffected As Integer
            rowsAffected = SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Update_tbl_mst_stock_Prices_New", parms)
            Return rowsAffected

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Function UpdatePricesDataDollars(ByVal objDClass As clsStockMaster, ByVal isDoll As String) As Integer

        Try

            Dim parms(14) As SqlParameter

            parms(0) = New SqlParameter("@model_code", objDClass.model_code)
            parms(1) = New SqlParameter("@stk_code", objDClass.stk_code)
            parms(2) = New SqlParameter("@cat_code", "00")
            parms(3) = New SqlParameter("@sel_price", objDClass.sel_price)
            parms(4) = New SqlParameter("@sel_price2", objDClass.sel_price2)
            parms(5) = New SqlParameter("@sel_price3", objDClass.agent_price)
            parms(6) = New SqlParameter("@saving", objDClass.saving)
            parms(7) = New SqlParameter("@shelf_price", objDClass.shelf_price)

            parms(8) = New SqlParameter("@shw_price2", objDClass.shw_price2)
            parms(9) = New SqlParameter("@shw_price3", objDClass.shw_price3)
            parms(10) = New SqlParameter("@ws_price", objDClass.ws_price)
            parms(11) = New SqlParameter("@ws_price2", objDClass.ws_price2)
            parms(12) = New SqlParameter("@ws_price3", objDClass.ws_price3)
            ' @res is declared Int and output-only; the procedure's result code is read from here
            ' once the call returns.
            parms(13) = New SqlParameter("@res", SqlDbType.Int)
            parms(13).Direction = ParameterDirection.Output
            ' isDoll is passed as a string flag; how it is interpreted is left to
            ' spr_Update_tbl_mst_stock_Prices_dollar.
            parms(14) = New SqlParameter("@IsDoll", isDoll)

            Dim rowsAffected As Integer
            rowsAffected = SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Update_tbl_mst_stock_Prices_dollar", parms)
            ' Value is converted to the Integer return type, so the call throws if the procedure
            ' leaves @res NULL. The row count in rowsAffected plays no part in the result.
            Return parms(13).Value
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <param name="code">Stock Code</param>
    ''' <param name="haveStkCode">Determines wethere the code above is a stock code or a model code</param>
    Public Function GetUpdateablePricesDataNew(ByVal code As String, ByVal haveStkCode As Boolean) As DataSet
        ' Builds the SELECT from fixed text only. haveStkCode chooses which column to match, and
        ' the code itself always travels as @code, so for example ("M100", False) returns every
        ' tbl_mst_stock row of model M100.
        Try

            Dim sqlQue As String = "select stk_desc,model_code,stk_code,sel_price,ws_price,agent_price,"
            sqlQue &= " saving, shelf_price, shw_price2, shw_price3, ws_price2, ws_price3"

            If haveStkCode Then
                sqlQue &= " from tbl_mst_stock where stk_code=@code"
            Else
                sqlQue &= " from tbl_mst_stock where model_code=@code"
            End If

            Return SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, sqlQue, New SqlParameter("@code", If(code, "")))
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <param name="code">Stock Code</param>
    ''' <param name="haveStkCode">Determines wethere the code above is a stock code or a model code</param>
    Public Function GetUpdateablePricesDataDollars(ByVal code As String, ByVal haveStkCode As Boolean) As DataSet
        ' Same columns and the same stock-versus-model switch as GetUpdateablePricesDataNew, but
        ' read from tbl_mst_stock_dollar, so callers get the dollar-side copy of the prices.
        Try

            Dim sqlQue As String = "select stk_desc,model_code,stk_code,sel_price,ws_price,agent_price,"
            sqlQue &= " saving, shelf_price, shw_price2, shw_price3, ws_price2, ws_price3"

            If haveStkCode Then
                sqlQue &= " from tbl_mst_stock_dollar where stk_code=@code"
            Else
                sqlQue &= " from tbl_mst_stock_dollar where model_code=@code"
            End If

            Return SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, sqlQue, New SqlParameter("@code", If(code, "")))
        Catch ex As Exception
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Returns the trimmed loc_type2 of a location, or an empty string when the location is absent
    ''' or its loc_type2 is NULL.
    ''' </summary>
    Public Function check_loc_type(ByVal loc_code As String) As String
        Try

            Dim strSQLQuery As String
            Dim dr As SqlDataReader
            Dim loc_type As String = ""

            strSQLQuery = " select loc_type2 from tbl_mst_location where loc_code=@loc_code"
            ' loc_code.Trim runs before the query, so a Nothing argument raises an exception that
            ' is logged in the Catch and rethrown.
            dr = SqlHelper.ExecuteReader(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQLQuery, New SqlParameter("@loc_code", loc_code.Trim))

            ' Every row is read; if several rows share the code, the last non-null loc_type2 wins.
            While dr.Read()
                If Not dr("loc_type2") Is System.DBNull.Value Then
                    loc_type = dr("loc_type2")
                End If
            End While
            dr.Close()

            Return loc_type.Trim

        Catch ex As Exception

            ' The exception and a context message go to fccException.GetErrorMessage before the
            ' same exception is rethrown to the caller.
            Dim sysEx As New fccException
            Dim strExMessage As String
            strExMessage = " Loading of location type records "
            sysEx.GetErrorMessage(ex, strExMessage)
            Throw ex

        End Try
    End Function
    ''' <summary>
    ''' Fills objClassData in place from the stock row whose code it already holds and returns True
    ''' only when a row is found. The stock code, the selling price and any category or active
    ''' filters must be set on it first.
    ''' </summary>
    Public Function LoadData(ByRef objClassData As clsStockMaster, Optional ByVal loc_type As String = "") As Boolean
        SecurityInfo.setMethodName("LoadData")
        SecurityInfo.setClsName("clsStockMasterHandler")
        Dim strSQLQuery As StringBuilder
        Dim dr As SqlDataReader
        Dim strLoadStatus As Boolean

        Try

            strSQLQuery = New StringBuilder
            strLoadStatus = False
            Dim parm0, parm1 As String

            parm0 = objClassData.stk_code
            parm1 = loc_type
            Dim str As String
            ' GROUP BY makes this query return no rows when no 'ABBILI' range exists for the stock
            ' code, and one row when one exists. The row count, not the COUNT value, decides the
            ' join below.
            str = "select count(*) from tbl_mst_ranges where description='ABBILI' and type_code=@stk_code group by type_code"
            Dim dsRange As DataSet
            dsRange = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, str.ToString, New SqlParameter("@stk_code", If(parm0, "")))

            Dim queryParms As New List(Of SqlParameter)
            ' sel_price must hold a number written with a dot for decimals, such as "1250.75",
            ' because it is parsed with the invariant culture. An empty or non-numeric value
            ' throws here, before any stock query runs.
            queryParms.Add(New SqlParameter("@sel_price", Decimal.Parse(objClassData.sel_price, System.Globalization.CultureInfo.InvariantCulture)))
            queryParms.Add(New SqlParameter("@stk_code", If(parm0, "")))

            ' With an ABBILI range, the inner join returns the stock only if a range has range1
            ' equal to the given selling price. Without one, the left join always returns the
            ' stock and addValue falls back to 0.
            If dsRange.Tables(0).Rows.Count > 0 Then
                strSQLQuery.Append("SELECT S.stk_code,isnull(S.source,'') source,S.stk_desc,S.cat_code,IsNull((select C.cat_desc from tbl_gen_category C where C.cat_code = S.cat_code),'') as cat_desc,IsNull((select P.prmt_desc from tbl_mst_promotion P where P.prmt_code=S.prmt_code),'') as prmt_desc,model_code,sel_price,isnull(range2,0) addValue,S.prmt_code,gp_price,active,upd_by,upd_dt,status_code,lty_per,S.ws_price,S.agent_price,S.shelf_price,s.ws_price2,ws_price3,shw_price2,shw_price3 FROM tbl_mst_stock S inner join tbl_mst_ranges ranges on ranges.type_code=S.stk_code and @sel_price=ranges.range1  WHERE stk_code = @stk_code")

            Else
                strSQLQuery.Append("SELECT S.stk_code,isnull(S.source,'') source,S.stk_desc,S.cat_code,IsNull((select C.cat_desc from tbl_gen_category C where C.cat_code = S.cat_code),'') as cat_desc,IsNull((select P.prmt_desc from tbl_mst_promotion P where P.prmt_code=S.prmt_code),'') as prmt_desc,model_code,sel_price,isnull(range2,0) addValue,S.prmt_code,gp_price,active,upd_by,upd_dt,status_code,lty_per,S.ws_price,S.agent_price,S.shelf_price,s.ws_price2,ws_price3,shw_price2,shw_price3 FROM tbl_mst_stock S left join tbl_mst_ranges ranges on ranges.type_code=S.stk_code and @sel_price=ranges.range1  WHERE stk_code = @stk_code")

            End If


            ' A category of "-1" widens the search to every category except '00'. Any other
            ' non-blank value must match exactly one code, since the whole trimmed text is bound
            ' to the single @cat_code parameter.
            If Trim(objClassData.cat_code) <> "" Then
                If Trim(objClassData.cat_code) = "-1" Then
                    strSQLQuery.Append(" AND cat_code <> '00'")
                Else
                    strSQLQuery.Append(" AND cat_code IN (@cat_code)")
                    queryParms.Add(New SqlParameter("@cat_code", Trim(objClassData.cat_code)))
                End If
            End If

            ' The active flag is trimmed and upper-cased before comparison, so "y " matches rows
            ' stored as 'Y'.
            If Trim(objClassData.active) <> "" Then
                strSQLQuery.Append(" AND active=@active")
                queryParms.Add(New SqlParameter("@active", UCase(Trim(objClassData.active))))

            End If
            Dim sw As String
            sw = strSQLQuery.ToString()


            dr = SqlHelper.ExecuteReader(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQLQuery.ToString, queryParms.ToArray())

            ' Only the first returned row is copied. Columns read without a DBNull check, such as
            ' stk_desc, lty_per and active, must be non-null or the assignment can fail.
            If dr.Read Then

                objClassData.stk_code = dr("stk_code")
                objClassData.stk_desc = dr("stk_desc")
                objClassData.cat_code = dr("cat_code")
                objClassData.cat_desc = dr("cat_desc")
                objClassData.prmt_desc = dr("prmt_desc")
                objClassData.lty_per = dr("lty_per")
                objClassData.source = dr("source")

                If Not IsDBNull(dr("model_code")) Then
                    objClassData.model_code = dr("model_code")
                End If


                ' sel_price is blanked first so a NULL price leaves it empty instead of keeping
                ' the value the caller passed in. IIf evaluates both branches, but the outer
                ' DBNull check keeps Convert.ToDecimal from ever seeing DBNull.
                objClassData.sel_price = ""
                If Not IsDBNull(dr("sel_price")) Then
                    objClassData.sel_price = IIf(IsDBNull(dr("sel_price")), "", Convert.ToDecimal(dr("sel_price")))
                End If
                If Not IsDBNull(dr("ws_price")) Then
                    ' The second and third selling prices are filled from the ws_price and
                    ' agent_price columns, which are also copied into ws_price and agent_price
                    ' below.
                    objClassData.sel_price2 = IIf(IsDBNull(dr("ws_price")), "", Convert.ToDecimal(dr("ws_price")))
                End If

                If Not IsDBNull(dr("agent_price")) Then
                    objClassData.sel_price3 = IIf(IsDBNull(dr("agent_price")), "", Convert.ToDecimal(dr("agent_price")))
                End If

                If Not IsDBNull(dr("shelf_price")) Then
                    objClassData.shelf_price = IIf(IsDBNull(dr("shelf_price")), "", Convert.ToDecimal(dr("shelf_price")))
                End If

                If Not IsDBNull(dr("agent_price")) Then
                    objClassData.agent_price = IIf(IsDBNull(dr("agent_price")), "", Convert.ToDecimal(dr("agent_price")))
                End If

                If Not IsDBNull(dr("ws_price")) Then
                    objClassData.ws_price = IIf(IsDBNull(dr("ws_price")), "", Convert.ToDecimal(dr("ws_price")))
                End If

                If Not IsDBNull(dr("ws_price2")) Then
                    objClassData.ws_price2 = IIf(IsDBNull(dr("ws_price2")), "", Convert.ToDecimal(dr("ws_price2")))
                End If

                If Not IsDBNull(dr("ws_price3")) Then
                    objClassData.ws_price3 = IIf(IsDBNull(dr("ws_price3")), "", Convert.ToDecimal(dr("ws_price3")))
                End If

                If Not IsDBNull(dr("shw_price2")) Then
                    objClassData.shw_price2 = IIf(IsDBNull(dr("shw_price2")), "", Convert.ToDecimal(dr("shw_price2")))
                End If

                If Not IsDBNull(dr("shw_price3")) Then
                    objClassData.shw_price3 = IIf(IsDBNull(dr("shw_price3")), "", Convert.ToDecimal(dr("shw_price3")))
                End If

                ' prmt_code defaults to -1 and is overwritten only when the row has a promotion
                ' code.
                objClassData.prmt_code = -1
                If Not IsDBNull(dr("prmt_code")) Then
                    objClassData.prmt_code = Convert.ToInt32(dr("prmt_code"))
                End If
                objClassData.gp_price = IIf(Not IsDBNull(dr("gp_price")), dr("gp_price"), "")

                objClassData.active = dr("active")
                objClassData.upd_by = dr("upd_by")
                objClassData.upd_dt = dr("upd_dt")
                ' The range add-on value, range2 or 0 through the SQL isnull, is returned to the
                ' caller in created_by, not a creator name.
                objClassData.created_by = dr("addValue")

                ' A NULL status_code is reported as "0", so callers always get a status value.
                If IsDBNull(dr("status_code")) Then
                    objClassData.status_code = "0"
                Else
                    objClassData.status_code = dr("status_code")
                End If

                strLoadStatus = True

            End If

            dr.Close()

            Return strLoadStatus

        Catch ex As Exception
            ' dr is still Nothing if the failure happened before the reader opened, such as in the
            ' range query or the price parse, hence the check.
            If dr IsNot Nothing Then dr.Close()
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Fills objClassData like LoadData but without the range join, so it does not need a numeric
    ''' sel_price. It defaults NULL prices to "0" and normalises source. It records "LoadData" as
    ''' the method name with SecurityInfo.
    ''' </summary>
    Public Function LoadDataPrice(ByRef objClassData As clsStockMaster, Optional ByVal loc_type As String = "") As Boolean
        SecurityInfo.setMethodName("LoadData")
        SecurityInfo.setClsName("clsStockMasterHandler")
        Dim strSQLQuery As StringBuilder
        Dim dr As SqlDataReader
        Dim strLoadStatus As Boolean

        Try

            strSQLQuery = New StringBuilder
            strLoadStatus = False

            Dim parm0, parm1 As String
            parm0 = objClassData.stk_code
            parm1 = loc_type

            Dim queryParms As New List(Of SqlParameter)
            queryParms.Add(New SqlParameter("@stk_code", If(parm0, "")))

            ' The CASE maps source: a code outside M, C, K, I, R, Fi, 0, In, H, or a NULL, becomes
            ' 'Fi', and 'In' becomes 'I'. So 'X' becomes 'Fi', 'In' becomes 'I' and 'M' stays 'M'.
            ' The IS NULL test is needed because NOT IN yields unknown for NULL.
            strSQLQuery.Append("SELECT S.stk_code,(case when source not in ('M','C','K','I','R','Fi','0','In','H') or source is null then 'Fi' else (case when source='In' then 'I' else source end) end) source,ISNULL(S.stk_desc,'') stk_desc,S.cat_code,IsNull((select distinct C.cat_desc from tbl_gen_category C where C.cat_code = S.cat_code),'') as cat_desc,IsNull((select distinct P.prmt_desc from tbl_mst_promotion P where P.prmt_code=S.prmt_code),'') as prmt_desc,isnull(model_code,'') model_code,sel_price, isnull(shw_price2,0) shw_price2,isnull(shw_price3,0) shw_price3,isnull(ws_price2,0) ws_price2,isnull(ws_price3,0) ws_price3,  isnull(S.prmt_code,0)  prmt_code ,gp_price,active,upd_by,upd_dt,isnull(status_code,0) status_code,lty_per,S.ws_price,S.agent_price,S.shelf_price  FROM tbl_mst_stock S WHERE stk_code = @stk_code")

            If Trim(objClassData.cat_code) <> "" Then
                If Trim(objClassData.cat_code) = "-1" Then
                    strSQLQuery.Append(" AND cat_code <> '00'")
                Else
                    strSQLQuery.Append(" AND cat_code IN (@cat_code)")
                    queryParms.Add(New SqlParameter("@cat_code", Trim(objClassData.cat_code)))
                End If
            End If

            If Trim(objClassData.active) <> "" Then
                strSQLQuery.Append(" AND active=@active")
                queryParms.Add(New SqlParameter("@active", UCase(Trim(objClassData.active))))

            End If
            Dim sw As String
            sw = strSQLQuery.ToString()


            dr = SqlHelper.ExecuteReader(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQLQuery.ToString, queryParms.ToArray())

            If dr.Read Then

                objClassData.stk_code = dr("stk_code")
                objClassData.stk_desc = dr("stk_desc")
                objClassData.cat_code = dr("cat_code")
                objClassData.cat_desc = dr("cat_desc")
                objClassData.prmt_desc = dr("prmt_desc")
                objClassData.lty_per = dr("lty_per")

                ' This raw ws_price assignment is replaced at once by the decimal conversion below
                ' whenever the column is not NULL.
                objClassData.sel_price2 = dr("ws_price")
                objClassData.source = dr("source")

                If Not IsDBNull(dr("model_code")) Then
                    objClassData.model_code = dr("model_code")
                End If


                objClassData.sel_price = ""
                If Not IsDBNull(dr("sel_price")) Then
                    objClassData.sel_price = IIf(IsDBNull(dr("sel_price")), "", Convert.ToDecimal(dr("sel_price")))
                End If
                If Not IsDBNull(dr("ws_price")) Then
                    objClassData.sel_price2 = IIf(IsDBNull(dr("ws_price")), "", Convert.ToDecimal(dr("ws_price")))
                End If

                If Not IsDBNull(dr("agent_price")) Then
                    objClassData.sel_price3 = IIf(IsDBNull(dr("agent_price")), "", Convert.ToDecimal(dr("agent_price")))
                End If

                If Not IsDBNull(dr("shelf_price")) Then
                    objClassData.shelf_price = IIf(IsDBNull(dr("shelf_price")), "", Convert.ToDecimal(dr("shelf_price")))
                End If

                ' The converted prices are overwritten again with the raw column values, or "0"
                ' when NULL. So sel_price, ws_price and agent_price end as "0", never empty, for a
                ' NULL column.
                If Not IsDBNull(dr("ws_price")) Then
                    objClassData.ws_price = dr("ws_price")
                Else
                    objClassData.ws_price = "0"
                End If
                If Not IsDBNull(dr("agent_price")) Then
                    objClassData.agent_price = dr("agent_price")
                Else
                    objClassData.agent_price = "0"
                End If
                If Not IsDBNull(dr("sel_price")) Then
                    objClassData.sel_price = dr("sel_price")
                Else
                    objClassData.sel_price = "0"
                End If

                If Not IsDBNull(dr("shw_price2")) Then
                    objClassData.shw_price2 = dr("shw_price2")
                Else
                    objClassData.shw_price2 = "0"
                End If
                If Not IsDBNull(dr("shw_price3")) Then
                    objClassData.shw_price3 = dr("shw_price3")
                Else
                    objClassData.shw_price3 = "0"
                End If
                If Not IsDBNull(dr("ws_price2")) Then
                    objClassData.ws_price2 = dr("ws_price2")
                Else
                    objClassData.ws_price2 = "0"
                End If
                If Not IsDBNull(dr("ws_price3")) Then
                    objClassData.ws_price3 = dr("ws_price3")
                Else
                    objClassData.ws_price3 = "0"
                End If

                objClassData.prmt_code = -1
                If Not IsDBNull(dr("prmt_code")) Then
                    objClassData.prmt_code = Convert.ToInt32(dr("prmt_code"))
                End If
                objClassData.gp_price = IIf(Not IsDBNull(dr("gp_price")), dr("gp_price"), "")

                objClassData.active = dr("active")
                objClassData.upd_by = dr("upd_by")
                objClassData.upd_dt = dr("upd_dt")

                If IsDBNull(dr("status_code")) Then
                    objClassData.status_code = "0"
                Else
                    objClassData.status_code = dr("status_code")
                End If


                strLoadStatus = True

            End If

            dr.Close()

            Return strLoadStatus

        Catch ex As Exception
            If dr IsNot Nothing Then dr.Close()
            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' True when the stock code has at least one row in tbl_mst_stock_dollar; a null code is
    ''' searched as an empty string.
    ''' </summary>
    Public Function StkInDollar(ByVal stkCode As String) As Boolean
        Dim result As Object
        Dim tmpStr As String = "select count(*) from tbl_mst_stock_dollar where stk_code=@stkCode "

        result = SqlHelper.ExecuteScalar(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, tmpStr, New SqlParameter("@stkCode", If(stkCode, "")))

        ' COUNT(*) always yields a row, so result is never Nothing and CInt always has a number to
        ' convert.
        If CInt(result) = 0 Then
            Return False
        Else
            Return True
        End If


    End Function
    ''' <summary>
    ''' Reads the offer flag with NULL treated as 'n'. A missing stock code also gives False,
    ''' because ExecuteScalar then returns Nothing.
    ''' </summary>
    Public Function StkCodeIsOffer(ByVal stkCode As String) As Boolean
        Dim result As Object


        Dim sqlQ As String = "select isnull(offer,'n') from tbl_mst_stock where stk_code=@stkCode"

        result = SqlHelper.ExecuteScalar(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, sqlQ, New SqlParameter("@stkCode", If(stkCode, "")))

        ' The comparison ignores case, so 'n' and 'N' mean no offer and any other value, such as
        ' 'Y', means the stock is on offer.
        If result Is Nothing OrElse result Is System.DBNull.Value OrElse result.ToString.ToLower = "n" Then
            Return False
        Else
            Return True
        End If


    End Function
    ''' <summary>
    ''' Lists stock rows joined to their category, all of them when no part code is given or just
    ''' the one matching stock code. A stock whose cat_code has no tbl_gen_category row is left out
    ''' by the join.
    ''' </summary>
    Public Function listData(Optional ByVal strPartCode As String = "") As DataSet
        SecurityInfo.setMethodName("listData")
        SecurityInfo.setClsName("clsStockMasterHandler")

        Try
            Dim ds As DataSet
            Dim strSQL As String
            Dim queryParms As New List(Of SqlParameter)
            If strPartCode = "" Then
                ' model_code is selected twice, so the DataTable holds a second copy of that
                ' column under a distinct generated name.
                strSQL = "select stk_code,stk_desc,CAT.cat_desc,model_code,model_code,sel_price, prmt_code,lty_per FROM tbl_mst_stock STK, tbl_gen_category CAT WHERE STK.cat_code = CAT.cat_code"
            Else
                strSQL = "select stk_code,stk_desc,CAT.cat_desc,model_code,model_code,sel_price, prmt_code,lty_per FROM tbl_mst_stock STK, tbl_gen_category CAT WHERE STK.cat_code = CAT.cat_code and STK.stk_code = @strPartCode"
                queryParms.Add(New SqlParameter("@strPartCode", strPartCode))
            End If

            ds = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL, queryParms.ToArray())

            Return ds

        Catch ex As Exception

            Dim sysEx As New fccException
            Dim strExMessage As String
            strExMessage = " Listing of stock records "
            sysEx.GetErrorMessage(ex, strExMessage)
            Throw ex

        End Try
    End Function

    ''' <summary>
    ''' Searches stock in the categories the user type may see, with prices defaulted to 0 where
    ''' NULL. Only when a location is given does it add a qty column of stock on hand. Extra
    ''' conditions come in strSearch as ready-made SQL text.
    ''' </summary>
    Public Function SearchData(ByVal userCode As String, ByVal rolename As String, ByVal strSearch As String, Optional ByVal userType As String = "", Optional ByVal strLoc As String = "") As DataSet
        SecurityInfo.setMethodName("SearchData")
        SecurityInfo.setClsName("clsStockMasterHandler")
        Dim clsAuth As New AuthorizationManager
        Try


            Dim ds As DataSet
            Dim strSQL As String
            Dim bCheckBrandCodes As Boolean = True

            '**
            '** Check if we need to use Categories that user can access
            '** user is cat manager
            '**

            If bCheckBrandCodes = True Then
                Dim clsCat As New clsCategoryMasterHandler
                Dim queryParms As New List(Of SqlParameter)
                strSQL = "select STK.stk_code,STK.stk_desc,CAT.cat_desc,model.model_code,model.model_code,lty_per,sel_price, ws_price, agent_price,isnull(stk.shelf_price,0) shelf_price ,"
                strSQL += " (select PRM.prmt_desc from tbl_mst_promotion as PRM where PRM.prmt_code=STK.prmt_code) as prmt_code,STK.active,isnull(shw_price3,0) shw_price3, isnull(ws_price2,0) ws_price2, isnull(ws_price3,0) ws_price3,isnull(shw_price2,0) shw_price2 "
                If Not strLoc = "" Then
                    ' qty sums on-hand quantities for the stock at the given location, counting
                    ' only active locations and mobile_type 'SL' or empty; no matching rows gives
                    ' 0 through isnull.
                    strSQL += " ,(SELECT isnull(sum(G.qty),0) FROM tbl_gen_stock_on_hand G INNER JOIN tbl_mst_location L ON L.loc_code = G.loc_code WHERE         G.mobile_type in('SL','') AND L.active='Y' AND G.stk_code = STK.stk_code and L.loc_code = @strLoc) as qty"
                    queryParms.Add(New SqlParameter("@strLoc", strLoc))
                End If
                ' The comma after the model join turns the category table into a cross join, which
                ' the later STK.cat_code = CAT.cat_code condition limits to each stock's own
                ' category.
                strSQL += " from tbl_mst_stock STK inner join tbl_mst_model model on (STK.model_code = model.model_code) ,tbl_gen_category CAT where STK.cat_code in ("
                ' The returned text is placed inside IN ( ), so it must be a valid list of values
                ' or a subquery in SQL syntax.
                strSQL += clsCat.getCategoryConstraintsCond(userType)
                strSQL += ") and STK.cat_code = CAT.cat_code "

                ' strSearch is appended verbatim after the category condition, so it must start
                ' with its own keyword, for example " and STK.active='Y'". A Nothing value makes
                ' Equals throw.
                If Not strSearch.Equals("") Then
                    strSQL += strSearch
                End If

                ds = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL, queryParms.ToArray())

                Return ds
            Else
                Dim sysEx As New fccException
                Dim strExMessage As String
                Dim ex As Exception
                sysEx.GetErrorMessage(ex, " :- Listing active model records  ")
                Throw ex
            End If

        Catch ex As Exception
            Dim sysEx As New fccException
            Dim strExMessage As String
            strExMessage = " :- Searching of stock records "
            sysEx.GetErrorMessage(ex, strExMessage)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns how many stock rows carry the code, 0 or more. The scalar COUNT result is converted
    ''' implicitly to Integer.
    ''' </summary>
    Public Function listDataNumber(ByVal strPartCode As String) As Integer
        SecurityInfo.setMethodName("listDataNumber")
        SecurityInfo.setClsName("clsStockMasterHandler")

        Try
            Dim strSQL As String = "SELECT COUNT(stk_code) AS Expr1 FROM tbl_mst_stock WHERE stk_code = @strPartCode"
            Dim intNumber As Integer

            intNumber = SqlHelper.ExecuteScalar(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL, New SqlParameter("@strPartCode", If(strPartCode, "")))

            Return intNumber

        Catch ex As Exception

            Dim sysEx As New fccException
            Dim strExMessage As String
            strExMessage = " Checking if stock code exists or not "
            sysEx.GetErrorMessage(ex, strExMessage)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the model code of a stock code; when no row matches, ExecuteScalar gives Nothing and
    ''' that is what the caller receives.
    ''' </summary>
    Public Function listModelCode(ByVal strStkCode As String) As String
        SecurityInfo.setMethodName("listModelCode")
        SecurityInfo.setClsName("clsStockMasterHandler")

        Try
            Dim strSQL As String = "SELECT model_code from tbl_mst_stock where stk_code=@strStkCode"
            Return SqlHelper.ExecuteScalar(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL, New SqlParameter("@strStkCode", If(strStkCode, "")))
        Catch ex As Exception
            Dim sysEx As New fccException
            Dim strExMessage As String
            strExMessage = " Listing model codes for the stock records "
            sysEx.GetErrorMessage(ex, strExMessage)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the number of stock rows with the given code, so 0 means the code is free and
    ''' anything higher means it is taken.
    ''' </summary>
    Public Function CheckExists(ByVal strStkCode As String) As Integer
        SecurityInfo.setMethodName("CheckExists")
        SecurityInfo.setClsName("clsStockMasterHandler")
        Try
            Dim strSQL As String = "SELECT COUNT(*) FROM tbl_mst_stock WHERE stk_code=@strStkCode"
            Return SqlHelper.ExecuteScalar(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL, New SqlParameter("@strStkCode", If(strStkCode, "")))
        Catch ex As Exception
            Dim sysEx As New fccException
            Dim strExMessage As String
            strExMessage = " Listing model codes for the stock records "
            sysEx.GetErrorMessage(ex, strExMessage)
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Returns an open reader over every column of stock rows in category '02'. The caller must
    ''' read and close it to release the underlying connection.
    ''' </summary>
    Public Function listStockCode() As SqlDataReader
        Try
            Dim dr As SqlDataReader
            Dim strQuery As String

            strQuery = "select * from tbl_mst_stock where cat_code = '02' "

            dr = SqlHelper.ExecuteReader(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strQuery)

            Return dr

        Catch ex As Exception

            Dim sysEx As New fccException
            Dim strExMessage As String
            strExMessage = " :- Listing Location "
            sysEx.GetErrorMessage(ex, strExMessage)
            Throw ex

        End Try
    End Function

    ''' <summary>
    ''' Lists code and description of active stock for one model, ordered by description; a null
    ''' model code is searched as an empty string.
    ''' </summary>
    Public Function listStockByModel(ByVal model_code As String) As DataSet
        Try
            Dim ds As DataSet
            Dim strQuery As String
            strQuery = "select stk_code , stk_desc from tbl_mst_stock where model_code=@model_code and active='Y' order by stk_desc "
            ds = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strQuery, New SqlParameter("@model_code", If(model_code, "")))
            Return ds

        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Public Function listStockByCategory(ByVal catCode As String) As DataSet
        Try
            Dim ds As DataSet
            Dim strQuery As String
            ' In LIKE, [_] stands for a literal underscore. So "BATTERY SRV" is listed and
            ' "BATTERY_(SRV)" is not, while any description lacking SRV is dropped.
            strQuery = "select stk_code , stk_desc from tbl_mst_stock where cat_code=@catCode and active='Y' and stk_desc like '%SRV%' and stk_desc not like '%[_](SRV)%'  order by stk_desc "
            ds = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strQuery, New SqlParameter("@catCode", If(catCode, "")))
            Return ds

        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Lists stock codes whose model code starts with the given text, limited to the categories the
    ''' user type may see and sorted by code. It records "CheckExists" as the method name with
    ''' SecurityInfo.
    ''' </summary>
    Public Function listStocks(ByVal userCode As String, ByVal rolename As String, ByVal modelCode As String, ByVal userType As String) As DataSet
        Dim clsAuth As New AuthorizationManager
        SecurityInfo.setMethodName("CheckExists")
        SecurityInfo.setClsName("clsStockMasterHandler")
        Try

            Dim ds As DataSet

            Dim strSQLQuery As String
            Dim clsCat As New clsCategoryMasterHandler

            strSQLQuery = ""

            ' Appending '%' to the parameter makes this a prefix match: "AB" finds "AB12" and
            ' "AB9". A null or empty model code becomes "" and so matches every model in the
            ' allowed categories.
            strSQLQuery = strSQLQuery & "SELECT stk_code FROM tbl_mst_stock where model_code like @modelCode + '%' and cat_code IN(" & clsCat.getCategoryConstraintsCond(userType) & ")"


            strSQLQuery += "ORDER BY stk_code"

            ds = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQLQuery.ToString, New SqlParameter("@modelCode", If(modelCode, "")))

            Return ds

        Catch ex As Exception

            Dim sysEx As New fccException
            Dim strExMessage As String
            strExMessage = " :- Listing Location "
            sysEx.GetErrorMessage(ex, strExMessage)
            Throw ex

        End Try
    End Function

End Class
