' Runs store report queries and returns the results, mostly as DataSets. Every method reads the
' session value "DBConnection", uses it as the key of an application setting, and takes that
' setting's value as the connection string, so each call needs a live HttpContext with that
' session entry set. Most methods pack their filters into SqlParameter arrays for a stored
' procedure. newStocksReport instead builds a text query, and modelTransferReport first checks the
' stock master before it calls its procedure. On failure most methods pass the exception and a
' context label to fccException.GetErrorMessage and then rethrow it.
Option Explicit On
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports System.Configuration

''' <summary>
''' All members are Shared and the class holds no fields, so callers use it without an instance and
''' calls share no state.
''' </summary>
Public Class clsStoreReportsHandler

    ''' <summary>
    ''' Returns the transfer report from spr_str_Transaction_Report, filtered by a date range,
    ''' location, category and transfer type. The dates go as DateTime parameters and the codes as
    ''' strings, with no checking here, so the procedure decides what an empty or unknown code
    ''' means.
    ''' </summary>
    Public Shared Function transferReport(ByVal userCode As String, ByVal rolename As String,
                                            ByVal dateFrom As DateTime, ByVal dateTo As DateTime,
                                            ByVal locCode As String, ByVal catCode As String, ByVal trfType As String) As DataSet

        Dim objAuth As Security.com.security.arch.AuthorizationManager = New Security.com.security.arch.AuthorizationManager

        Try

            ' An upper bound of 4 gives five elements, one for each procedure argument. Adding an
            ' argument means raising the bound and filling the new slot.
            Dim objParamTrReport(4) As SqlParameter
            objParamTrReport(0) = New SqlParameter("@dateFrom", dateFrom)
            objParamTrReport(1) = New SqlParameter("@dateTo", dateTo)
            objParamTrReport(2) = New SqlParameter("@locCode", locCode)
            objParamTrReport(3) = New SqlParameter("@catCode", catCode)
            objParamTrReport(4) = New SqlParameter("@trfType", trfType)
            ' If the session has no DBConnection entry, ToString on Nothing raises a
            ' NullReferenceException before any query runs. The catch below logs and rethrows it
            ' like a query failure.
            Return SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_str_Transaction_Report", objParamTrReport)

        Catch ex As Exception
            'here exception will be thrown to its parent who has called this method.
            Dim objclsException As fccException = New fccException
            ' The label only tags the logged error, and the same exception object then goes on to
            ' the caller.
            objclsException.GetErrorMessage(ex, " :- Getting Transfer Report Data Set ")
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Takes the same filters as transferReport plus a brand code and sends them to
    ''' spr_str_Transaction_Report_new. Unlike its sibling, its catch does not pass the error to
    ''' fccException and only rethrows it.
    ''' </summary>
    Public Shared Function transferReportNew(ByVal userCode As String, ByVal rolename As String,
                                            ByVal dateFrom As DateTime, ByVal dateTo As DateTime,
                                            ByVal locCode As String, ByVal catCode As String, ByVal trfType As String, ByVal Brand As String) As DataSet

        Dim objAuth As Security.com.security.arch.AuthorizationManager = New Security.com.security.arch.AuthorizationManager

        Try

            Dim objParamTrReport(5) As SqlParameter
            objParamTrReport(0) = New SqlParameter("@dateFrom", dateFrom)
            objParamTrReport(1) = New SqlParameter("@dateTo", dateTo)
            objParamTrReport(2) = New SqlParameter("@locCode", locCode)
            objParamTrReport(3) = New SqlParameter("@catCode", catCode)
            objParamTrReport(4) = New SqlParameter("@trfType", trfType)
            objParamTrReport(5) = New SqlParameter("@Brand", Brand)
            Return SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_str_Transaction_Report_new", objParamTrReport)

        Catch ex As Exception
            'here exception will be thrown to its parent who has called this method.
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Sends the same five parameters as transferReport to spr_str_Transaction_Report_showrooms, so
    ''' callers can switch between the two without changing arguments.
    ''' </summary>
    Public Shared Function transferReportShowrooms(ByVal userCode As String, ByVal rolename As String,
                                            ByVal dateFrom As DateTime, ByVal dateTo As DateTime,
                                            ByVal locCode As String, ByVal catCode As String, ByVal trfType As String) As DataSet

        Dim objAuth As Security.com.security.arch.AuthorizationManager = New Security.com.security.arch.AuthorizationManager

        Try

            Dim objParamTrReport(4) As SqlParameter
            objParamTrReport(0) = New SqlParameter("@dateFrom", dateFrom)
            objParamTrReport(1) = New SqlParameter("@dateTo", dateTo)
            objParamTrReport(2) = New SqlParameter("@locCode", locCode)
            objParamTrReport(3) = New SqlParameter("@catCode", catCode)
            objParamTrReport(4) = New SqlParameter("@trfType", trfType)
            Return SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_str_Transaction_Report_showrooms", objParamTrReport)

        Catch ex As Exception
            'here exception will be thrown to its parent who has called this method.
            Dim objclsException As fccException = New fccException
            objclsException.GetErrorMessage(ex, " :- Getting Transfer Report Data Set ")
            Throw ex
        End Try

    End Function


    ''' <summary>
    ''' Works like transferReport for receipts: four parameters, no transfer type, and the procedure
    ''' spr_str_Receipt_Report.
    ''' </summary>
    Public Shared Function receiptReport(ByVal userCode As String, ByVal rolename As String,
                                            ByVal dateFrom As DateTime, ByVal dateTo As DateTime,
                                            ByVal locCode As String, ByVal catCode As String) As DataSet

        Dim objAuth As Security.com.security.arch.AuthorizationManager = New Security.com.security.arch.AuthorizationManager

        Try

            Dim objParamTrReceiptReport(3) As SqlParameter
            objParamTrReceiptReport(0) = New SqlParameter("@dateFrom", dateFrom)
            objParamTrReceiptReport(1) = New SqlParameter("@dateTo", dateTo)
            objParamTrReceiptReport(2) = New SqlParameter("@locCode", locCode)
            objParamTrReceiptReport(3) = New SqlParameter("@catCode", catCode)
            Return SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_str_Receipt_Report", objParamTrReceiptReport)

        Catch ex As Exception
            'here exception will be thrown to its parent who has called this method.
            Dim objclsException As fccException = New fccException
            objclsException.GetErrorMessage(ex, " :- Getting Receipt Report Data Set ")
            Throw ex
        End Try

    End Function

    Public Shared Function receivedStocksReport(ByVal dateFrom As DateTime) As DataSet

        Try

            Dim objParamTrReceiptReport(0) As SqlParameter
            ' The date is turned to text, parsed back and formatted as yyyy.MM.dd, so the
            ' procedure gets a dotted year-month-day string with the time dropped, not a DateTime.
            ' CStr and Parse both use the current culture, which lets the round trip succeed.
            objParamTrReceiptReport(0) = New SqlParameter("@fromDate", DateTime.Parse(CStr(dateFrom)).ToString("yyyy.MM.dd"))
            Return SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_str_stock_rec", objParamTrReceiptReport)

        Catch ex As Exception
            'here exception will be thrown to its parent who has called this method.
            Dim objclsException As fccException = New fccException
            objclsException.GetErrorMessage(ex, " :- Getting Receipt Report Data Set ")
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Lists each distinct stock item (code, description, model, category description) that appears
    ''' on any receipt whose transaction date falls on the given day.
    ''' </summary>
    Public Shared Function newStocksReport(ByVal dateFrom As DateTime) As DataSet

        Try

            Dim strSql As String

            strSql = " select distinct stock.stk_code , "
            strSql = strSql & " stock.stk_desc , "
            strSql = strSql & " stock.model_code, "
            strSql = strSql & " category.cat_desc "
            ' Joins each receipt header to its detail lines by rec_no, then to the stock master
            ' and its category. DISTINCT collapses an item that was received on several lines or
            ' receipts that day into one row.
            strSql = strSql & " from tbl_str_receipt_hdr hdr inner join "
            strSql = strSql & " tbl_str_receipt_det det on (hdr.rec_no = det.rec_no) inner join "
            strSql = strSql & " tbl_mst_stock stock on (stock.stk_code = det.stk_code) inner join "
            strSql = strSql & " tbl_gen_category category on (stock.cat_code = category.cat_code )"
            ' SQL Server style 102 renders trn_dt as yyyy.mm.dd, the same shape as the .NET format
            ' string. The two texts therefore match for any time on that day, and the time of day
            ' is ignored.
            strSql = strSql & " where convert(varchar(10),trn_dt,102) = convert(varchar(10),'" & DateTime.Parse(CStr(dateFrom)).ToString("yyyy.MM.dd") & "',102) "

            Return SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSql)

        Catch ex As Exception
            'here exception will be thrown to its parent who has called this method.
            Dim objclsException As fccException = New fccException
            objclsException.GetErrorMessage(ex, " :- Getting Receipt Report Data Set ")
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Runs spr_str_main_stock with no parameters, so any filtering happens inside the procedure.
    ''' </summary>
    Public Shared Function mainStoresStocks() As DataSet
        Try
            Return SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_str_main_stock")
        Catch ex As Exception
            'here exception will be thrown to its parent who has called this method.
            Dim objclsException As fccException = New fccException
            objclsException.GetErrorMessage(ex, " :- Getting Receipt Report Data Set ")
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Selects transfers by year and yearly serial number instead of a date range. Both are passed
    ''' as unconverted strings, together with location, category and transfer type.
    ''' </summary>
    Public Shared Function transferReportSnWise(ByVal userCode As String, ByVal rolename As String, _
                                                ByVal year As String, ByVal yearly_sn As String, _
                                               ByVal locCode As String, ByVal catCode As String, ByVal trfType As String) As DataSet

        Dim objAuth As Security.com.security.arch.AuthorizationManager = New Security.com.security.arch.AuthorizationManager

        Try

            Dim objParamTrReport(4) As SqlParameter
            objParamTrReport(0) = New SqlParameter("@year", year)
            objParamTrReport(1) = New SqlParameter("@yearly_sn", yearly_sn)
            objParamTrReport(2) = New SqlParameter("@locCode", locCode)
            objParamTrReport(3) = New SqlParameter("@catCode", catCode)
            objParamTrReport(4) = New SqlParameter("@trfType", trfType)
            Return SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_str_Transaction_Sn_Wise_Report", objParamTrReport)

        Catch ex As Exception
            'here exception will be thrown to its parent who has called this method.
            Dim objclsException As fccException = New fccException
            objclsException.GetErrorMessage(ex, " :- Getting Transfer Report Data Set ")
            Throw ex
        End Try

    End Function


    ''' <summary>
    ''' Returns a DataSet only after it finds a matching stock master row in a category the user
    ''' type may see. If none matches, the Try ends without a Return and the caller gets Nothing, so
    ''' callers must test the Object result before using it as a DataSet.
    ''' </summary>
    Public Shared Function modelTransferReport(ByVal userCode As String, ByVal rolename As String,
                                              ByVal model As String, ByVal stkCode As String,
                                              ByVal locCode As String, ByVal trfType As String,
                                              ByVal fromDate As DateTime, ByVal toDate As DateTime, ByVal userType As String) As Object

        Dim objAuth As Security.com.security.arch.AuthorizationManager = New Security.com.security.arch.AuthorizationManager
        ' Declared outside the Try so that the Finally block can close it whichever branch ran or
        ' failed.
        Dim dr As SqlDataReader

        Try

            Dim categoryMaster As clsCategoryMasterHandler = New clsCategoryMasterHandler
            Dim strStkCode, strStkCodeSql As String

            strStkCode = ""

            'in Stock master

            If stkCode.Trim = "All" Then
                ' With "All", any stock of the model within the allowed categories counts as a
                ' match. The list from getCategoryConstraintsCond is spliced into the IN clause as
                ' text, so it must already be valid SQL. Only the model goes in as a parameter.
                strStkCodeSql = "select * from tbl_mst_stock where model_code = @model and cat_code IN (" & categoryMaster.getCategoryConstraintsCond(userType) & ")"
                dr = SqlHelper.ExecuteReader(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strStkCodeSql, New SqlParameter("@model", model))
                ' Only the first row is read, and its first column becomes the marker that a match
                ' exists. The reader is closed here only on a hit; otherwise the Finally block
                ' closes it.
                If dr.Read Then
                    strStkCode = dr.GetString(0)
                    dr.Close()

                End If
            Else
                ' For a single stock code, that code itself must exist within the allowed
                ' categories.
                strStkCodeSql = "select * from tbl_mst_stock where stk_code = @stkCode and cat_code IN (" & categoryMaster.getCategoryConstraintsCond(userType) & ")"

                dr = SqlHelper.ExecuteReader(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strStkCodeSql, New SqlParameter("@stkCode", stkCode))
                If dr.Read Then
                    strStkCode = dr.GetString(0)
                    dr.Close()
                End If
            End If

            ' An empty marker, meaning no row or a blank first column, skips the report.
            If strStkCode.Trim <> "" Then

                Dim objParams(6) As SqlParameter

                objParams(0) = New SqlParameter("@dateFrom", fromDate)
                objParams(1) = New SqlParameter("@dateTo", toDate)
                objParams(2) = New SqlParameter("@modelCode", model)
                objParams(3) = New SqlParameter("@locCode", locCode)
                objParams(4) = New SqlParameter("@trfType", trfType)
                ' The same category list text is sent as @catCode, so the procedure receives the
                ' whole list rather than one code.
                objParams(5) = New SqlParameter("@catCode", categoryMaster.getCategoryConstraintsCond(userType))
                ' This is the caller's stkCode, not the value read back, so when the choice is
                ' "All" the procedure receives the literal text "All".
                objParams(6) = New SqlParameter("@stkCode", stkCode)

                Return SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_str_rep_model_transfer", objParams)

            End If

        Catch ex As Exception
            'here exception will be thrown to its parent who has called this method.
            Dim objclsException As fccException = New fccException
            objclsException.GetErrorMessage(ex, " :- Getting Model Transfer Report Data Set ")
            Throw ex
        Finally
            ' Calling Close on a SqlDataReader that is already closed has no effect, so this runs
            ' safely after the early Close above.
            If Not dr Is Nothing Then
                dr.Close()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Fetches the print data for one transaction number from spr_str_Print_page. Errors go back to
    ''' the caller without being logged.
    ''' </summary>
    Public Shared Function printOutput(ByVal traNo As String) As DataSet
        Try
            Dim objParam(0) As SqlParameter
            objParam(0) = New SqlParameter("@traNo", traNo)
            Return SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_str_Print_page", objParam)

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Takes the same filters as transferReport but no user code or role, and sends them to
    ''' spr_str_Total_Report.
    ''' </summary>
    Public Shared Function TotaltransferReport(ByVal dateFrom As DateTime, ByVal dateTo As DateTime,
                                           ByVal locCode As String, ByVal catCode As String, ByVal trfType As String) As DataSet

        Try

            Dim objParamTrReport(4) As SqlParameter
            objParamTrReport(0) = New SqlParameter("@dateFrom", dateFrom)
            objParamTrReport(1) = New SqlParameter("@dateTo", dateTo)
            objParamTrReport(2) = New SqlParameter("@locCode", locCode)
            objParamTrReport(3) = New SqlParameter("@catCode", catCode)
            objParamTrReport(4) = New SqlParameter("@trfType", trfType)
            Return SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_str_Total_Report", objParamTrReport)

        Catch ex As Exception
            'here exception will be thrown to its parent who has called this method.
            Dim objclsException As fccException = New fccException
            ' Here the label also carries the exception message.
            objclsException.GetErrorMessage(ex, " :- Getting Transfer Report Data Set " & ex.Message)
            Throw ex
        End Try

    End Function

End Class
