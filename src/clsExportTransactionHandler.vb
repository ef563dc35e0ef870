' Pulls export transaction headers and details for a date range and writes each set to a
' comma-separated file plus a history copy. The list methods return DataSets whose rows feed
' createTrnHdrFile and createTrnDetFile, which read fixed column names, so each list result must
' go to the matching file method. The 2008 variants run exactly the same SQL as their
' counterparts. Files are written to the root of drive C:, where the working file is deleted and
' recreated on each run and then copied over any history file of the given name.
Imports System.Data.SqlClient
Imports Microsoft.ApplicationBlocks.Data
Imports System.IO
Public Class clsExportTransactionHandler

#Region " Listing all Data method "
    Public Function listDataTrnHdr(ByVal dtFrom As Date, ByVal dtTo As Date) As DataSet
        Try

            Dim dsTrnHdr As DataSet

            Dim strSQL As String

            Dim prmTrnHdr(1) As SqlParameter
            prmTrnHdr(0) = New SqlParameter("@dtFrom", dtFrom)
            prmTrnHdr(1) = New SqlParameter("@dtTo", dtTo)

            ' The nested convert turns trn_dt into dd/mm/yyyy text and back again, which drops the
            ' time, so both bounds are inclusive by calendar day. For example, a row stamped in
            ' the evening of dtTo still matches when dtTo is passed at midnight. The dates travel
            ' as parameters, not as text inside the SQL.
            strSQL = "select * from tbl_fcc_export_trn_Hdr where convert(datetime,convert(char(13),trn_dt,103),103) >=@dtFrom and convert(datetime,convert(char(13),trn_dt,103),103) <=@dtTo"

            dsTrnHdr = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL, prmTrnHdr)
            Return dsTrnHdr
        Catch exp As Exception
            Dim ex As New fccException
            ex.GetErrorMessage(exp, "in list DataTrnHdr of clsExportTransactionHandler ")
            Throw exp
        End Try
    End Function
    ''' <summary>
    ''' Same query and parameters as listDataTrnHdr, and its error note also names listDataTrnHdr.
    ''' </summary>
    Public Function listDataTrnHdr2008(ByVal dtFrom As Date, ByVal dtTo As Date) As DataSet
        Try

            Dim dsTrnHdr As DataSet

            Dim strSQL As String

            Dim prmTrnHdr(1) As SqlParameter
            prmTrnHdr(0) = New SqlParameter("@dtFrom", dtFrom)
            prmTrnHdr(1) = New SqlParameter("@dtTo", dtTo)

            strSQL = "select * from tbl_fcc_export_trn_Hdr where convert(datetime,convert(char(13),trn_dt,103),103) >=@dtFrom and convert(datetime,convert(char(13),trn_dt,103),103) <=@dtTo"

            dsTrnHdr = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL, prmTrnHdr)
            Return dsTrnHdr
        Catch exp As Exception
            Dim ex As New fccException
            ex.GetErrorMessage(exp, "in list DataTrnHdr of clsExportTransactionHandler ")
            Throw exp
        End Try
    End Function
    Public Function listDataTrnDet(ByVal dtFrom As Date, ByVal dtTo As Date) As DataSet
        Try

            Dim dsTrnDet As DataSet

            Dim strSQL As String

            Dim prmTrnDet(1) As SqlParameter
            prmTrnDet(0) = New SqlParameter("@dtFrom", dtFrom)
            prmTrnDet(1) = New SqlParameter("@dtTo", dtTo)

            ' This join pairs each detail row with its header on trn_no, and the date filter
            ' applies to the header's trn_dt, so details are selected by their header's date.
            ' Because select * returns both tables' columns, the DataTable renames the header's
            ' duplicates (for example trn_no1), and drows("trn_no") later reads the detail copy.
            strSQL = "select * from tbl_fcc_export_trn_det a,tbl_fcc_export_trn_hdr b "
            strSQL = strSQL & " where convert(datetime,convert(char(13),b.trn_dt,103),103) >= @dtFrom"
            strSQL = strSQL & " and convert(datetime,convert(char(13),b.trn_dt,103),103) <=@dtTo"
            strSQL = strSQL & " and a.trn_no=b.trn_no"

            dsTrnDet = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL, prmTrnDet)
            Return dsTrnDet
        Catch exp As Exception
            Dim ex As New fccException
            ex.GetErrorMessage(exp, "in list DataTrnDet of clsExportTransactionHandler ")
            Throw exp
        End Try
    End Function
    ''' <summary>
    ''' Same query and parameters as listDataTrnDet.
    ''' </summary>
    Public Function listDataTrnDet2008(ByVal dtFrom As Date, ByVal dtTo As Date) As DataSet
        Try

            Dim dsTrnDet As DataSet

            Dim strSQL As String

            Dim prmTrnDet(1) As SqlParameter
            prmTrnDet(0) = New SqlParameter("@dtFrom", dtFrom)
            prmTrnDet(1) = New SqlParameter("@dtTo", dtTo)

            strSQL = "select * from tbl_fcc_export_trn_det a,tbl_fcc_export_trn_hdr b "
            strSQL = strSQL & " where convert(datetime,convert(char(13),b.trn_dt,103),103) >= @dtFrom"
            strSQL = strSQL & " and convert(datetime,convert(char(13),b.trn_dt,103),103) <=@dtTo"
            strSQL = strSQL & " and a.trn_no=b.trn_no"

            dsTrnDet = SqlHelper.ExecuteDataset(System.Configuration.ConfigurationSettings.AppSettings(System.Web.HttpContext.Current.Session("DBConnection").ToString), CommandType.Text, strSQL, prmTrnDet)
            Return dsTrnDet
        Catch exp As Exception
            Dim ex As New fccException
            ex.GetErrorMessage(exp, "in list DataTrnDet of clsExportTransactionHandler ")
            Throw exp
        End Try
    End Function
