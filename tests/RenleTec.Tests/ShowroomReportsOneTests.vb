Imports System.Configuration
Imports System.Data.SqlClient

''' <summary>
''' Rows the showroom report tests read. No job of these reports writes them, so they are made by
''' parameterised INSERTs; codes start with the test's own prefix.
''' </summary>
Friend Module ShowroomReportsOneData

    ''' <summary>
    ''' Builds the connection string in two steps: the current web session's "DBConnection" entry
    ''' supplies the name of an appSettings key, and that key's value is the connection string. So
    ''' HttpContext.Current and its Session must exist whenever any helper here runs, and the
    ''' session entry must already be set.
    ''' </summary>
    Function Connection() As String
        ' ToString on a missing session entry fails with a NullReferenceException rather than
        ' falling back to a default connection.
        Return ConfigurationManager.AppSettings(HttpContext.Current.Session("DBConnection").ToString())
    End Function

    ''' <summary>Runs sql with the values as @p0, @p1, …</summary>
    Sub Exec(ByVal sql As String, ByVal ParamArray values() As Object)
        ' With no values, values.Length - 1 is -1, which declares an empty array, so a statement
        ' without parameters still runs.
        Dim parms(values.Length - 1) As SqlParameter
        For i As Integer = 0 To values.Length - 1
            ' A Nothing argument becomes DBNull.Value. This is what lets the optional warehouse
            ' and serial arguments leave their columns NULL instead of failing when the command
            ' runs.
            parms(i) = New SqlParameter("@p" & i, If(values(i), DBNull.Value))
        Next
        SqlHelper.ExecuteNonQuery(Connection(), CommandType.Text, sql, parms)
    End Sub

    ''' <summary>
    ''' Gives the location the name code &amp; " shop", so "CB1" is stored as "CB1 shop". Several
    ''' tests expect exactly such names in loc_name and Location columns. type and type2 fill
    ''' loc_type and loc_type2, for example "S"/"R" or "G"/"R". The location is always active, and
    ''' an omitted warehouse leaves warehouse_code NULL.
    ''' </summary>
    Sub Location(ByVal code As String, ByVal type As String, ByVal type2 As String, Optional ByVal warehouse As String = Nothing)
        Exec("insert into tbl_mst_location (loc_code, loc_name, loc_type, loc_type2, active, warehouse_code, int7) values (@p0, @p1, @p2, @p3, 'Y', @p4, 0)",
             code, code & " shop", type, type2, warehouse)
    End Sub

    Sub Stock(ByVal code As String, ByVal model As String, ByVal cat As String, ByVal price As Decimal, Optional ByVal saving As Decimal = 0)
        Exec("insert into tbl_mst_stock (stk_code, model_code, cat_code, active, stk_desc, sel_price, shelf_price, upd_by, lty_per, saving) values (@p0, @p1, @p2, 'Y', @p3, @p4, @p4, 'TESTER', 0, @p5)",
             code, model, cat, code & " item", price, saving)
    End Sub

    ''' <summary>
    ''' Stores the description code &amp; " model" and ties the model to a brand code. Brand filters
    ''' in the reports reach stock through model_code.
    ''' </summary>
    Sub Model(ByVal code As String, ByVal brand As String)
        Exec("insert into tbl_mst_model (model_code, model_desc, brand_code, active) values (@p0, @p1, @p2, 'Y')", code, code & " model", brand)
    End Sub

    ''' <summary>
    ''' Writes one on-hand row per location, stock and mobile_type. Tests use the types "SL", "LO"
    ''' and "SP", and a quantity of 0 is allowed.
    ''' </summary>
    Sub OnHand(ByVal loc As String, ByVal stk As String, ByVal type As String, ByVal qty As Integer)
        Exec("insert into tbl_gen_stock_on_hand (loc_code, stk_code, mobile_type, qty) values (@p0, @p1, @p2, @p3)", loc, stk, type, qty)
    End Sub

    ''' <summary>
    ''' offer_no, offer_discount and custm_code are fixed at 0, 0 and 1. Tests that need another
    ''' customer or discount run an UPDATE after this call. The date keeps its time of day, which
    ''' matters to reports that bound by day or by hours ago.
    ''' </summary>
    Sub Invoice(ByVal inv As String, ByVal loc As String, ByVal dt As Date, ByVal user As String, ByVal total As Decimal)
        Exec("insert into tbl_sal_invoice_hdr (inv_no, trn_dt, offer_no, loc_code, custm_code, user_code, total_final_price, offer_discount) values (@p0, @p1, 0, @p2, 1, @p3, @p4, 0)",
             inv, dt, loc, user, total)
    End Sub

    ''' <summary>
    ''' line_no is not written here. Tests that need it read it back with Scalar after the insert.
    ''' offer_save and disc are fixed at 0, and slno, when omitted, is stored as NULL through Exec's
    ''' DBNull mapping.
    ''' </summary>
    Sub InvoiceLine(ByVal inv As String, ByVal stk As String, ByVal model As String, ByVal cat As String, ByVal qty As Integer, ByVal price As Decimal, Optional ByVal slno As String = Nothing)
        Exec("insert into tbl_sal_invoice_det (inv_no, stk_code, qty, final_price, offer_save, model_code, cat_code, mobile_slno, disc) values (@p0, @p1, @p2, @p3, 0, @p4, @p5, @p6, 0)",
             inv, stk, qty, price, model, cat, slno)
    End Sub

    ''' <summary>
    ''' Unlike Exec, this does not map Nothing to DBNull. Every caller here passes either no values
    ''' or non-null ones. It returns the first column of the first row, which callers convert with
    ''' CInt.
    ''' </summary>
    Function Scalar(ByVal sql As String, ByVal ParamArray values() As Object) As Object
        Dim parms(values.Length - 1) As SqlParameter
        For i As Integer = 0 To values.Length - 1
            parms(i) = New SqlParameter("@p" & i, values(i))
        Next
        Return SqlHelper.ExecuteScalar(Connection(), CommandType.Text, sql, parms)
    End Function

    ''' <summary>
    ''' Writes a serial-number row with mobile_type 'SL' and its created date. The unsold-stock
    ''' reports read the serial's age in days from this date, measured back from today.
    ''' </summary>
    Sub Serial(ByVal slno As String, ByVal loc As String, ByVal stk As String, ByVal model As String, ByVal created As Date)
        Exec("insert into tbl_gen_warranty (mobile_slno, stk_code, loc_code, mobile_type, model_code, created_dt) values (@p0, @p1, @p2, 'SL', @p3, @p4)",
             slno, stk, loc, model, created)
    End Sub

    ''' <summary>
    ''' Inserts one row per category for the user type. The reports take the user type and keep only
    ''' the categories it is given. Passing no categories inserts nothing.
    ''' </summary>
    Sub UserTypeCategories(ByVal userType As String, ByVal ParamArray cats() As String)
        For Each cat As String In cats
            Exec("insert into tbl_umt_usertype_category (user_type, cat_code) values (@p0, @p1)", userType, cat)
        Next
    End Sub

    ''' <summary>The values of one column of a table, in row order.</summary>
    Function Column(ByVal table As DataTable, ByVal name As String) As String()
        ' Convert.ToString turns DBNull into an empty string and keeps a Decimal's own scale, so a
        ' money column typically compares as "120.000", not "120". Rows come in the order the
        ' report returned them, which means the ordered assertions also check the report's sort.
        Return (From r As DataRow In table.Rows Select Convert.ToString(r(name))).ToArray()
    End Function

End Module

''' <summary>
''' Checks the cash-book reports on one showroom. On 7 March there is invoice 100 and GSM row 20,
''' giving net 120. On 8 March invoice 40 less return 30 gives 10. The 9 March service invoice lies
''' outside the daily range, but inside the journal's range, which ends on the 9th.
''' </summary>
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
                        ShowroomReportsOneData.Exec("insert into tbl_ser_invoice_hdr (inv_no, loc_code, trn_dt, pmt_amt, cash) values ('1414001', 'CB1', @p0, 7, 3)", #3/9/2014 9:00#)
                        Dim report As New clsShowroomReportHandler("'01'")
                        ' The dates are passed as "yyyy-MM-dd" strings. Both ends are inclusive,
                        ' because both the 7th and the 8th come back.
                        Dim days As DataTable = report.listDailyMTC("2014-03-07", "2014-03-08", "CB1").Tables(0)
                        Assert.Equal({"2014-03-07", "2014-03-08"}, ShowroomReportsOneData.Column(days, "trn_date"))
                        Assert.Equal({"120.000", "10.000"}, ShowroomReportsOneData.Column(days, "net"))
                        Dim journal As DataTable = report.listDailyJournalReport("2014-03-07", "2014-03-09", "CB1").Tables(0)
                        ' The expected order runs GSM, the two invoices, the return, then the
                        ' service invoice. So the journal groups rows by kind before document
                        ' number, not by date: the GSM row at 9:00 on the 7th still leads, but the
                        ' return at 12:00 on the 8th follows the invoices.
                        Assert.Equal({"CB1-G1", "CB1-I1", "CB1-I2", "CB1-R1", "1414001"}, ShowroomReportsOneData.Column(journal, "doc_no"))
                        Assert.Equal({"G", "I", "I", "R", "SER"}, ShowroomReportsOneData.Column(journal, "RowType"))
                        ' The lines are added only after the header-level reports have run. Those
                        ' reports therefore see invoices with no detail rows, and
                        ' ListInvoiceDetail then sees both lines.
                        ShowroomReportsOneData.InvoiceLine("CB1-I1", "CB1-A", "CBM", "01", 1, 60D)
                        ShowroomReportsOneData.InvoiceLine("CB1-I1", "CB1-B", "CBM", "02", 1, 40D)
                        Dim lines As New DataTable
                        ' ListInvoiceDetail returns an open SqlDataReader. Load copies it into a
                        ' DataTable, and Using closes the reader even if an assertion throws.
                        Using reader As SqlDataReader = report.ListInvoiceDetail("CB1-I1", "I")
                            lines.Load(reader)
                        End Using
                        ' The lines are sorted here rather than relying on the reader's order.
                        ' Only the set of categories, 01 and 02, is checked.
                        Assert.Equal({"01", "02"}, (From r As DataRow In lines.Rows Order By r("cat_code") Select CStr(r("cat_code"))).ToArray())
                        ' The two lines, 60 and 40, add up to the header's total of 100.
                        Assert.Equal(100D, CDec(lines.Compute("sum(final_price)", "")))
                    End Sub)
    End Sub

