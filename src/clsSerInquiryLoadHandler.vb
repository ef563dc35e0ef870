' Fetches service-inquiry listings as DataSets by calling two stored procedures through SqlHelper.
' Both methods build the connection string the same way: the current session's "DBConnection"
' value names an appSettings key, and that key's value is the connection string. A session holding
' that value must exist before either method is called. Any failure is passed to
' fccException.GetErrorMessage and then rethrown to the caller.
Imports System.Configuration
Imports System.Data.SqlClient
Imports System.Web
Public Class clsSerInquiryLoadHandler
    Public Function ListData(ByVal strSql As String, ByVal strDateFrom As Date, ByVal strDateTo As Date, ByVal strOption As String) As DataSet
        Try
            ' VB array bounds are inclusive, so (3) gives four slots, one for each procedure
            ' parameter, matched by name.
            Dim spParams(3) As SqlParameter
            spParams(0) = New SqlParameter("@valid_from_dt", strDateFrom)
            spParams(1) = New SqlParameter("@valid_to_dt", strDateTo)
            spParams(2) = New SqlParameter("@sqlsrt", strSql)
            spParams(3) = New SqlParameter("@option", strOption)
            Dim dstData As DataSet
            ' If the session has no DBConnection entry, ToString throws, and the catch below logs
            ' and rethrows it. The full result is loaded into the DataSet before returning.
            dstData = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_ser_inquiry_load", spParams)
            Return dstData
        Catch ex As Exception
            Dim objException As New fccException
            Dim strXMLError As String = " Listing data "
            objException.GetErrorMessage(ex, strXMLError)
            Throw ex
        End Try
    End Function

    Public Function ListDataVoidWarranty(ByVal strSql As String, ByVal strDateFrom As Date, ByVal strOption As String, ByVal ser_ord As String) As DataSet
        Try
            Dim spParams(3) As SqlParameter
            spParams(0) = New SqlParameter("@valid_from_dt", strDateFrom)
            spParams(1) = New SqlParameter("@sqlsrt", strSql)
            spParams(2) = New SqlParameter("@option", strOption)
            spParams(3) = New SqlParameter("@ser_ord", ser_ord)
            Dim dstData As DataSet
            dstData = SqlHelper.ExecuteDataset(ConfigurationSettings.AppSettings(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_ser_inquiry_load_void_warranty", spParams)
            Return dstData
        Catch ex As Exception
            Dim objException As New fccException
            ' This error text appends the exception message, while ListData logs only the fixed
            ' label.
            Dim strXMLError As String = " Listing data " & ex.Message
            objException.GetErrorMessage(ex, strXMLError)
            Throw ex
        End Try
    End Function

End Class
