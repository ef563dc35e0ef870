' Exports stock transfers within a date range to a CSV file with a history copy. listData selects
' tbl_fcc_export_transfer rows by a day-only comparison of trn_dt. createTransferFile writes each
' row's stk_code, loc_code_from, loc_code_to, trn_dt and qty in that order to a file under C:\,
' then copies it to the history name, overwriting any earlier copy.
Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data
Imports System.IO
Public Class clsExportTransferHandler

#Region " Listing all Data method "

    Public Function listData(ByVal dtFrom As Date, ByVal dtTo As Date) As DataSet
        Try

            Dim dsXfer As DataSet
            Dim strSQL As String

            Dim prmXfer(1) As SqlParameter
            prmXfer(0) = New SqlParameter("@dtFrom", dtFrom)
            prmXfer(1) = New SqlParameter("@dtTo", dtTo)

            ' The double convert with style 103 strips the time, so both bounds are inclusive
            ' whole days.
            strSQL = "select * from tbl_fcc_export_transfer where convert(datetime,convert(char(13),trn_dt,103),103) >=@dtFrom and convert(datetime,convert(char(13),trn_dt,103),103) <=@dtTo"

            dsXfer = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL, prmXfer)
            Return dsXfer
        Catch exp As Exception
            Dim ex As New fccException
            ex.GetErrorMessage(exp, "on Listdata() of clsExportTransferHandler")
            Throw exp
        End Try
    End Function
#End Region
#Region " Listing all Data method "

    Public Function createTransferFile(ByVal dsTransfer As DataSet, ByVal strFileName As String, _
            ByVal strHistoryFileName As String) As Object
        Try
            Dim drows As DataRow
            Dim dsRows As DataTable = dsTransfer.Tables(0)

            Dim trnDate As Date
            Dim quantity As Integer
            Dim stk_code As String
            Dim loc_code_from As String
            Dim loc_code_to As String
            Dim path As String = "C:\"
            Dim pathBackup As String = "C:\"
            path += strFileName + ".csv"
            pathBackup += strHistoryFileName + ".csv"
            ' Deleting first is harmless when the file is absent and ensures the file holds only
            ' this run's rows.
            File.Delete(path)
            Dim fsin As TextWriter
            fsin = File.CreateText(path)
            Dim i As Integer

            For i = 0 To dsRows.Rows.Count - 1
                drows = dsRows.Rows(i)
                stk_code = drows("stk_code")

                loc_code_from = drows("loc_code_from")
                loc_code_to = drows("loc_code_to")
                ' trn_dt and qty convert implicitly to Date and Integer, so a NULL in either
                ' column throws and ends in the Catch.
                trnDate = drows("trn_dt")
                quantity = drows("qty")

                fsin.WriteLine("{0},{1},{2},{3},{4}", stk_code, loc_code_from, loc_code_to, trnDate, quantity)

            Next
            ' The writer is closed before the copy so the history file gets the flushed content.
            fsin.Close()
            File.Copy(path, pathBackup, True)


        Catch exp As Exception
            Dim ex As New fccException
            ex.GetErrorMessage(exp, "on createTransferFile of clsExportTransferHandler")
            Throw exp
        End Try

    End Function
#End Region
End Class
