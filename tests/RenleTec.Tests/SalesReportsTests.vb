Imports System.Data.SqlClient

''' <summary>
''' Rows the sales and commission reports read that no job of these classes writes (zones,
''' customers, visits, sales and service invoices, stock, targets, commission ranges):
''' parameterised inserts.
''' </summary>
Friend Module SalesReportsRows

    Sub Insert(ByVal table As String, ByVal columns As String, ByVal ParamArray values() As Object)
        Dim names As New List(Of String)
        Dim parameters As New List(Of SqlParameter)
        ' With no values the loop adds nothing, the text ends in "values ()", and the database
        ' rejects the command.
        For i As Integer = 0 To values.Length - 1
            names.Add("@p" & i)
            ' A Nothing value goes as DBNull.Value, so the column is stored as NULL. This is how
            ' AddCustomer's missing region, class and phone, and AddLocation's missing loc_type2,
            ' reach the table.
            parameters.Add(New SqlParameter("@p" & i, If(values(i), DBNull.Value)))
        Next
        ' The connection string is the app setting whose key is the session's DBConnection entry.
        ' This needs HttpContext.Current and its session; when either is Nothing, the call throws
        ' a NullReferenceException before anything is sent. Each call runs as a separate command.
        SqlHelper.ExecuteNonQuery(System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text, _
            "insert into " & table & " (" & columns & ") values (" & String.Join(",", names) & ")", parameters.ToArray())
    End Sub

    ''' <summary>Cluster p-C, branch p-B, province p-P and region p-R, whose sales rep is p-U.</summary>
    Sub AddZone(ByVal p As String)
        ' Each level stores the code of the level above it: branch points to cluster, province to
        ' branch, region to province. A report asked for the zone at any of these levels therefore
        ' reaches the same region and its customers.
        Insert("tbl_mst_cluster", "cluster_code,cluster_name", p & "-C", "Cluster " & p)
        Insert("tbl_mst_branch", "branch_code,branch_name,cluster_code", p & "-B", "Branch " & p, p & "-C")
        Insert("tbl_mst_province", "province_code,province_name,branch_code", p & "-P", "Province " & p, p & "-B")
        ' The user is inserted before the region, which names p-U as its salesrep_code. Rep
        ' performance expects this user's name, "Rep RP", and the visit tests query by SALESREP
        ' "FV-U".
        Insert("tbl_mst_user", "user_code,user_name", p & "-U", "Rep " & p)
        Insert("tbl_mst_region", "region_code,region_name,province_code,salesrep_code", p & "-R", "Region " & p, p & "-P", p & "-U")
    End Sub

    ''' <summary>
    ''' Every customer added here gets reg_dt 1/1/2000. The commission test that needs a newly
    ''' registered customer inserts its own row instead. custm_class is an Object so the integer
    ''' class ids of the visit test pass through. Nothing gives NULL.
    ''' </summary>
    Sub AddCustomer(ByVal code As Integer, ByVal region As String, Optional ByVal custm_class As Object = Nothing, Optional ByVal phone As String = Nothing)
        Insert("tbl_mst_customer", "custm_code,custm_name,region_code,custm_class,phone1,reg_dt", code, "Customer " & code, region, custm_class, phone, #1/1/2000#)
    End Sub

    Sub AddInvoice(ByVal inv_no As String, ByVal loc_code As String, ByVal custm_code As Integer, ByVal user_code As String, ByVal dt As Date)
        ' The transaction date and the creation date are the same value, so reports that read
        ' either column see the same day and time.
        Insert("tbl_sal_invoice_hdr", "inv_no,loc_code,custm_code,user_code,trn_dt,created_dt", inv_no, loc_code, custm_code, user_code, dt, dt)
    End Sub

    Sub AddLine(ByVal inv_no As String, ByVal cat_code As String, ByVal model_code As String, ByVal qty As Integer, ByVal price As Decimal, Optional ByVal disc As Decimal = 0, Optional ByVal offer_save As Decimal = 0)
        ' The stock code is always the model code plus "-S": line DC-M1 is stored with stk_code
        ' "DC-M1-S", which the discount asserts read back. disc and offer_save default to 0, so
        ' such a line is neither discounted nor on offer.
        Insert("tbl_sal_invoice_det", "inv_no,stk_code,cat_code,model_code,qty,price,disc,offer_save", inv_no, model_code & "-S", cat_code, model_code, qty, price, disc, offer_save)
    End Sub

    Sub AddLocation(ByVal code As String, ByVal loc_type As String, Optional ByVal loc_type2 As String = Nothing, Optional ByVal active As String = "Y")
        ' The name is "Place " plus the code, which the service-commission assert filters on
        ' ("Place QSH1"). loc_type2 Nothing stores NULL, and active defaults to "Y".
        Insert("tbl_mst_location", "loc_code,loc_name,loc_type,loc_type2,active", code, "Place " & code, loc_type, loc_type2, active)
    End Sub

    Sub AddModel(ByVal model_code As String, ByVal brand_code As String)
        ' The brand is the link the brand-filtered reports use. The heading test uses brand "00",
        ' which has no tbl_mst_brand row.
        Insert("tbl_mst_model", "model_code,model_desc,brand_code", model_code, "Model " & model_code, brand_code)
    End Sub

    ''' <summary>The values of one column of the rows the filter keeps, in the order sort gives (the column itself by default).</summary>
    Function Rows(ByVal ds As DataSet, ByVal filter As String, ByVal column As String, Optional ByVal sort As String = Nothing) As Object()
        ' DataTable.Select with an empty filter keeps every row. The sort defaults to the returned
        ' column ascending, so asserts do not depend on the order the report returns. For example,
        ' Rows(sales, mine, "achieved", "user_code") yields the achieved values of FS-U1 and then
        ' FS-U2.
        Return ds.Tables(0).Select(filter, If(sort, column)).Select(Function(r) r(column)).ToArray()
    End Function

End Module

''' <summary>
''' Aging reports over serials in tbl_gen_warranty, dated by their creation day or by the purchase
''' invoice their customs_info names.
''' </summary>
Public Class SalesReportsAgingTests

    ''' <summary>
    ''' Five serials: AG-1 (AG1, 100 days, SL), AG-2 (AG1, 60, SL), AG-3 (AG1, 5, SL), AG-4 (AG1,
    ''' 90, SD) and AG-5 (AG2, 90, SL).
    ''' </summary>
    <Fact>
    Public Sub AgingListsOldSerialsOfTheLocationsOldestFirst()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        SalesReportsRows.AddLocation("AG1", "S")
                        SalesReportsRows.AddLocation("AG2", "S")
                        SalesReportsRows.AddModel("AG-M", "AGB")
                        ' The stock row ties stock AG-S to category AGC and model AG-M, whose
                        ' brand is AGB. The category and brand filters of the aging calls match
                        ' through it.
                        SalesReportsRows.Insert("tbl_mst_stock", "stk_code,cat_code,stk_desc,model_code,upd_by,lty_per", "AG-S", "AGC", "Aging phone", "AG-M", "t", 0)
                        ' The purchase header is 50 days old. Every serial's customs_info is
                        ' 16001, so the by-aub report ages all of them from this one date.
                        SalesReportsRows.Insert("tbl_pur_invoice_hdr", "aub_no,aub_date", "16001", Now.AddDays(-50))
                        For Each row As Object() In New Object()() {New Object() {"AG-1", "AG1", 100, "SL"}, New Object() {"AG-2", "AG1", 60, "SL"}, _
                                                                    New Object() {"AG-3", "AG1", 5, "SL"}, New Object() {"AG-4", "AG1", 90, "SD"}, New Object() {"AG-5", "AG2", 90, "SL"}}
                            ' created_dt is Now minus the row's day count. The rows' ages are
                            ' taken from these creation dates.
                            SalesReportsRows.Insert("tbl_gen_warranty", "mobile_slno,loc_code,stk_code,model_code,mobile_type,customs_info,created_dt", row(0), row(1), "AG-S", "AG-M", row(3), 16001, Now.AddDays(-CInt(row(2))))
                        Next
                        ' User type AGTYPE maps to category AGC. The calls below that take a user
                        ' type instead of brand and category reach the stock through this row.
                        SalesReportsRows.Insert("tbl_umt_usertype_category", "user_type,cat_code", "AGTYPE", "AGC")
                        Dim whs As New clsWHSHandler

                        ' Location AG1, older than 30 days, brand AGB, category AGC: AG-1 (100)
                        ' and AG-2 (60) qualify. AG-3 is only 5 days old, AG-4 is type SD and AG-5
                        ' is at AG2. The oldest comes first, so row 0 has day_diff 100.
                        Dim aged As DataTable = whs.getAgingRep("u", "r", "'AG1'", "30", "AGB", "AGC").Tables(0)
                        Assert.Equal(New Object() {"AG-1", "AG-2"}, aged.Select().Select(Function(r) r("mobile_slno")).ToArray())
                        Assert.Equal(100, CInt(aged.Rows(0)("day_diff")))
                        ' The same two serials come back from the variant that takes an unquoted
                        ' location and the user type AGTYPE.
                        Assert.Equal(New Object() {"AG-1", "AG-2"}, SalesReportsRows.Rows(whs.getAgingRep2008("u", "r", "AG1", "30", "AGTYPE"), "", "mobile_slno"))
                        ' With a fifth argument that no usertype-category row names, no serial
                        ' comes back.
                        Assert.Equal(0, whs.getAgingRep("u", "r", "AG1", "30", "OTHER").Tables(0).Rows.Count)

                        ' Aged from the 50-day-old purchase date, every SL serial of AG1 and AG2
                        ' passes the 40-day limit, including AG-3 at 5 days by its own date. AG-4
                        ' stays out as type SD. Sorting by serial keeps the assert independent of
                        ' report order, and any row has day_diff 50.
                        Dim byAub As DataTable = whs.getAgingRepByAub("u", "r", "AG1,AG2", "40", "AGTYPE").Tables(0)
                        Assert.Equal(New Object() {"AG-1", "AG-2", "AG-3", "AG-5"}, byAub.Select("", "mobile_slno").Select(Function(r) r("mobile_slno")).ToArray())
                        Assert.Equal(50, CInt(byAub.Rows(0)("day_diff")))
                    End Sub)
    End Sub

End Class

''' <summary>
''' Model-wise sales summed per location and model over a period, optionally narrowed by brand and
''' category.
''' </summary>
Public Class SalesReportsLocationSalesTests

    ''' <summary>
    ''' SM1 sells on 4/2 SM-A 2×100 less 10, SM-B 1×50, and an SMO line of 7. SM2 sells SM-A 1×100
    ''' at 6 PM on 4/3 and 5×100 on 4/4.
    ''' </summary>
    <Fact>
    Public Sub ModelWiseSalesAreSummedPerLocationAndModel()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        SalesReportsRows.AddLocation("SM1", "S")
                        SalesReportsRows.AddLocation("SM2", "S")
                        SalesReportsRows.AddModel("SM-A", "SMB")
                        SalesReportsRows.AddModel("SM-B", "SMX")
                        SalesReportsRows.AddInvoice("SM-I1", "SM1", 0, "u", #4/2/2025 10:00:00 AM#)
                        SalesReportsRows.AddLine("SM-I1", "SMC", "SM-A", 2, 100, 10)
                        SalesReportsRows.AddLine("SM-I1", "SMC", "SM-B", 1, 50)
                        SalesReportsRows.AddLine("SM-I1", "SMO", "SM-A", 1, 7)
                        SalesReportsRows.AddInvoice("SM-I2", "SM2", 0, "u", #4/3/2025 6:00:00 PM#)
                        SalesReportsRows.AddLine("SM-I2", "SMC", "SM-A", 1, 100)
                        SalesReportsRows.AddInvoice("SM-I3", "SM2", 0, "u", #4/4/2025#)
                        SalesReportsRows.AddLine("SM-I3", "SMC", "SM-A", 5, 100)
                        ' SMTYPE maps to category SMC only.
                        SalesReportsRows.Insert("tbl_umt_usertype_category", "user_type,cat_code", "SMTYPE", "SMC")
                        Dim whs As New clsWHSHandler

                        ' From 4/1 to 4/3 the expected rows are SM1/SM-A 190 (200 − 10), SM1/SM-B
                        ' 50 and SM2/SM-A 100. The SMO line of 7 is not in the 190. The evening
                        ' sale on the end date counts, and the 4/4 sale of 500 does not.
                        Dim all As DataTable = whs.LoadSalesModelWise("u", "r", "'SM1','SM2'", #4/1/2025#, #4/3/2025#, "ALL", "ALL", "SMTYPE").Tables(0)
                        Assert.Equal(New Object() {"SM1", "SM1", "SM2"}, all.Select().Select(Function(r) r("loc_code")).ToArray())
                        Assert.Equal(New Object() {"SM-A", "SM-B", "SM-A"}, all.Select().Select(Function(r) r("model_code")).ToArray())
                        Assert.Equal(New Decimal() {190D, 50D, 100D}, all.Select().Select(Function(r) CDec(r("total"))).ToArray())
                        ' Narrowed to SM1, brand SMB and category SMC, only the SM-A line remains,
                        ' with its quantity 2. SM-B is brand SMX and the 7 line is category SMO.
                        Dim brand As DataTable = whs.LoadSalesModelWise2008("u", "r", "SM1", #4/1/2025#, #4/3/2025#, "SMB", "SMC", "SMTYPE").Tables(0)
                        Assert.Equal(2, CInt(brand.Rows.Cast(Of DataRow).Single()("qty")))
                    End Sub)
    End Sub

End Class

''' <summary>
''' Discount and offer listings; the handler built with a category list only reports those
''' categories.
''' </summary>
Public Class SalesReportsDiscountTests

    ''' <summary>
    ''' Lines: M1 DCA with discount 15, M2 DCA with offer saving 8, M3 DCB with both, M4 DCA with
    ''' neither.
    ''' </summary>
    <Fact>
    Public Sub DiscountReportsListTheDiscountedAndOfferLinesOfTheCategories()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        SalesReportsRows.AddLocation("DC1", "S")
                        SalesReportsRows.AddInvoice("DC-I1", "DC1", 0, "u", #5/2/2025#)
                        SalesReportsRows.AddLine("DC-I1", "DCA", "DC-M1", 1, 100, 15)
                        SalesReportsRows.AddLine("DC-I1", "DCA", "DC-M2", 1, 80, 0, 8)
                        SalesReportsRows.AddLine("DC-I1", "DCB", "DC-M3", 1, 30, 3, 2)
                        SalesReportsRows.AddLine("DC-I1", "DCA", "DC-M4", 1, 20)
                        ' The constructor argument is a quoted category list; every report of this
                        ' handler is expected to stay inside DCA.
                        Dim whs As New clsWHSHandler("'DCA'")

                        ' Only M1 is a discounted DCA line. M3 is discounted but category DCB, and
                        ' M4 has no discount.
                        Dim sales As DataTable = whs.LoadSalesDiscRpt("u", "r", "'DC1'", #5/1/2025#, #5/2/2025#).Tables(0)
                        Assert.Equal(New Object() {"DC-M1-S"}, sales.Select().Select(Function(r) r("stk_code")).ToArray())
                        Assert.Equal(15D, CDec(sales.Rows(0)("disc")))
                        ' Only M2 is an offer line of DCA. M3 also has an offer saving but is
                        ' excluded by category.
                        Dim offers As DataTable = whs.LoadOfferDiscRpt2008("u", "r", "'DC1'", #5/1/2025#, #5/2/2025#).Tables(0)
                        Assert.Equal(New Object() {"DC-M2-S"}, offers.Select().Select(Function(r) r("stk_code")).ToArray())
                        ' Built without categories, the report takes every category.
                        Assert.Equal(New Object() {"DC-M2-S", "DC-M3-S"}, SalesReportsRows.Rows(New clsWHSHandler().LoadOfferDiscRpt("u", "r", "DC1", #5/1/2025#, #5/2/2025#), "", "stk_code"))
                    End Sub)
    End Sub

End Class

''' <summary>
''' The sales-rep list is expected to hold active van locations (loc_type2 V, active Y) in code
''' order.
''' </summary>
Public Class SalesReportsVanListTests

    <Fact>
    Public Sub SalesRepListHoldsTheActiveVans()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ' VN2 is inserted before VN1, so the expected VN1, VN2 order comes from
                        ' the report, not from insertion order. VN3 is inactive and VN4 has
                        ' loc_type2 R, and both are expected to be left out.
                        SalesReportsRows.AddLocation("VN2", "S", "V")
                        SalesReportsRows.AddLocation("VN1", "S", "V")
                        SalesReportsRows.AddLocation("VN3", "S", "V", "N")
                        SalesReportsRows.AddLocation("VN4", "S", "R")
                        Assert.Equal(New Object() {"VN1", "VN2"}, New clsWHSHandler().GetSalesRepList().Tables(0).Select("loc_code like 'VN%'").Select(Function(r) r("loc_code")).ToArray())
                    End Sub)
    End Sub

End Class

''' <summary>
''' Rep performance per zone level: items sold, value, buying customers and all customers of the
''' rep's regions.
''' </summary>
Public Class SalesReportsRepPerformanceTests

    ''' <summary>
    ''' Three customers in RP-R. On 6/2 at 3 PM, 16101 buys 2 at 40. On 6/3, 16102 buys 1 at 25, and
    ''' on 6/9 it buys 1 at 99.
    ''' </summary>
    <Fact>
    Public Sub RepPerformanceCountsItemsValueAndBuyersOfTheZone()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        SalesReportsRows.AddZone("RP")
                        For code As Integer = 16101 To 16103
                            SalesReportsRows.AddCustomer(code, "RP-R")
                        Next
                        SalesReportsRows.AddInvoice("RP-I1", "x", 16101, "u", #6/2/2025 3:00:00 PM#)
                        SalesReportsRows.AddLine("RP-I1", "RPC", "RP-M", 2, 40)
                        SalesReportsRows.AddInvoice("RP-I2", "x", 16102, "u", #6/3/2025#)
                        SalesReportsRows.AddLine("RP-I2", "RPC", "RP-M", 1, 25)
                        SalesReportsRows.AddInvoice("RP-I3", "x", 16102, "u", #6/9/2025#)
                        SalesReportsRows.AddLine("RP-I3", "RPC", "RP-M", 1, 99)
                        Dim whs As New clsWHSHandler

                        ' From 6/1 to 6/3: sold_items 3 is 2 + 1. The expected value 65 is 40 +
                        ' 25, the two line prices as stored, not multiplied by quantity.
                        ' buyers_custm is 2 and total_customers is 3, all customers of the region.
                        ' The 6/9 line is outside the range.
                        Dim rep As DataRow = whs.getSaleRepresantativeRep("2025/06/01", "2025/06/03", "REGION", "RP-R").Tables(0).Rows(0)
                        Assert.Equal(New Object() {"Rep RP", 3, 65D, 2, 3}, New Object() {rep("user_name"), CInt(rep("sold_items")), CDec(rep("val")), CInt(rep("buyers_custm")), CInt(rep("total_customers"))})
                        ' Up to 6/9 at branch level, the single row's value is 40 + 25 + 99 = 164.
                        Dim branch As DataTable = whs.getSaleRepresantativeRep2008("2025/06/01", "2025/06/09", "BRANCH", "RP-B").Tables(0)
                        Assert.Equal(164D, CDec(branch.Rows.Cast(Of DataRow).Single()("val")))
                    End Sub)
    End Sub

    ''' <summary>
    ''' At cluster level the report reaches customers through branch, province and region.
    ''' </summary>
    <Fact>
    Public Sub ClusterZoneCountsTheRegionsOfItsBranches()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        SalesReportsRows.AddZone("RQ")
                        SalesReportsRows.AddCustomer(16111, "RQ-R")
                        SalesReportsRows.AddInvoice("RQ-I1", "x", 16111, "u", #6/2/2025#)
                        SalesReportsRows.AddLine("RQ-I1", "RQC", "RQ-M", 4, 10)
                        ' Customer 16111 bought 4 units on 6/2, so the one row of cluster RQ-C has
                        ' sold_items 4.
                        Dim rep As DataTable = New clsWHSHandler().getSaleRepresantativeRep("2025/06/01", "2025/06/03", "CLUSTER", "RQ-C").Tables(0)
                        Assert.Equal(4, CInt(rep.Rows.Cast(Of DataRow).Single()("sold_items")))
                    End Sub)
    End Sub

End Class

''' <summary>
''' Visit coverage: customers of class 1601 split by whether they were visited and whether they
''' bought between 7/1 and 7/5.
''' </summary>
Public Class SalesReportsVisitTests

    ''' <summary>
    ''' Visits: 16201 on 7/2, 16203 on 7/3, 16202 on 6/1. Sales: 16201 on 7/2, 16202 on 7/4, 16203
    ''' on 5/4. Customer 16204 has neither. 16205 is class 1602 and is expected to stay out of every
    ''' list.
    ''' </summary>
    <Fact>
    Public Sub CoverageReportsSplitVisitedAndSoldCustomers()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        SalesReportsRows.AddZone("FV")
                        ' Class 1601's name is read back as the class column of the visited row.
                        SalesReportsRows.Insert("tbl_mst_customer_class", "clsId,class", 1601, "FV class")
                        ' Only customer 16205 has a group (cat1 FVG). The 1601 customers have
                        ' none, so their gp_desc is expected to come back as "Not Specified".
                        SalesReportsRows.Insert("tbl_mst_group", "gp_code_def,gp_code,gp_desc", "cust", "FVG", "FV group")
                        For code As Integer = 16201 To 16204
                            SalesReportsRows.AddCustomer(code, "FV-R", 1601)
                        Next
                        SalesReportsRows.Insert("tbl_mst_customer", "custm_code,custm_name,region_code,custm_class,cat1", 16205, "Other class", "FV-R", 1602, "FVG")
                        SalesReportsRows.Insert("tbl_sal_visit", "user_code,custm_code,visit_dt", "FV-U", 16201, #7/2/2025 9:00:00 AM#)
                        SalesReportsRows.Insert("tbl_sal_visit", "user_code,custm_code,visit_dt", "FV-U", 16203, #7/3/2025 9:00:00 AM#)
                        SalesReportsRows.Insert("tbl_sal_visit", "user_code,custm_code,visit_dt", "FV-U", 16202, #6/1/2025#)
                        SalesReportsRows.AddInvoice("FV-I1", "x", 16201, "FV-U", #7/2/2025 11:00:00 AM#)
                        SalesReportsRows.AddInvoice("FV-I2", "x", 16202, "FV-U", #7/4/2025#)
                        SalesReportsRows.AddInvoice("FV-I3", "x", 16203, "FV-U", #5/4/2025#)
                        Dim whs As New clsWHSHandler
                        ' Visited in range: 16201 and 16203. The 6/1 visit to 16202 falls before
                        ' the start.
                        Dim visited As DataTable = whs.AnyVisited("2025/07/01", "2025/07/05", "REGION", "FV-R", "1601").Tables(0)
                        Assert.Equal(New Object() {"Customer 16201", "Customer 16203"}, visited.Select().Select(Function(r) r("custm_name")).ToArray())
                        Assert.Equal(New Object() {"FV class", "Not Specified"}, New Object() {visited.Rows(0)("class"), visited.Rows(0)("gp_desc")})
                        ' At province level, the customers without a visit in range are 16202 and
                        ' 16204.
                        Assert.Equal(New Object() {"Customer 16202", "Customer 16204"}, SalesReportsRows.Rows(whs.NotVisited("2025/07/01", "2025/07/05", "PROVINCE", "FV-P", "1601"), "", "custm_name"))
                        ' Sold but not visited: only 16202, which bought on 7/4. Its last_visit_dt
                        ' is the 6/1 visit from before the range.
                        Dim soldOnly As DataTable = whs.Sold_Not_Visited_Rep("2025/07/01", "2025/07/05", "REGION", "FV-R", "1601").Tables(0)
                        Assert.Equal(New Object() {"Customer 16202"}, soldOnly.Select().Select(Function(r) r("custm_name")).ToArray())
                        Assert.Equal(#6/1/2025#, CDate(soldOnly.Rows(0)("last_visit_dt")))
                        ' By sales rep FV-U, visited but not sold: only 16203, whose last sale was
                        ' on 5/4.
                        Dim visitedOnly As DataTable = whs.Visited_Not_Sold_Rep2008("2025/07/01", "2025/07/05", "SALESREP", "FV-U", "1601").Tables(0)
                        Assert.Equal(New Object() {"Customer 16203"}, visitedOnly.Select().Select(Function(r) r("custm_name")).ToArray())
                        Assert.Equal(#5/4/2025#, CDate(visitedOnly.Rows(0)("last_sold_dt")))
                        ' At cluster level each split has the same count as at region level, since
                        ' the zone has one region: 2 visited, 1 sold only, 1 visited only, 2 not
                        ' visited.
                        Assert.Equal(2, whs.AnyVisited("2025/07/01", "2025/07/05", "CLUSTER", "FV-C", "1601").Tables(0).Rows.Count)
                        Assert.Equal(1, whs.Sold_Not_Visited_Rep("2025/07/01", "2025/07/05", "CLUSTER", "FV-C", "1601").Tables(0).Rows.Count)
                        Assert.Equal(1, whs.Visited_Not_Sold_Rep("2025/07/01", "2025/07/05", "CLUSTER", "FV-C", "1601").Tables(0).Rows.Count)
                        Assert.Equal(2, whs.NotVisited("2025/07/01", "2025/07/05", "CLUSTER", "FV-C", "1601").Tables(0).Rows.Count)
                        ' A sales-rep code with no regions gives empty results from both variants.
                        Assert.Empty(whs.AnyVisited("2025/07/01", "2025/07/05", "SALESREP", "FV-X", "1601").Tables(0).Rows)
                        Assert.Empty(whs.AnyVisited2008("2025/07/01", "2025/07/05", "SALESREP", "FV-X", "1601").Tables(0).Rows)
                    End Sub)
    End Sub

End Class

''' <summary>
''' Buying customers counted per day, and once over a whole period.
''' </summary>
Public Class SalesReportsBuyersTests

    ''' <summary>
    ''' On 8/1, 16301 buys twice (9 AM and 5 PM) and 16302 once. On 8/3, 16301 buys again.
    ''' </summary>
    <Fact>
    Public Sub BuyersAreCountedPerDayAndOncePerPeriod()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        SalesReportsRows.AddZone("BY")
                        SalesReportsRows.AddCustomer(16301, "BY-R")
                        SalesReportsRows.AddCustomer(16302, "BY-R")
                        SalesReportsRows.AddInvoice("BY-I1", "x", 16301, "u", #8/1/2019 9:00:00 AM#)
                        SalesReportsRows.AddInvoice("BY-I2", "x", 16301, "u", #8/1/2019 5:00:00 PM#)
                        SalesReportsRows.AddInvoice("BY-I3", "x", 16302, "u", #8/1/2019#)
                        SalesReportsRows.AddInvoice("BY-I4", "x", 16301, "u", #8/3/2019#)
                        Dim whs As New clsWHSHandler

                        ' dt comes back as text yyyy/MM/dd. On 8/1 the count is 2, so 16301's two
                        ' invoices count as one buyer. On 8/3 the count is 1, and 8/2 has no row.
                        Dim days As DataTable = whs.getDailyCustSales("BY-C", "AllBranches", "2019/08/01", "2019/08/03").Tables(0)
                        Assert.Equal(New Object() {"2019/08/01", "2019/08/03"}, days.Select().Select(Function(r) r("dt")).ToArray())
                        Assert.Equal(New Integer() {2, 1}, days.Select().Select(Function(r) CInt(r("count"))).ToArray())
                        Assert.Equal("Branch BY", days.Rows(0)("br_name"))
                        ' Over 8/1–8/3 the two customers count once each, and the result is the
                        ' string "2".
                        Assert.Equal("2", whs.getSalesCustbetweenDayes("BY-B", "BR", "2019/08/01", "2019/08/03"))
                        ' From 8/2 only the 8/3 purchase of 16301 remains, giving "1".
                        Assert.Equal("1", whs.getSalesCustbetweenDayes("BY-C", "CL", "2019/08/02", "2019/08/03"))
                        ' The zone type getDailyCustSales takes for every branch counts here too.
                        Assert.Equal("2", whs.getSalesCustbetweenDayes("", "AllClusters&Branches", "2019/08/01", "2019/08/03"))
                    End Sub)
    End Sub

End Class

''' <summary>
''' Zone sales per model and region, and the spread of customers and totals over a rep's regions.
''' </summary>
Public Class SalesReportsZoneTests

    <Fact>
    Public Sub ZoneSalesAreSummedPerModelAndRegion()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        SalesReportsRows.AddZone("ZN")
                        ' A second region in the same province under the same rep, so the rep
                        ' reports cover two regions.
                        SalesReportsRows.Insert("tbl_mst_region", "region_code,region_name,province_code,salesrep_code", "ZN-R2", "Region ZN 2", "ZN-P", "ZN-U")
                        SalesReportsRows.AddCustomer(16401, "ZN-R")
                        SalesReportsRows.AddCustomer(16402, "ZN-R2")
                        SalesReportsRows.AddCustomer(16403, "ZN-R2")
                        SalesReportsRows.AddModel("ZN-A", "ZNB")
                        SalesReportsRows.AddModel("ZN-B", "ZNX")
                        SalesReportsRows.AddInvoice("ZN-I1", "x", 16401, "u", #9/2/2025 4:00:00 PM#)
                        SalesReportsRows.AddLine("ZN-I1", "ZNC", "ZN-A", 2, 50)
                        SalesReportsRows.AddLine("ZN-I1", "ZNC", "ZN-B", 1, 30)
                        SalesReportsRows.AddInvoice("ZN-I2", "x", 16402, "u", #9/3/2025#)
                        SalesReportsRows.AddLine("ZN-I2", "ZNC", "ZN-A", 1, 50, 5)
                        SalesReportsRows.AddInvoice("ZN-I3", "x", 16402, "u", #9/20/2025#)
                        SalesReportsRows.AddLine("ZN-I3", "ZNC", "ZN-A", 9, 50)
                        Dim zone As New clsZoneReportHandler

                        ' Cluster ZN-C from 9/1 to 9/3: ZN-A totals 100 + 45 = 145 and ZN-B 30.
                        ' The 9/20 sale is out of range.
                        Dim models As DataTable = zone.LoadModelWiseSalesRpt("CLUSTER", "ZN-C", #9/1/2025#, #9/3/2025#, Nothing).Tables(0)
                        Assert.Equal(New Object() {"ZN-A", "ZN-B"}, models.Select().Select(Function(r) r("model_code")).ToArray())
                        Assert.Equal(New Decimal() {145D, 30D}, models.Select().Select(Function(r) CDec(r("total"))).ToArray())
                        ' Limited to region ZN-R, brand ZNB and category ZNC, only ZN-A remains,
                        ' since ZN-B is brand ZNX.
                        Assert.Equal(New Object() {"ZN-A"}, SalesReportsRows.Rows(zone.LoadModelWiseSalesRptAcer("REGION", "ZN-R", #9/1/2025#, #9/3/2025#, "", "ZNB", "ZNC"), "", "model_code"))
                        ' One row per region and model sold: ZN-R twice (ZN-A and ZN-B) and ZN-R2
                        ' once.
                        Dim regions As DataTable = zone.LoadSalesRepZonesModelWiseSalesRpt("ZN-U", #9/1/2025#, #9/3/2025#).Tables(0)
                        Assert.Equal(New Object() {"ZN-R", "ZN-R", "ZN-R2"}, regions.Select().Select(Function(r) r("region_code")).ToArray())
                        ' Over all of September, ZN-R counts 1 customer and totals 130 (100 + 30).
                        ' ZN-R2 counts both its customers and totals 45 + 450 = 495.
                        Dim spread As DataTable = zone.LoadSalesRepTotSpreadRpt("ZN-U", #9/1/2025#, #9/30/2025#).Tables(0)
                        Assert.Equal(New Integer() {1, 2}, spread.Select().Select(Function(r) CInt(r("customers"))).ToArray())
                        Assert.Equal(New Decimal() {130D, 495D}, spread.Select().Select(Function(r) CDec(r("total"))).ToArray())
                        ' For ZN-R2 up to 9/3: 2 customers, 1 buyer (16402) and a total of 45 (50
                        ' − 5).
                        Dim region As DataRow = zone.LoadRegionTotSpreadRpt("'ZN-R2'", #9/1/2025#, #9/3/2025#).Tables(0).Rows.Cast(Of DataRow).Single()
                        Assert.Equal(New Object() {2, 1, 45D}, New Object() {CInt(region("customers")), CInt(region("buying_customers")), CDec(region("total"))})
                    End Sub)
    End Sub

End Class

''' <summary>
''' A customer's invoices and lines, found either by customer code or by phone.
''' </summary>
Public Class SalesReportsCustomerSalesTests

    <Fact>
    Public Sub CustomerSalesAreFoundByCodeOrPhone()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        SalesReportsRows.AddLocation("QCS1", "S")
                        ' The customer has no region, and only its phone 965-16501 is used to find
                        ' it by phone.
                        SalesReportsRows.AddCustomer(16501, Nothing, Nothing, "965-16501")
                        ' On 10/2, I1 has CSA 100 less 10 and CSB 2×5. On 10/5, I2 has CSA 100.
                        SalesReportsRows.AddInvoice("QCS-I1", "QCS1", 16501, "u", #10/2/2025 1:00:00 PM#)
                        SalesReportsRows.AddLine("QCS-I1", "CSA", "QCS-M1", 1, 100, 10)
                        SalesReportsRows.AddLine("QCS-I1", "CSB", "QCS-M2", 2, 5)
                        SalesReportsRows.AddInvoice("QCS-I2", "QCS1", 16501, "u", #10/5/2025#)
                        SalesReportsRows.AddLine("QCS-I2", "CSA", "QCS-M1", 1, 100)
                        Dim zone As New clsZoneReportHandler

                        ' By code up to 10/2, only I1 is found. Its total of 100 is 90 from the
                        ' CSA line plus 10 from the CSB line.
                        Dim invoices As DataTable = zone.LoadCusomerSalesRep("16501", "", #10/1/2025#, #10/2/2025#).Tables(0)
                        Assert.Equal(New Object() {"QCS-I1"}, invoices.Select().Select(Function(r) r("inv_no")).ToArray())
                        Assert.Equal(100D, CDec(invoices.Rows(0)("total")))
                        Assert.Equal(New Object() {"QCS-I1", "QCS-I2"}, SalesReportsRows.Rows(zone.LoadCusomerSalesRep2008("", "965-16501", #10/1/2025#, #10/5/2025#), "", "inv_no"))
                        ' Line detail for category CSA finds both invoices. The first line's total
                        ' is 100 − 10 = 90, and the CSB line is left out.
                        Dim lines As DataTable = zone.LoadCusomerSalesDetRep("", "965-16501", #10/1/2025#, #10/5/2025#, "CSA").Tables(0)
                        Assert.Equal(New Object() {"QCS-I1", "QCS-I2"}, lines.Select().Select(Function(r) r("inv_no")).ToArray())
                        Assert.Equal(90D, CDec(lines.Rows(0)("total")))
                    End Sub)
    End Sub

End Class

''' <summary>
''' Field salesmen commissions, each taken from the tbl_mst_ranges band that holds what the salesman
''' achieved.
''' </summary>
Public Class SalesReportsFieldCommissionTests

    <Fact>
    Public Sub SalesmenEarnTheRangeOfWhatTheyAchieved()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        SalesReportsRows.Insert("tbl_mst_user", "user_code,user_name", "FS-U1", "Salesman one")
                        SalesReportsRows.Insert("tbl_mst_user", "user_code,user_name", "FS-U2", "Salesman two")
                        ' Bands: mobile sales on FSM, 0–1000 gives 5 and 1000.001–100000 gives 10.
                        ' Coverage, 0–1 gives 1 and 2–10 gives 3. Visits, 0–100 gives 7. Timing,
                        ' 2–100 gives 2. New PC-accessory customers on FSP, 1–5 gives 4.
                        For Each range As Object() In New Object()() {New Object() {"mobile_sales", "FSM", 0, 1000, 5}, New Object() {"mobile_sales", "FSM", 1000.001, 100000, 10}, _
                                                                      New Object() {"mobile_coverage", "FSM", 0, 1, 1}, New Object() {"mobile_coverage", "FSM", 2, 10, 3}, _
                                                                      New Object() {"mobile_visits", "", 0, 100, 7}, New Object() {"mobile_timing", "", 2, 100, 2}, New Object() {"pcacc_new_customers", "FSP", 1, 5, 4}}
                            SalesReportsRows.Insert("tbl_mst_ranges", "type_code,description,range1,range2,given_value", range)
                        Next
                        SalesReportsRows.AddCustomer(16601, Nothing)
                        SalesReportsRows.AddCustomer(16602, Nothing)
                        ' Only 16603 is registered inside February 2018, on 2/10, and it buys FSP
                        ' on 2/11.
                        SalesReportsRows.Insert("tbl_mst_customer", "custm_code,custm_name,reg_dt", 16603, "New customer", #2/10/2018#)
                        SalesReportsRows.AddInvoice("FS-I1", "x", 16601, "FS-U1", #2/5/2018 5:00:00 PM#)
                        SalesReportsRows.AddLine("FS-I1", "FSM", "FS-M", 2, 100)
                        SalesReportsRows.AddLine("FS-I1", "FSO", "FS-O", 1, 99)
                        SalesReportsRows.AddLine("FS-I1", "FSP", "FS-P", 1, 9)
                        SalesReportsRows.AddInvoice("FS-I2", "x", 16602, "FS-U1", #2/28/2018#)
                        SalesReportsRows.AddLine("FS-I2", "FSM", "FS-M", 1, 50)
                        SalesReportsRows.AddInvoice("FS-I3", "x", 16603, "FS-U1", #2/11/2018#)
                        SalesReportsRows.AddLine("FS-I3", "FSP", "FS-P", 1, 9)
                        SalesReportsRows.AddInvoice("FS-I4", "x", 16601, "FS-U2", #2/6/2018#)
                        SalesReportsRows.AddLine("FS-I4", "FSM", "FS-M", 3, 500)
                        SalesReportsRows.AddInvoice("FS-I5", "x", 16601, "FS-U2", #3/1/2018#)
                        SalesReportsRows.AddLine("FS-I5", "FSM", "FS-M", 3, 500)
                        ' Three visits by FS-U1 to 16601, two of them on 2/5.
                        For Each visit As Date In New Date() {#2/5/2018 9:00:00 AM#, #2/5/2018 1:00:00 PM#, #2/7/2018#}
                            SalesReportsRows.Insert("tbl_sal_visit", "user_code,custm_code,visit_dt", "FS-U1", 16601, visit)
                        Next
                        ' Two additional commission rows for FS-U1, which the last assert expects
                        ' summed.
                        SalesReportsRows.Insert("tbl_mst_salesmen_category", "user_code,additional_com", "FS-U1", 3)
                        SalesReportsRows.Insert("tbl_mst_salesmen_category", "user_code,additional_com", "FS-U1", 4)
                        Dim users As New clsUserMasterHandler
                        Const mine As String = "user_code in ('FS-U1','FS-U2')"

                        ' Dates go in as dd/MM/yyyy text. FS-U1 achieves 200 + 50 on FSM, with the
                        ' 2/28 sale counted and the FSO and FSP lines left out. FS-U2 achieves
                        ' 3×500 = 1500, and its 3/1 sale is left out.
                        Dim sales As DataSet = users.GetSalesmenMobileCommission("01/02/2018", "28/02/2018")
                        Assert.Equal(New Decimal() {250D, 1500D}, SalesReportsRows.Rows(sales, mine, "achieved", "user_code").Select(Function(v) CDec(v)).ToArray())
                        ' Commission is the band value as a percent: 250 × 5% = 12.5, and 1500
                        ' falls in the upper band, so 1500 × 10% = 150.
                        Assert.Equal(New Decimal() {12.5D, 150D}, SalesReportsRows.Rows(sales, mine, "commission", "user_code").Select(Function(v) CDec(v)).ToArray())
                        ' FS-U1 sold FSM to two customers (16601 and 16602), which falls in band
                        ' 2–10 and gives 3. FS-U2 sold to one customer, which falls in band 0–1
                        ' and gives 1.
                        Assert.Equal(New Decimal() {3D, 1D}, SalesReportsRows.Rows(users.GetSalesmenMobileCoverageCommission("01/02/2018", "28/02/2018"), mine, "commission", "user_code").Select(Function(v) CDec(v)).ToArray())
                        ' Only one of the two salesmen has a row, with commission 7. FS-U1 is the
                        ' one with visits, and his count of 3 lies in band 0–100.
                        Assert.Equal(New Object() {7D}, SalesReportsRows.Rows(users.GetSalesmenMobileVisitsCommission("01/02/2018", "28/02/2018"), mine, "commission").Select(Function(v) CObj(CDec(v))).ToArray())
                        ' From 2/1 to 2/6, FS-U1's achieved count is 1. That is below the timing
                        ' band's lower bound of 2, so his commission is 0.
                        Dim timing As DataRow = CType(users.GetSalesmenMobileTimingCommission("01/02/2018", "06/02/2018"), DataSet).Tables(0).Select(mine).Single()
                        Assert.Equal(New Object() {1, 0D}, New Object() {CInt(timing("achieved")), CDec(timing("commission"))})
                        ' The single expected value, 4, is the value of the FSP band 1–5.
                        Assert.Equal(New Object() {4D}, SalesReportsRows.Rows(users.GetSalesmenPCAccNewCustCommission("01/02/2018", "28/02/2018"), mine, "commission").Select(Function(v) CObj(CDec(v))).ToArray())
                        ' FS-U1's additional commission is 3 + 4 = 7.
                        Assert.Equal(7D, CDec(users.GetSalesmenAdditionalComm().Tables(0).Select("user_code = 'FS-U1'").Single()("Com")))
                    End Sub)
    End Sub

End Class

''' <summary>
''' Showroom salesmen earn the percentage that tbl_mst_ranges gives their user type.
''' </summary>
Public Class SalesReportsShowroomSalesmenTests

    <Fact>
    Public Sub SalesmenEarnTheirUserTypePercentageOfMobileAndAccessorySales()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        SalesReportsRows.Insert("tbl_mst_user", "user_code,user_name,user_type", "SC-U1", "Seller one", "SCT")
                        SalesReportsRows.Insert("tbl_mst_user", "user_code,user_name,user_type", "SC-U2", "Seller two", "SCT")
                        SalesReportsRows.Insert("tbl_mst_user", "user_code,user_name,user_type", "SC-U3", "Seller three", "SCO")
                        SalesReportsRows.Insert("tbl_mst_ranges", "type_code,description,given_value", "ShUserTypeComm", "SCT", 2)
                        ' All sales are on 3/31 at 8 PM. SC-U1 sells category 02 at 2×100 and SCA
                        ' at 50. SC-U2 sells 02 at 300. SC-U3, of type SCO, sells 02 at 1000.
                        For Each sale As Object() In New Object()() {New Object() {"SC-I1", "SC-U1", "02", 2, 100}, New Object() {"SC-I2", "SC-U1", "SCA", 1, 50}, _
                                                                     New Object() {"SC-I3", "SC-U2", "02", 1, 300}, New Object() {"SC-I4", "SC-U3", "02", 1, 1000}}
                            SalesReportsRows.AddInvoice(CStr(sale(0)), "x", 0, CStr(sale(1)), #3/31/2017 8:00:00 PM#)
                            SalesReportsRows.AddLine(CStr(sale(0)), CStr(sale(2)), "SC-M", CInt(sale(3)), CDec(sale(4)))
                        Next
                        ' SC-U1 returns one unit of category 02 worth 80, dated in March.
                        SalesReportsRows.Insert("tbl_sal_return_hdr", "ret_no,loc_code,trn_dt,user_code", "SC-R1", "x", #3/5/2017#, "SC-U1")
                        SalesReportsRows.Insert("tbl_sal_return_det", "ret_no,inv_line_no,cat_code,inv_qty,rev_amt", "SC-R1", 1, "02", 1, 80)
                        Dim users As New clsUserMasterHandler

                        ' For type SCT and all users, SC-U3 is left out. Commission is 2% of the
                        ' 02 sales: 200 × 2% = 4 and 300 × 2% = 6. The SCA line and the return do
                        ' not change these.
                        Dim mobile As DataSet = users.salesmenCommission("01/03/2017", "31/03/2017", "", "SCT")
                        Assert.Equal(New Object() {"SC-U1", "SC-U2"}, SalesReportsRows.Rows(mobile, "user_code like 'SC-%'", "user_code"))
                        Assert.Equal(New Decimal() {4D, 6D}, SalesReportsRows.Rows(mobile, "user_code like 'SC-%'", "comm_value", "user_code").Select(Function(v) CDec(v)).ToArray())
                        ' The gross variant reports SC-U1's 200 of 02 sales, with the return not
                        ' subtracted.
                        Dim one As DataRow = CType(users.salesmenCommission2008("01/03/2017", "31/03/2017", "SC-U1", "SCT"), DataSet).Tables(0).Rows.Cast(Of DataRow).Single()
                        Assert.Equal(200D, CDec(one("sales")))
                        ' The net variant takes the return off: qty 2 − 1 = 1, sales 200 − 80 =
                        ' 120, commission 120 × 2% = 2.4.
                        Dim net As DataRow = CType(users.salesmenCommissionnNew("01/03/2017", "31/03/2017", "SC-U1", "SCT"), DataSet).Tables(0).Rows.Cast(Of DataRow).Single()
                        Assert.Equal(New Object() {1, 120D, 2.4D}, New Object() {CInt(net("qty")), CDec(net("sales")), CDec(net("comm_value"))})
                        ' The accessory report has a row only for SC-U1: 2% of the SCA sale of 50
                        ' gives 1.
                        Dim acc As DataRow = CType(users.salesmenCommissionAcc("01/03/2017", "31/03/2017", "", "SCT"), DataSet).Tables(0).Select("user_code like 'SC-%'").Single()
                        Assert.Equal(New Object() {"SC-U1", 1D}, New Object() {acc("user_code"), CDec(acc("comm_value"))})
                    End Sub)
    End Sub

End Class

''' <summary>
''' Service commissions for care staff, technician and manager, each with a separate warranty value.
''' </summary>
Public Class SalesReportsServiceCommissionTests

    <Fact>
    Public Sub FilledServiceCommissionIsReadPerCareTechnicianAndManager()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        SalesReportsRows.Insert("tbl_mst_location", "loc_code,loc_name,loc_type,manager", "QSV1", "Service one", "S", "QSV-M")
                        For Each user As String In New String() {"QSV-C", "QSV-T", "QSV-M"}
                            SalesReportsRows.Insert("tbl_mst_user", "user_code,user_name", user, "Name " & user)
                        Next
                        For Each range As Object() In New Object()() {New Object() {"SerCommCare", 10}, New Object() {"SerCommCareWty", 2}, New Object() {"SerCommTech", 20}, _
                                                                      New Object() {"SerCommTechWty", 3}, New Object() {"SerCommMgr", 5}, New Object() {"SerCommMgrWty", 1}}
                            SalesReportsRows.Insert("tbl_mst_ranges", "type_code,given_value", range)
                        Next
                        ' Chargeable orders O1 (labour 40, 3/3), O3 (60, 6/7) and O4 (70, 12/13).
                        ' Warranty order O2 is on 12/12 at 6 PM. All are invoiced by QSV-C at QSV1
                        ' and repaired by QSV-T, and QSV1's manager is QSV-M.
                        For Each order As Object() In New Object()() {New Object() {"QSV-O1", "C", 40, #3/3/2016#}, New Object() {"QSV-O2", "W", 0, #12/12/2016 6:00:00 PM#}, _
                                                                      New Object() {"QSV-O3", "C", 60, #6/7/2016#}, New Object() {"QSV-O4", "C", 70, #12/13/2016#}}
                            SalesReportsRows.Insert("tbl_ser_order", "ord_no,billing_type,tech_code,loc_code", order(0), order(1), "QSV-T", "QSV1")
                            SalesReportsRows.Insert("tbl_ser_invoice_hdr", "inv_no,ord_no,loc_code,user_code,labour_charge,trn_dt", "I" & CStr(order(0)), order(0), "QSV1", "QSV-C", order(2), order(3))
                        Next
                        Dim users As New clsUserMasterHandler

                        ' The period ends 12/12/2016, so O4 is out of every result below, while
                        ' O2's evening invoice on the end day is counted.
                        Assert.Equal(1, users.careCommissionNew("01/01/2016", "12/12/2016"))
                        Assert.Equal(1, users.careCommissionWarrantyNew2008("01/01/2016", "12/12/2016"))
                        ' QSV-C has 2 chargeable invoices (O1 and O3) with labour 40 + 60 = 100,
                        ' and the expected commission is 10.
                        Dim care As DataRow = CType(users.careCommission("01/01/2016", "12/12/2016"), DataSet).Tables(0).Rows.Cast(Of DataRow).Single()
                        Assert.Equal(New Object() {"QSV-C", 2, 100D, 10D}, New Object() {care("user_code"), CInt(care("inv_count")), CDec(care("labour")), CDec(care("comm_value"))})
                        Assert.Equal(2D, CDec(CType(users.careCommissionWarranty("01/01/2016", "12/12/2016"), DataSet).Tables(0).Rows(0)("comm_value")))
                        ' The care total is the chargeable 10 plus the warranty 2.
                        Assert.Equal(12D, CDec(CType(users.careCommissionTot("01/01/2016", "12/12/2016"), DataSet).Tables(0).Rows(0)("comm_value")))

                        ' These two calls run before the technician reads below, and their results
                        ' are not checked.
                        users.techCommissionNew("01/01/2016", "12/12/2016")
                        users.techCommissionWarrantyNew("01/01/2016", "12/12/2016")
                        Assert.Equal("QSV-T", users.techCommission("01/01/2016", "12/12/2016").Tables(0).Rows(0)("user_code"))
                        Assert.Equal(3D, CDec(CType(users.techCommissionWarranty("01/01/2016", "12/12/2016"), DataSet).Tables(0).Rows(0)("comm_value")))
                        ' The technician total is 20 + 3 = 23.
                        Assert.Equal(23D, CDec(CType(users.techCommissiontot("01/01/2016", "12/12/2016"), DataSet).Tables(0).Rows(0)("comm_value")))

                        users.mgrCommissionNew("01/01/2016", "12/12/2016")
                        ' The warranty variants of the manager take Date values, while the other
                        ' calls here take text dates.
                        users.mgrCommissionWarrantyNew(#1/1/2016#, #12/12/2016#)
                        Assert.Equal("QSV-M", CType(users.mgrCommission("01/01/2016", "12/12/2016"), DataSet).Tables(0).Rows(0)("user_code"))
                        Assert.Equal(1D, CDec(CType(users.mgrCommissionWarranty(#1/1/2016#, #12/12/2016#), DataSet).Tables(0).Rows(0)("comm_value")))
                        ' The manager total is 5 + 1 = 6.
                        Assert.Equal(6D, CDec(users.mgrCommissiontot("01/01/2016", "12/12/2016").Tables(0).Rows(0)("comm_value")))
                    End Sub)
    End Sub

End Class

''' <summary>
''' Showroom commissions by percent of target reached, plus other categories, service, and per-user
''' showroom amounts.
''' </summary>
Public Class SalesReportsShowroomCommissionTests

    <Fact>
    Public Sub ShowroomsEarnOnTheTargetTheyReached()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        SalesReportsRows.AddLocation("QSH1", "S")
                        SalesReportsRows.AddLocation("QSH2", "S")
                        ' QSH1 has a category 02 target of 1000, and QSH2 has no target row.
                        SalesReportsRows.Insert("tbl_mst_target", "loc_code,cat_code,min,target,target2,target3,ASP", "QSH1", "02", 500, 1000, 1200, 1500, 90)
                        ' Bands by percent of target: below 100 gives 1, and 100–1000 gives 3.
                        ' Other categories use a single band that gives 10.
                        SalesReportsRows.Insert("tbl_mst_ranges", "type_code,range1,range2,given_value", "ShowroomComm", 0, 99.999, 1)
                        SalesReportsRows.Insert("tbl_mst_ranges", "type_code,range1,range2,given_value", "ShowroomComm", 100, 1000, 3)
                        SalesReportsRows.Insert("tbl_mst_ranges", "type_code,range1,range2,given_value", "ShowroomCommOthers", 0, 1000, 10)
                        ' QSH1 sells 02 at 2×600 = 1200 and SHA at 50 on 4/30. QSH2 sells 02 at
                        ' 100. QSH1 also has a return of 300 on 4/3 and a service invoice by
                        ' QSH-C.
                        SalesReportsRows.AddInvoice("QSH-I1", "QSH1", 0, "u", #4/30/2015 7:00:00 PM#)
                        SalesReportsRows.AddLine("QSH-I1", "02", "QSH-M", 2, 600)
                        SalesReportsRows.AddLine("QSH-I1", "SHA", "QSH-A", 1, 50)
                        SalesReportsRows.AddInvoice("QSH-I2", "QSH2", 0, "u", #4/2/2015#)
                        SalesReportsRows.AddLine("QSH-I2", "02", "QSH-M", 1, 100)
                        SalesReportsRows.Insert("tbl_sal_return_hdr", "ret_no,loc_code,trn_dt", "QSH-R1", "QSH1", #4/3/2015#)
                        SalesReportsRows.Insert("tbl_sal_return_det", "ret_no,inv_line_no,cat_code,inv_qty,rev_amt", "QSH-R1", 1, "02", 1, 300)
                        SalesReportsRows.Insert("tbl_ser_invoice_hdr", "inv_no,loc_code,user_code,labour_charge,spare_charge_total,trn_dt", "QSH-S1", "QSH1", "QSH-C", 10, 5, #4/10/2015#)
                        Dim users As New clsUserMasterHandler
                        Const mine As String = "loc_code like 'QSH%'"

                        ' Achieved is 1200 of the 1000 target, or 120%, which falls in band
                        ' 100–1000. The commission is 1200 × 3% = 36. QSH2 has no target and gets
                        ' 0.
                        Dim gross As DataSet = users.showRoomCommission("01/04/2015", "30/04/2015")
                        Assert.Equal(New Object() {"QSH1", "QSH2"}, SalesReportsRows.Rows(gross, mine, "loc_code"))
                        Assert.Equal(New Decimal() {120D, 36D, 0D}, New Decimal() {CDec(gross.Tables(0).Select(mine, "loc_code")(0)("achieved")), CDec(gross.Tables(0).Select(mine, "loc_code")(0)("comm_value")), CDec(gross.Tables(0).Select(mine, "loc_code")(1)("comm_value"))})
                        ' Net of the return, sales are 900, which is 90% of target and falls in
                        ' the lower band. The commission is 900 × 1% = 9.
                        Dim net As DataRow = CType(users.ShowRoomCommissionNew2008("01/04/2015", "30/04/2015"), DataSet).Tables(0).Select("loc_code = 'QSH1'").Single()
                        Assert.Equal(New Decimal() {900D, 9D}, New Decimal() {CDec(net("sales")), CDec(net("comm_value"))})
                        ' The SHA line of 50 at 10% gives 5. The App2008 variant below takes
                        ' MM/dd/yyyy text rather than dd/MM/yyyy.
                        Assert.Equal(5D, CDec(users.ShowRoomCommissionOthers("01/04/2015", "30/04/2015").Tables(0).Select(mine).Single()("comm_value")))
                        Assert.Equal(5D, CDec(users.ShowRoomCommissionOthersApp2008("04/01/2015", "04/30/2015").Tables(0).Select(mine).Single()("comm_value")))
                        ' The row is picked by the name AddLocation gave QSH1. Its target of 1000
                        ' is the QSH1 target row.
                        Dim service As DataRow = users.ServiceCommissionOthers2008("04/01/2015", "04/30/2015").Tables(0).Select("loc_name = 'Place QSH1'").Single()
                        Assert.Equal(New Object() {"QSH-C", 1, 10D, 1000D}, New Object() {service("actor"), CInt(service("netQty")), CDec(service("commValue")), CDec(service("target"))})

                        ' These calls take no dates. Comparing the totals before and after one
                        ' sale of 100 dated Now keeps the assert independent of other rows in the
                        ' database. The expected differences of 100 and 1 treat the two variants
                        ' as agreeing on everything else.
                        Dim before As DataRow = users.ShowRoomCommissionTotal().Tables(0).Rows(0)
                        SalesReportsRows.AddInvoice("QSH-I3", "QSH1", 0, "u", Now)
                        SalesReportsRows.AddLine("QSH-I3", "02", "QSH-M", 1, 100)
                        Dim after As DataRow = users.ShowRoomCommissionTotal2008().Tables(0).Rows(0)
                        Assert.Equal(New Decimal() {100D, 1D}, New Decimal() {CDec(after("sales")) - CDec(before("sales")), CDec(after("comm_value")) - CDec(before("comm_value"))})
                    End Sub)
    End Sub

    <Fact>
    Public Sub ShowroomUsersEarnTheirUserTypePercentageThisAndLastMonth()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        SalesReportsRows.AddLocation("SU1", "S")
                        SalesReportsRows.Insert("tbl_mst_user", "user_code,user_name,user_type", "SU-U", "Showroom user", "SUT")
                        SalesReportsRows.Insert("tbl_mst_ranges", "type_code,description,range1,given_value", "ShUserTypeComm", "SUT", 3, 4)
                        SalesReportsRows.Insert("tbl_sal_invoice_hdr", "inv_no,loc_code,user_code,trn_dt,total_final_price", "SU-I1", "SU1", "SU-U", Now, 200)
                        SalesReportsRows.Insert("tbl_sal_invoice_hdr", "inv_no,loc_code,user_code,trn_dt,total_final_price", "SU-I2", "SU1", "SU-U", Now.AddMonths(-1), 50)
                        Dim users As New clsUserMasterHandler

                        ' This month: 200 × 4% = 8, both per user and per location.
                        Assert.Equal(8D, CDec(users.ShowRoomCommissionForEachUser2008().Tables(0).Select("user_code = 'SU-U'").Single()("comm_value")))
                        Assert.Equal(8D, CDec(users.ShowRoomCommissionForEachUserTotal2008().Tables(0).Select("loc_code = 'SU1'").Single()("comm_value")))
                        ' The App variants take the previous month: 50 × 4% = 2.
                        Assert.Equal(2D, CDec(users.ShowRoomCommissionForEachUserApp2008().Tables(0).Select("user_code = 'SU-U'").Single()("comm_value")))
                        Assert.Equal(2D, CDec(users.ShowRoomCommissionForEachUserTotalApp2008().Tables(0).Select("loc_code = 'SU1'").Single()("comm_value")))
                        ' The expected user_count of 3 is the range1 value of the SUT row.
                        Assert.Equal(3D, CDec(users.getShowroomUserCommPerc().Tables(0).Select("user_type = 'SUT'").Single()("user_count")))
                    End Sub)
    End Sub

End Class

''' <summary>
''' Categories and brands sold in a period, as headings for showroom reports.
''' </summary>
Public Class SalesReportsHeadingTests

    <Fact>
    Public Sub HeadingsListTheCategoriesAndBrandsSoldInThePeriod()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        SalesReportsRows.Insert("tbl_gen_category", "cat_code,cat_desc", "HDA", "Heading phones")
                        SalesReportsRows.Insert("tbl_gen_category", "cat_code,cat_desc", "HDB", "Heading covers")
                        SalesReportsRows.Insert("tbl_mst_brand", "brand_code,brand_name", "HDX", "Brand X")
                        SalesReportsRows.Insert("tbl_mst_brand", "brand_code,brand_name", "HDY", "Brand Y")
                        SalesReportsRows.AddModel("HD-X", "HDX")
                        SalesReportsRows.AddModel("HD-Y", "HDY")
                        ' Model HD-0 has brand "00", for which no brand row exists.
                        SalesReportsRows.AddModel("HD-0", "00")
                        SalesReportsRows.AddInvoice("HD-I1", "x", 0, "u", #11/3/2014 5:00:00 PM#)
                        SalesReportsRows.AddLine("HD-I1", "HDA", "HD-X", 1, 10)
                        SalesReportsRows.AddLine("HD-I1", "HDA", "HD-Y", 1, 10)
                        SalesReportsRows.AddLine("HD-I1", "HDB", "HD-0", 1, 10)
                        SalesReportsRows.AddInvoice("HD-I2", "x", 0, "u", #11/9/2014#)
                        SalesReportsRows.AddLine("HD-I2", "HDB", "HD-X", 1, 10)
                        Dim users As New clsUserMasterHandler

                        ' Up to 11/5 only HDA is listed. HDB's only sale in that span is HD-0,
                        ' brand "00", so the report is expected to leave the category out.
                        Assert.Equal(New Object() {"HDA"}, SalesReportsRows.Rows(users.ShowroomSalesCategory("01/11/2014", "05/11/2014"), "cat_code like 'HD%'", "cat_code"))
                        ' Up to 11/9, HDB's HD-X sale on 11/9 brings it in.
                        Assert.Equal(New Object() {"HDA", "HDB"}, SalesReportsRows.Rows(users.ShowroomSalesCategory("01/11/2014", "09/11/2014"), "cat_code like 'HD%'", "cat_code"))
                        Dim brands As DataSet = users.ShowroomSalesBrand("01/11/2014", "09/11/2014")
                        ' Sorted by category description descending, "Heading phones" (X, Y) comes
                        ' before "Heading covers" (X). The "00" brand gives no row.
                        Assert.Equal(New Object() {"Brand X", "Brand Y", "Brand X"}, SalesReportsRows.Rows(brands, "cat_desc like 'Heading%'", "brand_name", "cat_desc desc, brand_name"))
                        ' The third argument narrows the report to category HDB, whose only
                        ' branded sale is Brand X.
                        Assert.Equal(New Object() {"Brand X"}, SalesReportsRows.Rows(users.ShowroomSalesBrand("01/11/2014", "09/11/2014", "HDB"), "cat_desc like 'Heading%'", "brand_name"))
                    End Sub)
    End Sub

End Class

''' <summary>
''' Date ranges that start in one month and end in the next, checked across several handlers.
''' </summary>
Public Class SalesReportsDateRangeTests

    <Fact>
    Public Sub RangesThatCrossAMonthCompareDates()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        SalesReportsRows.AddLocation("XRL", "S")
                        SalesReportsRows.Insert("tbl_mst_brand", "brand_code,brand_name", "XRB", "Brand XR")
                        SalesReportsRows.AddModel("XR-M", "XRB")
                        ' The range used is 11/15 to 12/12. Day 1 (11/20) and day 2 (12/5 at 6 PM)
                        ' are inside it, and day 3 (12/13) is after it. Every table gets one row
                        ' per day, keyed XR1 to XR3.
                        Dim days As Date() = {#11/20/2026#, #12/5/2026 6:00:00 PM#, #12/13/2026#}
                        For i As Integer = 1 To 3
                            SalesReportsRows.Insert("tbl_fcc_export_trn_hdr", "trn_no,trn_dt", "XR" & i, days(i - 1))
                            SalesReportsRows.Insert("tbl_fcc_export_trn_det", "trn_no,line_no", "XR" & i, 1)
                            SalesReportsRows.Insert("tbl_fcc_export_transfer", "stk_code,trn_dt", "XR" & i, days(i - 1))
                            SalesReportsRows.Insert("tbl_gen_stock_on_hand", "loc_code,stk_code,mobile_type,upd_dt", "XRL", "XR" & i, "SL", days(i - 1))
                            SalesReportsRows.Insert("tbl_gen_category", "cat_code,cat_desc", "XR" & i, "Range " & i)
                            SalesReportsRows.AddInvoice("XR-I" & i, "XRL", 0, "u", days(i - 1))
                            SalesReportsRows.AddLine("XR-I" & i, "XR" & i, "XR-M", 1, 10)
                        Next
                        Dim inRange As Object() = {"XR1", "XR2"}
                        Dim exports As New clsExportTransactionHandler
                        ' Here the filters use DataTable's * wildcard, as in 'XR*'.
                        Assert.Equal(inRange, SalesReportsRows.Rows(exports.listDataTrnHdr(#11/15/2026#, #12/12/2026#), "trn_no like 'XR*'", "trn_no"))
                        Assert.Equal(inRange, SalesReportsRows.Rows(exports.listDataTrnDet2008(#11/15/2026#, #12/12/2026#), "trn_no like 'XR*'", "trn_no"))
                        Assert.Equal(inRange, SalesReportsRows.Rows(New clsExportTransferHandler().listData(#11/15/2026#, #12/12/2026#), "stk_code like 'XR*'", "stk_code"))
                        ' Both ListData calls read location XRL through this object and take
                        ' dd/MM/yyyy text dates.
                        Dim shop As New clsStockOnHandMaster With {.loc_code = "XRL"}
                        Assert.Equal(inRange, SalesReportsRows.Rows(New clsStockOnHandMasterHandler().ListData(shop, "15/11/2026", "12/12/2026"), "", "stk_code"))
                        Assert.Equal(inRange, SalesReportsRows.Rows(New clsWarrantyMasterHandler().ListData(shop, "15/11/2026", "12/12/2026"), "", "stk_code"))
                        ' XR-M-S is the stock code AddLine gives model XR-M.
                        Assert.Equal(New Object() {"XR-I1", "XR-I2"}, SalesReportsRows.Rows(New clsShowroomReportHandler("").GetShowroomsSalesByStock("XR-M-S", #11/15/2026#, #12/12/2026#), "", "inv_no"))
                        Dim users As New clsUserMasterHandler
                        Assert.Equal(inRange, SalesReportsRows.Rows(users.ShowroomSalesCategory("15/11/2026", "12/12/2026"), "cat_code like 'XR*'", "cat_code"))
                        ' Restricted to Brand XR, the categories sold in range are Range 1 and
                        ' Range 2.
                        Assert.Equal(New Object() {"Range 1", "Range 2"}, SalesReportsRows.Rows(users.ShowroomSalesBrand("15/11/2026", "12/12/2026"), "brand_name = 'Brand XR'", "cat_desc"))
                    End Sub)
    End Sub

End Class