End Class

''' <summary>
''' Two offers are set up: 10% off OE-A when at least 2 are bought, and 15 off any item of model
''' OEM. At price 200 and quantity 2, the percent offer gives 2 × 200 × 10% = 40 off, so the net
''' price is 400 - 40 = 360. OE-B has model OEX, so neither offer applies to it.
''' </summary>
Public Class ShowroomReportsOneOfferEngineTests

    <Fact>
    Public Sub PricesABasketUnderTheOffersItMeets()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ShowroomReportsOneData.Location("OE1", "S", "R")
                        ShowroomReportsOneData.Location("OE2", "S", "R")
                        ShowroomReportsOneData.Model("OEM", "OEB")
                        ShowroomReportsOneData.Stock("OE-A", "OEM", "O1", 200D)
                        ShowroomReportsOneData.Stock("OE-B", "OEX", "O1", 50D)
                        ShowroomReportsOneData.OnHand("OE1", "OE-A", "SL", 1)
                        ShowroomReportsOneData.OnHand("OE2", "OE-A", "SL", 4)
                        Dim shop As New clsShowroom
                        ' 10% off an OE-A bought with at least 2; 15 off any item of the model OEM
                        shop.addOffer("OE percent", "2014-01-01", "2099-12-31", "P", "1", "", "", "", "", "", "OE-A", "2", "N", "", "", "", "", "", "", "", "%", "10")
                        ' The amount offer names the model in its model field, with the stock
                        ' field left empty. It therefore matches OE-A through the model OEM,
                        ' whatever the quantity.
                        shop.addOffer("OE amount", "2014-01-01", "2099-12-31", "P", "1", "", "", "", "", "OEM", "", "", "N", "", "", "", "", "", "", "", "A", "15")
                        ' offer_no is generated by the database, so it is looked up by the
                        ' description to feed applayOffers.
                        Dim percent As Integer = CInt(ShowroomReportsOneData.Scalar("select offer_no from tbl_mst_new_offer_hdr where offer_desc = 'OE percent'"))
                        ' The handler is built with the quoted category list "'O1'", the same
                        ' quoted SQL-list form the other tests pass.
                        Dim report As New clsShowroomReportHandler("'O1'")
                        Dim offers As DataTable = report.getOffers("OE-A", "2", "200")
                        ' Quantity 2 meets the percent offer's minimum, so both offers come back,
                        ' in the order they were added.
                        Assert.Equal({"OE percent", "OE amount"}, ShowroomReportsOneData.Column(offers, "offer_desc"))
                        Assert.Equal({"40.000", "15.000"}, ShowroomReportsOneData.Column(offers, "discount"))
                        ' With a quantity of 1, the minimum of 2 fails and the percent offer drops
                        ' out.
                        Assert.Equal(0, report.getOffers("OE-A", "1", "200").Select("offer_desc = 'OE percent'").Length)
                        Dim applied As DataTable = report.applayOffers("OE-A", "2", "200", percent.ToString())
                        Assert.Equal(360D, CDec(applied.Rows(0)("net_price")))
                        ' Applying the percent offer to OE-B yields no rows, because that offer is
                        ' tied to OE-A.
                        Assert.Equal(0, report.applayOffers("OE-B", "2", "50", percent.ToString()).Rows.Count)
                        ' The stock codes go in as a quoted list and the quantities as a matching
                        ' comma list: OE-A × 2 and OE-B × 1. The expected discounts, 40 and 15,
                        ' are the same as the single-item ones.
                        Dim basket As DataTable = report.offerDiscount("'OE-A','OE-B'", "2,1", "OE1").Tables(0)
                        Assert.Equal({"40.000", "15.000"}, ShowroomReportsOneData.Column(basket, "offer_discount"))
                        Dim prices As DataTable = report.getItemPrice("'OE-A','OE-B'").Tables(0)
                        Assert.Equal({"200.000", "50.000"}, (From r As DataRow In prices.Rows Order By r("stk_code") Select CStr(r("sel_price"))).ToArray())
                        ' OE2 holds 4 and OE1 holds 1. The test expects OE2 to be listed first,
                        ' and the names come from the Location helper's "code shop" form.
                        Assert.Equal({"OE2 shop", "OE1 shop"}, ShowroomReportsOneData.Column(report.getStockAvailability("OE-A").Tables(0), "Location"))
                    End Sub)
    End Sub

End Class

''' <summary>
''' Covers offer listing and the offer discounts a showroom granted and then reversed. Location OR1
''' is never created with Location, so these discount reports are expected to work from the invoice
''' and return rows alone.
''' </summary>
Public Class ShowroomReportsOneOfferReportTests

    <Fact>
    Public Sub ListsOffersAndTheDiscountsAShowroomGaveAndTookBack()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        Dim shop As New clsShowroom
                        ' The two offers differ only in name, description and the seventh argument
                        ' ("Y" vs "N"). offerActive("V", "Y") is expected to list the first and
                        ' leave out the second.
                        shop.addNewOffer("OR_USER", "V", "OR open", "OR open offer", "1/1/2014", "31/12/2099", "Y", "P", "", "5", "1", "")
                        shop.addNewOffer("OR_USER", "V", "OR closed", "OR closed offer", "1/1/2014", "31/12/2099", "N", "P", "", "5", "1", "")
                        Dim report As New clsShowroomReportHandler("'01'")
                        Dim offers As DataTable = report.offerActive("V", "Y").Tables(0)
                        Assert.Contains("OR open offer", ShowroomReportsOneData.Column(offers, "offer_desc"))
                        Assert.DoesNotContain("OR closed offer", ShowroomReportsOneData.Column(offers, "offer_desc"))
                        ShowroomReportsOneData.Invoice("OR-I1", "OR1", #3/7/2014 10:00#, "ORU", 100D)
                        ShowroomReportsOneData.Invoice("OR-I2", "OR1", #3/7/2014 11:00#, "ORU", 100D)
                        ' Invoice always writes offer_discount 0, so both invoices are updated to
                        ' 12 afterwards.
                        ShowroomReportsOneData.Exec("update tbl_sal_invoice_hdr set offer_discount = 12 where inv_no in ('OR-I1', 'OR-I2')")
                        ShowroomReportsOneData.Exec("insert into tbl_sal_return_hdr (ret_no, loc_code, custm_inv_no, trn_dt) values ('OR-R1', 'OR1', 'OR-I2', @p0)", #3/9/2014 12:00#)
                        ' Both invoices fall on 7 March, so that day's discount is 12 + 12 = 24.
                        Assert.Equal(24D, CDec(report.offerDiscountShw("OR1", #3/7/2014#).Tables(0).Rows(0)("offer_discount")))
                        ' The return on 9 March refers to OR-I2, so the discount taken back that
                        ' day is that invoice's 12.
                        Assert.Equal(12D, CDec(report.offerDiscountReturnShw("OR1", #3/9/2014#).Tables(0).Rows(0)("offer_discount")))
                        ' No return falls on 7 March, and the report must still give a row holding
                        ' 0, not an empty table or NULL, for CDec to read.
                        Assert.Equal(0D, CDec(report.offerDiscountReturnShw("OR1", #3/7/2014#).Tables(0).Rows(0)("offer_discount")))
                    End Sub)
    End Sub

End Class

''' <summary>
''' Stock SV-A saves 5 per unit and SV-B saves 2. The basket 'SV-A','SV-A','SV-B' counts the
''' repeated code twice: 5 + 5 + 2 = 12. In sales, SV1 sold 2 × SV-A (10) on the 7th and 1 × SV-B
''' (2) on the 8th, so 12. SV2 sold 1 × SV-B (2).
''' </summary>
Public Class ShowroomReportsOneSavingTests

    <Fact>
    Public Sub AddsUpTheSavingOfABasketAndOfTheSales()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ' The province row is what ties branch SVB to a location. Only SV1 is
                        ' moved into province SVP, so SV2 is outside branch SVB.
                        ShowroomReportsOneData.Exec("insert into tbl_mst_province (province_code, branch_code) values ('SVP', 'SVB')")
                        ShowroomReportsOneData.Location("SV1", "S", "R")
                        ShowroomReportsOneData.Location("SV2", "S", "R")
                        ShowroomReportsOneData.Exec("update tbl_mst_location set province_code = 'SVP' where loc_code = 'SV1'")
                        ShowroomReportsOneData.Exec("insert into tbl_mst_user (user_code, user_name) values ('SVU', 'SV seller')")
                        ShowroomReportsOneData.Stock("SV-A", "SVM", "01", 100D, 5D)
                        ShowroomReportsOneData.Stock("SV-B", "SVM", "01", 100D, 2D)
                        Dim report As New clsShowroomReportHandler("'01'")
                        Assert.Equal(12D, CDec(report.saving("'SV-A','SV-A','SV-B'").Tables(0).Rows(0)("saving")))
                        ShowroomReportsOneData.Invoice("SV-I1", "SV1", #3/7/2014 10:00#, "SVU", 200D)
                        ShowroomReportsOneData.InvoiceLine("SV-I1", "SV-A", "SVM", "01", 2, 200D)
                        ShowroomReportsOneData.Invoice("SV-I2", "SV1", #3/8/2014 10:00#, "SVU", 100D)
                        ShowroomReportsOneData.InvoiceLine("SV-I2", "SV-B", "SVM", "01", 1, 100D)
                        ShowroomReportsOneData.Invoice("SV-I3", "SV2", #3/8/2014 10:00#, "SVU", 100D)
                        ShowroomReportsOneData.InvoiceLine("SV-I3", "SV-B", "SVM", "01", 1, 100D)
                        ' The dates are d/M/yyyy strings, and the range of the 7th to the 8th
                        ' includes both days' sales at SV1.
                        Dim byShop As DataTable = report.savingReport("7/3/2014", "8/3/2014", "SVB").Tables(0)
                        Assert.Equal({"SV1"}, ShowroomReportsOneData.Column(byShop, "loc_code"))
                        Assert.Equal(12D, CDec(byShop.Rows(0)("saving")))
                        ' Limiting the range to the 7th leaves only the two SV-A units: 2 × 5 =
                        ' 10.
                        Assert.Equal(10D, CDec(report.savingReport2008("7/3/2014", "7/3/2014", "SVB").Tables(0).Rows(0)("saving")))
                        ' With no branch filter, SV2 is included. The seller gets two rows, 12 and
                        ' 2, which match SV1's and SV2's savings.
                        Dim bySeller As DataTable = report.savingSalesReport("7/3/2014", "8/3/2014", "").Tables(0)
                        Assert.Equal({"SV seller", "SV seller"}, ShowroomReportsOneData.Column(bySeller, "user_name"))
                        Assert.Equal({"12.000", "2.000"}, ShowroomReportsOneData.Column(bySeller, "saving"))
                    End Sub)
    End Sub

End Class

''' <summary>
''' PW-A has 2 at PW1, 3 at PW2 and 50 at PWG, which is type G. The expected total of 5 = 2 + 3
''' shows the G location is left out of the product-wise sum. PW-B has 1 at PW2.
''' </summary>
Public Class ShowroomReportsOneProductWiseTests

    <Fact>
    Public Sub AddsUpEachProductOverTheShowroomsChosen()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ShowroomReportsOneData.Location("PW1", "S", "R")
                        ShowroomReportsOneData.Location("PW2", "S", "R")
                        ShowroomReportsOneData.Location("PWG", "G", "R")
                        ShowroomReportsOneData.Stock("PW-A", "PWM", "01", 10D)
                        ShowroomReportsOneData.Stock("PW-B", "PWM", "01", 10D)
                        ShowroomReportsOneData.OnHand("PW1", "PW-A", "SL", 2)
                        ShowroomReportsOneData.OnHand("PW2", "PW-A", "SL", 3)
                        ShowroomReportsOneData.OnHand("PWG", "PW-A", "SL", 50)
                        ShowroomReportsOneData.OnHand("PW2", "PW-B", "SL", 1)
                        Dim report As New clsShowroomReportHandler("'01'")
                        Dim all As DataTable = report.listShwProdWiseReport("", "PWM", "", "").Tables(0)
                        Assert.Equal({"PW-A", "PW-B"}, ShowroomReportsOneData.Column(all, "stk_code"))
                        Assert.Equal({"5", "1"}, ShowroomReportsOneData.Column(all, "qty"))
                        ' Restricting to PW2 leaves that location's own quantities: 3 of PW-A and
                        ' 1 of PW-B.
                        Assert.Equal({"3", "1"}, ShowroomReportsOneData.Column(report.listShwProdWiseReport2008("", "PWM", "PW2", "").Tables(0), "qty"))
                    End Sub)
    End Sub

End Class

''' <summary>
''' All the showroom stock queries read the same fixture. Its points of interest are a stock row of
''' type "LO", a zero-quantity row of type "SP", and SH-C, which no location holds.
''' </summary>
Public Class ShowroomReportsOneShowroomStockTests

    ''' <summary>
    ''' SH-A (category S1) has 3 SL at SH1 and 1 LO at SH2. SH-B (category S2) has 2 SL at SH2 and 0
    ''' SP at SH1. SH-C (category S1, model SHN) has no stock. User type SHT is given S1 and S2.
    ''' </summary>
    Private Shared Sub MakeStock()
        ShowroomReportsOneData.Location("SH1", "S", "R")
        ShowroomReportsOneData.Location("SH2", "S", "R")
        ShowroomReportsOneData.Model("SHM", "SHB")
        ShowroomReportsOneData.Stock("SH-A", "SHM", "S1", 10D)
        ShowroomReportsOneData.Stock("SH-B", "SHM", "S2", 10D)
        ShowroomReportsOneData.Stock("SH-C", "SHN", "S1", 10D)
        ShowroomReportsOneData.OnHand("SH1", "SH-A", "SL", 3)
        ShowroomReportsOneData.OnHand("SH2", "SH-A", "LO", 1)
        ShowroomReportsOneData.OnHand("SH2", "SH-B", "SL", 2)
        ShowroomReportsOneData.OnHand("SH1", "SH-B", "SP", 0)
        ShowroomReportsOneData.UserTypeCategories("SHT", "S1", "S2")
    End Sub

    <Fact>
    Public Sub ListsWhatTheShowroomsHaveAndHaveNot()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        MakeStock()
                        ' This is the two-argument constructor: a list of both categories and an
                        ' empty second value.
                        Dim report As New clsShowroomReportHandler("'S1','S2'", "")
                        Dim available As DataTable = report.listShwStockOnHand("SHU", "R", "", "", "", "", "S1", "").Tables(0)
                        ' In category S1, both SH-A rows come back, including the LO unit at SH2.
                        Assert.Equal({"SH1/SH-A/3", "SH2/SH-A/1"}, (From r As DataRow In available.Rows Select r("loc_code") & "/" & r("stk_code") & "/" & r("qty")).ToArray())
                        ' In category S2 with brand SHB, only SH-B qualifies. SH-B's model SHM
                        ' carries that brand.
                        Assert.Equal({"SH-B"}, ShowroomReportsOneData.Column(report.listShwStockOnHand("SHU", "R", "", "", "", "", "S2", "SHB").Tables(0), "stk_code"))
                        Dim zero As DataTable = report.listShwStockOnHandWithoutService("SHU", "R", "", "", "SH1", "", "S2", "", "SP").Tables(0)
                        ' The SP row at SH1 holds quantity 0 and is still listed.
                        Assert.Equal({"0"}, ShowroomReportsOneData.Column(zero, "qty"))
                        ' The same call with a trailing 1 returns nothing, so that argument
                        ' removes the zero-quantity row.
                        Assert.Equal(0, report.listShwStockOnHandWithoutService("SHU", "R", "", "", "SH1", "", "S2", "", "SP", 1).Tables(0).Rows.Count)
                        ' The "not" query lists S1 stock that SH1 lacks. SH-A is at SH1, which
                        ' leaves SH-C.
                        Assert.Equal({"SH-C"}, ShowroomReportsOneData.Column(report.listShwStockOnHandNot("SHU", "R", "", "", "SH1", "", "S1", "").Tables(0), "stk_code"))
                        ' Even with category "ZZ", which none of the items have, all three stock
                        ' codes are expected.
                        Assert.Equal({"SH-A", "SH-B", "SH-C"}, ShowroomReportsOneData.Column(report.listShwStockOnHandNotWithoutServiceOption("SHU", "R", "", "", "SH1", "", "ZZ", "", "SP").Tables(0), "stk_code"))
                        ' Only the "LO" row counts as a loaner, so the result is SH2/SH-A.
                        Assert.Equal({"SH2/SH-A"}, (From r As DataRow In report.listShwStockOnHandLoaner("SHU", "R", "", "", "", "", "SHT").Tables(0).Rows Select r("loc_code") & "/" & r("stk_code")).ToArray())
                        ' SH1 has no loaner stock, so the result is empty.
                        Assert.Equal(0, report.listShwStockOnHandLoaner2008("SHU", "R", "", "", "SH1", "", "SHT").Tables(0).Rows.Count)
                        Dim filtered As DataTable = report.listFilterStockQuantity("SHU", "R", "", "SHM", "", "SHT").Tables(0)
                        ' For model SHM, quantities add up over locations: SH-A 3 + 1 = 4, and
                        ' SH-B 2 + 0 = 2.
                        Assert.Equal({"SH-A/4", "SH-B/2"}, (From r As DataRow In filtered.Rows Select r("stk_code") & "/" & r("qty")).ToArray())
                    End Sub)
    End Sub

End Class

''' <summary>
''' CS-A has 2 at CS1 and 5 at CS2. CS-B has 1 and CS-C has 9, both at CS2. CS-C is category C2,
''' which user type CST is not given. User CSU is linked to CS2 through tbl_umt_location, while its
''' own loc_code is CS1. A snapshot records 8 of CS-A at CS2 on the evening of 7 March.
''' </summary>
Public Class ShowroomReportsOneCompanyStockTests

    <Fact>
    Public Sub ListsTheStockOnHandNowThenAndByBrand()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ShowroomReportsOneData.Location("CS1", "S", "R")
                        ShowroomReportsOneData.Location("CS2", "G", "R")
                        ShowroomReportsOneData.Model("CSM", "CSB")
                        ShowroomReportsOneData.Model("CSN", "CSC")
                        ShowroomReportsOneData.Stock("CS-A", "CSM", "C1", 10D)
                        ShowroomReportsOneData.Stock("CS-B", "CSN", "C1", 10D)
                        ShowroomReportsOneData.Stock("CS-C", "CSN", "C2", 10D)
                        ShowroomReportsOneData.OnHand("CS1", "CS-A", "SL", 2)
                        ShowroomReportsOneData.OnHand("CS2", "CS-A", "SL", 5)
                        ShowroomReportsOneData.OnHand("CS2", "CS-B", "SL", 1)
                        ShowroomReportsOneData.OnHand("CS2", "CS-C", "SL", 9)
                        ShowroomReportsOneData.Exec("insert into tbl_umt_location (user_code, loc_code) values ('CSU', 'CS2')")
                        ShowroomReportsOneData.Exec("insert into tbl_mst_user (user_code, user_name, loc_code) values ('CSU', 'CS user', 'CS1')")
                        ShowroomReportsOneData.Exec("insert into tbl_str_snapshot (loc_code, stk_code, qty, mobile_type, created_dt) values ('CS2', 'CS-A', 8, 'SL', @p0)", #3/7/2014 20:00#)
                        ShowroomReportsOneData.UserTypeCategories("CST", "C1")
                        Dim report As New clsShowroomReportHandler("'C1'")
                        Dim total As DataTable = report.listTotalStkOnHandReport("", "R", "", "", "", "C1", "CST").Tables(0)
                        ' Totals add up across locations: CS-A 2 + 5 = 7.
                        Assert.Equal({"CS-A/7", "CS-B/1"}, (From r As DataRow In total.Rows Select r("stk_code") & "/" & r("qty")).ToArray())
                        ' With the category argument empty, CS-C still does not appear.
                        Assert.DoesNotContain("CS-C", ShowroomReportsOneData.Column(report.listTotalStkOnHandReport("", "R", "", "", "", "", "CST").Tables(0), "stk_code"))
                        ' For user CSU, only CS2 rows come back. CS2 is the location granted in
                        ' tbl_umt_location.
                        Assert.Equal({"CS2/CS-A/5", "CS2/CS-B/1"}, (From r As DataRow In report.ListStkOnHandDataSet("CSU", "R", "", "", "", "C1", "CST").Tables(0).Rows Select r("loc_code") & "/" & r("stk_code") & "/" & r("qty")).ToArray())
                        Dim listed As New DataTable
                        ' This reader is filtered to CS1, where only CS-A is held.
                        Using reader As SqlDataReader = report.ListStkOnHandReader("CSU", "R", "", "", "CS1", "C1", "CST")
                            listed.Load(reader)
                        End Using
                        Assert.Equal({"CS-A"}, ShowroomReportsOneData.Column(listed, "stk_code"))
                        ' The 7/3/2014 history returns the snapshot quantity, 8, not the current 5
                        ' at CS2.
                        Assert.Equal({"8"}, ShowroomReportsOneData.Column(report.ListStkOnHandDataSetHistory("", "R", "", "", "", "C1", "7/3/2014", "CST").Tables(0), "qty"))
                        ' The 2008 variant for 8/3/2014 finds no snapshot, because the only one is
                        ' dated the 7th.
                        Assert.Equal(0, report.ListStkOnHandDataSetHistory2008("", "R", "", "", "", "C1", "8/3/2014", "CST").Tables(0).Rows.Count)
                        ' Brand CSC covers model CSN, that is CS-B and CS-C, and the C1 category
                        ' leaves only CS-B.
                        Assert.Equal({"CS-B"}, ShowroomReportsOneData.Column(report.ListStkOnHandDataSetBrand("", "R", "", "", "", "C1", "CSC", "CST").Tables(0), "stk_code"))
                        ' Brand CSB gives CS-A once for each location holding it, CS1 and CS2,
                        ' hence two rows.
                        Assert.Equal({"CS-A", "CS-A"}, ShowroomReportsOneData.Column(report.ListStkOnHandDataSetBrand2008("", "R", "", "", "", "C1", "CSB", "CST").Tables(0), "stk_code"))
                        ' Salable stock for CSU is expected from CS1, which is the user's own
                        ' loc_code, giving CS-A/2.
                        Assert.Equal({"CS-A/2"}, (From r As DataRow In report.listSalableStockOnHand("CSU", "").Tables(0).Rows Select r("stk_code") & "/" & r("qty")).ToArray())
                    End Sub)
    End Sub

End Class

''' <summary>
''' The serials are created relative to Today, so their ages are fixed: US-S1 is 40 days old and
''' US-S2 is 5 days old, both at US1, and US-S3 is 100 days old at US2. The dif column is expected
''' to equal those day counts.
''' </summary>
Public Class ShowroomReportsOneUnsoldTests

    <Fact>
    Public Sub ListsUnsoldSerialsModelsAndAgedStock()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ShowroomReportsOneData.Location("US1", "S", "R")
                        ShowroomReportsOneData.Location("US2", "S", "R")
                        ShowroomReportsOneData.Model("USM", "USB")
                        ShowroomReportsOneData.Model("USN", "USC")
                        ShowroomReportsOneData.Stock("US-A", "USM", "U1", 10D)
                        ShowroomReportsOneData.Stock("US-B", "USN", "U1", 10D)
                        ShowroomReportsOneData.Serial("US-S1", "US1", "US-A", "USM", Today.AddDays(-40))
                        ShowroomReportsOneData.Serial("US-S2", "US1", "US-A", "USM", Today.AddDays(-5))
                        ShowroomReportsOneData.Serial("US-S3", "US2", "US-B", "USN", Today.AddDays(-100))
                        Dim report As New clsShowroomReportHandler("'U1'")
                        Dim serials As DataTable = report.listShwNotSoldSLNO("US1", "U1").Tables(0)
                        ' Both US1 serials come back, and US-S3 at US2 does not.
                        Assert.Equal({"US-S1", "US-S2"}, ShowroomReportsOneData.Column(serials, "mobile_slno"))
                        Assert.Equal({"40", "5"}, ShowroomReportsOneData.Column(serials, "dif"))
                        ' The two unsold US-A serials at US1 are counted together as one row with
                        ' quantity 2.
                        Assert.Equal({"US-A/2"}, (From r As DataRow In report.listShwNotSoldSLNO2("US1", "U1").Tables(0).Rows Select r("stk_code") & "/" & r("qty")).ToArray())
                        Assert.Equal(1, report.listShwNotSoldSLNO22008("US2", "U1").Tables(0).Rows.Count)
                        Assert.Equal({"US-S3"}, ShowroomReportsOneData.Column(report.listShwNotSoldSLNOByModel("U1", "USC", "").Tables(0), "mobile_slno"))
                        ' The brand list arrives in pieces, with the separating comma carried
                        ' inside the first element. The expected order follows created_dt
                        ' ascending: 100, 40, then 5 days old.
                        Assert.Equal({"US-S3", "US-S1", "US-S2"}, ShowroomReportsOneData.Column(report.listShwNotSoldSLNOByModelNoProcedure("U1", {"'USB',", "'USC'"}).Tables(0), "mobile_slno"))
                        ' The on-hand rows and the sale are added only after the serial queries,
                        ' so those queries run with no stock or sales present.
                        ShowroomReportsOneData.OnHand("US1", "US-A", "SL", 2)
                        ShowroomReportsOneData.OnHand("US2", "US-B", "SL", 1)
                        ShowroomReportsOneData.Invoice("US-I1", "US1", Today.AddDays(-3), "USU", 10D)
                        ShowroomReportsOneData.InvoiceLine("US-I1", "US-A", "USM", "U1", 1, 10D)
                        ' US1 sold model USM three days ago, inside the 30-day window, so only
                        ' US2/USN counts as not sold.
                        Assert.Equal({"US2/USN"}, (From r As DataRow In CType(report.notSoldModels(30, "'US1','US2'"), DataSet).Tables(0).Rows Select r("loc_code") & "/" & r("model_code")).ToArray())
                        ' With a 2-day window, both models are expected, consistent with the
                        ' three-day-old sale falling outside it.
                        Assert.Equal(2, report.notSoldModels2008(2, "'US1','US2'").Tables(0).Rows.Count)
                        Dim aged As DataTable = report.showroomAgedStocks("U1", "", "US1").Tables(0)
                        ' At US1, US-S2 (5 days) falls in 0–30, US-S1 (40 days) in 31–60, and
                        ' nothing is over 90.
                        Assert.Equal({"1", "1", "0"}, {aged.Rows(0)("days_0_30").ToString(), aged.Rows(0)("days_31_60").ToString(), aged.Rows(0)("days_over_90").ToString()})
                        ' Brand USC covers only US-S3, which at 100 days falls in the over-90
                        ' bucket.
                        Assert.Equal({"1"}, ShowroomReportsOneData.Column(report.showroomAgedStocks2008("U1", "USC", "").Tables(0), "days_over_90"))
                    End Sub)
    End Sub

End Class

''' <summary>
''' One serial moves in a transfer, a sale, a return and a service order, on 1, 5, 6 and 9 March.
''' The expected trn_type and doc_no lists follow that chronological order.
''' </summary>
Public Class ShowroomReportsOneMovementTests

    <Fact>
    Public Sub TracesWhereASerialWent()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ShowroomReportsOneData.Exec("insert into tbl_str_transfer_hdr (trf_no, trn_dt) values ('MV-T1', @p0)", #3/1/2014#)
                        ShowroomReportsOneData.Exec("insert into tbl_str_transfer_det (mobile_slno, from_loc_code, to_loc_code, trf_no, qty, stk_code) values ('MV-S1', 'MVG', 'MV1', 'MV-T1', 1, 'MV-A')")
                        ShowroomReportsOneData.Invoice("MV-I1", "MV1", #3/5/2014#, "MVU", 10D)
                        ShowroomReportsOneData.InvoiceLine("MV-I1", "MV-A", "MVM", "01", 1, 10D, "MV-S1")
                        ' line_no is not written by InvoiceLine. It is read back so the return
                        ' detail can point at the sold line.
                        Dim line As Integer = CInt(ShowroomReportsOneData.Scalar("select line_no from tbl_sal_invoice_det where inv_no = 'MV-I1'"))
                        ShowroomReportsOneData.Exec("insert into tbl_sal_return_hdr (ret_no, loc_code, custm_inv_no, trn_dt) values ('MV-R1', 'MV1', 'MV-I1', @p0)", #3/6/2014#)
                        ShowroomReportsOneData.Exec("insert into tbl_sal_return_det (ret_no, inv_line_no, stk_code) values ('MV-R1', @p0, 'MV-A')", line)
                        ShowroomReportsOneData.Exec("insert into tbl_ser_order (ord_no, mobile_slno, loc_code, wksp_code, trn_dt) values ('MV-O1', 'MV-S1', 'MV1', 'MVW', @p0)", #3/9/2014#)
                        Dim moves As DataTable = New clsShowroomReportHandler("'01'").MovementSlno("MV-S1").Tables(0)
                        Assert.Equal({"Transfer", "Sale", "Return", "Service order"}, ShowroomReportsOneData.Column(moves, "trn_type"))
                        Assert.Equal({"MV-T1", "MV-I1", "MV-R1", "MV-O1"}, ShowroomReportsOneData.Column(moves, "doc_no"))
                    End Sub)
    End Sub

End Class

''' <summary>
''' The recent invoice is 5 hours old and the other is 3 days old. Only the first one's models, RCM1
''' and RCM2, are expected, so a window of two days ends somewhere between those ages.
''' </summary>
Public Class ShowroomReportsOneReceptionTests

    <Fact>
    Public Sub ListsTheCustomersOfTheLastTwoDays()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ShowroomReportsOneData.Location("RC1", "S", "R")
                        ShowroomReportsOneData.Exec("insert into tbl_mst_customer (custm_code, custm_name, phone1) values (14101, 'RC customer', '555')")
                        ShowroomReportsOneData.Exec("insert into tbl_mst_user (user_code, user_name) values ('RCU', 'RC seller')")
                        ShowroomReportsOneData.Invoice("RC-I1", "RC1", Now.AddHours(-5), "RCU", 10D)
                        ShowroomReportsOneData.InvoiceLine("RC-I1", "RC-A", "RCM1", "01", 1, 5D)
                        ShowroomReportsOneData.InvoiceLine("RC-I1", "RC-B", "RCM2", "01", 1, 5D)
                        ShowroomReportsOneData.Invoice("RC-I2", "RC1", Now.AddDays(-3), "RCU", 10D)
                        ShowroomReportsOneData.InvoiceLine("RC-I2", "RC-A", "RCM3", "01", 1, 10D)
                        ' Invoice always writes customer 1, so the update attaches both invoices
                        ' to customer 14101, whose name and phone the report joins in.
                        ShowroomReportsOneData.Exec("update tbl_sal_invoice_hdr set custm_code = 14101 where inv_no like 'RC-%'")
                        Dim report As New clsShowroomReportHandler("'01'")
                        Dim recent As DataTable = report.receptionReport("RC1").Tables(0)
                        Assert.Equal({"RCM1", "RCM2"}, (From r As DataRow In recent.Rows Order By r("model_code") Select CStr(r("model_code"))).ToArray())
                        Assert.Equal("RC customer/555/RC seller", recent.Rows(0)("custm_name") & "/" & recent.Rows(0)("phone1") & "/" & recent.Rows(0)("user_name"))
                        ' The 2008 variant also gives two rows, one for each line of the recent
                        ' invoice.
                        Assert.Equal(2, report.receptionReport2008("RC1").Tables(0).Rows.Count)
                    End Sub)
    End Sub

End Class

''' <summary>
''' User type SRT is given only category R1, so SR-B (category R2) is left out of most figures. At
''' SR1, SR-A sold 2 for 200 on the 7th and 1 for 100 on the 9th, and 2 for 200 came back on the
''' 8th. Net: 2 + 1 - 2 = 1 unit, and 200 + 100 - 200 = 100.
''' </summary>
Public Class ShowroomReportsOneSalesTests

    <Fact>
    Public Sub ReportsSalesLessReturnsPerShowroomModelStockAndDay()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ShowroomReportsOneData.Location("SR1", "S", "R")
                        ' SR2's second type is "V", while SR1's is "R".
                        ShowroomReportsOneData.Location("SR2", "S", "V")
                        ShowroomReportsOneData.Model("SRM", "SRB")
                        ShowroomReportsOneData.Stock("SR-A", "SRM", "R1", 100D)
                        ShowroomReportsOneData.Stock("SR-B", "SRM", "R2", 100D)
                        ShowroomReportsOneData.UserTypeCategories("SRT", "R1")
                        ShowroomReportsOneData.Invoice("SR-I1", "SR1", #3/7/2014 10:00#, "SRU", 200D)
                        ShowroomReportsOneData.InvoiceLine("SR-I1", "SR-A", "SRM", "R1", 2, 200D)
                        ShowroomReportsOneData.InvoiceLine("SR-I1", "SR-B", "SRM", "R2", 1, 100D)
                        ShowroomReportsOneData.Invoice("SR-I2", "SR1", #3/9/2014 10:00#, "SRU", 100D)
                        ShowroomReportsOneData.InvoiceLine("SR-I2", "SR-A", "SRM", "R1", 1, 100D)
                        ShowroomReportsOneData.Invoice("SR-I3", "SR2", #3/9/2014 10:00#, "SRU", 100D)
                        ShowroomReportsOneData.InvoiceLine("SR-I3", "SR-A", "SRM", "R1", 1, 100D)
                        ' The return detail must name the sold SR-A line of SR-I1, and line_no is
                        ' generated on insert.
                        Dim line As Integer = CInt(ShowroomReportsOneData.Scalar("select line_no from tbl_sal_invoice_det where inv_no = 'SR-I1' and stk_code = 'SR-A'"))
                        ShowroomReportsOneData.Exec("insert into tbl_sal_return_hdr (ret_no, loc_code, custm_inv_no, trn_dt) values ('SR-R1', 'SR1', 'SR-I1', @p0)", #3/8/2014 10:00#)
                        ShowroomReportsOneData.Exec("insert into tbl_sal_return_det (ret_no, inv_line_no, stk_code, cat_code, rev_amt, inv_qty) values ('SR-R1', @p0, 'SR-A', 'R1', 200, 2)", line)
                        Dim report As New clsShowroomReportHandler("'R1'")
                        Dim shops As DataTable = report.listSalesRep("", "R", #3/1/2014#, #3/31/2014#, "R", "SRT").Tables(0)
                        ' SR-B's sale does not add to SR1's figures here, so the result stays at 1
                        ' unit and 100.
                        Assert.Equal("1/100.000", (From r As DataRow In shops.Rows Where r("loc_code") = "SR1" Select r("qty") & "/" & r("amount")).Single())
                        ' From the 10th on there is no SR1 activity, so SR1 has no rows.
                        Assert.Equal(0, report.listSalesRep2008("", "R", #3/10/2014#, #3/31/2014#, "R", "SRT").Tables(0).Select("loc_code = 'SR1'").Length)
                        Dim models As DataTable = report.listSalesRep2("", "R", #3/1/2014#, #3/31/2014#, "'SR1','SR2'", "SRT").Tables(0)
                        ' When the showrooms are named explicitly, SR2 is included despite its "V"
                        ' type. Each shop shows net SRM sales of 1 for 100.
                        Assert.Equal({"SR1 shop/SRM/1/100.000", "SR2 shop/SRM/1/100.000"}, (From r As DataRow In models.Rows Select r(0) & "/" & r(1) & "/" & r(2) & "/" & r(3)).ToArray())
                        ' On the 9th alone, only SR-I2's line at SR1 qualifies.
                        Assert.Equal(1, report.listSalesRep22008("", "R", #3/9/2014#, #3/9/2014#, "'SR1'", "SRT").Tables(0).Rows.Count)
                        Dim stocks As DataTable = report.listSalesRep3stock("'R1','R2'", "'SRB'", "", "R", #3/1/2014#, #3/31/2014#, "'SR1'", "SRT").Tables(0)
                        ' Given both categories, R1 and R2, SR-B appears with its sale of 1.
                        ' Column 3 holds the net quantity.
                        Assert.Equal({"SR-A/1", "SR-B/1"}, (From r As DataRow In stocks.Rows Select r("stk_code") & "/" & r(3)).ToArray())
                        Dim described As DataTable = report.listSalesRep3stock2008("'R1'", "'SRB'", "", "R", #3/1/2014#, #3/31/2014#, "'SR1','SR2'", "SR-A", "SRT").Tables(0)
                        Assert.Equal({"SR1 shop/1/100.000", "SR2 shop/1/100.000"}, (From r As DataRow In described.Rows Select r("loc_name") & "/" & r("qty") & "/" & r("final_price")).ToArray())
                        ' With True, the expected sales by day are the 7th: 2 and the 9th: 1.
                        ' SR-B's unit on the 7th is not counted.
                        Dim days As DataTable = report.listDailyCumulative("", "R", "3", "2014", "SR1", True, "SRT").Tables(0)
                        Assert.Equal({"7/2", "9/1"}, (From r As DataRow In days.Rows Select r("trn_day") & "/" & r("qty")).ToArray())
                        ' With False, the expected figures are the returns: 2 units on the 8th.
                        Assert.Equal({"8/2"}, (From r As DataRow In report.listDailyCumulative("", "R", "3", "2014", "SR1", False, "SRT").Tables(0).Rows Select r("trn_day") & "/" & r("qty")).ToArray())
                        Dim where As DataTable = report.GetShowroomsSalesByStock("SR-A", #3/1/2014#, #3/8/2014#).Tables(0)
                        ' SR-I2 and SR-I3 are dated the 9th, outside the range ending on the 8th.
                        Assert.Equal({"SR-I1"}, ShowroomReportsOneData.Column(where, "inv_no"))
                    End Sub)
    End Sub

End Class

''' <summary>
''' At location SA1, SAU1 made 2 orders and 1 invoice (total 3), and SAU2 made 1 invoice. SAU2's
''' second invoice is at SA2, and SAU3's only order is at SA3.
''' </summary>
Public Class ShowroomReportsOneServiceActivityTests

    <Fact>
    Public Sub CountsTheOrdersAndInvoicesEachUserMade()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ShowroomReportsOneData.Exec("insert into tbl_mst_user (user_code, user_name) values ('SAU1', 'SA one')")
                        ShowroomReportsOneData.Exec("insert into tbl_mst_user (user_code, user_name) values ('SAU2', 'SA two')")
                        ShowroomReportsOneData.Exec("insert into tbl_mst_user (user_code, user_name) values ('SAU3', 'SA three')")
                        ShowroomReportsOneData.Exec("insert into tbl_ser_order (ord_no, loc_code, created_by, created_dt) values ('SA-O3', 'SA3', 'SAU3', @p0)", #4/7/2015#)
                        For Each order As String In {"SA-O1", "SA-O2"}
                            ShowroomReportsOneData.Exec("insert into tbl_ser_order (ord_no, loc_code, created_by, created_dt) values (@p0, 'SA1', 'SAU1', @p1)", order, #4/7/2015#)
                        Next
                        ShowroomReportsOneData.Exec("insert into tbl_ser_invoice_hdr (inv_no, loc_code, created_by, created_dt) values ('1414011', 'SA1', 'SAU1', @p0)", #4/8/2015#)
                        ShowroomReportsOneData.Exec("insert into tbl_ser_invoice_hdr (inv_no, loc_code, created_by, created_dt) values ('1414012', 'SA1', 'SAU2', @p0)", #4/8/2015#)
                        ShowroomReportsOneData.Exec("insert into tbl_ser_invoice_hdr (inv_no, loc_code, created_by, created_dt) values ('1414013', 'SA2', 'SAU2', @p0)", #4/8/2015#)
                        Dim report As New clsShowroomReportHandler("'01'")
                        Dim users As DataTable = report.listShwUsersServiceActivityWiseRpt("SA1", #4/1/2015#, #4/30/2015#).Tables(0)
                        Assert.Equal({"SAU1/2/1/3", "SAU2/0/1/1"}, (From r As DataRow In users.Rows Select r("user_code") & "/" & r("ord_num") & "/" & r("inv_num") & "/" & r("total")).ToArray())
                        ' The location "All" is expected to drop the location filter, so SAU2's
                        ' invoices at SA1 and SA2 add up to 2.
                        Dim all As DataTable = report.listShwUsersServiceActivityWiseRpt("All", #4/1/2015#, #4/30/2015#).Tables(0)
                        Assert.Equal("2", (From r As DataRow In all.Rows Where r("user_code") = "SAU2" Select CStr(r("inv_num"))).Single())
                        ' A user with orders but no invoices is still listed, with inv_num 0.
                        users = report.listShwUsersServiceActivityWiseRpt("SA3", #4/1/2015#, #4/30/2015#).Tables(0)
                        Assert.Equal({"SAU3/1/0/1"}, (From r As DataRow In users.Rows Select r("user_code") & "/" & r("ord_num") & "/" & r("inv_num") & "/" & r("total")).ToArray())
                    End Sub)
    End Sub

End Class

''' <summary>
''' Each of the three service invoices carries the same charges and discounts. Each is expected to
''' add 16 to amt and 15 to total, so IN1's two invoices give 32 and 30, IN2 gives 16 and 15, and
''' all three together give 45. INN belongs to brand "00" and INO to brand IOB.
''' </summary>
Public Class ShowroomReportsOneServiceIncomeTests

    <Fact>
    Public Sub ReportsServiceIncomeInTotalAndByWeek()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ShowroomReportsOneData.Location("IN1", "S", "R")
                        ShowroomReportsOneData.Location("IN2", "S", "R")
                        ShowroomReportsOneData.Model("INN", "00")
                        ShowroomReportsOneData.Model("INO", "IOB")
                        ShowroomReportsOneData.Stock("IN-N", "INN", "01", 10D)
                        ShowroomReportsOneData.Stock("IN-O", "INO", "01", 10D)
                        ' Saturday 6 June 2015 opens week 24 under SET DATEFIRST 6; the 4th is in week 23
                        For Each v As Object() In {New Object() {"1414021", "IN1", #6/4/2015#, "INN", "IN-N", "W001"}, New Object() {"1414022", "IN1", #6/6/2015#, "INN", "IN-N", "W002"},
                                                   New Object() {"1414023", "IN2", #6/6/2015#, "INO", "IN-O", "W001"}}
                            ' The order shares its number with the invoice, and that is the only
                            ' link from the invoice to the order's stock and workshop code.
                            ShowroomReportsOneData.Exec("insert into tbl_ser_order (ord_no, stk_code, wksp_code) values (@p0, @p1, @p2)", v(0), v(4), v(5))
                            ShowroomReportsOneData.Exec("insert into tbl_ser_invoice_hdr (inv_no, loc_code, ord_no, trn_dt, model_code, shw_disc, redeem_amt, spare_charge_total, wksp_charge, labour_charge, maintenance_disc) values (@p0, @p1, @p0, @p2, @p3, 1, 2, 10, 5, 3, 2)",
                                                        v(0), v(1), v(2), v(3))
                        Next
                        Dim report As New clsShowroomReportHandler("'01'")
                        Dim shops As DataTable = report.listShwServiceTotalIncomeRpt(True, #6/1/2015#, #6/30/2015#).Tables(0)
                        Assert.Equal({"IN1 shop/32.000/30.000", "IN2 shop/16.000/15.000"}, (From r As DataRow In shops.Rows Select r("loc_name") & "/" & r("amt") & "/" & r("total")).ToArray())
                        Assert.Equal("45.000", report.listShwServiceTotalIncomeRpt2008(False, #6/1/2015#, #6/30/2015#).Tables(0).Rows(0)("total").ToString())
                        Dim weeks As DataTable = report.listShwServiceTotalIncomeRptWeek2008ALL(#6/1/2015#, #6/30/2015#).Tables(0)
                        ' IN1 splits across weeks 23 and 24, because its invoices fall on the 4th
                        ' and 6th. IN2's single invoice is in week 24.
                        Assert.Equal({"IN1 shop/15.000/23", "IN1 shop/15.000/24", "IN2 shop/15.000/24"}, (From r As DataRow In weeks.Rows Select r("loc_name") & "/" & r("total") & "/" & r("weekMonth")).ToArray())
                        Assert.Equal({"23", "24"}, ShowroomReportsOneData.Column(report.listShwWeek2008(#6/1/2015#, #6/30/2015#).Tables(0), "weekMonth"))
                        Assert.Equal({"IN1 shop", "IN2 shop"}, ShowroomReportsOneData.Column(report.listShowroomWeek2008All(#6/1/2015#, #6/30/2015#).Tables(0), "loc_name"))
                        ' The methods named with Nokia list only IN1, whose invoices are on model
                        ' INN of brand "00". The MT ones below list only IN2.
                        Assert.Equal({"IN1 shop", "IN1 shop"}, ShowroomReportsOneData.Column(report.listShwServiceTotalIncomeRptWeek2008Nokia(#6/1/2015#, #6/30/2015#).Tables(0), "loc_name"))
                        Assert.Equal({"IN1 shop"}, ShowroomReportsOneData.Column(report.listShowroomWeek2008Nokia(#6/1/2015#, #6/30/2015#).Tables(0), "loc_name"))
                        Assert.Equal({"IN2 shop"}, ShowroomReportsOneData.Column(report.listShwServiceTotalIncomeRptWeek2008MT(#6/1/2015#, #6/30/2015#).Tables(0), "loc_name"))
                        Assert.Equal({"IN2 shop"}, ShowroomReportsOneData.Column(report.listShowroomWeek2008MT(#6/1/2015#, #6/30/2015#).Tables(0), "loc_name"))
                        ' Only the W001 orders appear: the 4 June one on INN in week 23 and the 6
                        ' June one on INO in week 24.
                        Assert.Equal({"Baramkeh wksp MT/24", "Baramkeh wksp Nokia/23"}, (From r As DataRow In report.listShwServiceTotalIncomeRptWeek2008wkspBar(#6/1/2015#, #6/30/2015#).Tables(0).Rows Select r("loc_name") & "/" & r("weekMonth")).ToArray())
                        Assert.Equal({"Baramkeh wksp MT", "Baramkeh wksp Nokia"}, ShowroomReportsOneData.Column(report.listShowroomWeek2008wkspBar(#6/1/2015#, #6/30/2015#).Tables(0), "loc_name"))
                        Assert.Equal({"00IN2 shop", "IN1 shop Nokia"}, ShowroomReportsOneData.Column(report.listShowroomWeek2008(#6/1/2015#, #6/30/2015#).Tables(0), "loc_name"))
                        Assert.Equal({"00IN2 shop/24", "IN1 shop Nokia/23", "IN1 shop Nokia/24"}, (From r As DataRow In report.listShwServiceTotalIncomeRptWeek2008(#6/1/2015#, #6/30/2015#).Tables(0).Rows Select r("loc_name") & "/" & r("weekMonth")).ToArray())
                    End Sub)
    End Sub

End Class

''' <summary>
''' Seller CMU1 has one invoice today, with total_final_price 100 and total_price 120, and an args
''' row with bounce 50. The expected net_comm is 100, less is 120 - 100 = 20, and current is 120.
''' </summary>
Public Class ShowroomReportsOneCommissionTests

    <Fact>
    Public Sub WorksOutThisMonthsCommissionOnce()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ShowroomReportsOneData.Exec("insert into tbl_mst_user (user_code, user_name, sahli_code, user_type, active) values ('CMU1', 'CM seller', 'CM0001', 'U005', 'Y')")
                        ShowroomReportsOneData.Exec("insert into tbl_mst_user (user_code, user_name, sahli_code, user_type, active) values ('CMZ1', 'CM no code', '000000', 'U006', 'Y')")
                        ShowroomReportsOneData.Exec("insert into tbl_mst_user (user_code, user_name, sahli_code, user_type, active) values ('CMZ2', 'CM office', '000000', 'U001', 'Y')")
                        ShowroomReportsOneData.Exec("insert into tbl_mst_args_user (sahli_code, bounce, args) values ('CM0001', 50, 0.5)")
                        ShowroomReportsOneData.Invoice("CM-I1", "CM1", Now, "CMU1", 100D)
                        ShowroomReportsOneData.Exec("update tbl_sal_invoice_hdr set total_price = 120 where inv_no = 'CM-I1'")
                        Dim report As New clsShowroomReportHandler("'01'")
                        ' The first call's result is discarded. The second call must still return
                        ' exactly one CM0001 row, so running the commission twice in a month does
                        ' not add a second row.
                        report.GetCommission()
                        Dim rows() As DataRow = report.GetCommission().Tables(0).Select("sahli_code = 'CM0001'")
                        Assert.Equal(1, rows.Length)
                        Assert.Equal("100.000/20.000/Y/N/Y/120.000", rows(0)("net_comm") & "/" & rows(0)("less") & "/" & rows(0)("bounce") & "/" & rows(0)("cs") & "/" & rows(0)("noOfDays") & "/" & rows(0)("current"))
                        ' Both extra users have sahli_code 000000. Only CMZ1 (type U006) is
                        ' expected, and CMZ2 (type U001) is not.
                        Dim zero As String() = ShowroomReportsOneData.Column(report.GetUserWithZeroSahliCode().Tables(0), "user_code")
                        Assert.Contains("CMZ1", zero)
                        Assert.DoesNotContain("CMZ2", zero)
                    End Sub)
    End Sub

End Class

''' <summary>
''' DS-A has level 5 and 2 on hand at store DS1. The study moves 3 from DS1 to DS2 in the interim
''' table and 2 in the daily table. DS-B has a daily row with quantity 0 and no level row.
''' </summary>
Public Class ShowroomReportsOneDistributionStudyTests

    <Fact>
    Public Sub ListsTheStudysMovesSendersAndBuys()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ShowroomReportsOneData.Location("DS1", "G", "R")
                        ShowroomReportsOneData.Location("DS2", "S", "R")
                        ShowroomReportsOneData.Model("DSM", "DSB")
                        ShowroomReportsOneData.Stock("DS-A", "DSM", "01", 10D)
                        ShowroomReportsOneData.Stock("DS-B", "DSM", "01", 20D)
                        ShowroomReportsOneData.Exec("insert into tbl_mst_stk_level (stk_code, level) values ('DS-A', 5)")
                        ShowroomReportsOneData.OnHand("DS1", "DS-A", "SL", 2)
                        ShowroomReportsOneData.Exec("insert into tbl_mst_Distribution_stk_between_loc_by_Child (stk_code, disLoc_code, srcLoc_code, qty) values ('DS-A', 'DS2', 'DS1', 3)")
                        ShowroomReportsOneData.Exec("insert into tbl_mst_Distribution_stk_between_loc_by_Child_daily (stk_code, disLoc_code, srcLoc_code, qty) values ('DS-A', 'DS2', 'DS1', 2)")
                        ShowroomReportsOneData.Exec("insert into tbl_mst_Distribution_stk_between_loc_by_Child_daily (stk_code, disLoc_code, srcLoc_code, qty) values ('DS-B', 'DS2', 'DS1', 0)")
                        Dim report As New clsShowroomReportHandler("'01'")
                        Assert.Equal("DS2/3", (From r As DataRow In report.GetInterimStudyResult().Tables(0).Rows Where r("stk_code") = "DS-A" Select r("loc_code") & "/" & r("qty")).Single())
                        Assert.Equal(1, report.GetDailyStudyResult().Tables(0).Select("stk_code = 'DS-A'").Length)
                        Dim interim As DataRow = report.GetInterimDistributionStudyResult().Tables(0).Select("stk_code = 'DS-A'").Single()
                        ' The names of the destination and source locations are joined in as
                        ' loc_name and loc_name1.
                        Assert.Equal("DS2 shop/DS1 shop/3/5", interim("loc_name") & "/" & interim("loc_name1") & "/" & interim("qty") & "/" & interim("level"))
                        Dim daily() As DataRow = report.GetDailyDistributionStudyResult().Tables(0).Select("stk_code like 'DS-%'")
                        ' DS-B has no tbl_mst_stk_level row but is expected to report level 1.
                        Assert.Equal({"DS-A/2/5", "DS-B/0/1"}, (From r In daily Select r("stk_code") & "/" & r("qty") & "/" & r("level")).ToArray())
                        ' 3 is DS-A's level of 5 less the 2 on hand at DS1.
                        Assert.Equal("DS1 shop/3", (From r As DataRow In report.GetSaftDistributionStudyResult().Tables(0).Rows Where r("stk_code") = "DS-A" Select r("loc_name") & "/" & r("qty")).Single())
                        Assert.Equal("3", (From r As DataRow In report.GetSaftBuyStudyResult().Tables(0).Rows Where r("stk_code") = "DS-A" Select CStr(r("qty"))).Single())
                        ' Only DS-B's zero-quantity daily row counts as not distributed.
                        Assert.Equal({"DS-B"}, ShowroomReportsOneData.Column(report.GetDailyNotDistributionStudyResult().Tables(0), "stk_code"))
                    End Sub)
    End Sub

End Class

''' <summary>
''' Rep SE1 is tied to region SER, which holds two class-14201 customers. Shop one has visits on 3
''' and 10 March and a sale of 3 units on the 14th. Shop two has neither, and both shops are
''' expected in the report.
''' </summary>
Public Class ShowroomReportsOneSalesRepEvaluationTests

    <Fact>
    Public Sub EvaluatesTheRepsCustomersAndClearsTheScratchRows()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ShowroomReportsOneData.Exec("insert into tbl_mst_customer_class (clsId, class) values (14201, 'SE gold')")
                        ShowroomReportsOneData.Exec("insert into tbl_mst_region (region_code, region_name, salesrep_code) values ('SER', 'SE region', 'SE1')")
                        ShowroomReportsOneData.Exec("insert into tbl_mst_customer (custm_code, custm_name, custm_class, region_code) values (14202, 'SE shop one', 14201, 'SER')")
                        ShowroomReportsOneData.Exec("insert into tbl_mst_customer (custm_code, custm_name, custm_class, region_code) values (14203, 'SE shop two', 14201, 'SER')")
                        ShowroomReportsOneData.Exec("insert into tbl_sal_visit (visit_dt, user_code, custm_code) values (@p0, 'SE1', 14202)", #3/3/2014#)
                        ShowroomReportsOneData.Exec("insert into tbl_sal_visit (visit_dt, user_code, custm_code) values (@p0, 'SE1', 14202)", #3/10/2014#)
                        ShowroomReportsOneData.Invoice("SE-I1", "SE1", #3/14/2014 3:00:00 PM#, "SE1", 30D)
                        ShowroomReportsOneData.InvoiceLine("SE-I1", "SE-A", "SEM", "01", 3, 30D)
                        ShowroomReportsOneData.Exec("update tbl_sal_invoice_hdr set custm_code = 14202 where inv_no = 'SE-I1'")
                        ' The dates are d/M/yyyy strings. The 3 PM sale on the 14th falls inside
                        ' the range, so the end date covers the whole day.
                        Dim rows As DataTable = New clsShowroomReportHandler("'01'").listSalesRepEvaluation("SEV", "SE1", "1/3/2014", "14/3/2014").Tables(0)
                        Assert.Equal({"SE shop one/2/1.00/Y/3/Y", "SE shop two/0/0.00/N/0/N"}, (From r As DataRow In rows.Rows Select r("customerName") & "/" & r("numVisitsDone") & "/" & r("factorVisitsDone") & "/" & r("isVisitFactorAchevied") & "/" & r("soldQuantity") & "/" & r("isSaleFactorAchieved")).ToArray())
                        ' The report builds scratch rows under the viewer code SEV, and none may
                        ' remain after it returns.
                        Assert.Equal(0, CInt(ShowroomReportsOneData.Scalar("select count(*) from Srep_Temp_finalReport where viewer_user_code = 'SEV'")))
                    End Sub)
    End Sub

End Class

''' <summary>
''' RQ-A has level 5 and RQ-B level 4. RQ-B is category Q2, which RQT is not given, so no proposal
''' includes it. Each proposal is level less on hand: store RQG 5 - 1 = 4, showroom RQS1 5 - 2 = 3,
''' salesman RQM and sub-store RQG2 5 - 0 = 5.
''' </summary>
Public Class ShowroomReportsOneRequisitionTests

    <Fact>
    Public Sub ProposesWhatEachKindOfLocationShouldAskFor()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ShowroomReportsOneData.Location("RQG", "G", "R")
                        ShowroomReportsOneData.Location("RQS1", "S", "R", "RQG")
                        ShowroomReportsOneData.Location("RQM", "V", "M", "RQG")
                        ShowroomReportsOneData.Location("RQG2", "G", "R", "RQG")
                        ShowroomReportsOneData.Stock("RQ-A", "RQM", "Q1", 10D)
                        ShowroomReportsOneData.Stock("RQ-B", "RQM", "Q2", 10D)
                        ShowroomReportsOneData.Exec("insert into tbl_mst_stk_level (stk_code, level) values ('RQ-A', 5)")
                        ShowroomReportsOneData.Exec("insert into tbl_mst_stk_level (stk_code, level) values ('RQ-B', 4)")
                        ShowroomReportsOneData.OnHand("RQG", "RQ-A", "SL", 1)
                        ShowroomReportsOneData.OnHand("RQS1", "RQ-A", "SL", 2)
                        ShowroomReportsOneData.UserTypeCategories("RQT", "Q1")
                        Dim report As New clsShowroomReportHandler("'Q1'")
                        ' autoRequisition and its variants return Object, hence the cast to
                        ' DataSet.
                        Assert.Equal({"RQG/RQ-A/4"}, (From r As DataRow In CType(report.autoRequisition("RQG", "", "R", "RQT"), DataSet).Tables(0).Rows Select r("loc_code") & "/" & r("stk_code") & "/" & r("req_qty")).ToArray())
                        Assert.Equal({"RQS1/RQ-A/3"}, (From r As DataRow In CType(report.autoRequisitionShowrooms("RQG", "", "R", "RQT"), DataSet).Tables(0).Rows Select r("loc_code") & "/" & r("stk_code") & "/" & r("req_qty")).ToArray())
                        Assert.Equal({"RQM/RQ-A/5"}, (From r As DataRow In CType(report.autoRequisitionSalesmen("RQG", "", "R", "RQT"), DataSet).Tables(0).Rows Select r("loc_code") & "/" & r("stk_code") & "/" & r("req_qty")).ToArray())
                        Assert.Equal({"RQG2/RQ-A/5"}, (From r As DataRow In CType(report.autoRequisitionSubStores("RQG", "", "R", "RQT"), DataSet).Tables(0).Rows Select r("loc_code") & "/" & r("stk_code") & "/" & r("req_qty")).ToArray())
                    End Sub)
    End Sub

End Class

''' <summary>
''' TR1 received TR-T1 from TRG (TR-A × 2 and TR-B × 1) and issued TR-T2 back (TR-A × 1). The T1
''' filter drops TR-B, so "I" and "O" each give one line.
''' </summary>
Public Class ShowroomReportsOneStockTransferTests

    <Fact>
    Public Sub ListsTheTransfersALocationReceivedOrIssued()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ShowroomReportsOneData.Stock("TR-A", "TRM", "T1", 10D)
                        ShowroomReportsOneData.Stock("TR-B", "TRM", "T2", 10D)
                        ShowroomReportsOneData.Exec("insert into tbl_str_transfer_hdr (trf_no, trn_dt, issue_loc_code, receive_loc_code) values ('TR-T1', @p0, 'TRG', 'TR1')", #3/1/2014#)
                        ShowroomReportsOneData.Exec("insert into tbl_str_transfer_hdr (trf_no, trn_dt, issue_loc_code, receive_loc_code) values ('TR-T2', @p0, 'TR1', 'TRG')", #3/2/2014#)
                        ShowroomReportsOneData.Exec("insert into tbl_str_transfer_det (trf_no, stk_code, qty) values ('TR-T1', 'TR-A', 2)")
                        ShowroomReportsOneData.Exec("insert into tbl_str_transfer_det (trf_no, stk_code, qty) values ('TR-T1', 'TR-B', 1)")
                        ShowroomReportsOneData.Exec("insert into tbl_str_transfer_det (trf_no, stk_code, qty) values ('TR-T2', 'TR-A', 1)")
                        Dim report As New clsShowroomReportHandler("'T1'")
                        Assert.Equal({"TR-T1/TR-A/2"}, (From r As DataRow In report.ListStockTransfer("TR1", "I", "T1").Tables(0).Rows Select r("trf_no") & "/" & r("stk_code") & "/" & r("qty")).ToArray())
                        Assert.Equal({"TR-T2/TR-A/1"}, (From r As DataRow In report.ListStockTransfer("TR1", "O", "T1").Tables(0).Rows Select r("trf_no") & "/" & r("stk_code") & "/" & r("qty")).ToArray())
                    End Sub)
    End Sub

End Class
