Imports System.Data.SqlClient

''' <summary>
''' Rows the showroom report tests read and no job of theirs writes: locations, provinces, stock on
''' hand, sales invoices, snapshots, coupons, visits, cards and service orders, by parameterised
''' INSERTs. Items and models go in through the stock and model master jobs (ProductsData).
''' </summary>
Public MustInherit Class ShowroomReportsTwoRows

    Protected Shared Sub Insert(ByVal table As String, ByVal columns As String, ByVal ParamArray values() As Object)
        Dim names() As String = columns.Split(","c)
        Dim prms(names.Length - 1) As SqlParameter
        For i As Integer = 0 To names.Length - 1
            ' The trim is needed because callers write the list with ", " separators, so every
            ' name after the first starts with a space. Without it, a parameter would be named "@
            ' cat_code" and would no longer match its placeholder.
            names(i) = "@" & names(i).Trim()
            prms(i) = New SqlParameter(names(i), values(i))
        Next
        ' The rows are written through ProductsData.Connection(), the same source the item and
        ' model helpers below use.
        SqlHelper.ExecuteNonQuery(ProductsData.Connection(), CommandType.Text,
            "INSERT INTO " & table & " (" & columns & ") VALUES (" & String.Join(",", names) & ")", prms)
    End Sub

    ''' <summary>A location of a type (S showroom, W workshop, G store) in a province.</summary>
    Protected Shared Sub AddLocation(ByVal loc As String, ByVal type As String, ByVal type2 As String, ByVal province As String)
        ' The location name is always "Shop " plus the code, and the pivot and repair tests assert
        ' exactly that text, for example "Shop S2L3". Every location is inserted as active "Y".
        Insert("tbl_mst_location", "loc_code, loc_name, loc_type, loc_type2, province_code, active", loc, "Shop " & loc, type, type2, province, "Y")
    End Sub

    ''' <summary>An item of a category whose model is of a brand.</summary>
    Protected Shared Sub AddItem(ByVal stk As String, ByVal cat As String, ByVal brand As String)
        ' The model code is always "M" plus the stock code. It is created before the stock that
        ' names it, and tests look items up by it, for example MS2Q3 for S2Q3.
        ProductsData.NewModel("M" & stk, "Model " & stk, brand)
        ProductsData.NewStock(stk, "M" & stk, cat, "100")
    End Sub

    Protected Shared Sub AddOnHand(ByVal loc As String, ByVal stk As String, ByVal qty As Integer)
        ' Every on-hand row gets mobile type "SL". The product line test inserts a "DM" row
        ' directly when it needs a second kind.
        Insert("tbl_gen_stock_on_hand", "loc_code, stk_code, mobile_type, qty", loc, stk, "SL", qty)
    End Sub

    ''' <summary>A one-line sales invoice; returns its line number.</summary>
    Protected Shared Function AddSale(ByVal inv As String, ByVal loc As String, ByVal day As Date, ByVal stk As String, ByVal cat As String,
                                      ByVal qty As Integer, ByVal price As Decimal) As Integer
        ' The header uses a fixed user, customer 0 and cash payment, and its total equals the
        ' single line's price. Tests that need another customer or payment mode update the header
        ' afterwards.
        Insert("tbl_sal_invoice_hdr", "inv_no, trn_dt, loc_code, user_code, custm_code, total_final_price, pmt_mode", inv, day, loc, "SR2USER", 0, price, "CASH")
        Insert("tbl_sal_invoice_det", "inv_no, stk_code, cat_code, model_code, qty, final_price", inv, stk, cat, "M" & stk, qty, price)
        ' No line_no is supplied on insert, so the line's number is read back as the highest one
        ' for the invoice. On a one-line invoice that is its only line, which the return test uses
        ' as inv_line_no.
        Return CInt(ProductsData.Scalar("SELECT MAX(line_no) FROM tbl_sal_invoice_det WHERE inv_no = @p0", inv))
    End Function

    ''' <summary>
    ''' Casts a report result to DataSet and filters its first table with DataTable.Select
    ''' expression syntax. An empty filter returns every row, and a result that is not a DataSet
    ''' raises InvalidCastException.
    ''' </summary>
    Protected Shared Function Rows(ByVal result As Object, ByVal filter As String) As DataRow()
        Return DirectCast(result, DataSet).Tables(0).Select(filter)
    End Function

End Class

Public Class ShowroomReportsTwoInventoryTests
    Inherits ShowroomReportsTwoRows

    <Fact>
    Public Sub BrandMatrixByStockLocationAndProvince()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ' Grants category S2C1 to user type SR2T. The detail calls below pass SR2T
                        ' as their last argument.
                        Insert("tbl_umt_usertype_category", "user_type, cat_code", "SR2T", "S2C1")
                        Insert("tbl_mst_province", "province_code, province_name", "S2P1", "North")
                        AddLocation("S2L1", "S", "R", "S2P1")
                        AddLocation("S2L2", "S", "R", "S2P1")
                        AddItem("S2I1", "S2C1", "S2B1")
                        AddItem("S2I2", "S2C1", "S2B1")
                        ' Three on-hand rows in total: 3 of S2I1 at S2L1, 0 of S2I1 at S2L2, and 4
                        ' of S2I2 at S2L2.
                        AddOnHand("S2L1", "S2I1", 3)
                        AddOnHand("S2L2", "S2I1", 0)
                        AddOnHand("S2L2", "S2I2", 4)
                        ' The constructor receives the category list already in quotes, ready for
                        ' a SQL IN list.
                        Dim report As New clsShowroomReportHandler("'S2C1'")
                        Dim cells As DataTable = report.acerStockOnHandDetails("U", "R", "Y", "S2C1", "", "S2B1", "SR2T").Tables(0)
                        Assert.Equal(2, cells.Rows.Count)
                        Assert.Equal(3, CInt(cells.Select("stk_code = 'S2I1' AND loc_code = 'S2L1'")(0)("qty")))
                        Assert.Equal(1, report.acerStockOnHandDetails("U", "R", "N", "S2C1", "'S2L2'", "S2B1", "SR2T").Tables(0).Select("stk_code = 'S2I2'").Length)
                        Dim stocks As DataTable = report.acerStockOnHandStocks("S2C1", "S2B1").Tables(0)
                        ' S2I1's total is expected to come first, as 3 + 0 = 3.
                        Assert.Equal(New Object() {"S2I1", 3}, New Object() {stocks.Rows(0)("stk_code"), CInt(stocks.Rows(0)("qty"))})
                        ' The province total adds all three rows: 3 + 0 + 4 = 7.
                        Assert.Equal(7, CInt(report.acerStockOnHandProvinces("N", "S2C1", "", "S2B1").Tables(0).Rows(0)("qty")))
                        Assert.Equal(2, report.acerStockOnHandLocs("N", "S2C1", "", "S2B1").Tables(0).Rows.Count)
                        ' acerInventoryV2 takes a quoted province list rather than a location
                        ' list.
                        Assert.Equal(3, CInt(Rows(report.acerInventoryV2("U", "R", "S2C1", "S2B1", "'S2P1'"), "stk_code = 'S2I1' AND loc_code = 'S2L1'")(0)("qty")))
                        Assert.Equal(2, report.showroomAccAvailability("S2C1", "S2B1").Tables(0).Rows.Count)
                    End Sub)
    End Sub

    <Fact>
    Public Sub CategoryOutsideTheUserTypeIsRefused()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ' User type SR2X is granted only category S2C9. Both S2C8 and S2C below
                        ' lie outside that grant.
                        Insert("tbl_umt_usertype_category", "user_type, cat_code", "SR2X", "S2C9")
                        Dim report As New clsShowroomReportHandler("'S2C9'")
                        ' Any exception type is accepted here, while the next two calls pin the
                        ' type to UnauthorizedAccessException.
                        Assert.ThrowsAny(Of Exception)(Function() report.acerStockOnHandDetails("U", "R", "N", "S2C8", "", "S2B1", "SR2X"))
                        ' S2C is a prefix of the granted S2C9 and must still be refused. A match
                        ' on a leading part of the code therefore does not count as a grant.
                        Assert.Throws(Of UnauthorizedAccessException)(Function() report.acerStockOnHandDetails("U", "R", "N", "S2C", "", "S2B1", "SR2X"))
                        ' The sales detail call with an empty category is expected to be refused
                        ' in the same way as the stock call.
                        Assert.Throws(Of UnauthorizedAccessException)(Function() report.acerSalesDetails("U", "R", "1/6/2031", "1/6/2031", "", "S2B1", "SR2X"))
                    End Sub)
    End Sub

End Class

Public Class ShowroomReportsTwoPivotTests
    Inherits ShowroomReportsTwoRows

    <Fact>
    Public Sub ComponentsPivotCellsRowsAndColumns()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        Insert("tbl_umt_usertype_category", "user_type, cat_code", "SR2T", "S2C2")
                        AddLocation("S2L3", "S", "R", "S2P1")
                        AddLocation("S2L4", "W", "R", "S2P1")
                        AddItem("S2I3", "S2C2", "S2B2")
                        AddItem("S2I4", "S2C2", "S2B2")
                        AddOnHand("S2L3", "S2I3", 5)
                        AddOnHand("S2L4", "S2I4", 2)
                        Dim report As New clsShowroomReportHandler("'S2C2'")
                        Dim cells As DataTable = report.PivotReportDetails("U", "R", "N", "S2C2", "S2L3,S2L4", "S2B2", "SR2T").Tables(0)
                        Assert.Equal(2, cells.Rows.Count)
                        Assert.Equal(2, CInt(cells.Select("stk_code = 'S2I4'")(0)("qty")))
                        Assert.Equal(2, report.pivotReportStk("S2C2", "S2B2").Tables(0).Rows.Count)
                        Dim locs As DataTable = report.pivotReportLocs("N", "S2C2", "'S2L3'", "S2B2").Tables(0)
                        Assert.Equal("Shop S2L3", locs.Rows(0)("loc_name"))
                        ' Narrowing to 'S2L3' leaves exactly one location, whose name comes from
                        ' the "Shop " prefix in AddLocation.
                        Assert.Equal(1, locs.Rows.Count)
                    End Sub)
    End Sub

End Class

Public Class ShowroomReportsTwoAccessoryStockTests
    Inherits ShowroomReportsTwoRows

    <Fact>
    Public Sub AccessoriesOnHandOverARangeAndAsOfADate()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        AddLocation("S2L5", "S", "R", "S2P1")
                        AddItem("S2A1", "S2C3", "S2B3")
                        AddItem("S2A2", "S2C3", "S2B3")
                        ' Only S2A1 is linked in tbl_model_acc. S2A2, with 9 on hand at the same
                        ' shop, is not expected in the accessory rows.
                        Insert("tbl_model_acc", "stk_code, model_code", "S2A1", "MS2A1")
                        AddOnHand("S2L5", "S2A1", 6)
                        AddOnHand("S2L5", "S2A2", 9)
                        ' The VB date literals are month-first, so these sales fall on 10 March (2
                        ' units) and 10 April (5 units).
                        AddSale("S2INV1", "S2L5", #3/10/2031#, "S2A1", "S2C3", 2, 20D)
                        AddSale("S2INV2", "S2L5", #4/10/2031#, "S2A1", "S2C3", 5, 50D)
                        Dim report As New clsShowroomReportHandler("")
                        ' The report dates are day-first strings, so the range is the whole of
                        ' March.
                        Dim acc As DataTable = report.accStockOnHandDetails("S2C3", "01/03/2031", "31/03/2031").Tables(0)
                        Assert.Equal(1, acc.Rows.Count)
                        ' The 6 comes from the on-hand row. The sold quantity of 2 counts only the
                        ' March sale, because the April sale of 5 falls outside the range.
                        Assert.Equal(New Object() {6, 2}, New Object() {CInt(acc.Rows(0)("qty")), CInt(acc.Rows(0)("sold_qty"))})
                        ' The two snapshots hold 4 taken late on 2 May and 8 taken on 3 May.
                        Insert("tbl_str_snapshot", "loc_code, stk_code, qty, created_dt", "S2L5", "S2A1", 4, #5/2/2031 10:00:00 PM#)
                        Insert("tbl_str_snapshot", "loc_code, stk_code, qty, created_dt", "S2L5", "S2A1", 8, #5/3/2031#)
                        ' "2/5/2031" is 2 May read day-first. The 4 taken at 22:00 must be found,
                        ' so a snapshot counts anywhere within the given day.
                        Assert.Equal(4, CInt(Rows(report.accStockOnHandStocksDated("2/5/2031"), "stk_code = 'S2A1'")(0)("qty")))
                        Assert.Equal(4, CInt(Rows(report.accStockOnHandDetailsDated("2/5/2031"), "loc_code = 'S2L5'")(0)("qty")))
                        ' Asking for 3 May gives the later snapshot of 8.
                        Assert.Equal(8, CInt(Rows(report.accStockOnHandLocsDated("3/5/2031"), "loc_code = 'S2L5'")(0)("qty")))
                    End Sub)
    End Sub

End Class

Public Class ShowroomReportsTwoBrandSalesTests
    Inherits ShowroomReportsTwoRows

    <Fact>
    Public Sub BrandSalesMatrixNetOfReturns()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        Insert("tbl_umt_usertype_category", "user_type, cat_code", "SR2T", "S2C4")
                        Insert("tbl_mst_province", "province_code, province_name", "S2P2", "South")
                        AddLocation("S2L6", "S", "R", "S2P1")
                        AddLocation("S2L7", "S", "R", "S2P2")
                        AddItem("S2I5", "S2C4", "S2B4")
                        AddSale("S2INV3", "S2L6", #6/1/2031#, "S2I5", "S2C4", 4, 400D)
                        Dim line As Integer = AddSale("S2INV4", "S2L7", #6/2/2031#, "S2I5", "S2C4", 3, 300D)
                        Insert("tbl_sal_return_hdr", "ret_no, custm_inv_no, loc_code, trn_dt", "S2RET1", "S2INV4", "S2L7", #6/3/2031#)
                        ' The return takes back 1 of the 3 units and 100 of the 300 sold at S2L7.
                        Insert("tbl_sal_return_det", "ret_no, inv_line_no, stk_code, inv_qty, rev_amt", "S2RET1", line, "S2I5", 1, 100D)
                        Dim report As New clsShowroomReportHandler("'S2C4'", "")
                        Dim sales As DataTable = report.acerSales("U", "R", "1/6/2031", "30/6/2031", "S2C4", "S2B4").Tables(0)
                        ' Net of the return, S2L7 shows 3 - 1 = 2 units and 300 - 100 = 200 in
                        ' amount.
                        Assert.Equal(2, CInt(sales.Select("loc_code = 'S2L7'")(0)("qty")))
                        Assert.Equal(200D, CDec(sales.Select("loc_code = 'S2L7'")(0)("amount")))
                        ' Across both shops the net is 4 + 3 - 1 = 6.
                        Assert.Equal(6, CInt(report.acerSoldStocks("1/6/2031", "30/6/2031", "S2C4", "S2B4").Tables(0).Rows(0)("qty")))
                        ' The list 'S2P1' keeps only S2L6 and its 4 units, because S2L7 is in
                        ' province S2P2.
                        Assert.Equal(4, CInt(report.acerSoldStocksByRegion("1/6/2031", "30/6/2031", "S2C4", "S2B4", "'S2P1'").Tables(0).Rows(0)("qty")))
                        ' A one-day range on 1 June includes only S2INV3. S2INV4 on 2 June is left
                        ' out.
                        Assert.Equal(1, report.acerSalesDetails("U", "R", "1/6/2031", "1/6/2031", "S2C4", "S2B4", "SR2T").Tables(0).Rows.Count)
                        Assert.Equal(2, report.acerSoldLocs("1/6/2031", "30/6/2031", "S2C4", "S2B4").Tables(0).Rows.Count)
                        ' S2C5 lies outside the constructor's category list 'S2C4', and any
                        ' exception type is accepted.
                        Assert.ThrowsAny(Of Exception)(Function() report.acerSales("U", "R", "1/6/2031", "30/6/2031", "S2C5", "S2B4"))
                    End Sub)
    End Sub

End Class

Public Class ShowroomReportsTwoAllBrandsTests
    Inherits ShowroomReportsTwoRows

    <Fact>
    Public Sub SalesPerBrandLocationRegionAndDay()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        Insert("tbl_mst_province", "province_code, province_name", "S2P3", "East")
                        ' Region S2R1 lies in province S2P3, so only S2L8 belongs to it. S2L9 is
                        ' in province S2P1.
                        Insert("tbl_mst_region", "region_code, region_name, province_code", "S2R1", "East region", "S2P3")
                        AddLocation("S2L8", "S", "X", "S2P3")
                        AddLocation("S2L9", "S", "X", "S2P1")
                        AddItem("S2I6", "S2C6", "S2B6")
                        AddItem("S2I7", "S2C6", "S2B7")
                        ' Sales: at S2L8, 1 unit of S2B6 for 900 and 5 units of S2B7 for 50; at
                        ' S2L9, 2 units of S2B7 for 20.
                        AddSale("S2INV5", "S2L8", #7/1/2032#, "S2I6", "S2C6", 1, 900D)
                        AddSale("S2INV6", "S2L8", #7/2/2032#, "S2I7", "S2C6", 5, 50D)
                        AddSale("S2INV7", "S2L9", #7/2/2032#, "S2I7", "S2C6", 2, 20D)
                        Insert("tbl_umt_location", "user_code, loc_code", "SR2U1", "S2L9")
                        Dim report As New clsShowroomReportHandler("")
                        ' One row is expected for each of the three invoices.
                        Assert.Equal(3, report.brandSalesDetails("U", "R", "1/7/2032", "31/7/2032", "X", "T").Tables(0).Rows.Count)
                        Dim mine As DataTable = report.brandSalesDetails2008("SR2U1", "R", "1/7/2032", "31/7/2032", "X", "T").Tables(0)
                        Assert.Equal(New Object() {"S2B7", 2}, New Object() {mine.Rows(0)("brand_code"), CInt(mine.Rows(0)("qty"))})
                        Dim byQty As DataTable = report.brandSoldStocks("1/7/2032", "31/7/2032", "X", "qty").Tables(0)
                        ' Ranked by quantity, S2B7 comes first with 5 + 2 = 7 units against 1.
                        Assert.Equal("S2B7", byQty.Rows(0)("brand_code"))
                        ' Ranked by amount, the order flips to S2B6 first, with 900 against 50 +
                        ' 20 = 70.
                        Assert.Equal("S2B6", report.brandSoldStocks("1/7/2032", "31/7/2032", "X", "amount").Tables(0).Rows(0)("brand_code"))
                        Dim locs As DataTable = report.brandSoldLocsByRegions("1/7/2032", "31/7/2032", "'S2R1'", "'S2B6','S2B7'").Tables(0)
                        ' S2L8 is expected as a single row whose quantity sums both brands, 1 + 5
                        ' = 6.
                        Assert.Equal(New Object() {"S2L8", 6}, New Object() {locs.Rows(0)("loc_code"), CInt(locs.Rows(0)("qty"))})
                        Assert.Equal(1, locs.Rows.Count)
                        Dim days As DataTable = report.brandSalesDays("1/7/2032", "31/7/2032").Tables(0)
                        ' Two distinct sale days are expected, formatted month-first with zero
                        ' padding, even though the range arguments are day-first.
                        Assert.Equal(New Object() {"07/01/2032", "07/02/2032"}, days.Rows.Cast(Of DataRow).Select(Function(r) r("dt")).ToArray())
                        ' The column named qty at S2L8 is expected to sum to 950, which matches
                        ' the amounts 900 + 50 rather than the unit counts.
                        Assert.Equal(950D, Rows(report.brandSalesDetails2008Value("", "R", "1/7/2032", "31/7/2032", "X", "Y", "T"), "loc_code = 'S2L8'").Sum(Function(r) CDec(r("qty"))))
                    End Sub)
    End Sub

End Class

Public Class ShowroomReportsTwoNokiaTests
    Inherits ShowroomReportsTwoRows

    <Fact>
    Public Sub NokiaSalesPerLocationAndItem()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ' The location type is a lower-case "s", and the August and September
                        ' location reports below still expect S2N1.
                        AddLocation("S2N1", "s", "R", "S2P1")
                        AddItem("S2K1", "S2C7", "NOKIA")
                        AddItem("S2K2", "S2C7", "S2B8")
                        ' Sales: 3 units of S2K1 on 3 August, 7 of S2K2 (brand S2B8) on 4 August,
                        ' and 4 of S2K1 on 1 September.
                        AddSale("S2INV8", "S2N1", #8/3/2031#, "S2K1", "S2C7", 3, 30D)
                        AddSale("S2INV9", "S2N1", #8/4/2031#, "S2K2", "S2C7", 7, 70D)
                        AddSale("S2INV8A", "S2N1", #9/1/2031#, "S2K1", "S2C7", 4, 40D)
                        Dim report As New clsShowroomReportHandler("")
                        Dim byLoc As DataTable = report.nokiaSalesDetails2("01/08/2031", "31/08/2031", "'S2C7'", "'NOKIA'").Tables(0)
                        ' Only the 3 units of S2K1 in August are expected. The other brand's 7 and
                        ' the September 4 are left out.
                        Assert.Equal(3, CInt(byLoc.Select("loc_code = 'S2N1'")(0)("qty")))
                        Assert.Equal(3, CInt(Rows(report.nokiaSalesDetails("1/8/2031", "31/8/2031", "S2C7"), "stk_code = 'S2K1'")(0)("qty")))
                        ' Naming brand S2B8 picks up S2K2's 7 units instead.
                        Assert.Equal(7, CInt(report.NokiaSoldStocks("1/8/2031", "31/8/2031", "S2C7", "S2B8").Tables(0).Rows(0)("qty")))
                        Assert.Equal(1, Rows(report.NokiaSoldLocs2("S2N1", "1/8/2031", "31/8/2031"), "stk_code = 'S2K1'").Length)
                        Assert.Equal(1, Rows(report.nokiaSoldLocs("1/8/2031", "31/8/2031"), "loc_code = 'S2N1'").Length)
                        ' With no July sales at S2N1, both location reports are expected to return
                        ' no row for it.
                        Assert.Empty(Rows(report.nokiaSoldLocs("1/7/2031", "31/7/2031"), "loc_code = 'S2N1'"))
                        Assert.Empty(Rows(report.nokiaSoldLocs2008("1/7/2031", "31/7/2031"), "loc_code = 'S2N1'"))
                    End Sub)
    End Sub

End Class

Public Class ShowroomReportsTwoNokiaSETests
    Inherits ShowroomReportsTwoRows

    <Fact>
    Public Sub NokiaAndSESoldTogether()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        AddLocation("S2N2", "S", "R", "S2P1")
                        AddItem("S2K3", "S2C8", "NOKIA")
                        AddItem("S2K4", "S2C8", "SE")
                        AddItem("S2K5", "S2C8", "S2B9")
                        ' Three items of different brands are sold at S2N2 on the same day: 2 of
                        ' S2K3, 4 of S2K4 and 8 of S2K5.
                        AddSale("S2INV10", "S2N2", #9/3/2031#, "S2K3", "S2C8", 2, 20D)
                        AddSale("S2INV11", "S2N2", #9/3/2031#, "S2K4", "S2C8", 4, 45D)
                        AddSale("S2INV12", "S2N2", #9/3/2031#, "S2K5", "S2C8", 8, 80D)
                        Dim report As New clsShowroomReportHandler("")
                        Dim perBrand As DataRow() = Rows(report.NokiaSESoldStocks3("1/9/2031", "30/9/2031"), "loc_code = 'S2N2'")
                        ' Exactly two brand rows are expected at S2N2, in the order of the array.
                        ' S2K5's brand S2B9 does not appear.
                        Assert.Equal(New String() {"NOKIA", "SE"}, perBrand.Select(Function(r) CStr(r("brand_code"))).ToArray())
                        Assert.Equal(4, CInt(Rows(report.NokiaSESoldQty("1/9/2031", "30/9/2031"), "stk_code = 'S2K4'")(0)("qty")))
                        Assert.Equal(45D, CDec(Rows(report.NokiaSESoldPrice("1/9/2031", "30/9/2031"), "stk_code = 'S2K4'")(0)("amount")))
                        ' The location total adds only the two listed brands, 2 + 4 = 6, and
                        ' leaves out S2K5's 8.
                        Assert.Equal(6, CInt(Rows(report.NokiaSESoldLocs("1/9/2031", "30/9/2031"), "loc_code = 'S2N2'")(0)("qty")))
                    End Sub)
    End Sub

End Class

Public Class ShowroomReportsTwoDailyTests
    Inherits ShowroomReportsTwoRows

    <Fact>
    Public Sub DailySalesAndStockOfOwnShopsAndProvinces()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        Insert("tbl_mst_province", "province_code, province_name", "S2P4", "West")
                        AddLocation("S2D1", "S", "R", "S2P4")
                        ' S2D2 is a store (G, type2 M), while S2D1 is a showroom. Both are in
                        ' province S2P4.
                        AddLocation("S2D2", "G", "M", "S2P4")
                        AddItem("S2K6", "S2C9", "S2BA")
                        AddOnHand("S2D1", "S2K6", 2)
                        AddOnHand("S2D2", "S2K6", 40)
                        AddSale("S2INV13", "S2D1", #10/5/2031#, "S2K6", "S2C9", 1, 10D)
                        AddSale("S2INV14", "S2D2", #10/6/2031#, "S2K6", "S2C9", 3, 30D)
                        Dim report As New clsShowroomReportHandler("")
                        ' Passing 5 returns only S2D1, with 2 on hand and 1 sold. S2D2, with 40 on
                        ' hand and 3 sold, is not listed.
                        Dim low As DataTable = report.nokiaDailyStocksProvince("1/10/2031", "31/10/2031", 5, "S2BA", "S2C9", "'S2P4'").Tables(0)
                        Assert.Equal(1, low.Rows.Count)
                        Assert.Equal(New Object() {"S2D1", 2, 1}, New Object() {low.Rows(0)("loc_code"), CInt(low.Rows(0)("qty")), CInt(low.Rows(0)("sold_qty"))})
                        Dim own As DataTable = report.nokiaDailySalesOnlyZenvatra("1/10/2031", "31/10/2031", "N", "S2BA", "S2C9").Tables(0)
                        ' Only the showroom's 5 October sale is expected, dated month-first. The
                        ' store sale of 6 October is not listed.
                        Assert.Equal(New Object() {"10/05/2031", "S2D1"}, New Object() {own.Rows(0)("dt"), own.Rows(0)("loc_code")})
                        Assert.Equal(1, own.Rows.Count)
                    End Sub)
    End Sub

End Class

Public Class ShowroomReportsTwoSnapshotTests
    Inherits ShowroomReportsTwoRows

    <Fact>
    Public Sub QuantitiesByModelAndBrandPerKindOfLocation()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        AddLocation("S2Q1", "G", "M", "S2P1")
                        AddLocation("S2Q2", "W", "R", "S2P1")
                        AddItem("S2Q3", "S2CA", "S2BB")
                        ' 12 units sit at the store S2Q1 and 1 at the workshop S2Q2.
                        AddOnHand("S2Q1", "S2Q3", 12)
                        AddOnHand("S2Q2", "S2Q3", 1)
                        Dim report As New clsShowroomReportHandler("")
                        ' The store report by brand sees only the store's 12.
                        Assert.Equal(12, CInt(Rows(report.spr_get_qty_by_brand_code_mainStore2008(), "brand_code = 'S2BB'")(0)("qty")))
                        ' The on-service report by model sees only the workshop's 1.
                        Assert.Equal(1, CInt(Rows(report.spr_get_qty_by_model_code_OnService2008(), "model_code = 'MS2Q3'")(0)("qty")))
                        ' The overall report by model adds both rows: 12 + 1 = 13.
                        Assert.Equal(13, CInt(Rows(report.spr_get_qty_by_model_code2008(), "model_code = 'MS2Q3'")(0)("qty")))
                    End Sub)
    End Sub

End Class

Public Class ShowroomReportsTwoAccessorySalesTests
    Inherits ShowroomReportsTwoRows

    <Fact>
    Public Sub AccessorySalesPerShowroomAndGroup()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        AddLocation("S2E1", "S", "Q", "S2P1")
                        ' S2E2 is a store (G) that shares loc_type2 Q with the showroom S2E1.
                        AddLocation("S2E2", "G", "Q", "S2P1")
                        AddItem("S2E3", "S2CB", "S2BC")
                        Insert("tbl_model_acc", "stk_code, model_code", "S2E3", "MS2E3")
                        AddSale("S2INV15", "S2E1", #11/5/2031#, "S2E3", "S2CB", 2, 12D)
                        AddSale("S2INV16", "S2E2", #11/5/2031#, "S2E3", "S2CB", 1, 6D)
                        Dim report As New clsShowroomReportHandler("")
                        Assert.Equal(0, Rows(report.AccShowroomsSales("1/11/2031", "30/11/2031", False), "loc_code = 'S2E2'").Length)
                        ' With the last argument False, the store S2E2 is left out. With True, it
                        ' is listed.
                        Assert.Equal(1, Rows(report.AccShowroomsSales("1/11/2031", "30/11/2031", True), "loc_code = 'S2E2'").Length)
                        Dim grouped As DataTable = report.AccLocationGroupingSales2008("1/11/2031", "30/11/2031", "S2CB", "S2BC").Tables(0)
                        ' Grouping by loc_type2 merges both shops into Q, with 2 + 1 = 3 units.
                        Assert.Equal(New Object() {"Q", 3}, New Object() {grouped.Rows(0)("loc_type2"), CInt(grouped.Rows(0)("qty"))})
                        Assert.Equal(2, CInt(Rows(report.accSalesDetails("1/11/2031", "30/11/2031"), "loc_code = 'S2E1'")(0)("qty")))
                    End Sub)
    End Sub

End Class

Public Class ShowroomReportsTwoCardTests
    Inherits ShowroomReportsTwoRows

    <Fact>
    Public Sub UncheckedCardsWithTheirDevice()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        AddItem("S2J1", "S2CC", "S2BD")
                        ' The warranty record ties serial S2SN1 to item S2J1. InsertData is
                        ' expected to return True.
                        Assert.True(New clsgenWarrantyHandler().InsertData(New clsgenWarranty With {.mobile_slno = "S2SN1", .stk_code = "S2J1",
                            .loc_code = "S2E1", .model_code = "MS2J1", .mobile_type = "SL", .fcc_set = "N", .void_wty = "N", .upd_by = "T", .upd_dt = Now,
                            .wty_start_dt = Now, .wty_end_dt = Now}))
                        ' Two cards carry that serial: an unchecked one on 5 December and a
                        ' checked one on 9 December. The DataTable.Select LIKE filters below use *
                        ' as the wildcard.
                        Insert("tbl_sal_jsc_card", "created_dt, custm_name, subs_type, smart_slno, custm_card_slno, checked", #12/5/2031#, "S2 Ann", "New", "S2SN1", "S2CARD1", "N")
                        Insert("tbl_sal_jsc_card", "created_dt, custm_name, subs_type, smart_slno, custm_card_slno, checked", #12/9/2031#, "S2 Bob", "Renew", "S2SN1", "S2CARD2", "Y")
                        Dim report As New clsShowroomReportHandler("")
                        ' Exactly one S2 card row is expected. Its card serial and update_slno
                        ' both equal the warranty serial, and its stk_desc is "S2J1 item".
                        Dim check As DataRow = Rows(report.jscSalesCheck(), "custm_name LIKE 'S2 *'").Single()
                        Assert.Equal(New Object() {"S2SN1", "S2SN1", "S2J1 item"}, New Object() {check("smart_slno"), check("update_slno"), check("stk_desc")})
                        ' The day-first range covers 5 to 7 December, so only the 5 December card
                        ' falls inside it.
                        Dim sold = Rows(report.jscSales("05/12/2031", "07/12/2031"), "custm_name LIKE 'S2 *'")
                        Assert.Equal("S2 Ann", Assert.Single(sold)("custm_name"))
                    End Sub)
    End Sub

End Class

Public Class ShowroomReportsTwoCouponTests
    Inherits ShowroomReportsTwoRows

    <Fact>
    Public Sub SoldAndExchangedCoupons()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ' Both coupons are sold at S2F1 in January. Only the 5 one has been
                        ' exchanged, at S2F2, and the 10 one has a NULL exchange location.
                        Insert("tbl_sal_coupon", "coupon_amount, sold_loc_code, sold_dt, ex_loc_code", 5D, "S2F1", #1/4/2033#, "S2F2")
                        Insert("tbl_sal_coupon", "coupon_amount, sold_loc_code, sold_dt, ex_loc_code", 10D, "S2F1", #1/5/2033#, DBNull.Value)
                        Dim report As New clsShowroomReportHandler("")
                        Dim sold As DataRow = Rows(report.soldCoupons("1/1/2033", "31/1/2033"), "loc_code = 'S2F1'")(0)
                        ' Sold coupons are counted and summed per selling location: 2 coupons
                        ' totalling 5 + 10 = 15.
                        Assert.Equal(New Object() {2, 15D}, New Object() {CInt(sold("coupons")), CDec(sold("amount"))})
                        Dim exchanged As DataTable = report.exchangedCoupons("1/1/2033", "31/1/2033").Tables(0)
                        Assert.Equal(5D, CDec(exchanged.Select("loc_code = 'S2F2'")(0)("amount")))
                        ' Exchanges are reported under the exchanging location only, so S2F1 has
                        ' no exchanged row.
                        Assert.Equal(0, exchanged.Select("loc_code = 'S2F1'").Length)
                    End Sub)
    End Sub

End Class

Public Class ShowroomReportsTwoProductLineTests
    Inherits ShowroomReportsTwoRows

    <Fact>
    Public Sub ProductLinesAndGamingOnHand()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        Insert("tbl_gen_category", "cat_code, cat_desc", "S2GM", "Gaming consoles")
                        AddLocation("S2G1", "S", "R", "S2P1")
                        AddItem("S2G2", "S2CD", "SE")
                        AddItem("S2G3", "S2GM", "S2BE")
                        AddOnHand("S2G1", "S2G2", 3)
                        AddOnHand("S2G1", "S2G3", 2)
                        ' A second on-hand row for S2G2 with mobile type DM, alongside the 3 of
                        ' type SL that AddOnHand adds.
                        Insert("tbl_gen_stock_on_hand", "loc_code, stk_code, mobile_type, qty", "S2G1", "S2G2", "DM", 1)
                        AddSale("S2INV17", "S2G1", #2/3/2033#, "S2G2", "S2CD", 1, 9D)
                        Dim report As New clsShowroomReportHandler("")
                        Dim se As DataRow = Rows(report.SEIphoneStockOnHand("1/2/2033", "28/2/2033"), "loc_code = 'S2G1' AND line = 'SE'")(0)
                        ' The line quantity adds both mobile types, 3 + 1 = 4, and the single sale
                        ' on 3 February gives a sold quantity of 1.
                        Assert.Equal(New Object() {4, 1}, New Object() {CInt(se("qty")), CInt(se("sold_qty"))})
                        Dim games As DataRow() = Rows(report.GammingStockOnHand("1/2/2033", "28/2/2033"), "loc_code = 'S2G1'")
                        ' Exactly one gaming row is expected at S2G1, and it is the S2GM item.
                        Assert.Equal("S2G3", games.Single()("stk_code"))
                    End Sub)
    End Sub

End Class

Public Class ShowroomReportsTwoProfitTests
    Inherits ShowroomReportsTwoRows

    <Fact>
    Public Sub ProfitBySerialAndByDates()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ProductsData.NewModel("MS2H1", "Model S2H1", "S2BF")
                        Dim item As clsStockMaster = ProductsData.NewStock("S2H1", "MS2H1", "S2CE", "100")
                        ' Sets the item's gp_price to 60 directly, after the stock has been
                        ' created.
                        ProductsData.Exec("UPDATE tbl_mst_stock SET gp_price = 60 WHERE stk_code = @p0", "S2H1")
                        Insert("tbl_sal_invoice_hdr", "inv_no, trn_dt, loc_code", "S2INV18", #3/3/2033#, "S2H2")
                        ' One unit sold for 95, carrying serial S2SN2, on an invoice at location
                        ' S2H2.
                        Insert("tbl_sal_invoice_det", "inv_no, stk_code, qty, final_price, mobile_slno", "S2INV18", "S2H1", 1, 95D, "S2SN2")
                        Dim report As New clsShowroomReportHandler("")
                        Dim bySerial As DataRow = report.devicePureProfit("S", "S2SN2", "", "", "").Tables(0).Rows(0)
                        ' Mode "S" looks the sale up by serial. The expected profit is 95 - 60 =
                        ' 35.
                        Assert.Equal(35D, CDec(bySerial("profit")))
                        ' Mode "D" takes a date range and a location instead of a serial, and
                        ' finds the same sale at S2H2.
                        Assert.Equal(1, Rows(report.devicePureProfit("D", "", "1/3/2033", "31/3/2033", "S2H2"), "mobile_slno = 'S2SN2'").Length)
                        ' The same range at a location with no sales returns an empty table rather
                        ' than an error.
                        Assert.Equal(0, report.devicePureProfit("D", "", "1/3/2033", "31/3/2033", "S2H9").Tables(0).Rows.Count)
                    End Sub)
    End Sub

End Class

Public Class ShowroomReportsTwoVisitTests
    Inherits ShowroomReportsTwoRows

    <Fact>
    Public Sub VisitsPerSalesmanAndCustomerSalesPerRegion()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ' Province S2P5 belongs to branch S2BR1. The visit reports below filter by
                        ' that branch.
                        Insert("tbl_mst_province", "province_code, province_name, branch_code", "S2P5", "Inland", "S2BR1")
                        AddLocation("S2V1", "S", "R", "S2P5")
                        Insert("tbl_mst_user", "user_code, user_name, loc_code", "S2SM1", "Sam", "S2V1")
                        Insert("tbl_mst_customer", "custm_code, custm_name, region_code", 92001, "S2 Shop", "S2R2")
                        Insert("tbl_sal_visit", "visit_dt, user_code, custm_code", #4/1/2033#, "S2SM1", 92001)
                        Insert("tbl_sal_visit", "visit_dt, user_code, custm_code", #4/3/2033#, "S2SM1", 92001)
                        AddItem("S2V2", "S2CF", "S2BG")
                        AddSale("S2INV19", "S2V1", #4/3/2033#, "S2V2", "S2CF", 2, 80D)
                        ' AddSale writes customer 0, so the invoice is moved to 92001 for the
                        ' regional sales statistics to see it.
                        ProductsData.Exec("UPDATE tbl_sal_invoice_hdr SET custm_code = 92001 WHERE inv_no = @p0", "S2INV19")
                        Dim report As New clsShowroomReportHandler("")
                        Dim byBranch As DataRow = report.visitsDurs2008("1/4/2033", "30/4/2033", "'S2BR1'").Tables(0).Rows(0)
                        ' The two visits to the same customer give a visit count of 2 but only 1
                        ' distinct customer.
                        Assert.Equal(New Object() {"S2SM1", 2, 1}, New Object() {byBranch("user_code"), CInt(byBranch("visits")), CInt(byBranch("customers"))})
                        Assert.Equal(1, report.visitsDurs("1/4/2033", "30/4/2033", "'S2BR1'").Tables(0).Rows.Count)
                        Dim stats As DataRow = report.visitsSalesStatistics("1/4/2033", "30/4/2033", "'S2R2'").Tables(0).Rows(0)
                        ' One invoice of 80 is expected for region S2R2.
                        Assert.Equal(New Object() {1, 80D}, New Object() {CInt(stats("invoices")), CDec(stats("amount"))})
                        Assert.Equal(2, CInt(report.visitsSalesWatch("1/4/2033", "30/4/2033", "'S2R2'").Tables(0).Rows(0)("visits")))
                    End Sub)
    End Sub

End Class

Public Class ShowroomReportsTwoBranchTests
    Inherits ShowroomReportsTwoRows

    <Fact>
    Public Sub MonthlySalesCreditWholesalesAndSalesmenStocks()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        Insert("tbl_mst_province", "province_code, province_name, branch_code", "S2P6", "Coast", "S2BR2")
                        AddLocation("S2W1", "S", "R", "S2P6")
                        AddItem("S2W2", "S2CG", "S2BH")
                        AddSale("S2INV20", "S2W1", #5/3/2033#, "S2W2", "S2CG", 1, 10D)
                        AddSale("S2INV21", "S2W1", #6/3/2033#, "S2W2", "S2CG", 1, 20D)
                        ' Turns S2INV21 into a credit sale with 5 already paid.
                        ProductsData.Exec("UPDATE tbl_sal_invoice_hdr SET pmt_mode = 'CREDIT', pmt_amt = 5 WHERE inv_no = @p0", "S2INV21")
                        AddOnHand("S2W1", "S2W2", 4)
                        Dim report As New clsShowroomReportHandler("")
                        Dim months As DataRow() = Rows(report.monthlySales("1/5/2033", "30/6/2033", "'S2BR2'"), "")
                        ' One row per month is expected, in order: May, then June.
                        Assert.Equal(New Integer() {5, 6}, months.Select(Function(r) CInt(r("mon"))).ToArray())
                        Dim credit As DataRow = Rows(report.creditWholesales("'S2W1'"), "").Single()
                        ' Only the credit invoice is listed, and its balance is 20 - 5 = 15. The
                        ' cash invoice S2INV20 does not appear.
                        Assert.Equal(New Object() {"S2INV21", 15D}, New Object() {credit("inv_no"), CDec(credit("balance"))})
                        Assert.Equal(4, CInt(report.salesmenStocks("'S2W1'").Tables(0).Rows(0)("qty")))
                    End Sub)
    End Sub

End Class

Public Class ShowroomReportsTwoWorkshopTests
    Inherits ShowroomReportsTwoRows

    <Fact>
    Public Sub TechnicianScoresWithinTheRange()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        Insert("tbl_mst_user", "user_code, user_name, loc_code, user_type, active", "S2T1", "Tech One", "S2WK", "U006", "Y")
                        Insert("tbl_mst_user", "user_code, user_name, user_type", "S2CR1", "Care One", "U005")
                        AddLocation("S2LC1", "S", "R", "S2P1")
                        ' Three orders for technician S2T1 at workshop S2WK: status 14 at 09:00
                        ' and status 15 at 10:00 on 15 May, and status 15 on 20 May.
                        Insert("tbl_ser_order", "ord_no, status, qlty_approved_status, trn_dt, wksp_code, tech_code, user_code, loc_code", "S2O1", 14, "P", #5/15/2030 9:00:00 AM#, "S2WK", "S2T1", "S2CR1", "S2LC1")
                        Insert("tbl_ser_order", "ord_no, status, qlty_approved_status, trn_dt, wksp_code, tech_code, user_code, loc_code", "S2O2", 15, "P", #5/15/2030 10:00:00 AM#, "S2WK", "S2T1", "S2CR1", "S2LC1")
                        Insert("tbl_ser_order", "ord_no, status, qlty_approved_status, trn_dt, wksp_code, tech_code, user_code, loc_code", "S2O3", 15, "P", #5/20/2030#, "S2WK", "S2T1", "S2CR1", "S2LC1")
                        Dim report As New clsShowroomReportHandler("")
                        Dim scores As DataTable = report.techScore2008("13/5/2030", "15/5/2030", "S2WK").Tables(0)
                        ' Both 15 May orders are counted as 2 on one row. The date is shown
                        ' day-first here, and the 20 May order is outside the range.
                        Assert.Equal(New Object() {"15/05/2030", 2}, New Object() {scores.Rows(0)("dt"), CInt(scores.Rows(0)("qtys"))})
                        Assert.Equal(1, scores.Rows.Count)
                        ' careScore2008 returns a plain object, so it is cast to DataSet before
                        ' its single row is read.
                        Dim care As DataRow = DirectCast(report.careScore2008("13/5/2030", "15/5/2030", ""), DataSet).Tables(0).Rows.Cast(Of DataRow)().Single()
                        ' The two in-range orders are credited to user S2CR1 (Care One) at S2LC1.
                        Assert.Equal(New Object() {"Care One", 2, "S2LC1"}, New Object() {care("user_name"), CInt(care("qtys")), care("loc_code")})
                        Assert.Equal("S2LC1", DirectCast(report.getCareLoc2008("13/5/2030", "15/5/2030"), DataSet).Tables(0).Rows.Cast(Of DataRow)().Single()("loc_code"))
                        Assert.Equal("Tech One", report.getTechnician2008("S2WK").Tables(0).Rows(0)("user_name"))
                    End Sub)
    End Sub

End Class

Public Class ShowroomReportsTwoRepairReportTests
    Inherits ShowroomReportsTwoRows

    <Fact>
    Public Sub BrandRepairOrdersOfTheDays()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ProductsData.NewStock("S2R3", "MS2R3", "04", "100")
                        Insert("tbl_mst_user", "user_code, user_name", "S2T2", "Tech Two")
                        AddLocation("S2R4", "W", "R", "S2P1")
                        Assert.True(New clsgenWarrantyHandler().InsertData(New clsgenWarranty With {.mobile_slno = "S2SN3", .stk_code = "S2R3",
                            .loc_code = "S2R4", .model_code = "MS2R3", .mobile_type = "SL", .fcc_set = "Y", .void_wty = "N", .upd_by = "T", .upd_dt = Now,
                            .wty_start_dt = Now, .wty_end_dt = Now}))
                        Insert("tbl_ser_order", "ord_no, trn_dt, stk_code, mobile_slno, tech_code, loc_code, rpt_problem", "S2O4", #6/14/2030 3:00:00 PM#, "S2R3", "S2SN3", "S2T2", "S2R4", "No power")
                        Insert("tbl_ser_order", "ord_no, trn_dt, stk_code, mobile_slno, tech_code, loc_code, rpt_problem", "S2O5", #6/15/2030 9:00:00 AM#, "S2R3", "S2SN3", "S2T2", "S2R4", "Later")
                        ' The range bounds come from Date.ToString(), so their format follows the
                        ' current culture. The local rows hides the inherited Rows helper for the
                        ' rest of this block.
                        Dim rows As DataRow() = DirectCast(New clsShowroomReportHandler("").dailyAcerReport(#6/13/2030#.ToString(), #6/14/2030#.ToString()), DataSet).Tables(0).Select("ord_no LIKE 'S2O*'")
                        Assert.Equal(New Object() {"S2O4", "No power", "Shop S2R4", "Y"}, New Object() {rows(0)("ord_no"), rows(0)("rpt_problem"), rows(0)("loc_name"), rows(0)("fcc_set")})
                        ' Only the order of 14 June is expected in the 13 to 14 June range. Its
                        ' row also carries the location name and the warranty's fcc_set of Y.
                        Assert.Equal(1, rows.Length)
                    End Sub)
    End Sub

End Class
