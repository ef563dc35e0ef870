Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
''' <summary>
''' Reads modules from tbl_umt_module, using the connection string named by session "DBConnection".
''' </summary>
Public Class clsModuleMasterHandler
    
    Public Function LoadData(ByRef objClassData As clsModuleMaster) As Boolean
        Dim intId As Integer = objClassData.module_id
        Dim strSQL As String
        Dim arParams(0) As SqlParameter
        Dim srdReader As SqlDataReader
        strSQL = "SELECT module_id,module_name" & _
                 " FROM tbl_umt_module" & _
                 " WHERE module_id = " & intId

        arParams(0) = New SqlParameter("@strSQL", strSQL)

        srdReader = SqlHelper.ExecuteReader(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, "sp_ResSelect", arParams)

        Try
            While srdReader.Read()
                objClassData.module_id = CType(srdReader("module_id"), Integer)
                objClassData.module_name = CType(srdReader("module_name"), String)
            End While
        Finally
            ' Closing in Finally releases the reader even if a conversion fails on a null column.
            srdReader.Close()
        End Try

        Return True

    End Function

    Public Function listData() As DataSet
        Dim dtsData As DataSet
        Dim strQuery As String

        ' Lists all modules sorted by name, returning only the id and name columns.
        strQuery = "select module_id,module_name from tbl_umt_module order by module_name"

        dtsData = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strQuery)
        Return dtsData


    End Function

End Class
