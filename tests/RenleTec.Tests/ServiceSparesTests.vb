Imports System.Data.SqlClient

''' <summary>
''' Rows the service spares, inquiry, invoice and purchase order jobs read that none of their own jobs
''' write (users, locations, stock, service orders and their estimate lines): parameterised inserts in
''' the session's database.
''' </summary>
Friend Module ServiceSparesRows

    Sub Insert(ByVal table As String, ByVal columns As String, ByVal ParamArray values() As Object)
        Dim names As New List(Of String)
        Dim parameters As New List(Of SqlParameter)
        For i As Integer = 0 To values.Length - 1
            names.Add("@p" & i)
            ' SqlParameter(name, value) infers the parameter's SQL type from the runtime type of
            ' each value, so passing 2.5D rather than 2.5, or an Integer rather than a String,
            ' changes what the server receives.
            parameters.Add(New SqlParameter("@p" & i, values(i)))
        Next
        SqlHelper.ExecuteNonQuery(Connection(), CommandType.Text, "insert into " & table & " (" & columns & ") values (" & String.Join(",", names) & ")", parameters.ToArray())
    End Sub

    Function Scalar(ByVal sql As String, ByVal ParamArray values() As Object) As Object
        Dim parameters As New List(Of SqlParameter)
        For i As Integer = 0 To values.Length - 1
            parameters.Add(New SqlParameter("@p" & i, values(i)))
        Next
        Return SqlHelper.ExecuteScalar(Connection(), CommandType.Text, sql, parameters.ToArray())
    End Function

    Function Connection() As String
        ' Takes the session's "DBConnection" entry and uses its text as an appSettings key whose
        ' value is the connection string. Every helper here therefore needs HttpContext.Current
        ' with a session holding that entry; without it, the ToString call throws.
        Return System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString())
    End Function

    Sub AddLocation(ByVal code As String, ByVal name As String, ByVal type As String)
        ' Every location is added active ("Y"). The type letter is what the inquiries below filter
        ' on: the stock inquiry counts its "W" locations and leaves its "R" workshop out of
        ' TotalQty.
        Insert("tbl_mst_location", "loc_code,loc_name,loc_type,active", code, name, type, "Y")
    End Sub

    Sub AddStock(ByVal code As String, ByVal model As String, ByVal description As String)
        ' Every part added this way gets the same category, zero lty_per and a selling price of
        ' 2.5. The stock inquiry reads that 2.5 back through CodePrice. The promotion test inserts
        ' its stock rows directly because it needs another category and a prmt_code.
        Insert("tbl_mst_stock", "stk_code,model_code,cat_code,stk_desc,upd_by,lty_per,sel_price", code, model, "02", description, "TEST", 0, 2.5)
    End Sub

    Sub AddStockOnHand(ByVal loc As String, ByVal stk As String, ByVal qty As Integer)
        ' Writes one row per location and part. The qty is the starting balance the issue and
        ' receipt tests check: for example, 3 on hand less 2 issued leaves 1.
        Insert("tbl_gen_stock_on_hand", "loc_code,stk_code,mobile_type,qty", loc, stk, "SL", qty)
    End Sub

    ''' <summary>A service order received today in workshop wksp, as the order pages leave it.</summary>
    Sub AddOrder(ByVal ord As String, ByVal status As Integer, ByVal wksp As String, ByVal slno As String, ByVal tech As String)
        ' The workshop code fills both wksp_code and loc_code, and the customer is always 1, so
        ' tests that need another customer update custm_code afterwards. The wksp_rmk "screen
        ' replaced" and swap_status "N" are what the order footer and invoice inquiry tests read
        ' back.
        Insert("tbl_ser_order", "ord_no,status,custm_code,wksp_code,loc_code,mobile_slno,model_code,trn_dt,billing_type,tech_code,swap_status,loaner_slno,wksp_rmk,atchmt",
               ord, status, 1, wksp, wksp, slno, "M1", Date.Today, "C", tech, "N", "", "screen replaced", "N")
    End Sub

    Sub AddEstimateLine(ByVal ord As String, ByVal line As Integer, ByVal part As String, ByVal qty As Integer, ByVal charge As Decimal, ByVal showInBill As String)
        ' Sets qty_received equal to qty_estimate and makes every line active and chargeable. Only
        ' show_in_bill varies, and in the invoice tests it decides whether a line reaches the
        ' invoice.
        Insert("tbl_ser_ord_estimate_det", "ord_no,line_no,sympt_code,fault_code,part_code,qty_estimate,qty_received,spares_charge,active,chargeable,show_in_bill,model_code",
               ord, line, "S01", "F01", part, qty, qty, charge, "Y", "Y", showInBill, "M1")
    End Sub

    ''' <summary>A repaired order, status 14, of a customer, with two estimate lines in the bill and one out of it.</summary>
    Sub AddRepairedOrder(ByVal ord As String, ByVal wksp As String, ByVal slno As String, ByVal part As String)
        ' Adds the order with no technician. The invoice test's CheckForUpdate with "'13','14'"
        ' expects to find this order.
        AddOrder(ord, 14, wksp, slno, "")
        ' The warranty row is keyed by the handset serial and is not void; the invoice test later
        ' expects its last_ser_inv_no to be filled.
        Insert("tbl_gen_warranty", "mobile_slno,void_wty,stk_code", slno, "N", part)
        ' The header totals match the billed lines: 3 × 2.5 + 1 × 2 = 9.5 for spares, plus labour
        ' 3 and workshop 1, gives the 13.5 that InvoiceOf and the printed header carry. The
        ' tech_rmk "board replaced" is what LoadPrintHeader is expected to return.
        Insert("tbl_ser_ord_estimate_hdr", "ord_no,labour_charge,wksp_charge,total_spares_charge,tech_rmk", ord, 3, 1, 9.5, "board replaced")
        AddEstimateLine(ord, 1, part, 3, 2.5D, "Y")
        AddEstimateLine(ord, 2, part, 1, 2D, "Y")
        ' Because this line is kept out of the bill, its charge of 7 must not appear: the tests
        ' expect only the prices 2 and 7.5 and the quantities 1 and 3.
        AddEstimateLine(ord, 3, part, 1, 7D, "N")
    End Sub

    ''' <summary>The invoice header a page fills for the order from what the invoice jobs read.</summary>
    Function InvoiceOf(ByVal ord As String, ByVal slno As String, ByVal loc As String) As clsSerInvoiceHdr
        ' Builds the header in memory only; nothing is written until a handler's insert method
        ' receives it. Each call returns a new object, so a caller may change fields, as the
        ' invoice inquiry test does with the payment and source codes.
        Dim invoice As New clsSerInvoiceHdr
        invoice.trn_dt = Date.Today : invoice.ord_no = ord : invoice.custm_code = 1 : invoice.custm_name = "Invoice customer"
        invoice.mobile_slno = slno : invoice.model_code = "M1" : invoice.labour_charge = 3 : invoice.wksp_charge = 1
        ' The grand total is labour 3 + workshop 1 + spares 9.5 = 13.5, all paid as cash, which
        ' matches the estimate header AddRepairedOrder writes.
        invoice.spare_charge_total = 9.5 : invoice.grand_total = 13.5 : invoice.cash = 13.5 : invoice.pmt_mode = "CASH"
        ' "SSV_USER" is the cashier that the invoice test inserts into tbl_mst_user.
        invoice.loaner_phone_returned = "N" : invoice.loc_code = loc : invoice.user_code = "SSV_USER"
        Return invoice
    End Function

