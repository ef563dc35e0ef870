' Runs the database side of mobile receipts: validating serial numbers against stock codes,
' building display rows for valid items, generating receipt numbers through several stored
' procedures and updating a receipt's cash value. Every call resolves its connection string from
' app settings using the key held in the session under "DBConnection", so each method needs a live
' HttpContext with that session value. Validation runs its procedure first and calls
' GetMobileReceiptData only when the error flag comes back blank. The methods share no fields;
' most pass failures to fccException and then rethrow.
Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data
Imports System.Math
Imports System.Configuration
Imports System.Web
Imports RenleTec.commonFunctions
Imports Security.com.Security.Arch


Public Class clsStoreBusinessRulesHandler

    ''' <summary>
    ''' Result shared by validation and receipt generation. strReceiptNo is set only by the Generate
    ''' methods, strAccReceiptNo only by GenerateReceiptNoWithAcc and arrMobileReceipt only by
    ''' ValidateMobileReceiptData; a member that is not set stays Nothing.
    ''' </summary>
    Public Structure MobileReceiptValidateResult
        Dim arrMobileReceipt() As String
        ''' <summary>
        ''' These strings are filled with ToString of an output parameter, so a NULL from the
        ''' procedure arrives as an empty string in the methods that set them.
        ''' </summary>
        Dim strMobileSnoResult As String
        Dim strStockCodeResult As String
        Dim strReceiptNo As String
        Dim strAccReceiptNo As String
    End Structure

    ''' <summary>
    ''' Runs spr_Validate_mobile_receipt_data with the comma-separated serial numbers and stock
    ''' codes and returns its two result strings; item rows are built only when the procedure
    ''' reports no error.
    ''' </summary>
    Public Function ValidateMobileReceiptData(ByVal userCode As String, ByVal rolename As String, ByVal strMobileSerialNos As String, ByVal strStockCodes As String, ByVal userType As String) As MobileReceiptValidateResult
        Dim x As AuthorizationManager = New AuthorizationManager()
        Try
            Dim objcategoryMaster As New clsCategoryMasterHandler
            Dim paramList(5) As SqlParameter
            paramList(0) = New SqlParameter("@strMobileSerialNos", strMobileSerialNos)
            paramList(1) = New SqlParameter("@strStockCodes", strStockCodes)
            paramList(2) = New SqlParameter("@catCode", objcategoryMaster.getCategoryConstraintsCond(userType))
            ' The result outputs hold up to 4000 characters and the error flag up to 10; a VarChar
            ' output needs a declared size, or ADO.NET rejects the parameter.
            paramList(3) = New SqlParameter("@strMobileSrNoResult", SqlDbType.VarChar, 4000)
            paramList(3).Direction = ParameterDirection.Output
            paramList(4) = New SqlParameter("@strStockCodesResult", SqlDbType.VarChar, 4000)
            paramList(4).Direction = ParameterDirection.Output
            paramList(5) = New SqlParameter("@blnError", SqlDbType.VarChar, 10)
            paramList(5).Direction = ParameterDirection.Output
            ' Output values are written into paramList only once this call completes, which is why
            ' the results are read afterwards by index; reordering paramList would change which
            ' index holds which output.
            SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_Validate_mobile_receipt_data", paramList)

            Dim blnError As String
            Dim objMobileReceipt As MobileReceiptValidateResult = New MobileReceiptValidateResult()
            ' DBNull.ToString returns an empty string, so a NULL error flag from the procedure is
            ' read the same as no error.
            blnError = paramList(5).Value.ToString()
            objMobileReceipt.strMobileSnoResult = paramList(3).Value.ToString()
            objMobileReceipt.strStockCodeResult = paramList(4).Value.ToString()

            ' Because of Trim, a flag of only spaces also counts as valid; any other text, e.g.
            ' "1", leaves arrMobileReceipt Nothing.
            If Trim(blnError) = "" Then           'Returns true for valid data
                ' A failure inside GetMobileReceiptData is passed to fccException there and again
                ' by this method's Catch before it reaches the caller.
                objMobileReceipt.arrMobileReceipt = GetMobileReceiptData(strMobileSerialNos, strStockCodes)
            Else
                objMobileReceipt.arrMobileReceipt = Nothing
            End If
            Return objMobileReceipt
        Catch ex As Exception
            ' The error goes to fccException with a context message, then the same exception
            ' object is rethrown to the caller.
            Dim objException As New fccException()
            objException.GetErrorMessage(ex, "in validation of mobile receipt data clsStoreBusinessRulesHandler")
            Throw ex
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Pairs each serial number with the stock code at the same position and returns one
    ''' "serial|stk_code|model_code|stk_desc" string per position. Both lists are split on commas
    ''' without trimming, so the stock list must not have more entries than the serial list, or
    ''' indexing runs past Receipt; positions whose stock code matches no row stay Nothing.
    ''' </summary>
    Public Function GetMobileReceiptData(ByVal strMobileSerialNos As String, ByVal strStockCodes As String) As Array
        Try
            Dim intCount As Integer = 0
            Dim arrSerialNo() As String
            Dim arrStockCode() As String
            Dim Receipt() As String
            arrSerialNo = Split(strMobileSerialNos, ",")
            arrStockCode = Split(strStockCodes, ",")
            ' Receipt gets one slot per serial number; e.g. "S1,S2" gives indexes 0 and 1.
            ReDim Receipt(arrSerialNo.Length - 1)
            Dim stockParams(arrStockCode.Length - 1) As SqlParameter
            Dim paramNames(arrStockCode.Length - 1) As String
            ' Each stock code becomes its own parameter (@stk0, @stk1, ...), and only those names
            ' are joined into the IN list, so the codes themselves never enter the SQL text.
            For intCount = 0 To UBound(arrStockCode)
                paramNames(intCount) = "@stk" & intCount
                stockParams(intCount) = New SqlParameter(paramNames(intCount), arrStockCode(intCount))
            Next
            Dim str As String
            ' For codes "A,B" the query ends with In(@stk0,@stk1); an empty stock string still
            ' yields one parameter holding an empty string, since Split returns a single empty
            ' element.
            str = "SELECT stk_code, model_code, stk_desc from tbl_mst_stock where stk_code In(" & Join(paramNames, ",") & ")"
            Dim reader As SqlDataReader
            reader = SqlHelper.ExecuteReader(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, str, stockParams)

            Try
            ' Every returned row is compared with every requested code after trimming and
            ' upper-casing, so "a " from the table matches "A" from the input; a code listed twice
            ' fills both positions, each with its own serial.
            While reader.Read()
                For intCount = 0 To UBound(arrStockCode)
                    If Trim(reader("stk_code")).ToUpper() = Trim(arrStockCode(intCount)).ToUpper() Then
                        ' The stored stk_code is written as read from the row, not in the trimmed,
                        ' upper-cased form used for matching.
                        Receipt(intCount) = arrSerialNo(intCount) & "|" & reader("stk_code") & "|" & reader("model_code") & "|" & reader("stk_desc")
                    End If
                Next
            End While
            Finally
                ' Closing in Finally releases the reader even when a comparison or concatenation
                ' throws.
                reader.Close()
            End Try
            Return Receipt
        Catch ex As Exception
            Dim objException As New fccException()
            objException.GetErrorMessage(ex, "in validation of stock code during receipt number generation clsStoreBusinessRulesHandler")
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Calls spr_Generate_mobile_receipt and returns the procedure's two result strings together
    ''' with the new receipt number.
    ''' </summary>
    Public Function GenerateReceiptNo(ByVal userCode As String, ByVal rolename As String, ByVal strMobileSerialNos As String, ByVal strStockCodes As String, ByVal strRemarks As String, ByVal strLocCode As String, ByVal strUserCode As String, ByVal customs_info As Integer, ByVal userType As String) As MobileReceiptValidateResult
        Dim x As AuthorizationManager = New AuthorizationManager()
        Try
            Dim objcategoryMaster As New clsCategoryMasterHandler
            Dim paramList(9) As SqlParameter

            paramList(0) = New SqlParameter("@strMobileSerialNos", strMobileSerialNos)
            paramList(1) = New SqlParameter("@strStockCodes", strStockCodes)
            paramList(2) = New SqlParameter("@strRemarks", strRemarks)
            paramList(3) = New SqlParameter("@strLocCode", strLocCode)
            paramList(4) = New SqlParameter("@strUserCode", strUserCode)
            paramList(5) = New SqlParameter("@catCode", objcategoryMaster.getCategoryConstraintsCond(userType))
            paramList(6) = New SqlParameter("@strMobileSrNoResult", SqlDbType.VarChar, 4000)
            paramList(6).Direction = ParameterDirection.Output
            paramList(7) = New SqlParameter("@strStockCodesResult", SqlDbType.VarChar, 4000)
            paramList(7).Direction = ParameterDirection.Output
            ' The receipt number output is limited to 10 characters; a NULL comes back as an empty
            ' string, so callers see an empty strReceiptNo rather than Nothing.
            paramList(8) = New SqlParameter("@strReceiptNo", SqlDbType.VarChar, 10)
            paramList(8).Direction = ParameterDirection.Output
            paramList(9) = New SqlParameter("@customs_info", customs_info)
            SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_Generate_mobile_receipt", paramList)

            Dim strReceiptNo As String
            Dim objMobileReceipt As MobileReceiptValidateResult = New MobileReceiptValidateResult()
            strReceiptNo = paramList(8).Value.ToString()
            objMobileReceipt.strMobileSnoResult = paramList(6).Value.ToString()
            objMobileReceipt.strStockCodeResult = paramList(7).Value.ToString()
            objMobileReceipt.strReceiptNo = strReceiptNo
            Return objMobileReceipt
        Catch ex As Exception
            Dim objException As New fccException()
            objException.GetErrorMessage(ex, "in receipt number generation clsStoreBusinessRulesHandler")
            Throw ex
        Finally
        End Try
    End Function

    Public Function GenerateReceiptNoWithAcc(ByVal userCode As String, ByVal rolename As String, ByVal strMobileSerialNos As String, ByVal strStockCodes As String, ByVal strRemarks As String, ByVal strLocCode As String, ByVal strUserCode As String, ByVal customs_info As Integer, ByVal strAccCodes As String, ByVal strAccQtys As String, ByVal userType As String) As MobileReceiptValidateResult
        Dim x As AuthorizationManager = New AuthorizationManager()
        Try
            Dim objcategoryMaster As New clsCategoryMasterHandler
            Dim paramList(12) As SqlParameter

            paramList(0) = New SqlParameter("@strMobileSerialNos", strMobileSerialNos)
            paramList(1) = New SqlParameter("@strStockCodes", strStockCodes)
            paramList(2) = New SqlParameter("@strRemarks", strRemarks)
            paramList(3) = New SqlParameter("@strLocCode", strLocCode)
            paramList(4) = New SqlParameter("@strUserCode", strUserCode)
            paramList(5) = New SqlParameter("@catCode", objcategoryMaster.getCategoryConstraintsCond(userType))
            paramList(6) = New SqlParameter("@strMobileSrNoResult", SqlDbType.VarChar, 4000)
            paramList(6).Direction = ParameterDirection.Output
            paramList(7) = New SqlParameter("@strStockCodesResult", SqlDbType.VarChar, 4000)
            paramList(7).Direction = ParameterDirection.Output
            paramList(8) = New SqlParameter("@strReceiptNo", SqlDbType.VarChar, 10)
            paramList(8).Direction = ParameterDirection.Output
            paramList(9) = New SqlParameter("@customs_info", customs_info)
            paramList(10) = New SqlParameter("@strAccCodes", strAccCodes)
            paramList(11) = New SqlParameter("@strAccQtys", strAccQtys)
            ' Both receipt-number outputs are VarChar(10), so each value read back is at most 10
            ' characters.
            paramList(12) = New SqlParameter("@strAccReceiptNo", SqlDbType.VarChar, 10)
            paramList(12).Direction = ParameterDirection.Output
            SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_Generate_mobile_receipt_withAcc", paramList)

            Dim strReceiptNo As String, strAccReceiptNo As String
            Dim objMobileReceipt As MobileReceiptValidateResult = New MobileReceiptValidateResult()
            strReceiptNo = paramList(8).Value.ToString()
            strAccReceiptNo = paramList(12).Value.ToString()
            objMobileReceipt.strMobileSnoResult = paramList(6).Value.ToString()
            objMobileReceipt.strStockCodeResult = paramList(7).Value.ToString()
            objMobileReceipt.strReceiptNo = strReceiptNo
            objMobileReceipt.strAccReceiptNo = strAccReceiptNo
            Return objMobileReceipt
        Catch ex As Exception
            Dim objException As New fccException()
            objException.GetErrorMessage(ex, "in receipt number generation clsStoreBusinessRulesHandler")
            Throw ex
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Returns only the receipt number from spr_GenerateUsedPhoneReceipt; no category condition is
    ''' sent, and a failure is rethrown without being passed to fccException.
    ''' </summary>
    Public Function GenerateReceiptNoUsedPhone(ByVal strMobileSerialNos As String, ByVal strStockCodes As String, ByVal strRemarks As String, ByVal strLocCode As String, ByVal strUserCode As String, ByVal Customs_info As Integer) As String
        Try
            Dim paramList(6) As SqlParameter

            paramList(0) = New SqlParameter("@strMobileSerialNos", strMobileSerialNos)
            paramList(1) = New SqlParameter("@strStockCodes", strStockCodes)
            paramList(2) = New SqlParameter("@strRemarks", strRemarks)
            paramList(3) = New SqlParameter("@strLocCode", strLocCode)
            paramList(4) = New SqlParameter("@strUserCode", strUserCode)
            paramList(5) = New SqlParameter("@customs_info", Customs_info)
            paramList(6) = New SqlParameter("@strReceiptNo", SqlDbType.VarChar, 10)
            paramList(6).Direction = ParameterDirection.Output
            SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_GenerateUsedPhoneReceipt", paramList)

            Dim strReceiptNo As String
            ' An empty string results when the procedure leaves the output NULL.
            strReceiptNo = paramList(6).Value.ToString()
            Return strReceiptNo
        Catch ex As Exception
            Throw ex
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Sets cash on the tbl_str_receipt_hdr rows whose rec_no matches and returns the affected row
    ''' count, so 0 means no header had that number.
    ''' </summary>
    Public Function UpdateCashValue(ByVal rec_no As String, ByVal cash_value As String) As Integer
        Try
            Dim sql As String = ""
            sql &= "Update tbl_str_receipt_hdr set cash = @cash where rec_no = @rec_no"
            Dim cashParams(1) As SqlParameter
            ' If(value, String.Empty) turns Nothing into an empty string so each parameter always
            ' carries a value; a Nothing rec_no then matches only headers whose rec_no is empty.
            cashParams(0) = New SqlParameter("@cash", If(cash_value, String.Empty))
            cashParams(1) = New SqlParameter("@rec_no", If(rec_no, String.Empty))
            ' cash_value is sent as text; if the column is not text, the server converts the
            ' string, and a string it cannot convert makes the update fail and the exception is
            ' rethrown.
            Dim int_updated As Integer = SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, sql, cashParams)
            Return int_updated
        Catch ex As Exception
            Dim objException As New fccException()
            objException.GetErrorMessage(ex, "in receipt number generation clsStoreBusinessRulesHandler")
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Same inputs, outputs and result handling as GenerateReceiptNo, but runs
    ''' spr_Generate_mobile_receipt_stolen.
    ''' </summary>
    Public Function GenerateReceiptNoStolen(ByVal userCode As String, ByVal rolename As String, ByVal strMobileSerialNos As String, ByVal strStockCodes As String, ByVal strRemarks As String, ByVal strLocCode As String, ByVal strUserCode As String, ByVal customs_info As Integer, ByVal userType As String) As MobileReceiptValidateResult
        Dim x As AuthorizationManager = New AuthorizationManager()
        Try
            Dim objcategoryMaster As New clsCategoryMasterHandler
            Dim paramList(9) As SqlParameter

            paramList(0) = New SqlParameter("@strMobileSerialNos", strMobileSerialNos)
            paramList(1) = New SqlParameter("@strStockCodes", strStockCodes)
            paramList(2) = New SqlParameter("@strRemarks", strRemarks)
            paramList(3) = New SqlParameter("@strLocCode", strLocCode)
            paramList(4) = New SqlParameter("@strUserCode", strUserCode)
            paramList(5) = New SqlParameter("@catCode", objcategoryMaster.getCategoryConstraintsCond(userType))
            paramList(6) = New SqlParameter("@strMobileSrNoResult", SqlDbType.VarChar, 4000)
            paramList(6).Direction = ParameterDirection.Output
            paramList(7) = New SqlParameter("@strStockCodesResult", SqlDbType.VarChar, 4000)
            paramList(7).Direction = ParameterDirection.Output
            paramList(8) = New SqlParameter("@strReceiptNo", SqlDbType.VarChar, 10)
            paramList(8).Direction = ParameterDirection.Output
            paramList(9) = New SqlParameter("@customs_info", customs_info)
            SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_Generate_mobile_receipt_stolen", paramList)

            Dim strReceiptNo As String
            Dim objMobileReceipt As MobileReceiptValidateResult = New MobileReceiptValidateResult()
            ' Read only after ExecuteNonQuery returns, since output values are filled once the
            ' procedure has run.
            strReceiptNo = paramList(8).Value.ToString()
            objMobileReceipt.strMobileSnoResult = paramList(6).Value.ToString()
            objMobileReceipt.strStockCodeResult = paramList(7).Value.ToString()
            objMobileReceipt.strReceiptNo = strReceiptNo
            Return objMobileReceipt
        Catch ex As Exception
            Dim objException As New fccException()
            objException.GetErrorMessage(ex, "in receipt number generation clsStoreBusinessRulesHandler")
            Throw ex
        Finally
        End Try
    End Function
End Class
