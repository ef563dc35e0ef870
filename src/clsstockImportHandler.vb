' Runs a stock import through the database. The read methods count import rows still pending and
' fetch the last upload details; the write methods call the import and upload-update procedures.
' InsertData and InsertData2008 contain the same code, as do listData and listData2008. Every
' method connects through the appSettings key named by the session entry "DBConnection". On
' failure, each method passes the exception and a context string to fccException.GetErrorMessage,
' then rethrows it.
Imports System.Data.SqlClient
Imports System.Configuration
Imports System.Web

Public Class clsstockImportHandler

    Public Function InsertData(strUserCode As String, iStockCodeCount As Int32) As String

        Try
            Dim sqlParam(2) As SqlParameter
            sqlParam(0) = New SqlParameter("@user_code", strUserCode)
            sqlParam(1) = New SqlParameter("@read_count_stk", iStockCodeCount)
            sqlParam(2) = New SqlParameter("@message", SqlDbType.VarChar, 10)
            sqlParam(2).Direction = ParameterDirection.Output

            Dim intRes As Integer = SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_fcc_stock_import", sqlParam)
            InsertData = sqlParam(2).Value.ToString()

        Catch Exp As Exception
            Dim objfccException As New fccException()
            objfccException.GetErrorMessage(Exp, "while executing spr_fcc_stock_import")
            Throw Exp
        End Try

    End Function
    '**************************************************************
    Public Function InsertData2008(strUserCode As String, iStockCodeCount As Int32) As String

        ' Makes exactly the same call as InsertData and returns the same @message.
        Try
            Dim sqlParam(2) As SqlParameter
            sqlParam(0) = New SqlParameter("@user_code", strUserCode)
            sqlParam(1) = New SqlParameter("@read_count_stk", iStockCodeCount)
            sqlParam(2) = New SqlParameter("@message", SqlDbType.VarChar, 10)
            sqlParam(2).Direction = ParameterDirection.Output

            Dim intRes As Integer = SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_fcc_stock_import", sqlParam)
            InsertData2008 = sqlParam(2).Value.ToString()

        Catch Exp As Exception
            Dim objfccException As New fccException()
            objfccException.GetErrorMessage(Exp, "while executing spr_fcc_stock_import")
            Throw Exp
        End Try

    End Function
    '************************************************************
    Public Function listData() As SqlDataReader

        ' Returns an open SqlDataReader holding one count: import rows still marked data_read='N'
        ' whose stk_code is not in tbl_mst_stock. The caller owns the reader and must Read that
        ' single value and then Close it. Under SQL rules, if any tbl_mst_stock.stk_code is NULL,
        ' the NOT IN test is never true and the count is 0. count(stk_code) also skips rows whose
        ' code is NULL.
        Try

            Dim strSQL As String
            strSQL = "select count(stk_code) from tbl_fcc_stock_import where data_read='N' " & _
                        "and stk_code not in ( select stk_code from tbl_mst_stock)"

            Dim drStockCount As SqlDataReader = SqlHelper.ExecuteReader(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, strSQL)
            Return drStockCount

        Catch Exp As Exception
            Dim objfccException As New fccException()
            objfccException.GetErrorMessage(Exp, "while executing listData in clsStockImportHandler")
            Throw Exp
        End Try

    End Function
    '*********************************************************
    Public Function listData2008() As SqlDataReader

        ' Uses the same query and the same reader ownership as listData.
        Try

            Dim strSQL As String
            strSQL = "select count(stk_code) from tbl_fcc_stock_import where data_read='N' " & _
                        "and stk_code not in ( select stk_code from tbl_mst_stock)"

            Dim drStockCount As SqlDataReader = SqlHelper.ExecuteReader(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, strSQL)
            Return drStockCount

        Catch Exp As Exception
            Dim objfccException As New fccException()
            objfccException.GetErrorMessage(Exp, "while executing listData in clsStockImportHandler")
            Throw Exp
        End Try

    End Function

    '**********************************************************
    Public Function fetchUploadData() As SqlDataReader

        ' Returns an open reader over last_imp_dt and imp_user_code for every row of
        ' tbl_fcc_upload. The caller must close it.
        Try

            Dim strSQL As String

            strSQL = "select last_imp_dt,imp_user_code from tbl_fcc_upload"
            Return SqlHelper.ExecuteReader(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, strSQL)

        Catch Exp As Exception
            Dim objfccException As New fccException()
            objfccException.GetErrorMessage(Exp, "while executing fetchUploadData() in clsStockImportHandler")
            Throw Exp
        End Try
    End Function

    Public Function UpdateDataStkImp(strTrnType As String, strUserCode As String, iStockCodeCount As Int32) As Boolean

        Try
            Dim sqlParam(2) As SqlParameter
            sqlParam(0) = New SqlParameter("@trn_type", strTrnType)
            sqlParam(1) = New SqlParameter("@loc_code", strUserCode)
            sqlParam(2) = New SqlParameter("@stk_code", iStockCodeCount)

            Dim intRes As Integer = SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.StoredProcedure, "spr_Update_tbl_fcc_upload_stk", sqlParam)

            If intRes = 0 Then
                Return False
            Else
                Return True
            End If

        Catch Exp As Exception
            Dim objfccException As New fccException()
            objfccException.GetErrorMessage(Exp, "while executing UpdateDataStkImp() in clsStockImportHandler")
            Throw Exp
        End Try


    End Function



End Class
