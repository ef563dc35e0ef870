Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Configuration
Imports System.Web

Public Class clsSerPromotionInquiryHandler

    ''' <summary>
    ''' Passes the two dates, model code, stock code and active flag unchanged to the stored
    ''' procedure spr_ser_promotion_inquiry and returns its result sets as a DataSet. The dates are
    ''' bound as Date values, so no text conversion happens here. Failures go to
    ''' fccException.GetErrorMessage and are rethrown.
    ''' </summary>
    Public Function ListData(ByVal strDateFrom As Date, ByVal strDateTo As Date, ByVal strModelCode As String, ByVal strStkCode As String, ByVal strActive As String) As DataSet
        Try
            Dim params(4) As SqlParameter
            params(0) = New SqlParameter("@valid_from_dt", strDateFrom)
            params(1) = New SqlParameter("@valid_to_dt", strDateTo)
            params(2) = New SqlParameter("@model_code", strModelCode)
            params(3) = New SqlParameter("@stk_code", strStkCode)
            params(4) = New SqlParameter("@active", strActive)


            Dim ds As DataSet = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "spr_ser_promotion_inquiry", params)


            Return ds
        Catch ex As Exception
            Dim theError As New fccException
            Dim strMessage As String = " Listing data for promotional inquiry "
            theError.GetErrorMessage(ex, strMessage)
            Throw ex
        End Try
    End Function

End Class
