' Looks up the model_cross_sel value of one model in tbl_mst_model and returns it as an open
' SqlDataReader.
Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data


Public Class clsGenCrossSellingInfoHandler
#Region "Listing Approach Category"
    ''' <summary>
    ''' The reader keeps its connection open until the caller closes it, and an unknown model code
    ''' yields a reader with no rows. Unlike the other handlers, errors here are not routed through
    ''' fccException.
    ''' </summary>
    Public Function ListData(ByVal strModelCode As String) As SqlDataReader
        Dim datReader As SqlDataReader
        Dim strSQL As String

        strSQL = "select model_cross_sel from tbl_mst_model where model_code = @model_code"

        Dim prmModel(0) As SqlParameter
        prmModel(0) = New SqlParameter("@model_code", strModelCode)

        datReader = SqlHelper.ExecuteReader(System.Configuration.ConfigurationSettings.AppSettings(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL, prmModel)
        Return datReader
    End Function
#End Region

End Class