End Module

''' <summary>
''' Takes one order's spare requisition from request to issue, then checks the stock, status and
''' history rows the issue leaves.
''' </summary>
Public Class ServiceSparesRequisitionTests

    <Fact>
    Public Sub TechnicianAsksStoreIssuesAndHistoryShowsTheIssue()
        ' Each test first makes sure the database exists and then does all its work inside the
        ' delegate passed to Harness.Run, where the session-based Connection() lookup is used.
        ' Each test class uses its own code prefix, so its rows and filters such as "like 'SSG*'"
        ' stay apart from other tests' rows.
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ServiceSparesRows.Insert("tbl_mst_user", "user_code,user_name", "SSR_TECH", "Technician")
                        ServiceSparesRows.Insert("tbl_mst_user", "user_code,user_name", "SSR_STORE", "Storekeeper")
                        ServiceSparesRows.AddLocation("SSRW", "Spares workshop", "W")
                        ServiceSparesRows.AddStock("SSR-LCD", "M1", "LCD")
                        ServiceSparesRows.AddStock("SSR-KEY", "M1", "Keypad")
                        ' Only the LCD has stock at the workshop; the keypad is asked for but is
                        ' never issued in this test.
                        ServiceSparesRows.AddStockOnHand("SSRW", "SSR-LCD", 3)
                        ServiceSparesRows.AddOrder("SSR1", 4, "SSRW", "SSR-SL1", "SSR_TECH")
                        ' Two estimate lines give the order something to requisition: 2 LCDs and 1
                        ' keypad.
                        ServiceSparesRows.AddEstimateLine("SSR1", 1, "SSR-LCD", 2, 4, "Y")
                        ServiceSparesRows.AddEstimateLine("SSR1", 2, "SSR-KEY", 1, 1, "Y")
                        Dim handler As New clsSerSparesReqIsuHandler
                        Dim line As New clsSerSparesReqIsu
                        line.ord_no = "SSR1" : line.req_by = "SSR_TECH" : line.loc_code = "SSRW"
                        line.line_no = "1" : line.stk_code = "SSR-LCD" : line.req_qty = "2" : line.tech_rmk = "cracked"
                        ' InsertData for the first line returns a new requisition number. The
                        ' second line goes through RecInsertData and is expected to join that same
                        ' requisition rather than start another.
                        Dim reqNo As String = handler.InsertData(line)
                        line.line_no = "2" : line.stk_code = "SSR-KEY" : line.req_qty = "1" : line.tech_rmk = ""
                        Assert.Equal(reqNo, handler.RecInsertData(line))
                        ' The listData rows carry stk_desc from the stock master and user_name
                        ' from the requesting user. Sorting by line_no puts the LCD line first.
                        Dim asked As DataRow() = handler.listData("SSR1").Tables(0).Select("", "line_no")
                        Assert.Equal(New Object() {"LCD", "Keypad"}, asked.Select(Function(r) r("stk_desc")).ToArray())
                        Assert.Equal("Technician", asked(0)("user_name"))
                        ' listData23 is expected to return one row per requested line, each with
                        ' the workshop's loc_name.
                        Assert.Equal("Spares workshop", handler.listData23("SSR1").Tables(0).Rows(0)("loc_name"))
                        Assert.Equal(2, handler.listData23("SSR1").Tables(0).Rows.Count)

                        ' An empty string means the stock suffices: 3 on hand at SSRW against 2
                        ' asked for.
                        Assert.Equal("", handler.ValidateStock("SSR-LCD", "2", "SSRW"))
                        line.line_no = "1" : line.req_no = reqNo : line.stk_code = "SSR-LCD" : line.issued_qty = "2" : line.issued_by = "SSR_STORE" : line.str_rmk = "given"
                        Assert.True(handler.UpdateData(line, 4, 9, "Stores"))
                        line.tech_rmk = "fitted"
                        ' Changes the technician remark of the issued line, which LoadData and the
                        ' history are then expected to show as "fitted".
                        Assert.True(handler.UpdateRemarks(line))
                        Dim loaded As New clsSerSparesReqIsu
                        loaded.line_no = "1" : loaded.req_no = reqNo : loaded.ord_no = "SSR1"
                        ' LoadData fills the object from the row matched by line, requisition and
                        ' order number and returns True when it finds one. issued_qty comes back
                        ' as the text "2".
                        Assert.True(handler.LoadData(loaded))
                        Assert.Equal("2", loaded.issued_qty)
                        Assert.Equal("fitted", loaded.tech_rmk)
                        Assert.Equal(1, ServiceSparesRows.Scalar("select qty from tbl_gen_stock_on_hand where loc_code='SSRW' and stk_code='SSR-LCD'"))
                        Assert.Equal(9, ServiceSparesRows.Scalar("select status from tbl_ser_order where ord_no='SSR1'"))
                        Assert.Equal("Stores", ServiceSparesRows.Scalar("select department from tbl_ser_order_status where ord_no='SSR1'"))
                        ' The history row carries the issuing user's name as issued_name, so the
                        ' storekeeper inserted above appears there.
                        Dim history As DataRow = handler.listRequisitionHistory("SSR1").Tables(0).Rows(0)
                        Assert.Equal("Storekeeper", history("issued_name"))
                        Assert.Equal("fitted", history("tech_rmk"))

                        ' Once a line is issued, the next lines asked for make a new requisition
                        line.line_no = "2" : line.stk_code = "SSR-KEY"
                        Assert.NotEqual(reqNo, handler.InsertData(line))
                        ' listData2 counts every requisition line of the order: the two lines of
                        ' the first requisition plus the keypad line of the new one make 3.
                        ' DeleteData then removes them all by order number.
                        Assert.Equal(3, handler.listData2("SSR1").Tables(0).Rows.Count)
                        handler.DeleteData("SSR1")
                        Assert.Equal(0, handler.listData2("SSR1").Tables(0).Rows.Count)
                    End Sub)
    End Sub

    ''' <summary>
    ''' Covers the refusals: asking for more than is on hand, and issuing against a requisition that
    ''' does not exist.
    ''' </summary>
    <Fact>
    Public Sub RefusesAnIssueBeyondTheStockAndAnUnknownLine()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ServiceSparesRows.AddLocation("SSXW", "Short workshop", "W")
                        ServiceSparesRows.AddStock("SSX-LCD", "M1", "LCD")
                        ServiceSparesRows.AddStockOnHand("SSXW", "SSX-LCD", 1)
                        Dim handler As New clsSerSparesReqIsuHandler
                        ' When stock is short, ValidateStock returns a readable message instead of
                        ' "": here 1 is on hand at SSXW against 2 asked for.
                        Assert.Equal("Only 1 of SSX-LCD in stock at SSXW", handler.ValidateStock("SSX-LCD", "2", "SSXW"))
                        Dim line As New clsSerSparesReqIsu
                        line.line_no = "1" : line.req_no = "999999" : line.ord_no = "SSX1" : line.stk_code = "SSX-LCD"
                        line.issued_qty = "1" : line.issued_by = "SSX_STORE" : line.str_rmk = "" : line.loc_code = "SSXW"
                        ' Requisition 999999 was never created, so UpdateData2 is expected to
                        ' return False and to leave the on-hand qty at 1.
                        Assert.False(handler.UpdateData2(line, 4, 9, "Stores"))
                        Assert.Equal(1, ServiceSparesRows.Scalar("select qty from tbl_gen_stock_on_hand where loc_code='SSXW'"))
                    End Sub)
    End Sub

