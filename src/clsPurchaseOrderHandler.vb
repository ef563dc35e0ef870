' Wraps three purchase-order stored procedures in methods that build SqlParameter arrays and run
' them through SqlHelper. Each call finds its connection string under an app-setting key held in
' the session's "DBConnection" entry, so it needs a live HTTP request with that entry.
' InsertPODetails returns three output strings, GetPurchaseOrderData hands back an open reader,
' and InsertPORecDetails returns an output string only when the procedure's return code is 0. On
' an exception, each method passes it with a context message to fccException.GetErrorMessage and
' then rethrows it.
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Public Class clsPurchaseOrderHandler
    ''' <summary>
    ''' Carries the three output parameters of spr_ser_InsertPODetails back to the caller. A NULL
    ''' output arrives as an empty string because each value is converted with ToString.
    ''' </summary>
    Public Structure GetPurchaseOrderResult
        Dim strStockCodeResult As String
        Dim strModelCodeResult As String
        Dim strPOResult As String
    End Structure

    Public Function InsertPODetails(ByVal strPONum As String, ByVal strPODate As String, _
                                    ByVal strStockCodes As String, ByVal strModelCodes As String, _
                                    ByVal strPOData As String, ByVal strLocation As String, _
                                    ByVal strUserCode As String) As GetPurchaseOrderResult
        Try
            Dim objPODetail As GetPurchaseOrderResult
            ' Ten slots, indexes 0 to 9: seven inputs followed by three outputs. The outputs are
            ' read back by index after the call, so these positions must stay in step with the
            ' reads below.
            Dim params(9) As SqlParameter
            params(0) = New SqlParameter("@strPONum", strPONum)
            ' CDate parses the text with the current culture, and unparseable text throws an
            ' InvalidCastException. The date is formatted with the invariant culture, so the
            ' separator is always "/".
            params(1) = New SqlParameter("@strPODate", CDate(strPODate).ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture))
            params(2) = New SqlParameter("@strStockCodes", strStockCodes)
            params(3) = New SqlParameter("@strModelCodes", strModelCodes)
            params(4) = New SqlParameter("@strPOData", strPOData)
            params(5) = New SqlParameter("@strLocation", strLocation)
            params(6) = New SqlParameter("@strUserCode", strUserCode)
            ' Variable-length output parameters need an explicit size. These set how many
            ' characters each returned string can hold: 2000, 2000 and 50.
            params(7) = New SqlParameter("@strStockCodeResult", SqlDbType.VarChar, 2000)
            params(7).Direction = ParameterDirection.Output
            params(8) = New SqlParameter("@strModelCodeResult", SqlDbType.VarChar, 2000)
            params(8).Direction = ParameterDirection.Output
            params(9) = New SqlParameter("@strPOResult", SqlDbType.VarChar, 50)
            params(9).Direction = ParameterDirection.Output
            ' The session value is the key of an app setting, not the connection string itself. A
            ' missing session entry makes ToString throw a NullReferenceException before the
            ' procedure runs.
            SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_ser_InsertPODetails", params)

            ' Output values are filled only after ExecuteNonQuery returns. A NULL output is
            ' DBNull, and its ToString gives an empty string, so none of these fields is Nothing.
            With objPODetail
                .strStockCodeResult = params(7).Value.ToString
                .strModelCodeResult = params(8).Value.ToString
                .strPOResult = params(9).Value.ToString
            End With
            Return objPODetail
        Catch ex As Exception
            Dim objException As New fccException
            objException.GetErrorMessage(ex, "during validation and insertion of purchase order details from clsPurchaseOrderHandler")
            Throw ex
        End Try
    End Function
    'for duplicate PO Receipt Entry
    Public Function GetPurchaseOrderData(ByVal strPONumber As String, ByVal strLocation As String) As SqlDataReader
        Try
            Dim params(1) As SqlParameter
            params(0) = New SqlParameter("@strPONumber", strPONumber)
            params(1) = New SqlParameter("@strLocation", strLocation)
            ' The reader is returned still open, so the caller must read it and close it. The
            ' Catch covers only failures while executing, not errors raised later while the caller
            ' reads.
            Return SqlHelper.ExecuteReader(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Get_purchase_order_data", params)
        Catch ex As Exception
            Dim objException As New fccException
            objException.GetErrorMessage(ex, "during fetching data from tbl_ser_pur_ord based on location code from clsPurchaseOrderHandler")
            Throw ex
        End Try
    End Function
    'for duplicate PO Receipt Entry
    Public Function InsertPORecDetails(ByVal strPONum As String, ByVal strPORecData As String, _
                                   ByVal strLocation As String, ByVal strUserCode As String) As String
        Try
            Dim params(5) As SqlParameter
            params(0) = New SqlParameter("@strPONum", strPONum)
            params(1) = New SqlParameter("@strPORecData", strPORecData)
            params(2) = New SqlParameter("@strLocation", strLocation)
            params(3) = New SqlParameter("@strUserCode", strUserCode)
            params(4) = New SqlParameter("@strStkCodeResult", SqlDbType.VarChar, 3000)
            params(4).Direction = ParameterDirection.Output
            ' A ReturnValue-direction parameter captures the integer from the procedure's RETURN
            ' statement, and that integer chooses the result below.
            params(5) = New SqlParameter("ReturnValue", SqlDbType.BigInt)
            params(5).Direction = ParameterDirection.ReturnValue
            SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_ser_InsertPORecDetails", params)
            ' CInt narrows the BigInt return code. A code outside the Int32 range would throw
            ' OverflowException, which the Catch logs and rethrows.
            Dim iReturnVal As Integer = CInt(params(5).Value)
            ' A return code of 0 yields the stock-code output, which is empty if that output is
            ' NULL. Any other code, for example 1, yields Nothing, so callers must test for
            ' Nothing rather than for an empty string.
            If iReturnVal = 0 Then
                Return params(4).Value.ToString
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Dim objException As New fccException
            objException.GetErrorMessage(ex, "during validation for duplicate purchase order receipt number and insertion of receipt data from clsPurchaseOrderHandler")
            Throw ex
        End Try
    End Function
End Class
