Imports System.Data.SqlClient

''' <summary>
''' Rows the showroom counter reads that no job of these classes writes (locations, stock, sales
''' and service invoices, coupons): parameterised inserts through HelpDeskRows.Insert, and reads of
''' what a job wrote.
''' </summary>
Friend Module ShowroomRows

    Function Scalar(ByVal sql As String, ByVal ParamArray values() As Object) As Object
        Dim parameters As New List(Of SqlParameter)
        For i As Integer = 0 To values.Length - 1
            ' The name comes from the index, so the first extra argument is always @p0, as in
            ' "where inv_no = @p0".
            parameters.Add(New SqlParameter("@p" & i, values(i)))
        Next
        Return SqlHelper.ExecuteScalar(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, sql, parameters.ToArray())
    End Function

    ''' <summary>
    ''' The name is always "Showroom " plus the code, and later tests expect exactly that text back
    ''' from GetLocationName and from the loc_name columns of reports. The row is active "Y", and a
    ''' missing province is stored as DBNull.
    ''' </summary>
    Sub AddLocation(ByVal code As String, ByVal loc_type As String, ByVal loc_type2 As String, Optional ByVal province As String = Nothing)
        HelpDeskRows.Insert("tbl_mst_location", "loc_code,loc_name,loc_type,loc_type2,active,province_code", code, "Showroom " & code, loc_type, loc_type2, "Y", If(province, DBNull.Value))
    End Sub

    ''' <summary>
    ''' The description is "Item " plus the code, upd_by is "test" and lty_per is 0. A missing model
    ''' is stored as DBNull, which lets AddDay give only the phone item a model.
    ''' </summary>
    Sub AddStock(ByVal stk_code As String, ByVal cat_code As String, ByVal sel_price As Decimal, Optional ByVal model_code As String = Nothing)
        HelpDeskRows.Insert("tbl_mst_stock", "stk_code,cat_code,stk_desc,sel_price,model_code,upd_by,lty_per", stk_code, cat_code, "Item " & stk_code, sel_price, If(model_code, DBNull.Value), "test", 0)
    End Sub

    ''' <summary>
    ''' The header discounts are fixed at shw_disc 4, redeem 1 and total_disc 14. The discount-sums
    ''' check in InlineTotalsDiscountsAndBreakUps reads exactly these back when one invoice falls on
    ''' the day. custm_code defaults to 0 unless a wholesale or SCT test passes a customer.
    ''' </summary>
    Sub AddInvoice(ByVal inv_no As String, ByVal loc_code As String, ByVal trn_dt As Date, Optional ByVal custm_code As Integer = 0)
        HelpDeskRows.Insert("tbl_sal_invoice_hdr", "inv_no,loc_code,trn_dt,custm_code,shw_disc,redeem,total_disc", inv_no, loc_code, trn_dt, custm_code, 4, 1, 14)
    End Sub

    ''' <summary>Adds an invoice line and gives back its line_no.</summary>
    Function AddLine(ByVal inv_no As String, ByVal stk_code As String, ByVal cat_code As String, ByVal qty As Integer, ByVal price As Decimal, ByVal disc As Decimal, Optional ByVal model_code As String = Nothing) As Integer
        ' The column list leaves out line_no, so the table supplies it. offer_save is fixed at 2
        ' on every line, and the quick-invoice test subtracts offer_save from final_price.
        HelpDeskRows.Insert("tbl_sal_invoice_det", "inv_no,stk_code,cat_code,qty,price,disc,offer_save,model_code", inv_no, stk_code, cat_code, qty, price, disc, 2, If(model_code, DBNull.Value))
        ' Reads back the highest line_no of the invoice, which is the number of the line just
        ' inserted as long as lines of one invoice get rising numbers. Callers keep it to tie a
        ' return to the exact line, as AddDay and the wholesale test do.
        Return CInt(Scalar("select max(line_no) from tbl_sal_invoice_det where inv_no = @p0", inv_no))
    End Function

    ''' <summary>
    ''' Writes a return header and its single detail line. The header points at the sold invoice
    ''' through custm_inv_no, and the detail points at the sold line through inv_line_no. The
    ''' reversal figures are fixed: header 1, 0 and 3, detail disc_reversal 3.
    ''' </summary>
    Sub AddReturn(ByVal ret_no As String, ByVal loc_code As String, ByVal trn_dt As Date, ByVal inv_no As String, ByVal line_no As Integer, ByVal stk_code As String, ByVal cat_code As String, ByVal qty As Integer, ByVal rev_amt As Decimal)
        HelpDeskRows.Insert("tbl_sal_return_hdr", "ret_no,loc_code,trn_dt,custm_inv_no,shw_disc_reversal,unredeem,total_disc_reversal", ret_no, loc_code, trn_dt, inv_no, 1, 0, 3)
        HelpDeskRows.Insert("tbl_sal_return_det", "ret_no,inv_line_no,stk_code,cat_code,inv_qty,rev_amt,disc_reversal", ret_no, line_no, stk_code, cat_code, qty, rev_amt, 3)
    End Sub

    ''' <summary>A service invoice worth spare + 5 (workshop) + 10 (labour) - 5 (maintenance discount).</summary>
    Sub AddServiceInvoice(ByVal inv_no As String, ByVal loc_code As String, ByVal trn_dt As Date, ByVal spare As Decimal, ByVal grand_total As Decimal)
        ' Fixed charges are workshop 5, labour 10 and maintenance discount 5, so spare 30 gives
        ' 40, the Services total checked later. cash is spare + 8 (38 for spare 30, 28 for spare
        ' 20). user_code SHW_USER and customer 7001 match the rows the test inserts for the user
        ' breakup.
        HelpDeskRows.Insert("tbl_ser_invoice_hdr", "inv_no,loc_code,trn_dt,user_code,custm_code,model_code,spare_charge_total,wksp_charge,labour_charge,maintenance_disc,loaner_phone_cost,shw_disc,redeem_amt,cash,grand_total", _
            inv_no, loc_code, trn_dt, "SHW_USER", 7001, "SHW-M", spare, 5, 10, 5, 0, 2, 1, spare + 8, grand_total)
    End Sub

End Module

Public Class ShowroomDailySalesTests

    ''' <summary>
    ''' Builds one showroom with a phone item (catA, price 100, modelA) and an accessory (catB,
    ''' price 5). Invoice I1 falls on the checked day and holds 2 phones at 100 with line discount
    ''' 10, plus 3 accessories at 5. Invoice I2 falls on the next day and must stay out of every
    ''' daily figure. A return of one phone from I1 for 95 falls on the checked day.
    ''' </summary>
    Private Shared Sub AddDay(ByVal loc As String, ByVal catA As String, ByVal catB As String, ByVal modelA As String)
        ShowroomRows.AddLocation(loc, "S", "R")
        ShowroomRows.AddStock(loc & "-P", catA, 100, modelA)
        ShowroomRows.AddStock(loc & "-A", catB, 5)
        ShowroomRows.AddInvoice(loc & "-I1", loc, #3/5/2026 10:00:00 AM#)
        ' The phone line's number is kept so the return at the end refers to this line and not to
        ' the accessory line.
        Dim line As Integer = ShowroomRows.AddLine(loc & "-I1", loc & "-P", catA, 2, 100, 10, modelA)
        ShowroomRows.AddLine(loc & "-I1", loc & "-A", catB, 3, 5, 0, modelA)
        ShowroomRows.AddInvoice(loc & "-I2", loc, #3/6/2026 9:00:00 AM#)
        ShowroomRows.AddLine(loc & "-I2", loc & "-P", catA, 1, 100, 0, modelA)
        ' The return is dated the evening of the sale day, so daily reads see both the sale and
        ' its reversal. Net phone figures become 2 − 1 = 1 piece and 190 − 95 = 95.
        ShowroomRows.AddReturn(loc & "-R1", loc, #3/5/2026 6:00:00 PM#, loc & "-I1", line, loc & "-P", catA, 1, 95)
    End Sub

    <Fact>
    Public Sub ProcedureSummariesSplitSalesAndReturnsByCategoryAndItem()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        AddDay("DSA1", "DA", "DB", Nothing)
                        HelpDeskRows.Insert("tbl_gen_category", "cat_code,cat_desc", "DA", "DS phones")
                        HelpDeskRows.Insert("tbl_gen_category", "cat_code,cat_desc", "DB", "DS covers")
                        ' User type DSTYPE is linked only to category DA, so the per-user-type
                        ' summary below can show phone items but not covers.
                        HelpDeskRows.Insert("tbl_umt_usertype_category", "user_type,cat_code", "DSTYPE", "DA")
                        Dim shw As New clsShowroom

                        ' The location list is passed as quoted SQL text ("'DSA1'") and the date
                        ' as yyyy-MM-dd. The daily methods below take dd/MM/yyyy with only the
                        ' bare code.
                        Dim summary As DataTable = shw.LoadDailySalesDetailsSummary("u", "r", "'DSA1'", "2026-03-05", "DSTYPE").Tables(0)
                        Assert.Equal(1, summary.Rows.Count)
                        Assert.Equal("DSA1-P", summary.Rows(0)("stk_code"))
                        ' 190 = 2 × 100 − 10 line discount. This summary does not subtract the
                        ' returned phone.
                        Assert.Equal(190D, CDec(summary.Rows(0)("total")))

                        Dim totals As DataTable = shw.LoadDailySalesTotal("05/03/2026", "DSA1").Tables(0)
                        ' The order is phones then covers. The phone total 95 is 190 sold minus 95
                        ' returned, and qty 1 is 2 − 1. Covers give 3 × 5 = 15 with no return, and
                        ' I2's phone on the next day adds nothing.
                        Assert.Equal(New Object() {"DS phones", "DS covers"}, totals.Select().Select(Function(r) r("cat_desc")).ToArray())
                        Assert.Equal(New Decimal() {95D, 15D}, totals.Select().Select(Function(r) CDec(r("total"))).ToArray())
                        Assert.Equal(New Integer() {1, 3}, totals.Select().Select(Function(r) CInt(r("qty"))).ToArray())
                        Dim details As DataTable = shw.LoadDailySalesDetails("05/03/2026", "DSA1").Tables(0)
                        ' Item rows come in the same order as the categories, and the phone row is
                        ' net of the return (95).
                        Assert.Equal(New Object() {"DSA1-P", "DSA1-A"}, details.Select().Select(Function(r) r("stk_code")).ToArray())
                        Assert.Equal(95D, CDec(details.Rows(0)("total")))
                        ' Sales-only ignores the return, so it keeps the 190 that the combined
                        ' reports reduce to 95.
                        Assert.Equal(190D, CDec(shw.LoadDailySalesOnlyDetails("05/03/2026", "DSA1").Tables(0).Rows(0)("total")))
                        Dim returns As DataTable = shw.LoadDailyReturnsOnlyDetails("05/03/2026", "DSA1").Tables(0)
                        Assert.Equal(1, returns.Rows.Count)
                        Assert.Equal(95D, CDec(returns.Rows(0)("total")))
                        ' Gives the category codes of the day's sales in order, DA before DB.
                        Assert.Equal(New Object() {"DA", "DB"}, shw.LoadDailySalesDesc("05/03/2026", "DSA1").Tables(0).Select().Select(Function(r) r("cat_code")).ToArray())
                    End Sub)
    End Sub

    <Fact>
    Public Sub InlineTotalsDiscountsAndBreakUps()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ' This day uses categories "00" and "01" and gives the phone model DSB-M,
                        ' which the next row ties to brand "00".
                        AddDay("DSB1", "00", "01", "DSB-M")
                        HelpDeskRows.Insert("tbl_mst_model", "model_code,model_desc,brand_code", "DSB-M", "DSB model", "00")
                        ShowroomRows.AddLocation("DSB2", "S", "R")
                        ' Makes DSB2 a child of DSB1. The child summary and service totals at the
                        ' end are expected to bring in DSB2's service invoice.
                        HelpDeskRows.Insert("tbl_Rel_Loc", "parent,child", "DSB1", "DSB2")
                        HelpDeskRows.Insert("tbl_mst_user", "user_code,user_name", "SHW_USER", "Counter user")
                        HelpDeskRows.Insert("tbl_mst_customer", "custm_code,custm_name", 7001, "Walk-in")
                        ShowroomRows.AddServiceInvoice("DSB1-S1", "DSB1", #3/5/2026 11:00:00 AM#, 30, 38)
                        ShowroomRows.AddServiceInvoice("DSB2-S1", "DSB2", #3/5/2026 12:00:00 PM#, 20, 12.5D)
                        Dim shw As New clsShowroom
                        Dim day As New clsDailySalesSummary
                        day.daily_sales_summary_loc_code = "DSB1"
                        day.daily_sales_summary_dt = #3/5/2026#

                        ' Sales total 215 = 2 × 100 + 3 × 5. The 10 line discount, the return and
                        ' the next-day invoice do not reduce it here, unlike the 190 and 95
                        ' figures of the first test.
                        Assert.True(shw.LoadDailySalesSummary(day, clsShowroom.enumSalesSummaryDescription.Sales, False, False))
                        Assert.Equal(215D, day.sum_total)
                        ' With the third argument True the same call fills the header discount
                        ' sums. Only I1 falls on the day, so they equal AddInvoice's fixed 4, 1
                        ' and 14.
                        shw.LoadDailySalesSummary(day, clsShowroom.enumSalesSummaryDescription.Sales, True, False)
                        Assert.Equal(New Decimal() {4D, 1D, 14D}, New Decimal() {day.shw_disc_total, day.redeem_total, day.tot_disc_total})
                        shw.LoadDailySalesSummary(day, clsShowroom.enumSalesSummaryDescription.SalesReturn, False, False)
                        Assert.Equal(95D, day.sum_total)
                        ' The category filter is quoted SQL text. With the fourth argument True,
                        ' breakup_list gets one row per item: only the "00" phone, at net 1 piece
                        ' and 95.
                        day.cat_code_in = "'00'"
                        shw.LoadDailySalesSummary(day, clsShowroom.enumSalesSummaryDescription.Sales, False, True)
                        Dim items As DataTable = day.breakup_list.Tables(0)
                        Assert.Equal(1, items.Rows.Count)
                        Assert.Equal(1, CInt(items.Rows(0)("stock_qty")))
                        Assert.Equal(95D, CDec(items.Rows(0)("sumTotal")))
                        ' 40 is DSB1's service invoice alone (30 + 5 + 10 − 5); the child's
                        ' invoice is not in this figure.
                        shw.LoadDailySalesSummary(day, clsShowroom.enumSalesSummaryDescription.Services, False, False)
                        Assert.Equal(40D, day.sum_total)
                        shw.LoadDailySalesSummary(day, clsShowroom.enumSalesSummaryDescription.Services, False, True)
                        ' The breakup joins SHW_USER to its name, and total 38 is the grand_total
                        ' passed for DSB1-S1.
                        Assert.Equal("Counter user", day.breakup_list.Tables(0).Rows(0)("user_name"))
                        Assert.Equal(38, CInt(day.breakup_list.Tables(0).Rows(0)("total")))

                        ' Expects the first column of the first row to be 5, written as sold price
                        ' minus returned amount.
                        Assert.Equal(100D - 95D, CDec(shw.LoadDailySalesSummaryNew("nokia", "total_value", "DSB1", #3/5/2026#).Tables(0).Rows(0)(0)))
                        ' Expects the child's location name, a comma, then 12.
                        Assert.Equal("Showroom DSB2,12", shw.LoadDailySalesSummaryChild(day))
                        ' 66 equals the sum of the cash values of both service invoices, 38 for
                        ' DSB1 (30 + 8) and 28 for child DSB2 (20 + 8).
                        Assert.Equal(38 + 28D, CDec(shw.LoadDailySalesService("05/03/2026", "DSB1")))
                    End Sub)
    End Sub

End Class

Public Class ShowroomCouponTests

    <Fact>
    Public Sub SoldAndExchangedCouponsOfADay()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ShowroomRows.AddInvoice("CPA1-I1", "CPA1", #3/15/2026 10:00:00 AM#)
                        ' The four coupons are: 10 sold on the checked day; 20 sold on that day
                        ' and exchanged at CPA1 against invoice CPA1-I1; 5 sold on that day but
                        ' cancelled and created on an earlier day; 7 sold on a later day.
                        HelpDeskRows.Insert("tbl_sal_coupon", "coupon_amount,status,sold_loc_code,sold_dt,inv_no,created_dt,ex_loc_code", 10, "sold", "CPA1", #3/15/2026 9:00:00 AM#, DBNull.Value, #3/15/2026 9:00:00 AM#, DBNull.Value)
                        HelpDeskRows.Insert("tbl_sal_coupon", "coupon_amount,status,sold_loc_code,sold_dt,inv_no,created_dt,ex_loc_code", 20, "exchanged", "CPA1", #3/15/2026 9:30:00 AM#, "CPA1-I1", #3/15/2026 10:00:00 AM#, "CPA1")
                        HelpDeskRows.Insert("tbl_sal_coupon", "coupon_amount,status,sold_loc_code,sold_dt,inv_no,created_dt,ex_loc_code", 5, "cancelled", "CPA1", #3/15/2026 9:45:00 AM#, DBNull.Value, #3/4/2026 9:00:00 AM#, "CPA1")
                        HelpDeskRows.Insert("tbl_sal_coupon", "coupon_amount,status,sold_loc_code,sold_dt,inv_no,created_dt,ex_loc_code", 7, "sold", "CPA1", #3/17/2026 9:00:00 AM#, DBNull.Value, #3/17/2026 9:00:00 AM#, DBNull.Value)
                        Dim shw As New clsShowroom
                        ' 30 = 10 + 20. The cancelled 5 and the later day's 7 are left out,
                        ' although the exchanged coupon still counts as sold.
                        Assert.Equal(30D, CDec(shw.getLocationSoldCoupons("CPA1", "15/03/2026")))
                        Assert.Equal(20D, CDec(shw.getLocationExchangedCoupons("CPA1", "15/03/2026")))
                        ' 35 = 10 + 20 + 5, so unlike getLocationSoldCoupons this method also
                        ' counts the cancelled coupon sold that day. The later 7 is still
                        ' excluded.
                        Assert.Equal(35D, CDec(shw.LoadDailySalesSoldCopon("15/03/2026", "CPA1")))
                        Assert.Equal(20D, CDec(shw.LoadDailySalesExCopon("15/03/2026", "CPA1")))
                    End Sub)
    End Sub

End Class

Public Class ShowroomWholesaleTests

    <Fact>
    Public Sub QuantityPerRegionCustomerAndDayLeavesReturnedLinesOut()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ' Three regions with one dealer each. The query below asks only for WR1
                        ' and WR2, so the East dealer's sale of 8 must not appear.
                        HelpDeskRows.Insert("tbl_mst_region", "region_code,region_name", "WR1", "North")
                        HelpDeskRows.Insert("tbl_mst_region", "region_code,region_name", "WR2", "South")
                        HelpDeskRows.Insert("tbl_mst_region", "region_code,region_name", "WR3", "East")
                        HelpDeskRows.Insert("tbl_mst_customer", "custm_code,custm_name,region_code", 7101, "Dealer N", "WR1")
                        HelpDeskRows.Insert("tbl_mst_customer", "custm_code,custm_name,region_code", 7102, "Dealer S", "WR2")
                        HelpDeskRows.Insert("tbl_mst_customer", "custm_code,custm_name,region_code", 7103, "Dealer E", "WR3")
                        ShowroomRows.AddInvoice("WS-I1", "WSV1", #3/15/2026 10:00:00 AM#, 7101)
                        ShowroomRows.AddLine("WS-I1", "WS-P", "00", 10, 50, 0)
                        ' The second line of WS-I1 (4 pieces) is the one returned. Its number ties
                        ' the return to it, so the report should count only the first line's 10.
                        Dim returned As Integer = ShowroomRows.AddLine("WS-I1", "WS-P", "00", 4, 50, 0)
                        ShowroomRows.AddReturn("WS-R1", "WSV1", #3/6/2026#, "WS-I1", returned, "WS-P", "00", 4, 200)
                        ShowroomRows.AddInvoice("WS-I2", "WSV1", #3/16/2026 10:00:00 AM#, 7102)
                        ShowroomRows.AddLine("WS-I2", "WS-P", "00", 3, 50, 0)
                        ShowroomRows.AddInvoice("WS-I3", "WSV1", #3/16/2026 11:00:00 AM#, 7103)
                        ShowroomRows.AddLine("WS-I3", "WS-P", "00", 8, 50, 0)
                        Dim rows As DataTable = New clsShowroom().LoadWholeSales("u", "'WR1','WR2'", "01/03/2026", "16/03/2026").Tables(0)
                        Assert.Equal(New Object() {"North", "South"}, rows.Select().Select(Function(r) r("region")).ToArray())
                        Assert.Equal(New Object() {"Dealer N", "Dealer S"}, rows.Select().Select(Function(r) r("customer")).ToArray())
                        ' 10 for North is WS-I1 without its returned line of 4, and 3 for South is
                        ' WS-I2. The date column comes back as yyyy/MM/dd text.
                        Assert.Equal(New Integer() {10, 3}, rows.Select().Select(Function(r) CInt(r("quantity"))).ToArray())
                        Assert.Equal(New Object() {"2026/03/15", "2026/03/16"}, rows.Select().Select(Function(r) r("date")).ToArray())
                    End Sub)
    End Sub

End Class

Public Class ShowroomLocationTests

    <Fact>
    Public Sub LocationTypeNameAndMainStore()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ShowroomRows.AddLocation("LKS1", "S", "R")
                        ShowroomRows.AddLocation("LKG1", "G", "M")
                        ShowroomRows.AddLocation("LKG2", "G", "N")
                        ' A showroom (type S, type2 R) is expected to report "R", but a store
                        ' (type G, type2 N) reports "G". An unknown code gives Nothing.
                        Assert.Equal("R", clsShowroom.GetLocationType("LKS1"))
                        Assert.Equal("G", clsShowroom.GetLocationType("LKG2"))
                        Assert.Null(clsShowroom.GetLocationType("LKXX"))
                        Assert.Equal("Showroom LKS1", clsShowroom.GetLocationName("LKS1"))
                        ' Only LK codes are kept so rows from other tests do not matter. Of the
                        ' two stores, only LKG1 (type2 M) counts as a main store.
                        Dim stores As DataRow() = clsShowroom.GetMainStore().Tables(0).Select("loc_code like 'LK%'")
                        Assert.Equal(New Object() {"LKG1"}, stores.Select(Function(r) r("loc_code")).ToArray())
                    End Sub)
    End Sub

End Class

Public Class ShowroomSctTests

    <Fact>
    Public Sub PackageLookUpsAndSubscriptionsSold()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ' Adds one group row per package kind, all with gp_code SC1. Each lookup
                        ' below is expected to return the row of its own gp_code_def.
                        For Each def As String In New String() {"apph", "apc2", "hpna", "cpna", "hpsp", "hday", "cday"}
                            HelpDeskRows.Insert("tbl_mst_group", "gp_code_def,gp_code,gp_desc", def, "SC1", "Package " & def)
                        Next
                        Dim shw As New clsShowroom
                        Assert.Equal("Package apph", shw.GetSCTHomePackages().Tables(0).Rows(0)("gp_desc"))
                        Assert.Equal("Package apc2", shw.GetSCTCorporatePackages2().Tables(0).Rows(0)("gp_desc"))
                        Assert.Equal("Package hpna", shw.GetSCTCHomePackageName().Tables(0).Rows(0)("gp_desc"))
                        Assert.Equal("Package cpna", shw.GetSCTCCorporatePackageName().Tables(0).Rows(0)("gp_desc"))
                        Assert.Equal("Package hpsp", shw.GetSCTCHomeSpeedDownload().Tables(0).Rows(0)("gp_desc"))
                        Assert.Equal("Package hday", shw.GetSCTCHomeDay().Tables(0).Rows(0)("gp_desc"))
                        Assert.Equal("Package cday", shw.GetSCTCCorporateDay().Tables(0).Rows(0)("gp_desc"))

                        ShowroomRows.AddLocation("SCT1", "S", "R")
                        ShowroomRows.AddStock("sct-home-1", "09", 20)
                        ' Both items share category 09, but only sct-home-1 should come back as
                        ' the subscription item of the invoice. CARD-SCT does not show up in the
                        ' result.
                        ShowroomRows.AddStock("CARD-SCT", "09", 5)
                        ShowroomRows.AddInvoice("SCT-I1", "SCT1", #2/15/2026 10:00:00 AM#, 7201)
                        ShowroomRows.AddLine("SCT-I1", "sct-home-1", "09", 1, 20, 0)
                        ShowroomRows.AddLine("SCT-I1", "CARD-SCT", "09", 1, 5, 0)
                        HelpDeskRows.Insert("tbl_sal_inv_sct", "loc_code,custm_code,inv_no,created_dt,sct_id,fname,last_name", "SCT1", 7201, "SCT-I1", #2/15/2026 10:00:00 AM#, "ID-1", "Sami", "Haddad")
                        ' The end date is the invoice's own day, and the invoice is still found
                        ' although it was made at 10:00. The next assertion shows that an end the
                        ' day before finds nothing.
                        Dim sold As DataTable = shw.GetSCTInvoices(#2/1/2026#, #2/15/2026#).Tables(0)
                        Assert.Equal(1, sold.Rows.Count)
                        Assert.Equal(New Object() {"ID-1", "Sami", "Haddad", "Showroom SCT1", "sct-home-1"}, _
                                     New Object() {sold.Rows(0)("sct_id"), sold.Rows(0)("fname"), sold.Rows(0)("last_name"), sold.Rows(0)("loc_name"), sold.Rows(0)("stk_code")})
                        Assert.Equal(0, shw.GetSCTInvoices(#1/1/2026#, #2/14/2026#).Tables(0).Rows.Count)
                    End Sub)
    End Sub

End Class

Public Class ShowroomOfferTests

    <Fact>
    Public Sub OffersAreAddedChangedAndReported()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        Dim shw As New clsShowroom
                        ' Dates go in as d/M/yyyy text, and the offer is expected to report 2. The
                        ' location list "'01'" is quoted SQL text.
                        Assert.Equal(2, shw.addNewOffer("OFU", "R", "OF spring", "Ten percent off covers", "5/3/2026", "31/3/2026", "Y", "DISC", "", "10", "1", "'01'"))
                        ' The new offer_no is found by its name, since addNewOffer does not hand
                        ' it back.
                        Dim offer_no As Integer = CInt(ShowroomRows.Scalar("select offer_no from tbl_mst_new_offer_hdr where offer_name = @p0", "OF spring"))
                        Assert.Equal(#3/31/2026#, ShowroomRows.Scalar("select end_dt from tbl_mst_new_offer_hdr where offer_no = @p0", offer_no))
                        ' updateOffer takes the offer number as text and is expected to report 1.
                        ' It moves the end date, which the next line reads back.
                        Assert.Equal(1, shw.updateOffer("OFU2", offer_no.ToString(), "OF spring", "Twelve percent off covers", "R", "1/4/2026", "30/4/2026", "Y"))
                        Assert.Equal(#4/30/2026#, ShowroomRows.Scalar("select end_dt from tbl_mst_new_offer_hdr where offer_no = @p0", offer_no))
                        ' Expected to report 3. Its third argument becomes end_dt, and the offer
                        ' gets two detail rows, which the next count checks.
                        Assert.Equal(3, shw.addOffer("OF buy two", "01/04/2026", "30/04/2026", "GIFT", "2", "Q", "2", "00", "", "", "", "2", "Y", "OF-COVER", "01", "", "", "1", "", "", "F", "0"))
                        Assert.Equal(2, CInt(ShowroomRows.Scalar("select count(*) from tbl_mst_new_offer_det d inner join tbl_mst_new_offer_hdr h on h.offer_no = d.offer_no where h.offer_desc = @p0", "OF buy two")))
                        Assert.Equal(#4/30/2026#, ShowroomRows.Scalar("select end_dt from tbl_mst_new_offer_hdr where offer_desc = @p0", "OF buy two"))

                        HelpDeskRows.Insert("tbl_mst_province", "province_code,branch_code,province_name", "OFP1", "OFB1", "Offer province")
                        ShowroomRows.AddLocation("OFL1", "S", "R", "OFP1")
                        ' OFL2's province OFP2 has no province row, so OFL2 lies outside both the
                        ' OFP1 report and the OFB1 branch query below.
                        ShowroomRows.AddLocation("OFL2", "S", "R", "OFP2")
                        For Each inv As String In New String() {"OF-I1", "OF-I2"}
                            ShowroomRows.AddInvoice(inv, "OFL1", #4/10/2026 10:00:00 AM#)
                            ' Both OFL1 invoices use the offer with offer_discount 3. Scalar
                            ' serves here only to run an update.
                            ShowroomRows.Scalar("update tbl_sal_invoice_hdr set offer_no = @p0, offer_discount = 3 where inv_no = @p1", offer_no, inv)
                        Next
                        ShowroomRows.AddInvoice("OF-I3", "OFL2", #4/10/2026 10:00:00 AM#)
                        ShowroomRows.Scalar("update tbl_sal_invoice_hdr set offer_no = @p0 where inv_no = 'OF-I3'", offer_no)
                        ' One row only, for OFL1; OF-I3 at OFL2 falls outside province OFP1. Usage
                        ' 2 counts OFL1's two invoices. Location type R reads as "Retails", the
                        ' start date comes as yyyy-MM-dd text, and offer_name shows the text that
                        ' updateOffer gave.
                        Dim report As DataTable = shw.EffictiveOffersReport("1/4/2026", "30/4/2026", "'OFP1'").Tables(0)
                        Assert.Equal(1, report.Rows.Count)
                        Assert.Equal(New Object() {"Showroom OFL1", "Twelve percent off covers", "Retails", "2026-04-01", 2}, _
                                     New Object() {report.Rows(0)("loc_name"), report.Rows(0)("offer_name"), report.Rows(0)("offer_loc_type"), report.Rows(0)("offer_start_dt"), CInt(report.Rows(0)("offer_usage"))})
                        Dim hidden As DataTable = shw.hiddenOfferDiscounts("1/4/2026", "OFB1", "R").Tables(0)
                        Assert.Equal(1, hidden.Rows.Count)
                        ' 6 = 3 + 3, the offer_discount of the two OFL1 invoices in branch OFB1.
                        Assert.Equal(6D, CDec(hidden.Rows(0)("offer_discount")))
                    End Sub)
    End Sub

End Class

Public Class ShowroomExpenseTests

    <Fact>
    Public Sub ExpensesOfTheDayAreAddedListedAndSummed()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        Dim shw As New clsShowroom
                        ' The expense methods take no date, yet the list is read for today. The
                        ' date text is built with the invariant culture so it stays dd/MM/yyyy on
                        ' any machine.
                        Dim today As String = Date.Today.ToString("dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture)
                        Assert.True(shw.AddNewExpens("EXA1", 15, "tea"))
                        Assert.True(shw.AddExpenseUsedPhone("EXA1", 40, "screen", "OK", "TECH1"))
                        Assert.True(shw.AddNewExpens("EXA2", 9, "cleaning"))
                        Dim list As DataTable = shw.GetExpense("'EXA1'", today, today).Tables(0)
                        ' Rows are sorted by expense_value so the check does not hang on table
                        ' order: tea 15 before screen 40. EXA2's expense is left out by the
                        ' location list.
                        Assert.Equal(New Object() {"tea", "screen"}, list.Select("", "expense_value").Select(Function(r) r("reason")).ToArray())
                        Assert.Equal("TECH1", list.Select("reason = 'screen'")(0)("tech_code"))
                        ' 3 rows, because both locations are asked for: EXA1's two and EXA2's one.
                        Assert.Equal(3, shw.GetExpense2008("'EXA1','EXA2'", today, today).Tables(0).Rows.Count)
                        ' 55 = 15 + 40, and both ways of adding up EXA1's day give it, including
                        ' the used-phone expense.
                        Assert.Equal(55, CInt(shw.LoadDailySalesExpense(today, "EXA1")))
                        Assert.Equal(55, CInt(shw.GetLocationExpense("EXA1", today).Tables(0).Rows(0)("s")))
                    End Sub)
    End Sub

End Class

Public Class ShowroomManagerCheckTests

    <Fact>
    Public Sub BranchManagerThenCashManagerCheckADay()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        Dim shw As New clsShowroom
                        ' Dates are dd.MM.yyyy text here. After only the branch manager's check,
                        ' the row's second column holds the fixed text the assertion lists.
                        Assert.True(shw.AddWMgrCheck("MCA1", "till counted", "05.03.2026"))
                        Dim check As DataRow = shw.getCheck("MCA1", "05.03.2026").Tables(0).Rows(0)
                        Assert.Equal(New Object() {"till counted", "hiJordan"}, check.ItemArray)
                        Assert.True(shw.AddCashMgrCheck("MCA1", "cash banked", "05.03.2026"))
                        ' The cash manager's note takes the second column of the same row.
                        Assert.Equal(New Object() {"till counted", "cash banked"}, shw.getCheck("MCA1", "05.03.2026").Tables(0).Rows(0).ItemArray)
                        Assert.Equal(0, shw.getCheck("MCA1", "06.03.2026").Tables(0).Rows.Count)
                    End Sub)
    End Sub

    <Fact>
    Public Sub CashManagerCannotCheckADayTheBranchManagerHasNot()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        Dim shw As New clsShowroom
                        shw.AddWMgrCheck("MCB1", "till counted", "05.03.2026")
                        ' The branch manager checked a different day, so the cash manager's check
                        ' is refused with False.
                        Assert.False(shw.AddCashMgrCheck("MCB1", "cash banked", "06.03.2026"))
                    End Sub)
    End Sub

End Class

Public Class ShowroomQuickInvoiceTests

    ''' <summary>
    ''' Stock on hand starts at the number of serials, and each serial gets a warranty row at this
    ''' showroom with type SL. A sale must find the phone here and bring the count down.
    ''' </summary>
    Private Shared Sub AddPhones(ByVal shw_code As String, ByVal ParamArray serials() As String)
        ShowroomRows.AddLocation(shw_code, "S", "R")
        ShowroomRows.AddStock(shw_code & "-PH", "00", 120)
        HelpDeskRows.Insert("tbl_gen_stock_on_hand", "loc_code,stk_code,mobile_type,qty", shw_code, shw_code & "-PH", "SL", serials.Length)
        For Each serial As String In serials
            HelpDeskRows.Insert("tbl_gen_warranty", "mobile_slno,stk_code,loc_code,mobile_type,model_code", serial, shw_code & "-PH", shw_code, "SL", "QM")
        Next
    End Sub

    ''' <summary>
    ''' A cash customer with discount 20, filled in as a caller of the handler must. The item's
    ''' price 120 is set by AddPhones.
    ''' </summary>
    Private Shared Function NewInvoice(ByVal shw_code As String, ByVal serial As String) As clsSimplifiedInvoice
        Dim inv As New clsSimplifiedInvoice
        inv.custm_name = "Rami"
        inv.custm_phone = "0790000001"
        inv.cash_custm_code = 1
        inv.mobile_slno = serial
        inv.shw_code = shw_code
        inv.discount = 20
        inv.user_code = "QIU"
        Return inv
    End Function

    <Fact>
    Public Sub PhonesAreSoldOnNumberedAndStampedInvoices()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        AddPhones("QIA1", "QIA-SN1", "QIA-SN2")
                        Dim handler As New clsSimplifiedInvHandler
                        Dim first As clsSimplifiedInvoice = NewInvoice("QIA1", "QIA-SN1")
                        handler.InsertData(first)
                        Assert.Equal("", first.error_msg)
                        ' InsertData numbers the invoice itself as SI plus eight digits, while
                        ' InsertDataStamped keeps the number the caller set. In both cases an
                        ' empty error_msg marks success.
                        Assert.Matches("^SI[0-9]{8}$", first.inv_no)
                        Dim stamped As clsSimplifiedInvoice = NewInvoice("QIA1", "QIA-SN2")
                        stamped.inv_no = "QIA-77"
                        handler.InsertDataStamped(stamped)
                        Assert.Equal("", stamped.error_msg)

                        ' 100 = price 120 − discount 20, measured as final_price net of
                        ' offer_save.
                        Assert.Equal(100D, CDec(ShowroomRows.Scalar("select final_price - offer_save from tbl_sal_invoice_det where inv_no = @p0", first.inv_no)))
                        Assert.Equal("Rami", ShowroomRows.Scalar("select cash_custm_name from tbl_sal_invoice_hdr where inv_no = @p0", first.inv_no))
                        Assert.Equal("QIA-SN2", ShowroomRows.Scalar("select mobile_slno from tbl_sal_invoice_det where inv_no = 'QIA-77'"))
                        ' The sale writes its invoice number to the phone's warranty row. The
                        ' stock count falls from 2 to 0 after the two sales.
                        Assert.Equal(first.inv_no, ShowroomRows.Scalar("select last_sal_inv_no from tbl_gen_warranty where mobile_slno = 'QIA-SN1'"))
                        Assert.Equal(0, CInt(ShowroomRows.Scalar("select qty from tbl_gen_stock_on_hand where loc_code = 'QIA1'")))
                    End Sub)
    End Sub

    <Fact>
    Public Sub APhoneNotInTheShowroomIsNotSold()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        AddPhones("QIB1", "QIB-SN1")
                        Dim handler As New clsSimplifiedInvHandler
                        handler.InsertData(NewInvoice("QIB1", "QIB-SN1"))
                        Dim again As clsSimplifiedInvoice = NewInvoice("QIB1", "QIB-SN1")
                        ' The serial was sold by the first call. The second call leaves inv_no
                        ' empty, names the serial in error_msg and writes no second detail line.
                        handler.InsertData(again)
                        Assert.Equal("", again.inv_no)
                        Assert.Contains("QIB-SN1", again.error_msg)
                        Assert.Equal(1, CInt(ShowroomRows.Scalar("select count(*) from tbl_sal_invoice_det where mobile_slno = 'QIB-SN1'")))
                    End Sub)
    End Sub

End Class

Public Class ShowroomGsmTests

    ''' <summary>
    ''' The header figures are fixed for every call. trn is ByRef so values InsertData sets on it,
    ''' such as trn_no and return_value, reach the caller.
    ''' </summary>
    Private Shared Function Payment(ByVal custm_code As Integer, ByVal details As String, ByRef trn As clsShowroom.structDetails) As Boolean
        Dim hdr As New clsGSMHeader
        hdr.custm_code = custm_code
        hdr.total_bill_amt = 19.5D
        hdr.total_paid_amt = 17.5D
        hdr.pmt_amt = 17.5D
        hdr.cash = 17.5D
        hdr.earned_lty_pts = 17
        hdr.total_lty_pts = 117
        hdr.pmt_mode = "CA"
        hdr.loc_code = "GSA1"
        hdr.user_code = "GSU"
        ' Bills are separated by ";" and each has fields bill number, phone, bill amount, paid
        ' amount. For the first test 12.5 + 7 = 19.5 billed and 12.5 + 5 = 17.5 paid, matching the
        ' header.
        trn.details = details
        trn.trn_type = "GS"
        trn.cash_custm_code = "1"
        Return New clsGSMHandler().InsertData(hdr, trn)
    End Function

    <Fact>
    Public Sub PaymentIsSavedLoadedFoundAndListed()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ShowroomRows.AddLocation("GSA1", "S", "R")
                        HelpDeskRows.Insert("tbl_mst_user", "user_code,user_name", "GSU", "GSM clerk")
                        HelpDeskRows.Insert("tbl_mst_group", "gp_code_def,gp_code,gp_desc", "PAYC", "CA", "Cash")
                        ' Only this customer has a loyalty balance, 100. After the payment it is
                        ' expected to equal the header's total_lty_pts 117 (100 + 17).
                        HelpDeskRows.Insert("tbl_mst_customer", "custm_code,custm_name,phone1,lty_point_acrd", 7301, "Huda", "0791111111", 100)
                        HelpDeskRows.Insert("tbl_mst_customer", "custm_code,custm_name,phone1", 7302, "Omar", "0792222222")
                        Dim trn As New clsShowroom.structDetails
                        Payment(7301, "GB-1,0791111111,12.5,12.5;GB-2,0793333333,7,5", trn)
                        Assert.Equal("0", trn.return_value)
                        Dim other As New clsShowroom.structDetails
                        Payment(7302, "GB-3,0792222222,3,3", other)

                        Dim hdr As New clsGSMHeader
                        hdr.gsm_no = trn.trn_no
                        Assert.True(New clsGSMHandler().LoadData(hdr))
                        ' LoadData fills names from the joined tables: the payment mode text from
                        ' group PAYC, the location name and the user name.
                        Assert.Equal(New Object() {7301, 17.5D, "Cash", "Showroom GSA1", "GSM clerk"}, New Object() {hdr.custm_code, hdr.total_paid_amt, hdr.pmt_mode_desc, hdr.loc_name, hdr.user_name})
                        Assert.Equal(117, CInt(ShowroomRows.Scalar("select lty_point_acrd from tbl_mst_customer where custm_code = 7301")))

                        Dim inquiry As New clsShowroomInquiry
                        inquiry.trn_dt_from = Date.Today
                        inquiry.trn_dt_to = Date.Today
                        inquiry.custm_code = "7301"
                        Dim found As DataTable = New clsGSMHandler().listInquirySearch(inquiry).Tables(0)
                        Assert.Equal(New Object() {trn.trn_no}, found.Select().Select(Function(r) r("gsm_no")).ToArray())
                        ' With the customer cleared, a partial phone number taken from the second
                        ' bill is enough to find the first payment, and the other customer's
                        ' payment is not returned.
                        inquiry.custm_code = ""
                        inquiry.mobile_slno = "0793333"
                        Assert.Equal(New Object() {trn.trn_no}, New clsGSMHandler().listInquirySearch(inquiry).Tables(0).Select().Select(Function(r) r("gsm_no")).ToArray())
                        inquiry.trn_no = trn.trn_no
                        Dim lines As DataTable = New clsGSMHandler().listDetailsData(inquiry).Tables(0)
                        ' Sorted by bill_no so the check does not rest on table order. GB-2 keeps
                        ' the paid amount 5 and not its bill amount 7.
                        Assert.Equal(New Object() {"GB-1", "GB-2"}, lines.Select("", "bill_no").Select(Function(r) r("bill_no")).ToArray())
                        Assert.Equal(5D, CDec(lines.Select("bill_no = 'GB-2'")(0)("paid_amt")))
                    End Sub)
    End Sub

    <Fact>
    Public Sub PaymentWithoutBillsIsRefused()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        Dim trn As New clsShowroom.structDetails
                        ' An empty bill list makes InsertData throw ApplicationException, and trn
                        ' gets no transaction number.
                        Assert.Throws(Of ApplicationException)(Function() Payment(7303, "", trn))
                        Assert.Equal("", trn.trn_no)
                    End Sub)
    End Sub

End Class

Public Class ShowroomSahliArgsTests

    <Fact>
    Public Sub ArgsDetailsAreAddedAndListed()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        Dim commission As New clsCommission
                        ' Bounce and args go in as text and come back as an integer 2 and decimal
                        ' 10.5. The reason is stored as given.
                        commission.InsertArgsDetailsForUsers("SAH1", "2", "10.5", "Y", "late delivery")
                        commission.InsertArgsDetailsForUsers("SAH2", "0", "3", "N", "")
                        ' Filtering on the SAH prefix and sorting by code keeps rows from other
                        ' tests out and fixes the order.
                        Dim rows As DataRow() = commission.GetArgsDetailsForUsers().Tables(0).Select("sahli_code like 'SAH%'", "sahli_code")
                        Assert.Equal(2, rows.Length)
                        Assert.Equal(New Object() {"SAH1", 2, 10.5D, "Y", "late delivery"}, New Object() {rows(0)("sahli_code"), CInt(rows(0)("bounce")), CDec(rows(0)("args")), rows(0)("manual"), rows(0)("reason")})
                        ' Neither call sets cs, so the column is DBNull for the second user.
                        Assert.True(IsDBNull(rows(1)("cs")))
                    End Sub)
    End Sub

End Class

Public Class ShowroomLocationDropDownTests
    Inherits LocationsData

    <Fact>
    Public Sub FillsTheUsersShowroomsAndSelectsTheGivenOne()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        AddZones("DD1")
                        AddLocation("DD1S1", "Alpha showroom", "S", "R", province:="DD1P")
                        AddLocation("DD1S2", "Beta showroom", "S", "R", province:="DD1P")
                        AddLocation("DD1G1", "Store", "G", province:="DD1P")
                        ' The user gets two showrooms and one store. With type "S" the store must
                        ' not appear in the list.
                        AddUser("DD1USER", "Counter user", "DD1S1", "DD1S2", "DD1G1")
                        Dim list As New Web.UI.WebControls.DropDownList
                        Dim showroom As New clsShowroom
                        showroom.GetLocationDropDownList("DD1USER", list, "DD1S2", "S")
                        ' The list starts with an "All" entry, then the showroom names in name
                        ' order, and the given code is selected.
                        Assert.Equal({"All", "Alpha showroom", "Beta showroom"}, (From item As Web.UI.WebControls.ListItem In list.Items Select item.Text).ToArray())
                        Assert.Equal("DD1S2", list.SelectedValue)
                        ' An unknown code leaves nothing selected. The same list is used again and
                        ' still has three items, so each call refills it rather than adding to it.
                        showroom.GetLocationDropDownList("DD1USER", list, "XX", "S")
                        Assert.Equal("", list.SelectedValue)
                        ' Same user and codes with the arguments in another order; the items and
                        ' the selection are expected to match the first call.
                        showroom.GetLocationDropDownList_arranged_province(list, "DD1S2", "S", "DD1USER")
                        Assert.Equal({"All", "Alpha showroom", "Beta showroom"}, (From item As Web.UI.WebControls.ListItem In list.Items Select item.Text).ToArray())
                        Assert.Equal("DD1S2", list.SelectedValue)
                    End Sub)
    End Sub

End Class
