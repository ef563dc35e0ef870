Imports System.Configuration
Imports System.Data.SqlClient

''' <summary>
''' Rows the showroom report tests read. No job of these reports writes them, so they are made by
''' parameterised INSERTs; codes start with the test's own prefix.
''' </summary>
Friend Module ShowroomReportsOneData

    Function Connection() As String
        Return ConfigurationManager.AppSettings(HttpContext.Current.Session("DBConnection").ToString())
    End Function

    ''' <summary>Runs sql with the values as @p0, @p1, …</summary>
    Sub Exec(ByVal sql As String, ByVal ParamArray values() As Object)
        Dim parms(values.Length - 1) As SqlParameter
        For i As Integer = 0 To values.Length - 1
            parms(i) = New SqlParameter("@p" & i, If(values(i), DBNull.Value))
        Next
        SqlHelper.ExecuteNonQuery(Connection(), CommandType.Text, sql, parms)
    End Sub

    Sub Location(ByVal code As String, ByVal type As String, ByVal type2 As String, Optional ByVal warehouse As String = Nothing)
        Exec("insert into tbl_mst_location (loc_code, loc_name, loc_type, loc_type2, active, warehouse_code) values (@p0, @p1, @p2, @p3, 'Y', @p4)",
             code, code & " shop", type, type2, warehouse)
    End Sub

    Sub Stock(ByVal code As String, ByVal model As String, ByVal cat As String, ByVal price As Decimal, Optional ByVal saving As Decimal = 0)
        Exec("insert into tbl_mst_stock (stk_code, model_code, cat_code, active, stk_desc, sel_price, shelf_price, upd_by, lty_per, saving) values (@p0, @p1, @p2, 'Y', @p3, @p4, @p4, 'TESTER', 0, @p5)",
             code, model, cat, code & " item", price, saving)
    End Sub

    Sub Model(ByVal code As String, ByVal brand As String)
        Exec("insert into tbl_mst_model (model_code, model_desc, brand_code, active) values (@p0, @p1, @p2, 'Y')", code, code & " model", brand)
    End Sub

    Sub OnHand(ByVal loc As String, ByVal stk As String, ByVal type As String, ByVal qty As Integer)
        Exec("insert into tbl_gen_stock_on_hand (loc_code, stk_code, mobile_type, qty) values (@p0, @p1, @p2, @p3)", loc, stk, type, qty)
    End Sub

    Sub Invoice(ByVal inv As String, ByVal loc As String, ByVal dt As Date, ByVal user As String, ByVal total As Decimal)
        Exec("insert into tbl_sal_invoice_hdr (inv_no, trn_dt, offer_no, loc_code, custm_code, user_code, total_final_price, offer_discount) values (@p0, @p1, 0, @p2, 1, @p3, @p4, 0)",
             inv, dt, loc, user, total)
    End Sub

    Sub InvoiceLine(ByVal inv As String, ByVal stk As String, ByVal model As String, ByVal cat As String, ByVal qty As Integer, ByVal price As Decimal, Optional ByVal slno As String = Nothing)
        Exec("insert into tbl_sal_invoice_det (inv_no, stk_code, qty, final_price, offer_save, model_code, cat_code, mobile_slno, disc) values (@p0, @p1, @p2, @p3, 0, @p4, @p5, @p6, 0)",
             inv, stk, qty, price, model, cat, slno)
    End Sub

    ''' <summary>The values of one column of a table, in row order.</summary>
    Function Column(ByVal table As DataTable, ByVal name As String) As String()
        Return (From r As DataRow In table.Rows Select Convert.ToString(r(name))).ToArray()
    End Function

End Module

Public Class ShowroomReportsOneCashBookTests

    <Fact>
    Public Sub ListsTheDaysTakingsAndDocumentsOfAShowroom()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ShowroomReportsOneData.Location("CB1", "S", "R")
                        ShowroomReportsOneData.Invoice("CB1-I1", "CB1", #3/7/2014 10:00#, "CBU", 100D)
                        ShowroomReportsOneData.Invoice("CB1-I2", "CB1", #3/8/2014 11:00#, "CBU", 40D)
                        ShowroomReportsOneData.Exec("insert into tbl_sal_return_hdr (ret_no, loc_code, trn_dt, total_rev_amt) values ('CB1-R1', 'CB1', @p0, 30)", #3/8/2014 12:00#)
                        ShowroomReportsOneData.Exec("insert into tbl_sal_gsm_hdr (gsm_no, trn_dt, total_paid_amt, pmt_amt, cash, loc_code) values ('CB1-G1', @p0, 20, 5, 15, 'CB1')", #3/7/2014 9:00#)
                        ShowroomReportsOneData.Exec("insert into tbl_ser_invoice_hdr (inv_no, loc_code, trn_dt, pmt_amt, cash) values ('CB1-S1', 'CB1', @p0, 7, 3)", #3/9/2014 9:00#)
                        Dim report As New clsShowroomReportHandler("'01'")
                        Dim days As DataTable = report.listDailyMTC("2014-03-07", "2014-03-08", "CB1").Tables(0)
                        Assert.Equal({"2014-03-07", "2014-03-08"}, ShowroomReportsOneData.Column(days, "trn_date"))
                        Assert.Equal({"120.000", "10.000"}, ShowroomReportsOneData.Column(days, "net"))
                        Dim journal As DataTable = report.listDailyJournalReport("2014-03-07", "2014-03-09", "CB1").Tables(0)
                        Assert.Equal({"CB1-G1", "CB1-I1", "CB1-I2", "CB1-R1", "CB1-S1"}, ShowroomReportsOneData.Column(journal, "doc_no"))
                        Assert.Equal({"G", "I", "I", "R", "SER"}, ShowroomReportsOneData.Column(journal, "RowType"))
                        ShowroomReportsOneData.InvoiceLine("CB1-I1", "CB1-A", "CBM", "01", 1, 60D)
                        ShowroomReportsOneData.InvoiceLine("CB1-I1", "CB1-B", "CBM", "02", 1, 40D)
                        Dim lines As New DataTable
                        Using reader As SqlDataReader = report.ListInvoiceDetail("CB1-I1", "I")
                            lines.Load(reader)
                        End Using
                        Assert.Equal({"01", "02"}, (From r As DataRow In lines.Rows Order By r("cat_code") Select CStr(r("cat_code"))).ToArray())
                        Assert.Equal(100D, CDec(lines.Compute("sum(final_price)", "")))
                    End Sub)
    End Sub

End Class
