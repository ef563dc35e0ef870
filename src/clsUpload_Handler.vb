' Runs the spr_Export_Transaction stored procedure and lists the rows of tbl_fcc_upload.
' InsertData and InsertData2008 make the same call and return the procedure's @errMsg output.
' listData and listData2008 run the same query and return an open SqlDataReader. The connection
' string comes from the appSettings key named in the session's DBConnection entry.
Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data
Public Class clsUpload_Handler

#Region " Insert Method "
    Public Function InsertData() As String
        Try
            Dim prmPurchase(0) As SqlParameter
            ' @errMsg is sized at five characters, so a longer value arrives cut to its first
            ' five. A NULL comes back as an empty string through DBNull.ToString.
            prmPurchase(0) = New SqlParameter("@errMsg", SqlDbType.VarChar, 5)
            prmPurchase(0).Direction = ParameterDirection.Output
            ' AppSettings.Get performs the same key lookup as the indexer used elsewhere in these
            ' handlers.
            SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, _
       "spr_Export_Transaction", prmPurchase)
            Dim strretVal As String
            strretVal = prmPurchase(0).Value.ToString
            Return strretVal
        Catch exp As Exception
            Dim ex As New fccException
            ex.GetErrorMessage(exp, "during Insert Data() of clsUpload_Handler")
            Throw exp
        End Try
    End Function
    ''' <summary>
    ''' Identical to InsertData: same procedure, same output parameter, and the same error note.
    ''' </summary>
    Public Function InsertData2008() As String
        Try
            Dim prmPurchase(0) As SqlParameter
            prmPurchase(0) = New SqlParameter("@errMsg", SqlDbType.VarChar, 5)
            prmPurchase(0).Direction = ParameterDirection.Output
            SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.StoredProcedure, _
       "spr_Export_Transaction", prmPurchase)
            Dim strretVal As String
            strretVal = prmPurchase(0).Value.ToString
            Return strretVal
        Catch exp As Exception
            Dim ex As New fccException
            ex.GetErrorMessage(exp, "during Insert Data() of clsUpload_Handler")
            Throw exp
        End Try
    End Function
#End Region

#Region " Listing all Data method "
    ''' <summary>
    ''' The returned reader keeps its connection open until the caller closes it, and it yields
    ''' every column of every row in tbl_fcc_upload.
    ''' </summary>
    Public Function listData() As SqlDataReader
        Try

            Dim dsPurchase As SqlDataReader
            Dim strSQL As String
            strSQL = "select * from tbl_fcc_upload"

            dsPurchase = SqlHelper.ExecuteReader(System.Configuration.ConfigurationSettings.AppSettings(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL)
            Return dsPurchase
        Catch exp As Exception
            Dim ex As New fccException
            ex.GetErrorMessage(exp, "during list Data() of clsUpload_Handler")
            Throw exp
        End Try
    End Function

    ''' <summary>
    ''' Identical to listData: same query, same open reader, and the same error note.
    ''' </summary>
    Public Function listData2008() As SqlDataReader
        Try

            Dim dsPurchase As SqlDataReader
            Dim strSQL As String
            strSQL = "select * from tbl_fcc_upload"

            dsPurchase = SqlHelper.ExecuteReader(System.Configuration.ConfigurationSettings.AppSettings(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL)
            Return dsPurchase
        Catch exp As Exception
            Dim ex As New fccException
            ex.GetErrorMessage(exp, "during list Data() of clsUpload_Handler")
            Throw exp
        End Try
    End Function

#End Region


End Class
