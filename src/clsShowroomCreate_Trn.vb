' Wraps five stored procedures used when checking and issuing requisition receipts. The two
' Validate methods send a code string and return the procedure's result text through an output
' parameter. The two Get methods return an open data reader over the procedure's rows, which the
' caller must read and close. GenerateReqReceiptNo sends the codes, quantities, remarks, locations
' and users, and returns the receipt number the procedure creates.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports system.Configuration
Imports System.Web
Imports Security.com.security.arch

Public Class clsShowroomCreate_Trn

    'Validate the alloted stock codes
    Public Function ValidateReqReceiptData(ByVal strStockCodes As String) As String

        Try
            Dim arParams(1) As SqlClient.SqlParameter
            arParams(0) = New SqlClient.SqlParameter("@strStockCodes", strStockCodes)
            ' The result is capped at 6000 characters, and longer text is cut off. If the
            ' procedure never sets it, ToString on DBNull returns an empty string.
            arParams(1) = New SqlClient.SqlParameter("@strStockCodesResult", SqlDbType.VarChar, 6000)
            arParams(1).Direction = ParameterDirection.Output

            SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Validate_req_receipt_data", arParams)

            Return arParams(1).Value.ToString

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    'Validate the alloted Mobile Serial Number
    Public Function ValidateReqReceiptDataBySL(ByVal strStockCodes As String) As String

        ' Same call shape as ValidateReqReceiptData; only the procedure invoked differs, the one
        ' keyed by serial number.
        Try
            Dim arParams(1) As SqlClient.SqlParameter
            arParams(0) = New SqlClient.SqlParameter("@strStockCodes", strStockCodes)
            arParams(1) = New SqlClient.SqlParameter("@strStockCodesResult", SqlDbType.VarChar, 6000)
            arParams(1).Direction = ParameterDirection.Output

            SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Validate_req_receipt_data_by_sl", arParams)

            Return arParams(1).Value.ToString

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    Public Function GetRequestValidateData(ByVal strStockCodes As String, ByVal strQtys As String, ByVal strRmks As String) As SqlClient.SqlDataReader

        Try
            Dim arParams(2) As SqlClient.SqlParameter
            arParams(0) = New SqlClient.SqlParameter("@strStockCodes", strStockCodes)
            arParams(1) = New SqlClient.SqlParameter("@strQtys", strQtys)
            arParams(2) = New SqlClient.SqlParameter("@strRmks", strRmks)

            ' The reader is returned still open, so the caller owns it and must close it to
            ' release the connection it holds.
            Return SqlHelper.ExecuteReader(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Get_req_receipt_data", arParams)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Sends a serial value, destination location and remarks instead of the stock-code and
    ''' quantity strings used by GetRequestValidateData.
    ''' </summary>
    Public Function GetRequestValidateDataBySl(ByVal strmlsn As String, ByVal strtoLoc As String, ByVal strRmks As String) As SqlClient.SqlDataReader

        Try
            Dim arParams(2) As SqlClient.SqlParameter
            arParams(0) = New SqlClient.SqlParameter("@strmlsn", strmlsn)
            arParams(1) = New SqlClient.SqlParameter("@strtoLoc", strtoLoc)
            arParams(2) = New SqlClient.SqlParameter("@strRmks", strRmks)

            Return SqlHelper.ExecuteReader(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Get_req_receipt_dataBySl", arParams)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Function GenerateReqReceiptNo(ByVal strStockCodes As String, ByVal strQtys As String, ByVal strRemarks As String, ByVal shwLocCode As String, ByVal strUserCode As String, _
    ByVal strLocCode As String, ByVal strSessionUser As String) As String

        Try

            Dim arParams(7) As SqlClient.SqlParameter
            arParams(0) = New SqlClient.SqlParameter("@strStockCodes", strStockCodes)
            arParams(1) = New SqlClient.SqlParameter("@strQtys", strQtys)
            arParams(2) = New SqlClient.SqlParameter("@strRemarks", strRemarks)
            arParams(3) = New SqlClient.SqlParameter("@shwLocCode", shwLocCode)
            arParams(4) = New SqlClient.SqlParameter("@strUserCode", strUserCode)
            arParams(5) = New SqlClient.SqlParameter("@str_loc_code", strLocCode)
            arParams(6) = New SqlClient.SqlParameter("@strSessionUser", strSessionUser)
            ' The receipt number comes back through this output parameter, limited to 10
            ' characters; an unset value is returned as an empty string.
            arParams(7) = New SqlClient.SqlParameter("@strReceiptNo", SqlDbType.VarChar, 10)
            arParams(7).Direction = ParameterDirection.Output

            SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_Generate_req_receipt_by_sl", arParams)

            Dim strReceiptNo As String
            strReceiptNo = arParams(7).Value.ToString
            Return strReceiptNo

        Catch ex As Exception
            Throw ex
        End Try
    End Function
End Class
