' Looks up circuit reference rows for stock parts and returns them as open SqlDataReaders, which
' the caller must read and close. One lookup calls a stored procedure keyed by part code. The
' other builds a join of the stock, circuit reference and model tables with optional filters. Both
' log failures through fccException.GetErrorMessage and then rethrow the original exception. Both
' take the connection string from the application settings, under the key held in the session's
' "DBConnection" entry.
Option Explicit On

Imports System.Data.SqlClient
Imports RenleTec.fccException
Imports RenleTec.ZENVATRA_Constants
Imports System.web
Imports Security.com.security.util
Imports Security.com.security.arch

Public Class clsSerCctRefSearchHandler

    Public Function ListData(ByVal strPartCode As String) As SqlDataReader

        '	----------------------------------------------------------------------------------------------------
        '					List the values in the tbl_ser_cct_ref for a given stock code
        '   --------------------------------------------------------------------------------------------------


        Dim sqlParam As SqlParameter
        Dim sqlReader As SqlDataReader

        Try
            sqlParam = New SqlParameter("@stk_code", strPartCode)
            sqlReader = SqlHelper.ExecuteReader(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_List_tbl_ser_cct_ref", sqlParam)
            Return sqlReader
        Catch objException As Exception

            Dim objAppExp As New fccException

            Dim strLog As String = " Listing data for CCT reference "
            objAppExp.GetErrorMessage(objException, strLog)
            Throw objException
        End Try
    End Function


    Public Function ListData_v2(ByVal strPartCode As String, ByVal model_code As String, ByVal cct_ref As String) As SqlDataReader

        ' Records this method and class name with SecurityInfo before any query work starts.
        SecurityInfo.setMethodName("ListData_v2")
        SecurityInfo.setClsName("clsSerCctRefSearchHandler")

        Dim objAuthManager As New AuthorizationManager

        Dim sqlReader As SqlDataReader
        Dim strSQL As String
        Dim sqlParams As New List(Of SqlParameter)

        Try
            ' The base query joins each reference row to its stock and model rows, so a reference
            ' whose part or model is absent from the master tables is left out.
            strSQL = "select STK.stk_desc as part_desc , MDL.model_desc as model_desc , cct_ref, repair_module, ser_level, ser_code"
            strSQL &= " ,REF.stk_code from tbl_mst_stock STK, tbl_ser_cct_ref REF, tbl_mst_model MDL"
            strSQL &= " where MDL.model_code = REF.model_code and STK.stk_code=REF.stk_code "

            ' A model of "All" turns off the model filter, and an empty part code or circuit
            ' reference turns off that filter. With "All" and two empty strings, every joined row
            ' is returned.
            If model_code <> "All" Then
                strSQL &= " and REF.model_code=@model_code"
                sqlParams.Add(New SqlParameter("@model_code", If(model_code, "")))
            End If

            If strPartCode <> String.Empty Then
                strSQL &= " and REF.stk_code=@stk_code"
                sqlParams.Add(New SqlParameter("@stk_code", strPartCode))
            End If

            If cct_ref <> String.Empty Then
                strSQL &= " and REF.cct_ref=@cct_ref"
                sqlParams.Add(New SqlParameter("@cct_ref", cct_ref))
            End If


            sqlReader = SqlHelper.ExecuteReader(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, strSQL, sqlParams.ToArray())
            Return sqlReader

        Catch objException As Exception

            Dim objAppExp As New fccException

            Dim strLog As String = " Listing data for CCT reference "
            objAppExp.GetErrorMessage(objException, strLog)
            Throw objException
        End Try
    End Function
End Class