End Class

''' <summary>
''' Follows spare requests between locations through accept, reject, transfer and delivery, and
''' checks the order statuses they leave.
''' </summary>
Public Class ServiceSparesGeneralRequestTests

    <Fact>
    Public Sub RequestIsAcceptedTransferedAndDeliveredAndAnotherRejected()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ServiceSparesRows.Insert("tbl_mst_user", "user_code,user_name", "SSG_TECH", "Asking technician")
                        ' Adds four locations: the asking workshop (type R), the warehouse (W),
                        ' and a general spares store and another showroom, both type S. Only the
                        ' general spares store is listed in tbl_mst_ranges.
                        ServiceSparesRows.AddLocation("SSGR", "Asking workshop", "R")
                        ServiceSparesRows.AddLocation("SSGW", "Spares warehouse", "W")
                        ServiceSparesRows.AddLocation("SSGS", "General spares", "S")
                        ServiceSparesRows.AddLocation("SSGO", "Other showroom", "S")
                        ServiceSparesRows.Insert("tbl_mst_ranges", "description,type_code", "SSGS", "general spare")
                        ServiceSparesRows.AddStock("SSG-BAT", "M1", "Battery")
                        ServiceSparesRows.AddStockOnHand("SSGW", "SSG-BAT", 5)
                        ServiceSparesRows.AddStockOnHand("SSGS", "SSG-BAT", 2)
                        ServiceSparesRows.AddStockOnHand("SSGO", "SSG-BAT", 7)
                        ServiceSparesRows.AddOrder("SSG1", 4, "SSGR", "SSG-SL1", "SSG_TECH")
                        ServiceSparesRows.AddOrder("SSG2", 4, "SSGR", "SSG-SL2", "SSG_TECH")
                        Dim handler As New clsSerSparesReqIsuHandler
                        ' listSpareLocation is expected to offer the warehouse and the store
                        ' listed in ranges, but not the other showroom, even though it holds the
                        ' most stock (7). Ordering by loc_code fixes the order of comparison.
                        Dim places = handler.listSpareLocation("SSG-BAT").Tables(0).Select("", "loc_code")
                        Assert.Equal(New Object() {"SSGS", "SSGW"}, places.Select(Function(r) r("loc_code")).ToArray())

                        ' Raises one request per order against SSGW. The test later expects SSG2's
                        ' upd_dt to equal the second date passed here.
                        handler.InsertSerGeneralSpareRequest("SSG_TECH", "SSGR", "SSGW", "SSG-BAT", "2", "SSG1", "Open", #3/7/2014#, #3/8/2014#)
                        handler.InsertSerGeneralSpareRequest("SSG_TECH", "SSGR", "SSGW", "SSG-BAT", "1", "SSG2", "Open", #3/7/2014#, #3/8/2014#)
                        ' Moves the order to status 9 while its request is open; delivery is later
                        ' expected to bring it back to 4.
                        handler.SetOrderStatus("SSG1", "9")
                        ' The supplying location's list shows both open requests. Its "To
                        ' Location" column carries the asking workshop's name, and asked_qty comes
                        ' back as the number 2.
                        Dim open = handler.listSpareRequestsForLocation("SSGW").Tables(0).Select("", "asked_ord_no")
                        Assert.Equal(New Object() {"SSG1", "SSG2"}, open.Select(Function(r) r("asked_ord_no")).ToArray())
                        Assert.Equal("Asking workshop", open(0)("To Location"))
                        Assert.Equal(2, open(0)("asked_qty"))
                        ' The issue_code of each listed row is the handle that every later accept,
                        ' reject, transfer and deliver call takes.
                        handler.AcceptSerGeneralSpareRequest(CStr(open(0)("issue_code")))
                        handler.RejectSerGeneralSpareRequest(CStr(open(1)("issue_code")))
                        ' listSpareRequestsFromGeneral is not given a location, so the test
                        ' narrows it by the SSG prefix before reading the statuses.
                        Dim general = handler.listSpareRequestsFromGeneral().Tables(0).Select("asked_ord_no like 'SSG*'", "asked_ord_no")
                        Assert.Equal(New Object() {"Accepted", "Rejected"}, general.Select(Function(r) r("asked_status")).ToArray())

                        ' Accepting the transfer with a transfer reference is expected to make the
                        ' request appear in the asking location's incoming list.
                        handler.AcceptSerGeneralSpareTransfer(CStr(open(0)("issue_code")), "TR-1")
                        Dim coming = handler.listSpareRequestsToLocation("SSGR").Tables(0)
                        Assert.Equal("SSG1", coming.Rows(0)("asked_ord_no"))
                        ' Delivery is expected to mark the request "Delivered" and move order SSG1
                        ' from 9 back to 4.
                        handler.DeliverSerGeneralSpareTransfer(CStr(open(0)("issue_code")), "SSG1")
                        Assert.Equal("Delivered", handler.listSpareRequest("SSG1").Tables(0).Rows(0)("asked_status"))
                        Assert.Equal(4, ServiceSparesRows.Scalar("select status from tbl_ser_order where ord_no='SSG1'"))
                        Assert.Equal(#3/8/2014#, ServiceSparesRows.Scalar("select upd_dt from tbl_ser_order where ord_no='SSG2'"))
                        ' listSpareRequests is still expected to return both SSG requests, the
                        ' delivered one and the rejected one.
                        Assert.Equal(2, handler.listSpareRequests().Tables(0).Select("asked_ord_no like 'SSG*'").Length)

                        handler.SetOrderStatus("SSG2", "9")
                        ' The QSV delivery is expected to work on the rejected request as well,
                        ' marking it Delivered and moving its order from 9 back to 4.
                        handler.DeliverSerGeneralSpareTransferQSV(CStr(open(1)("issue_code")), "SSG2")
                        Assert.Equal("Delivered", handler.listSpareRequest("SSG2").Tables(0).Rows(0)("asked_status"))
                        Assert.Equal(4, ServiceSparesRows.Scalar("select status from tbl_ser_order where ord_no='SSG2'"))
                    End Sub)
    End Sub

End Class

''' <summary>
''' Checks stock by location type, by parent part and by model, together with the single-part
''' totals, description and price.
''' </summary>
Public Class ServiceSparesStockInquiryTests

    <Fact>
    Public Sub ListsAPartsStockByLocationAndAModelsPartsSummed()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ServiceSparesRows.AddLocation("SSQW1", "Warehouse one", "W")
                        ServiceSparesRows.AddLocation("SSQW2", "Warehouse two", "W")
                        ServiceSparesRows.AddLocation("SSQR", "Workshop", "R")
                        ServiceSparesRows.AddStock("SSQ-LCD", "SSQM", "LCD")
                        ServiceSparesRows.AddStock("SSQ-LCD2", "SSQM", "LCD second source")
                        ServiceSparesRows.Insert("tbl_mst_stk_parent", "child,parent", "SSQ-LCD", "SSQ-P")
                        ServiceSparesRows.Insert("tbl_mst_stk_parent", "child,parent", "SSQ-LCD2", "SSQ-P")
                        ServiceSparesRows.AddStockOnHand("SSQW1", "SSQ-LCD", 4)
                        ServiceSparesRows.AddStockOnHand("SSQW2", "SSQ-LCD", 6)
                        ServiceSparesRows.AddStockOnHand("SSQR", "SSQ-LCD", 1)
                        ServiceSparesRows.AddStockOnHand("SSQW2", "SSQ-LCD2", 3)
                        Dim handler As New clsSerRepSparesInquiryHandler
                        ' "L000" is expected to cover every type-W location: SSQW1 and SSQW2 give
                        ' 4 and 6, while the type-R workshop holding 1 is left out.
                        Dim all = handler.listData("SSQ-LCD", "L000", "W").Tables(0).Select("", "LocCode")
                        Assert.Equal(New Object() {4, 6}, all.Select(Function(r) r("Qty")).ToArray())
                        ' Given a single location code, listData2008 is expected to return that
                        ' location's name, even for the type-R workshop.
                        Assert.Equal("Workshop", handler.listData2008("SSQ-LCD", "SSQR", "W").Tables(0).Rows(0)("LocName"))
                        ' TotalQty over "L000" sums the W locations: 4 + 6 = 10. For the workshop
                        ' alone the test expects 0, although it holds 1.
                        Assert.Equal(10, handler.TotalQty("SSQ-LCD", "L000"))
                        Assert.Equal(0, handler.TotalQty("SSQ-LCD", "SSQR"))
                        Assert.Equal("LCD", handler.CodeDesc("SSQ-LCD"))
                        ' CodePrice is expected to return the sel_price of 2.5 that AddStock
                        ' wrote.
                        Assert.Equal(2.5D, CDec(handler.CodePrice("SSQ-LCD")))

                        ' By part: the part and every part of its parent, per location holding some
                        Dim byPart = handler.listData2008New("SSQ-LCD", "SSQW2", "W", "Y").Tables(0).Select("", "stk_code")
                        ' Both parts share parent SSQ-P, so asking for SSQ-LCD with "Y" also
                        ' yields SSQ-LCD2, and each has stock at SSQW2 (6 and 3).
                        Assert.Equal(New Object() {"SSQ-LCD", "SSQ-LCD2"}, byPart.Select(Function(r) r("stk_code")).ToArray())
                        ' By model: each part of the model, summed over the locations
                        Dim byModel = handler.listData2008New("SSQM", "All", "W", "N").Tables(0).Select("", "stk_code")
                        ' The by-model sums include the type-R workshop: SSQ-LCD gives 4 + 6 + 1 =
                        ' 11, and SSQ-LCD2 gives 3.
                        Assert.Equal(New Integer() {11, 3}, byModel.Select(Function(r) CInt(r("Qty"))).ToArray())
                        ' The full listing, with no part or model, is filtered here to SSQ-LCD2
                        ' and is expected to show its single balance of 3.
                        Assert.Equal(3, CInt(handler.listData2008FullNew("W", "N").Tables(0).Select("stk_code = 'SSQ-LCD2'")(0)("Qty")))
                    End Sub)
    End Sub

End Class

''' <summary>
''' Lists orders by period and flag, and lists the orders whose handset warranty is void.
''' </summary>
Public Class ServiceSparesInquiryLoadTests

    <Fact>
    Public Sub ListsOrdersOfAPeriodAndVoidWarrantyOrders()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ServiceSparesRows.AddLocation("SSIW", "Inquiry workshop", "W")
                        ServiceSparesRows.AddOrder("SSI1", 4, "SSIW", "SSI-SL1", "")
                        ServiceSparesRows.AddOrder("SSI2", 15, "SSIW", "SSI-SL2", "")
                        ServiceSparesRows.Insert("tbl_gen_warranty", "mobile_slno,void_wty", "SSI-SL1", "N")
                        ServiceSparesRows.Insert("tbl_gen_warranty", "mobile_slno,void_wty", "SSI-SL2", "Y")
                        Dim handler As New clsSerInquiryLoadHandler
                        ' The first argument is condition text on the handler's ord alias that
                        ' limits the list to this workshop. The period from yesterday to today
                        ' covers both orders, since AddOrder dates them today.
                        Dim orders = handler.ListData(" and ord.wksp_code = 'SSIW'", Date.Today.AddDays(-1), Date.Today, "").Tables(0)
                        Assert.Equal(New Object() {"SSI1", "SSI2"}, orders.Select().Select(Function(r) r("ord_no")).ToArray())
                        Assert.Equal("Inquiry workshop", orders.Rows(0)("loc_name"))
                        ' With the flag "O", the first row is expected to be SSI1, the status-4
                        ' order, rather than the status-15 one.
                        Assert.Equal("SSI1", handler.ListData(" and ord.wksp_code = 'SSIW'", Date.Today, Date.Today, "O").Tables(0).Rows(0)("ord_no"))
                        ' A period that ends yesterday excludes both of today's orders, so no rows
                        ' are expected.
                        Assert.Equal(0, handler.ListData(" and ord.wksp_code = 'SSIW'", Date.Today.AddDays(-3), Date.Today.AddDays(-1), "").Tables(0).Rows.Count)

                        ' Only SSI-SL2's warranty is void, so among the SSI orders just SSI2 is
                        ' expected.
                        Dim voided = handler.ListDataVoidWarranty("", Date.Today, "", "").Tables(0).Select("ord_no like 'SSI*'")
                        Assert.Equal(1, voided.Length)
                        Assert.Equal("SSI-SL2", voided(0)("mobile_slno"))
                        ' With "O" and SSI2 as arguments, no rows are expected.
                        Assert.Equal(0, handler.ListDataVoidWarranty("", Date.Today, "O", "SSI2").Tables(0).Rows.Count)
                    End Sub)
    End Sub

End Class

''' <summary>
''' Reads one order's header, footer and body through three separate readers.
''' </summary>
Public Class ServiceSparesOrderInquiryTests

    <Fact>
    Public Sub ShowsHeaderFooterAndActiveLinesOfAnOrder()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ServiceSparesRows.AddLocation("SSOW", "Order workshop", "W")
                        ServiceSparesRows.AddStock("SSO-LCD", "M1", "LCD")
                        ServiceSparesRows.Insert("tbl_mst_customer", "custm_code,custm_name", 9101, "Order customer")
                        ServiceSparesRows.AddOrder("SSO1", 4, "SSOW", "SSO-SL1", "")
                        ' AddOrder always writes customer 1, so the order is pointed at the
                        ' customer inserted above.
                        SqlHelper.ExecuteNonQuery(ServiceSparesRows.Connection(), CommandType.Text, "update tbl_ser_order set custm_code = 9101 where ord_no = 'SSO1'")
                        ' last_ser_inv_no is stored as text, and the header is expected to return
                        ' it unchanged as "77".
                        ServiceSparesRows.Insert("tbl_gen_warranty", "mobile_slno,void_wty,last_ser_inv_no", "SSO-SL1", "N", "77")
                        ServiceSparesRows.Insert("tbl_ser_ord_estimate_hdr", "ord_no,labour_charge,tech_rmk", "SSO1", 3.5, "done")
                        ServiceSparesRows.Insert("tbl_mst_group", "gp_code_def,gp_code,gp_desc", "symp", "SSOS", "No display")
                        ServiceSparesRows.Insert("tbl_mst_group", "gp_code_def,gp_code,gp_desc", "faul", "SSOF", "Broken LCD")
                        ServiceSparesRows.Insert("tbl_ser_ord_estimate_det", "ord_no,line_no,sympt_code,fault_code,part_code,qty_estimate,active", "SSO1", 1, "SSOS", "SSOF", "SSO-LCD", 1, "Y")
                        ServiceSparesRows.Insert("tbl_ser_ord_estimate_det", "ord_no,line_no,sympt_code,fault_code,part_code,qty_estimate,active", "SSO1", 2, "SSOS", "SSOF", "SSO-LCD", 1, "N")
                        Dim handler As New clsSerOrderInquiryHandler
                        Using header As SqlDataReader = handler.ListDataHeader("SSO1")
                            Assert.True(header.Read())
                            Assert.Equal("Order customer", header("custm_name"))
                            Assert.Equal("Order workshop", header("loc_name"))
                            ' The header returns trn_dt already formatted as dd/MM/yyyy text, so
                            ' it is compared with today's date in that format.
                            Assert.Equal(Date.Today.ToString("dd/MM/yyyy"), header("trn_dt"))
                            Assert.Equal("77", header("last_ser_inv_no"))
                        End Using
                        Using footer As SqlDataReader = handler.ListDataFooter("SSO1")
                            Assert.True(footer.Read())
                            Assert.Equal(3.5D, CDec(footer("labour_charge")))
                            ' The footer combines labour_charge from the estimate header with
                            ' wksp_rmk from the order row AddOrder wrote.
                            Assert.Equal("screen replaced", footer("wksp_rmk"))
                        End Using
                        Using body As SqlDataReader = handler.ListDataBody("SSO1")
                            Assert.True(body.Read())
                            ' The symptom and fault descriptions come from the "symp" and "faul"
                            ' rows of tbl_mst_group that match the line's codes.
                            Assert.Equal("No display", body("sympt_desc"))
                            Assert.Equal("Broken LCD", body("fault_Desc"))
                            Assert.Equal("LCD", body("part_desc"))
                            Assert.False(body.Read())
                        End Using
                    End Sub)
    End Sub