#End Region
#Region "create Transaction Header File "
    ''' <summary>
    ''' strFileName and strHistoryFileName are bare names: .csv is appended to each, and both files
    ''' land directly under C:\.
    ''' </summary>
    Public Function createTrnHdrFile(ByVal dsTrnHdr As DataSet, ByVal strFileName As String, ByVal strHistoryFileName As String) As Object
        Try
            Dim drows As DataRow
            Dim dsRows As DataTable = dsTrnHdr.Tables(0)
            Dim trnDate As Date
            Dim custCode As String
            Dim wareCode As String
            Dim trnNo As String
            Dim costCenter As String

            Dim path As String = "C:\"
            Dim pathBackup As String = "C:\"

            path += strFileName + ".csv"
            pathBackup += strHistoryFileName + ".csv"

            ' File.Delete does nothing when the file is absent, so the first run needs no special
            ' case. Deleting first makes each run replace the previous output rather than extend
            ' it.
            File.Delete(path)
            Dim fsin As TextWriter
            fsin = File.CreateText(path)
            Dim i As Integer

            ' Writes one line per header row in query order; an empty table still yields an empty
            ' file and a history copy. A DBNull in any of the columns read here fails the
            ' conversion to String or Date and ends in the Catch.
            For i = 0 To dsRows.Rows.Count - 1
                drows = dsRows.Rows(i)
                trnNo = drows("trn_no")

                custCode = drows("custm_code")
                wareCode = drows("ware_code")
                trnDate = drows("trn_dt")
                costCenter = drows("cost_center")

                ' The field order is trn_no, trn_dt, custm_code, ware_code, cost_center, and
                ' trnDate is formatted by the server's current culture.
                fsin.WriteLine("{0},{1},{2},{3},{4}", trnNo, trnDate, custCode, wareCode, costCenter)
            Next
            fsin.Close()
            ' The writer is closed before the copy so the content is flushed to disk; True
            ' overwrites an existing history file of the same name.
            File.Copy(path, pathBackup, True)

        Catch exp As Exception
            Dim ex As New fccException
            ex.GetErrorMessage(exp, "in createTrnHdrFile of clsExportTransactionHandler")
            Throw exp
        End Try
    End Function
#End Region
#Region "create Transaction Detail File "
    Public Function createTrnDetFile(ByVal dsTrnDet As DataSet, ByVal strFileName As String, ByVal strHistoryFileName As String) As Object
        Try
            Dim drows As DataRow
            Dim dsRows As DataTable = dsTrnDet.Tables(0)
            Dim lineNo As Integer
            Dim netValue As Decimal
            Dim qty As Integer
            Dim trnNo As String
            Dim stkCode As String


            Dim path As String = "C:\"
            Dim pathBackup As String = "C:\"

            path += strFileName + ".csv"
            pathBackup += strHistoryFileName + ".csv"

            File.Delete(path)
            Dim fsin As TextWriter
            fsin = File.CreateText(path)
            Dim i As Integer

            For i = 0 To dsRows.Rows.Count - 1
                drows = dsRows.Rows(i)
                trnNo = drows("trn_no")

                stkCode = drows("stk_code")
                ' lineNo and qty are Integer and netValue is Decimal, so these columns convert
                ' implicitly. A NULL or non-numeric value throws and ends in the Catch.
                lineNo = drows("line_no")
                qty = drows("qty")
                netValue = drows("net_value")

                ' The field order is trn_no, line_no, stk_code, qty, net_value.
                fsin.WriteLine("{0},{1},{2},{3},{4}", trnNo, lineNo, stkCode, qty, netValue)
            Next
            fsin.Close()
            ' The copy follows Close so the history file receives the complete content.
            File.Copy(path, pathBackup, True)

        Catch exp As Exception
            Dim ex As New fccException
            ex.GetErrorMessage(exp, "in createTrnDetFile of clsExportTransactionHandler")
            Throw exp
        End Try
    End Function
#End Region
End Class
