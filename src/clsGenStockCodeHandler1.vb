' Searches stock items joined to their models, building the WHERE clause from whichever filters
' are non-empty and adding a matching named parameter for each.
Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data

Public Class clsGenStockCodeHandler1
#Region "Listing all Stock code method"
    Public Function listData(ByVal strCatagory As String, ByVal strStkCode As String, ByVal strStkDesc As String, ByVal strModel As String) As DataSet



        Dim strSQL As String
        Dim prmStock As New List(Of SqlParameter)

        ' The join condition is always present, so every optional filter can simply append an "
        ' and ..." clause.
        strSQL = "select MD.model_desc as model_desc, cat_code,stk_code,stk_desc from tbl_mst_stock ST, tbl_mst_model MD where(ST.model_code = MD.model_code)"
        If strStkCode <> "" Then
            strSQL = strSQL & " and stk_code =@stk_code"
            prmStock.Add(New SqlParameter("@stk_code", strStkCode))
        End If

        If strStkDesc <> "" Then
            ' This is a substring match: a filter of abc matches any description containing abc.
            ' The same pattern applies to the model filter below.
            strSQL = strSQL & " and stk_desc like '%' + @stk_desc + '%'"
            prmStock.Add(New SqlParameter("@stk_desc", strStkDesc))
        End If

        If strModel <> "" Then
            strSQL = strSQL & " and MD.model_code like '%' + @model_code + '%'"
            prmStock.Add(New SqlParameter("@model_code", strModel))
        End If

        ' The category values "0" and "1" mean no category filter, while any other value, such as
        ' "5", adds cat_code = '5'. An empty string is treated as a real category.
        If strCatagory <> "0" And strCatagory <> "1" Then
            strSQL = strSQL & " and cat_code = @cat_code"
            prmStock.Add(New SqlParameter("@cat_code", strCatagory))
        End If

        ' The list holds exactly the parameters whose clauses were appended, so the SQL and the
        ' array stay in step.
        Return SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL, prmStock.ToArray())

    End Function

#End Region


End Class