End Class

''' <summary>
''' Lists a handset's orders, checks whether serials exist, and sums the minutes spent in each
''' status.
''' </summary>
Public Class ServiceSparesOrderHistoryTests

    <Fact>
    Public Sub ListsAHandsetsOrdersAndTheMinutesPerStatus()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ServiceSparesRows.Insert("tbl_mst_user", "user_code,user_name", "SSH_TECH", "History technician")
                        ServiceSparesRows.AddLocation("SSHW", "History workshop", "W")
                        ServiceSparesRows.AddOrder("SSH1", 4, "SSHW", "SSH-SL1", "SSH_TECH")
                        ServiceSparesRows.Insert("tbl_gen_warranty", "mobile_slno,void_wty", "SSH-SL1", "N")
                        Dim started As Date = Date.Today.AddHours(10)
                        ' Two status rows sit back to back: status 1 lasts from minute 0 to 30,
                        ' and status 4 from minute 30 to 75.
                        ServiceSparesRows.Insert("tbl_ser_order_status", "ord_no,event_seq_no,status,created_dt,logout_dt,user_code", "SSH1", 1, 1, started, started.AddMinutes(30), "SSH_TECH")
                        ServiceSparesRows.Insert("tbl_ser_order_status", "ord_no,event_seq_no,status,created_dt,logout_dt,user_code", "SSH1", 2, 4, started.AddMinutes(30), started.AddMinutes(75), "SSH_TECH")
                        Dim handler As New clsSerOrderHistoryHandler
                        Dim orders = handler.ListData("SSH-SL1").Tables(0)
                        Assert.Equal("SSH1", orders.Rows(0)("ord_no"))
                        Assert.Equal("History workshop", orders.Rows(0)("loc_name"))
                        Assert.Equal("History technician", orders.Rows(0)("tech_name"))
                        ' SerialNoCheck is expected to count one order for this serial.
                        Assert.Equal(1, handler.SerialNoCheck("SSH-SL1"))
                        Assert.Equal(0, handler.SerialNoCheck2008("SSH-NONE"))
                        Assert.Equal(0, handler.RecordCheck("SSH-NONE"))
                        Assert.Equal(1, handler.RecordCheck("SSH-SL1"))

                        ' Moves the order's trn_dt to a fixed day so that the text dates passed
                        ' below match it. Scalar only runs the update here, and its result is
                        ' ignored.
                        ServiceSparesRows.Scalar("update tbl_ser_order set trn_dt = @p0 where ord_no = 'SSH1'", #3/15/2026 10:00:00 AM#)
                        Dim today As String = "15/03/2026"
                        ' Locations are passed as a quoted list and dates as dd/MM/yyyy text.
                        ' Sorted by status, the rows are expected to be status 1 "Showroom",
                        ' status 4 "Technician" and a status-100 "Total" row.
                        Dim times = handler.serServiceHistory("'SSHW'", today, today).Tables(0).Select("", "status")
                        Assert.Equal(New Object() {"Showroom", "Technician", "Total"}, times.Select(Function(r) r("status_name")).ToArray())
                        ' The minutes follow from the logout and login times above: 30 − 0 = 30,
                        ' 75 − 30 = 45, and their sum of 75 in the total row.
                        Assert.Equal(New Integer() {30, 45, 75}, times.Select(Function(r) CInt(r("minutes"))).ToArray())
                        Assert.Equal(100, CInt(times(2)("status")))
                        Dim list = handler.serServiceHistoryList2008("'SSHW'", today, today).Tables(0)
                        ' Rows.Find needs a primary key on the returned table; the test expects
                        ' the key value "SSH1" to find the order's row with status 4.
                        Assert.Equal(4, list.Rows.Find("SSH1")("status"))
                        ' The two days before the order's day hold no order, so the list is
                        ' expected to be empty.
                        Assert.Equal(0, handler.serServiceHistoryList("'SSHW'", "13/03/2026", "14/03/2026").Tables(0).Rows.Count)
                    End Sub)
    End Sub

