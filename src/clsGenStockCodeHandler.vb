' Builds stock lookup queries against the stock master table and returns the results as DataSets
' through SqlHelper. Each query finds its connection string in two steps. The current web
' session's "DBConnection" value is used as a key into the application settings, so these methods
' need an active HttpContext with that session entry set.
Imports System.Data.SqlClient
Imports RenleTec.fccException
Imports RenleTec.ZENVATRA_Constants
Imports System.web
Public Class clsGenStockCodeHandler


    ''' <summary>
    ''' Starts from an inner join of stock to model, so stock rows whose model_code has no model row
    ''' never appear. It then adds one AND clause and one parameter for each filter supplied. An
    ''' empty code, description or model skips its filter, and so does Nothing, which VB compares
    ''' equal to "". The code must match exactly, while description and model match anywhere in the
    ''' text.
    ''' </summary>
    Public Function listData(ByVal strCatagory As String, ByVal strStkCode As String, _
                                         ByVal strStkDesc As String, ByVal strModel As String) As DataSet

        'Listing the data from the Stock Table.

        Dim strSQL As String
        Dim sqlParams As New List(Of SqlParameter)

        Try
            strSQL = "select MD.model_desc as model_desc, cat_code,stk_code,stk_desc from tbl_mst_stock ST, tbl_mst_model MD where(ST.model_code = MD.model_code)"

            If strStkCode <> "" Then
                strSQL &= " and stk_code =@stk_code"
                sqlParams.Add(New SqlParameter("@stk_code", strStkCode))
            End If

            If strStkDesc <> "" Then
                strSQL &= " and stk_desc like '%' + @stk_desc + '%'"
                sqlParams.Add(New SqlParameter("@stk_desc", strStkDesc))
            End If

            If strModel <> "" Then
                strSQL &= " and MD.model_desc like '%' + @model_desc + '%'"
                sqlParams.Add(New SqlParameter("@model_desc", strModel))
            End If

            ' Category values "0" and "1" mean no category filter. Any other value, e.g. "02",
            ' adds cat_code = '02', and Nothing also reaches this branch and is sent as an empty
            ' string.
            If strCatagory <> "0" And strCatagory <> "1" Then
                strSQL &= " and cat_code = @cat_code"
                sqlParams.Add(New SqlParameter("@cat_code", If(strCatagory, "")))
            End If


            Return SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, strSQL, sqlParams.ToArray())
        Catch objException As Exception
            Throw objException
        End Try
    End Function

    Public Function GetStocksWithChange() As DataSet

        Try
            Dim strSql As String
            ' isnull turns a missing warranty_with_change into '', so those stocks sort first in
            ' the ascending order below.
            strSql = "select stk_code , isnull( warranty_with_change ,'') warranty_with_change from tbl_mst_stock "
            strSql &= "where cat_code ='02'  and active ='Y' "
            strSql &= "order by warranty_with_change , stk_code "

            Return SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, strSql)

        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' Runs the same query text as GetStocksWithChange: active stock in category '02', ordered by
    ''' warranty_with_change then stock code.
    ''' </summary>
    Public Function GetStocksWithChange2008() As DataSet

        Try
            Dim strSql As String
            strSql = "select stk_code , isnull( warranty_with_change ,'') warranty_with_change from tbl_mst_stock "
            strSql &= "where cat_code ='02'  and active ='Y' "
            strSql &= "order by warranty_with_change , stk_code "

            Return SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, strSql)

        Catch ex As Exception
            Throw ex
        End Try

    End Function

End Class
