''' <summary>
''' The export handlers write to "C:\" & name & ".csv". Under MONO_IOMAP=all Mono reads that as the
''' relative path C:/name.csv, so the files land in the folder C: of the current directory.
''' </summary>
Public Class ExportTests

    <Fact>
    Public Sub WritesTransactionHeaderAndDetailFiles()
        Harness.Run(Sub()
                        ' This creates the "C:" folder under the current directory, so the
                        ' relative path the handlers write to exists before any file is written.
                        Directory.CreateDirectory(Path.Combine(Directory.GetCurrentDirectory(), "C:"))
                        Dim header As New DataSet
                        ' The expected lines list the values in this column order, joined by
                        ' commas with no quoting. Adding, removing or reordering a column changes
                        ' every expected line.
                        header.Tables.Add().Columns.AddRange(New DataColumn() {New DataColumn("trn_no"), New DataColumn("trn_dt", GetType(Date)),
                            New DataColumn("custm_code"), New DataColumn("ware_code"), New DataColumn("cost_center")})
                        ' The first row has a time of day, and the next row has a date at
                        ' midnight. Both are converted through Date.ToString().
                        header.Tables(0).Rows.Add("I0001", #3/7/2014 10:15:00 AM#, "C100", "W01", "CC7")
                        header.Tables(0).Rows.Add("I0002", #3/8/2014#, "C200", "W02", "CC8")
                        Dim handler As New clsExportTransactionHandler
                        ' Each create call takes two names and writes the same rows to both files:
                        ' one under the first name and one under the history name.
                        handler.createTrnHdrFile(header, "renletec_trnhdr", "renletec_trnhdr_hist")
                        ' The dates are expected in the current culture's Date.ToString() form.
                        ' Building the expected text the same way keeps the assertion valid under
                        ' any culture.
                        Dim expected As String() = {"I0001," & #3/7/2014 10:15:00 AM#.ToString() & ",C100,W01,CC7", "I0002," & #3/8/2014#.ToString() & ",C200,W02,CC8"}
                        Assert.Equal(expected, File.ReadAllLines("C:\renletec_trnhdr.csv"))
                        Assert.Equal(expected, File.ReadAllLines("C:\renletec_trnhdr_hist.csv"))

                        Dim detail As New DataSet
                        detail.Tables.Add().Columns.AddRange(New DataColumn() {New DataColumn("trn_no"), New DataColumn("line_no", GetType(Integer)),
                            New DataColumn("stk_code"), New DataColumn("qty", GetType(Integer)), New DataColumn("net_value", GetType(Decimal))})
                        detail.Tables(0).Rows.Add("I0001", 1, "NK6600", 2, 120D)
                        detail.Tables(0).Rows.Add("I0001", 2, "CHG01", 1, 7.25D)
                        handler.createTrnDetFile(detail, "renletec_trndet", "renletec_trndet_hist")
                        ' The Decimal values print without padding: 120D gives "120" and 7.25D
                        ' gives "7.25".
                        expected = {"I0001,1,NK6600,2,120", "I0001,2,CHG01,1,7.25"}
                        Assert.Equal(expected, File.ReadAllLines("C:\renletec_trndet.csv"))
                        Assert.Equal(expected, File.ReadAllLines("C:\renletec_trndet_hist.csv"))
                    End Sub)
    End Sub

    <Fact>
    Public Sub WritesTransferFile()
        Harness.Run(Sub()
                        Directory.CreateDirectory(Path.Combine(Directory.GetCurrentDirectory(), "C:"))
                        Dim transfer As New DataSet
                        transfer.Tables.Add().Columns.AddRange(New DataColumn() {New DataColumn("stk_code"), New DataColumn("loc_code_from"),
                            New DataColumn("loc_code_to"), New DataColumn("trn_dt", GetType(Date)), New DataColumn("qty", GetType(Integer))})
                        transfer.Tables(0).Rows.Add("NK6600", "S01", "W01", #3/7/2014#, 4)
                        ' Call New ...() runs the method on a fresh instance without a named
                        ' variable.
                        Call New clsExportTransferHandler().createTransferFile(transfer, "renletec_xfer", "renletec_xfer_hist")
                        Dim expected As String() = {"NK6600,S01,W01," & #3/7/2014#.ToString() & ",4"}
                        Assert.Equal(expected, File.ReadAllLines("C:\renletec_xfer.csv"))
                        Assert.Equal(expected, File.ReadAllLines("C:\renletec_xfer_hist.csv"))
                    End Sub)
    End Sub

    <Fact>
    Public Sub NullValueStopsTheExportAndIsLogged()
        Harness.Run(Sub()
                        Directory.CreateDirectory(Path.Combine(Directory.GetCurrentDirectory(), "C:"))
                        Dim transfer As New DataSet
                        transfer.Tables.Add().Columns.AddRange(New DataColumn() {New DataColumn("stk_code"), New DataColumn("loc_code_from"),
                            New DataColumn("loc_code_to"), New DataColumn("trn_dt", GetType(Date)), New DataColumn("qty", GetType(Integer))})
                        ' A DBNull trn_dt cannot be turned into a Date, so writing this row fails.
                        transfer.Tables(0).Rows.Add("NK6600", "S01", "W01", DBNull.Value, 4)
                        ' TestLog.Appended returns the log text written while the lambda runs.
                        ' Assert.Throws passing shows that the InvalidCastException still reaches
                        ' the caller after the handler has logged it.
                        Dim log As String = TestLog.Appended(Sub() Assert.Throws(Of InvalidCastException)(Function() New clsExportTransferHandler().createTransferFile(transfer, "renletec_xfer_null", "renletec_xfer_null_hist")))
                        ' The log entry holds both the error text and the method and class names,
                        ' so a failed export can be traced to its handler.
                        Assert.Contains("A value could not be converted. ", log)
                        Assert.Contains("on createTransferFile of clsExportTransferHandler", log)
                    End Sub)
    End Sub

End Class