End Class

''' <summary>
''' Lists an order's status rows with department and user names, and checks whether an order number
''' exists.
''' </summary>
Public Class ServiceSparesStatusHistoryTests

    <Fact>
    Public Sub ListsTheStatusRowsOfAnOrderAndChecksTheOrderNumber()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ServiceSparesRows.Insert("tbl_mst_user", "user_code,user_name", "SST_USER", "Status user")
                        ServiceSparesRows.AddLocation("SSTW", "Status workshop", "W")
                        ServiceSparesRows.AddOrder("SST1", 4, "SSTW", "SST-SL1", "")
                        ServiceSparesRows.Insert("tbl_ser_order_status", "ord_no,event_seq_no,status,created_dt,user_code,department", "SST1", 1, 1, #3/7/2014 9:00:00 AM#, "SST_USER", "Showroom")
                        ' This row has no department, and its user code is missing from
                        ' tbl_mst_user.
                        ServiceSparesRows.Insert("tbl_ser_order_status", "ord_no,event_seq_no,status,created_dt,user_code", "SST1", 2, 4, #3/7/2014 10:00:00 AM#, "SST_NOBODY")
                        Dim handler As New clsSerStatusHistoryInquiryHandler
                        Dim rows = handler.listData("SST1").Tables(0).Select("", "login_dt")
                        ' Both columns are expected to show "" for the missing department and the
                        ' unknown user, and the "user_code" column carries the user's name rather
                        ' than the code.
                        Assert.Equal(New Object() {"Showroom", ""}, rows.Select(Function(r) r("dept")).ToArray())
                        Assert.Equal(New Object() {"Status user", ""}, rows.Select(Function(r) r("user_code")).ToArray())
                        ' CheckForSOrdNo is expected to give 1 for an existing order and 0 for an
                        ' unknown one.
                        Assert.Equal(1, handler.CheckForSOrdNo("SST1"))
                        Assert.Equal(0, handler.CheckForSOrdNo("SST-NONE"))
                    End Sub)
    End Sub

End Class

''' <summary>
''' Searches the symptom and fault groups by code and description.
''' </summary>
Public Class ServiceSparesSymptomFaultTests

    <Fact>
    Public Sub FindsSymptomAndFaultCodesByCodeAndDescription()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ServiceSparesRows.Insert("tbl_mst_group", "gp_code_def,gp_code,gp_desc", "symp", "SSF01", "No power")
                        ServiceSparesRows.Insert("tbl_mst_group", "gp_code_def,gp_code,gp_desc", "symp", "SSF02", "No display")
                        ' Uses the same code as the first symptom but in the fault group, so the
                        ' group argument has to keep the two apart.
                        ServiceSparesRows.Insert("tbl_mst_group", "gp_code_def,gp_code,gp_desc", "faul", "SSF01", "Dead board")
                        Dim handler As New clsSerSympFaultSearchHandler
                        ' The code "SSF" and the description "display" narrow the search, so only
                        ' SSF02 "No display" is expected.
                        Dim symptoms = handler.ListData("symp", "SSF", "display").Tables(0)
                        Assert.Equal(1, symptoms.Rows.Count)
                        Assert.Equal("SSF02", symptoms.Rows(0)("gp_code"))
                        ' An empty description does not narrow the search, which leaves both
                        ' symptom codes in code order.
                        Assert.Equal(New Object() {"SSF01", "SSF02"}, handler.ListData("symp", "SSF", "").Tables(0).Select().Select(Function(r) r("gp_code")).ToArray())
                        Assert.Equal("Dead board", handler.ListData("faul", "SSF", "").Tables(0).Rows(0)("gp_desc"))
                    End Sub)
    End Sub

End Class

''' <summary>
''' Finds circuit references by part, and by model together with a reference.
''' </summary>
Public Class ServiceSparesCctRefTests

    <Fact>
    Public Sub FindsTheCircuitReferencesOfAPartAndOfAModel()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ServiceSparesRows.Insert("tbl_mst_model", "model_code,model_desc", "SSCM", "Circuit model")
                        ServiceSparesRows.AddStock("SSC-IC", "SSCM", "Power IC")
                        ServiceSparesRows.AddStock("SSC-CAP", "SSCM", "Capacitor")
                        ' Adds two circuit references for the IC and one for the capacitor, all
                        ' under model SSCM.
                        ServiceSparesRows.Insert("tbl_ser_cct_ref", "model_code,stk_code,cct_ref,repair_module,ser_level,ser_code", "SSCM", "SSC-IC", "N2200", "power", "2", "S1")
                        ServiceSparesRows.Insert("tbl_ser_cct_ref", "model_code,stk_code,cct_ref,repair_module,ser_level,ser_code", "SSCM", "SSC-IC", "N2201", "power", "2", "S1")
                        ServiceSparesRows.Insert("tbl_ser_cct_ref", "model_code,stk_code,cct_ref,repair_module,ser_level,ser_code", "SSCM", "SSC-CAP", "C100", "audio", "1", "S2")
                        Dim handler As New clsSerCctRefSearchHandler
                        Dim refs As New List(Of String)
                        ' ListData by stock code is expected to yield the IC's two references,
                        ' each row with the part description, in the order N2200 then N2201.
                        Using reader As SqlDataReader = handler.ListData("SSC-IC")
                            While reader.Read()
                                refs.Add(CStr(reader("cct_ref")))
                                Assert.Equal("Power IC", reader("part_desc"))
                            End While
                        End Using
                        Assert.Equal(New String() {"N2200", "N2201"}, refs.ToArray())
                        ' With an empty stock code, the model and the reference are expected to
                        ' select the capacitor's single row, with both the part and model
                        ' descriptions.
                        Using reader As SqlDataReader = handler.ListData_v2("", "SSCM", "C100")
                            Assert.True(reader.Read())
                            Assert.Equal("Capacitor", reader("part_desc"))
                            Assert.Equal("Circuit model", reader("model_desc"))
                            Assert.False(reader.Read())
                        End Using
                    End Sub)
    End Sub

End Class

''' <summary>
''' Lists a model's items whose promotion falls within a period, filtered by part and active flag.
''' </summary>
Public Class ServiceSparesPromotionInquiryTests

    <Fact>
    Public Sub ListsTheItemsOfTheModelOnPromotionInThePeriod()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ServiceSparesRows.Insert("tbl_mst_promotion", "prmt_desc,valid_from_dt,valid_to_dt,upd_by,active,created_by", "SSP March offer", #3/1/2014#, #3/31/2014#, "T", "Y", "T")
                        ServiceSparesRows.Insert("tbl_mst_promotion", "prmt_desc,valid_from_dt,valid_to_dt,upd_by,active,created_by", "SSP May offer", #5/1/2014#, #5/31/2014#, "T", "Y", "T")
                        ' The inserts supply no prmt_code, so each code is read back by
                        ' description before the stock rows refer to it.
                        Dim march As Integer = CInt(ServiceSparesRows.Scalar("select prmt_code from tbl_mst_promotion where prmt_desc = @p0", "SSP March offer"))
                        Dim may As Integer = CInt(ServiceSparesRows.Scalar("select prmt_code from tbl_mst_promotion where prmt_desc = @p0", "SSP May offer"))
                        ServiceSparesRows.Insert("tbl_mst_stock", "stk_code,model_code,cat_code,stk_desc,upd_by,lty_per,prmt_code", "SSP-1", "SSPM", "01", "Phone black", "T", 0, march)
                        ServiceSparesRows.Insert("tbl_mst_stock", "stk_code,model_code,cat_code,stk_desc,upd_by,lty_per,prmt_code", "SSP-2", "SSPM", "01", "Phone white", "T", 0, march)
                        ServiceSparesRows.Insert("tbl_mst_stock", "stk_code,model_code,cat_code,stk_desc,upd_by,lty_per,prmt_code", "SSP-3", "SSPM", "01", "Phone red", "T", 0, may)
                        Dim handler As New clsSerPromotionInquiryHandler
                        ' A window inside the first offer's validity, with flag "Y", is expected
                        ' to list the two items on that offer and not SSP-3.
                        Dim items = handler.ListData(#3/10/2014#, #3/20/2014#, "SSPM", "", "Y").Tables(0)
                        Assert.Equal(New Object() {"SSP-1", "SSP-2"}, items.Select().Select(Function(r) r("stk_code")).ToArray())
                        Assert.Equal("SSP March offer", items.Rows(0)("prmt_desc"))
                        ' A window from the first offer's last day to the second offer's first
                        ' day, narrowed to SSP-3 with an empty flag, is expected to return SSP-3.
                        Assert.Equal("SSP-3", handler.ListData(#3/31/2014#, #5/1/2014#, "SSPM", "SSP-3", "").Tables(0).Rows(0)("stk_code"))
                        ' For the same window, flag "N" is expected to yield no rows.
                        Assert.Equal(0, handler.ListData(#3/10/2014#, #3/20/2014#, "SSPM", "", "N").Tables(0).Rows.Count)
                    End Sub)
    End Sub

End Class

''' <summary>
''' Invoices a repaired order, then prints its header and lines back.
''' </summary>
Public Class ServiceSparesInvoiceTests

    <Fact>
    Public Sub InvoicesARepairedOrderAndPrintsHeaderAndLines()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ServiceSparesRows.Insert("tbl_mst_user", "user_code,user_name", "SSV_USER", "Cashier")
                        ServiceSparesRows.AddLocation("SSVW", "Invoice workshop", "W")
                        ServiceSparesRows.AddStock("SSV-LCD", "M1", "LCD")
                        ServiceSparesRows.Insert("tbl_mst_customer", "custm_code,custm_name,phone1", 9201, "Invoice customer", "555")
                        ServiceSparesRows.AddRepairedOrder("SSV1", "SSVW", "SSV-SL1", "SSV-LCD")
                        ' As in the order inquiry test, AddOrder's customer 1 is replaced by the
                        ' customer inserted here.
                        SqlHelper.ExecuteNonQuery(ServiceSparesRows.Connection(), CommandType.Text, "update tbl_ser_order set custm_code = 9201 where ord_no = 'SSV1'")
                        ' Adds code CASH in payment group PAYC, the pmt_mode that InvoiceOf uses.
                        ServiceSparesRows.Insert("tbl_mst_group", "gp_code_def,gp_code,gp_desc", "PAYC", "CASH", "Cash")
                        Dim handler As New clsServiceInvoiceHandler
                        ' The status list is passed as quoted SQL text; the order is at status 14,
                        ' so 1 is expected.
                        Assert.Equal(1, handler.CheckForUpdate("SSV1", "'13','14'"))
                        ' Only the two lines marked for the bill are expected, each priced qty ×
                        ' charge: 1 × 2 = 2 and 3 × 2.5 = 7.5. The excluded line's 7 is absent.
                        Dim lines = handler.GetEstimateDetRecords("SSV1").Tables(0).Select("", "spares_price")
                        Assert.Equal(New Decimal() {2D, 7.5D}, lines.Select(Function(r) CDec(r("spares_price"))).ToArray())
                        Using order As SqlDataReader = handler.GetServiceOrderDetails("SSV1")
                            Assert.True(order.Read())
                            Assert.Equal("Invoice customer", order("custm_name"))
                        End Using

                        ' Each insert is expected to return a distinct invoice number, even for
                        ' the same order and the same header values.
                        Dim invNo As String = handler.InsertServiceInvoice(ServiceSparesRows.InvoiceOf("SSV1", "SSV-SL1", "SSVW"))
                        Assert.NotEqual(invNo, handler.RecordInsertServiceInvoice(ServiceSparesRows.InvoiceOf("SSV1", "SSV-SL1", "SSVW")))
                        Dim printed As New clsServiceInvoiceHdr
                        printed.inv_no = invNo
                        ' LoadPrintHeader fills the object by inv_no and returns True when it
                        ' finds the invoice; its tech_rmk comes from the estimate header.
                        Assert.True(handler.LoadPrintHeader(printed))
                        Assert.Equal(13.5D, printed.grand_total)
                        Assert.Equal("board replaced", printed.tech_rmk)
                        Assert.Equal("SSV1", printed.ord_no)
                        Dim detail As New clsServiceInvoiceDet
                        detail.inv_no = invNo
                        ' The printed lines are expected to repeat the billed prices of 2 and 7.5,
                        ' with the part's description.
                        Dim printLines = handler.listPrintDetails(detail).Tables(0).Select("", "total_price")
                        Assert.Equal(New Decimal() {2D, 7.5D}, printLines.Select(Function(r) CDec(r("total_price"))).ToArray())
                        Assert.Equal("LCD", printLines(0)("stk_desc"))
                        ' Invoicing is expected to record an invoice number on the handset's
                        ' warranty row.
                        Assert.Equal(1, CInt(ServiceSparesRows.Scalar("select count(*) from tbl_gen_warranty where mobile_slno = 'SSV-SL1' and last_ser_inv_no is not null")))
                    End Sub)
    End Sub

    ''' <summary>
    ''' Checks the negative cases: an order outside the given statuses, an unknown order, and an
    ''' unknown invoice number.
    ''' </summary>
    <Fact>
    Public Sub FindsNoOrderOutOfTheStatusesAndNoUnknownInvoice()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ServiceSparesRows.AddLocation("SSUW", "Unready workshop", "W")
                        ServiceSparesRows.AddOrder("SSU1", 4, "SSUW", "SSU-SL1", "")
                        Dim handler As New clsServiceInvoiceHandler
                        ' The order is at status 4, outside 13 and 14, so 0 is expected; here the
                        ' list is passed unquoted.
                        Assert.Equal(0, handler.CheckForUpdate("SSU1", "13,14"))
                        ' An unknown order is expected to give 0, even when its status is passed
                        ' as the Integer 4.
                        Assert.Equal(0, handler.CheckForUpdate("SSU-NONE", 4))
                        Dim printed As New clsServiceInvoiceHdr
                        printed.inv_no = "SSU-NONE"
                        ' An unknown invoice number is expected to make LoadPrintHeader return
                        ' False.
                        Assert.False(handler.LoadPrintHeader(printed))
                    End Sub)
    End Sub

End Class

''' <summary>
''' Shows an invoice's header and lines, and the swap serial tied to its order.
''' </summary>
Public Class ServiceSparesInvoiceInquiryTests

    <Fact>
    Public Sub ShowsAnInvoiceItsLinesAndTheSwapSerialOfItsOrder()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ServiceSparesRows.AddLocation("SSJW", "Inquiry workshop", "W")
                        ServiceSparesRows.AddStock("SSJ-LCD", "M1", "LCD")
                        ServiceSparesRows.AddRepairedOrder("SSJ1", "SSJW", "SSJ-SL1", "SSJ-LCD")
                        ' The swap issue row ties the swap serial to the order and its serial;
                        ' GetSwapSlno is expected to return that swap serial.
                        ServiceSparesRows.Insert("tbl_ser_swap_isu", "swap_mobile_slno,ord_no,ser_mobile_slno", "SSJ-SWAP", "SSJ1", "SSJ-SL1")
                        ServiceSparesRows.Insert("tbl_mst_group", "gp_code_def,gp_code,gp_desc", "PAYC", "SSJP", "Cash")
                        ' The same code SSJP sits in two groups, PAYC and SRCB, so the description
                        ' shown depends on the group each field is looked up in.
                        ServiceSparesRows.Insert("tbl_mst_group", "gp_code_def,gp_code,gp_desc", "SRCB", "SSJP", "Branch")
                        Dim invoice As clsSerInvoiceHdr = ServiceSparesRows.InvoiceOf("SSJ1", "SSJ-SL1", "SSJW")
                        ' Points both the payment mode and the source at SSJP, with src_code
                        ' naming the group SRCB.
                        invoice.pmt_mode = "SSJP" : invoice.src_code = "SRCB" : invoice.src_gp_code = "SSJP"
                        Dim invNo As String = New clsServiceInvoiceHandler().InsertServiceInvoice(invoice)
                        Dim handler As New clsSerInvoiceInquiryHandler
                        Assert.Equal("SSJ-SWAP", handler.GetSwapSlno("SSJ1"))
                        Using header As SqlDataReader = handler.listData(invNo)
                            Assert.True(header.Read())
                            Assert.Equal("SSJ1", header("ord_no"))
                            ' total_kd is expected to be the 13.5 grand total; workshopremarks and
                            ' swapstatus come from the order row AddOrder wrote.
                            Assert.Equal(13.5D, CDec(header("total_kd")))
                            Assert.Equal("screen replaced", header("workshopremarks"))
                            Assert.Equal("N", header("swapstatus"))
                            ' The payment mode is expected to resolve to "Cash" through PAYC, and
                            ' the source to "Branch" through SRCB.
                            Assert.Equal({"Cash", "Branch"}, {header("pmt_mode"), header("src_gp_code")})
                        End Using
                        Dim quantities As New List(Of Integer)
                        Using lines As SqlDataReader = handler.listDataForTable(invNo)
                            While lines.Read()
                                quantities.Add(CInt(lines("qty")))
                            End While
                        End Using
                        ' Sorted because the assertion does not depend on the order of the
                        ' reader's lines; the two billed lines have quantities 1 and 3.
                        quantities.Sort()
                        Assert.Equal(New Integer() {1, 3}, quantities.ToArray())
                    End Sub)
    End Sub

End Class

''' <summary>
''' Stores purchase orders and their receipts, and checks the refusals and the stock that receipts
''' add.
''' </summary>
Public Class ServiceSparesPurchaseOrderTests

    <Fact>
    Public Sub StoresAnOrderAndItsReceiptsIntoTheLocationsStock()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ServiceSparesRows.AddLocation("SSNW", "Purchase workshop", "W")
                        ServiceSparesRows.Insert("tbl_mst_model", "model_code,model_desc", "SSNM", "Purchase model")
                        ServiceSparesRows.AddStock("SSN-A", "SSNM", "Part A")
                        ServiceSparesRows.AddStock("SSN-B", "SSNM", "Part B")
                        ServiceSparesRows.AddStockOnHand("SSNW", "SSN-A", 1)
                        Dim handler As New clsPurchaseOrderHandler
                        ' The parts, models and quantities are comma-separated lists matched by
                        ' position: SSN-A with SSNM and 5, and SSN-B with SSNM and 3. The order
                        ' date is passed as text.
                        Dim result = handler.InsertPODetails("SSPO1", "03/07/2014", "SSN-A,SSN-B", "SSNM,SSNM", "5,3", "SSNW", "SSN_USER")
                        ' Each result field names what was refused, so all three being empty means
                        ' the order was stored in full.
                        Assert.Equal("", result.strStockCodeResult & result.strModelCodeResult & result.strPOResult)
                        Dim ordered As New List(Of Integer)
                        Using po As SqlDataReader = handler.GetPurchaseOrderData("SSPO1", "SSNW")
                            While po.Read()
                                ordered.Add(CInt(po("pur_ord_qty")))
                            End While
                        End Using
                        ' For this order and location, GetPurchaseOrderData is expected to return
                        ' the ordered quantities 5 and 3, in that order.
                        Assert.Equal(New Integer() {5, 3}, ordered.ToArray())

                        ' Receipts are "code:qty" pairs, and "" means all were accepted. The test
                        ' then expects SSN-A's stock to rise from 1 to 1 + 2 = 3, and SSN-B, which
                        ' had no stock row before, to hold 3.
                        Assert.Equal("", handler.InsertPORecDetails("SSPO1", "SSN-A:2,SSN-B:3", "SSNW", "SSN_USER"))
                        Assert.Equal(3, ServiceSparesRows.Scalar("select qty from tbl_gen_stock_on_hand where loc_code = 'SSNW' and stk_code = 'SSN-A'"))
                        Assert.Equal(3, ServiceSparesRows.Scalar("select qty from tbl_gen_stock_on_hand where loc_code = 'SSNW' and stk_code = 'SSN-B'"))
                        ' total_rec_qty is expected to record the 2 received against the order
                        ' line.
                        Assert.Equal(2, ServiceSparesRows.Scalar("select total_rec_qty from tbl_ser_pur_ord where pur_ord_no = 'SSPO1' and stk_code = 'SSN-A'"))
                    End Sub)
    End Sub

    <Fact>
    Public Sub RefusesAUsedNumberUnknownCodesAndReceiptsBeyondTheOrder()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ServiceSparesRows.Insert("tbl_mst_model", "model_code,model_desc", "SSDM", "Duplicate model")
                        ServiceSparesRows.AddStock("SSD-A", "SSDM", "Part A")
                        Dim handler As New clsPurchaseOrderHandler
                        ' The first call stores one line of 2 SSD-A at SSDW.
                        handler.InsertPODetails("SSPO2", "03/07/2014", "SSD-A", "SSDM", "2", "SSDW", "SSD_USER")
                        ' Reuses the number SSPO2 with an unknown part and model. The result is
                        ' expected to name the used number, the unknown part and the unknown
                        ' model.
                        Dim result = handler.InsertPODetails("SSPO2", "03/08/2014", "SSD-A,SSD-X", "SSDM,SSDX", "1,1", "SSDW", "SSD_USER")
                        Assert.Equal("SSPO2", result.strPOResult)
                        Assert.Equal("SSD-X", result.strStockCodeResult)
                        Assert.Equal("SSDX", result.strModelCodeResult)
                        ' Only one line is expected under SSPO2, so the refused call stored
                        ' nothing, not even its valid SSD-A line.
                        Assert.Equal(1, ServiceSparesRows.Scalar("select count(*) from tbl_ser_pur_ord where pur_ord_no = 'SSPO2'"))

                        ' Receiving 3 against the 2 ordered is expected to be refused: the part
                        ' code comes back and total_rec_qty stays at 0.
                        Assert.Equal("SSD-A", handler.InsertPORecDetails("SSPO2", "SSD-A:3", "SSDW", "SSD_USER"))
                        Assert.Equal(0, ServiceSparesRows.Scalar("select total_rec_qty from tbl_ser_pur_ord where pur_ord_no = 'SSPO2'"))
                        ' A receipt at a location other than the order's is expected to return
                        ' Nothing.
                        Assert.Null(handler.InsertPORecDetails("SSPO2", "SSD-A:1", "SSD-OTHER", "SSD_USER"))
                    End Sub)
    End Sub

End Class
