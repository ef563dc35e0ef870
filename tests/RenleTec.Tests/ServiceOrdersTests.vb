Imports System.Data.SqlClient

''' <summary>
''' Rows the service-order jobs read that no job of theirs writes (customers, locations, users,
''' drivers, groups, stock), parameterised inserts; and an order booked through the showroom's own
''' booking job, as the booking page fills it.
''' </summary>
Friend Module ServiceOrderRows

    Function OrdersDb() As String
        ' Looks up the connection string in two steps: the session entry DBConnection holds the
        ' name of an appSettings key, and that key's value is returned. It is read again on every
        ' call, so it needs HttpContext.Current and its session to be present; if either is
        ' missing, the call throws a NullReferenceException before any SQL runs.
        Return System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString())
    End Function

    Sub AddOrderRow(ByVal table As String, ByVal columns As String, ByVal ParamArray values() As Object)
        Dim names As New List(Of String)
        Dim parameters As New List(Of SqlParameter)
        ' Each value gets a placeholder name and a SqlParameter of the same name, so the position
        ' of a value in the call decides which column it fills.
        For i As Integer = 0 To values.Length - 1
            names.Add("@p" & i)
            parameters.Add(New SqlParameter("@p" & i, values(i)))
        Next
        ' Each insert opens its own command on OrdersDb(); nothing groups several rows into one
        ' transaction here.
        SqlHelper.ExecuteNonQuery(OrdersDb(), CommandType.Text, _
            "insert into " & table & " (" & columns & ") values (" & String.Join(",", names) & ")", parameters.ToArray())
    End Sub

    ''' <summary>A value read back with a parameterised query.</summary>
    Function OrderValue(ByVal sql As String, ByVal ParamArray values() As Object) As Object
        ' The SQL passed in must use @p0, @p1 and so on in the order of the values. ExecuteScalar
        ' returns only the first column of the first row. A NULL column comes back as
        ' DBNull.Value, and the tests compare against that value.
        Dim parameters As New List(Of SqlParameter)
        For i As Integer = 0 To values.Length - 1
            parameters.Add(New SqlParameter("@p" & i, values(i)))
        Next
        ' Callers compare the returned Object directly with Integer, String, Date or DBNull, so
        ' the database column type decides whether an assertion matches.
        Return SqlHelper.ExecuteScalar(OrdersDb(), CommandType.Text, sql, parameters.ToArray())
    End Function

    ''' <summary>
    ''' The first character of the code becomes loc_type, so "W2B" gets type "W" and "S10A" gets
    ''' type "S". An empty code makes Substring throw. When no level is given, wksp_level is 1.
    ''' </summary>
    Sub AddWorkLocation(ByVal code As String, ByVal name As String, Optional ByVal level As Integer = 1)
        AddOrderRow("tbl_mst_location", "loc_code,loc_name,loc_type,wksp_level", code, name, code.Substring(0, 1), level)
    End Sub

    Sub AddStaff(ByVal code As String, ByVal loc As String, ByVal type As String)
        ' Every staff row gets the name "Name " plus its code and is active "Y". The list
        ' assertions below compare against names such as "Name T3A".
        AddOrderRow("tbl_mst_user", "user_code,user_name,loc_code,user_type,active", code, "Name " & code, loc, type, "Y")
    End Sub

    ''' <summary>Books an order through InsertData and brings it to the status given.</summary>
    Function BookOrder(ByVal shw As String, ByVal wksp As String, ByVal serial As String, ByVal custm As Integer, _
                  Optional ByVal status As Integer = 1, Optional ByVal tech As String = "") As String
        ' The customer row is added only when none exists with that code. Several bookings can
        ' therefore share one customer, as the two orders for 701 and the two for 1001 do, without
        ' a duplicate-key insert.
        If CInt(OrderValue("select count(*) from tbl_mst_customer where custm_code = @p0", custm)) = 0 Then
            ' phone1 is "555" followed by the code, so customer 901 gets "555901" and the name
            ' "Customer 901", which the call-center list later returns.
            AddOrderRow("tbl_mst_customer", "custm_code,custm_name,phone1,phone2", custm, "Customer " & custm, "555" & custm, "")
        End If
        Dim order As New clsSerOrder
        ' Sets every writable String property of the new order to "". Any string field the lines
        ' below do not set is then empty rather than Nothing when InsertData reads the object.
        For Each p As Reflection.PropertyInfo In GetType(clsSerOrder).GetProperties()
            If p.PropertyType Is GetType(String) AndAlso p.CanWrite Then p.SetValue(order, "", Nothing)
        Next
        order.custm_code = custm
        order.billing_type = "W"
        ' The stock code is made from the serial, so "SN11A1" becomes "STKSN11A1". The
        ' technician-allocation and accessory tests depend on this derived code.
        order.stk_code = "STK" & serial
        order.mobile_slno = serial
        ' Every booked order uses model MD1. The brand test and the swap-pool queries look up that
        ' model.
        order.model_code = "MD1"
        order.estimate = "0"
        order.rpt_problem = "No power"
        order.loc_code_deliv = shw
        order.wksp_code = wksp
        order.atchmt = "N"
        order.swap_status = "N"
        order.tech_code = tech
        ' The order is always inserted at status 1, whatever status was asked for; the requested
        ' status is reached afterwards through UpdateStatus.
        order.status = 1
        order.loc_code = shw
        order.user_code = "U1"
        order.created_by = "U1"
        order.backupreq = "N"
        ' The delivery date is three days from today, stored as a string in the current culture's
        ' date format.
        order.deliv_date = Date.Today.AddDays(3).ToString()
        Dim warranty As New clsgenWarranty
        warranty.fcc_set = "F1"
        warranty.void_wty = "N"
        warranty.upd_by = "U1"
        warranty.upd_dt = Date.Now
        ' The time-only text is used as the proof-of-purchase value. The Ayar booking test is the
        ' one that passes a real date here.
        warranty.wty_pop = "12:00:00 AM"
        ' The first status event is sequence 1 from the "Showroom" department, stamped now.
        Dim first As New clsSerOrderStatus
        first.department = "Showroom"
        first.event_seq_no = 1
        first.login_dt = Date.Now
        Dim handler As New clsSerOrderHandler
        ' InsertData returns the new order number, which is the showroom code followed by seven
        ' digits, such as "S1B0000001" for the first order at S1B.
        Dim ordNo As String = handler.InsertData(order, warranty, first)
        ' For any status other than 1, one UpdateStatus call moves the order from 1 straight to
        ' that status as "Technician", with the workshop as the location. Its Boolean result is
        ' ignored, so a refused move would leave the order at 1 without any error here.
        If status <> 1 Then
            Dim hdr As New clsSerOrdEstimateHdr
            hdr.ord_no = ordNo
            hdr.user_code = "U1"
            hdr.loc_code = wksp
            handler.UpdateStatus(hdr, 1, status, "Technician")
        End If
        Return ordNo
    End Function

    ''' <summary>An estimate header and line as the estimate page fills them.</summary>
    Function NewEstimate(ByVal ordNo As String, ByRef line As clsSerOrdEstimateDet, ByVal lineNo As Integer, ByVal part As String) As clsSerOrdEstimateHdr
        ' The header and line carry fixed figures that agree with each other. The line estimates 2
        ' parts at 6.25, which is 12.5, matching total_spares_charge; adding the labour charge of
        ' 5 gives the 17.5 that the charges report expects.
        Dim hdr As New clsSerOrdEstimateHdr
        hdr.ord_no = ordNo
        hdr.ser_code = "SC1"
        hdr.ser_level = "1"
        hdr.labour_charge = 5
        hdr.total_spares_charge = 12.5
        hdr.custm_approved = "N"
        hdr.qlty_approved_status = "N"
        hdr.tech_rmk = "Board"
        ' The header always names workshop "W9" and user "T1", whatever workshop the order was
        ' booked at. Tests that need another user or location overwrite these fields after the
        ' call.
        hdr.loc_code = "W9"
        hdr.user_code = "T1"
        ' The line is returned through the ByRef argument as a new object on every call. The
        ' caller's line variable therefore always refers to the most recent line, and editing it
        ' afterwards changes only that line.
        line = New clsSerOrdEstimateDet
        line.line_no = lineNo.ToString()
        line.sympt_code = "SY1"
        line.fault_code = "FA1"
        line.part_code = part
        ' Quantities and charges on the line are strings, while the matching header fields are
        ' numbers.
        line.qty_estimate = "2"
        line.qty_received = "0"
        line.spares_charge = "6.25"
        line.chargeable = "Y"
        line.show_in_bill = "Y"
        line.model_code = "MD1"
        Return hdr
    End Function

End Module

Public Class ServiceOrdersBookingTests

    ''' <summary>
    ''' Checks order numbering across three booking paths. Peeking at the next number does not use
    ''' it up: the peek and the first booking both give 0000001. Each later booking at S1B, by
    ''' reception or by Ayar, takes the next number in turn.
    ''' </summary>
    <Fact>
    Public Sub BooksOrdersAtAShowroomAReceptionAndAyarWithWarrantyAndFirstStatus()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        Dim handler As New clsSerOrderHandler
                        ' The expected numbers assume no order exists yet at S1B, which is why
                        ' every test books at its own showroom code.
                        Assert.Equal("S1B0000001", handler.GetNextServiceOrderNumber("S1B"))
                        Dim first As String = BookOrder("S1B", "W1B", "SN1B1", 101)
                        Assert.Equal("S1B0000001", first)
                        Dim order As New clsSerOrder With {.ord_no = first}
                        ' The loaded first order is reused as the template for the next two
                        ' bookings. Only its number, serial and delivery date are changed in
                        ' between.
                        handler.LoadData(order)
                        Dim warranty As New clsgenWarranty With {.fcc_set = "F2", .void_wty = "Y", .upd_by = "U2", .upd_dt = Date.Now, .wty_pop = "12:00:00 AM"}
                        Dim status As New clsSerOrderStatus With {.department = "Reception", .event_seq_no = 1, .login_dt = Date.Now}
                        ' Clearing ord_no lets RecInsertData give the copy a new number instead of
                        ' reusing S1B0000001.
                        order.ord_no = ""
                        order.mobile_slno = "SN1B2"
                        order.deliv_date = Date.Today.ToString()
                        Assert.Equal("S1B0000002", handler.RecInsertData(order, warranty, status))
                        ' Although the warranty passed in carries a wty_pop value, a reception
                        ' booking leaves pop NULL for that phone.
                        Assert.Equal(DBNull.Value, OrderValue("select pop from tbl_gen_warranty where mobile_slno = @p0", "SN1B2"))
                        order.mobile_slno = "SN1B3"
                        ' For the Ayar booking, the start date and the pop text describe the same
                        ' day. The assertions below expect the stored pop to equal
                        ' wty_nol_start_dt.
                        warranty.wty_nol_start_dt = New Date(2026, 11, 20) : warranty.wty_pop = "20/11/2026"
                        Assert.Equal("S1B0000003", handler.InsertDataAyar(order, warranty, status))
                        Assert.Equal("S1B0000004", handler.GetNextServiceOrderNumber("S1B"))
                        ' The warranty row for the Ayar phone takes fcc_set F2 from the object
                        ' passed in, and last_ser_ord_no points at the order just booked.
                        Assert.Equal("F2", OrderValue("select fcc_set from tbl_gen_warranty where mobile_slno = @p0", "SN1B3"))
                        Assert.Equal(New Date(2026, 11, 20), OrderValue("select pop from tbl_gen_warranty where mobile_slno = @p0 and wty_nol_start_dt = pop", "SN1B3"))
                        Assert.Equal("S1B0000003", OrderValue("select last_ser_ord_no from tbl_gen_warranty where mobile_slno = @p0", "SN1B3"))
                        Assert.Equal("Reception", OrderValue("select department from tbl_ser_order_status where ord_no = @p0 and event_seq_no = 1", "S1B0000002"))
                        ' CheckForUpdate takes a comma list of statuses. Here it returns 1 because
                        ' the reception order is still at status 1.
                        Assert.Equal(1, handler.CheckForUpdate("S1B0000002", "1"))
                    End Sub)
    End Sub

End Class

Public Class ServiceOrdersRecordTests

    <Fact>
    Public Sub LoadsListsAndChangesAnOrder()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        Dim handler As New clsSerOrderHandler
                        Dim ordNo As String = BookOrder("S2A", "W2A", "SN2A1", 201)
                        Dim order As New clsSerOrder With {.ord_no = ordNo}
                        ' LoadData fills the object whose ord_no is set and returns True when the
                        ' order is found.
                        Assert.True(handler.LoadData(order))
                        Assert.Equal("SN2A1", order.mobile_slno)
                        order.remarks = "Screen cracked"
                        order.logistic_in_dt = Date.Now
                        Assert.True(handler.UpdateData(order))
                        Assert.True(handler.update_deliv_date(ordNo, New Date(2026, 3, 7).ToString()))
                        Assert.Equal(1, handler.ChangeBillingType(ordNo, "C"))
                        ' listData returns every order, so the row for this order is picked out
                        ' with DataTable.Select on its number.
                        Dim row = handler.listData().Tables(0).Select("ord_no = '" & ordNo & "'")(0)
                        Assert.Equal("Screen cracked", row("remarks"))
                        Assert.Equal("C", row("billing_type"))
                        Dim loaded As New clsSerOrder With {.ord_no = ordNo}
                        handler.LoadData(loaded)
                        Assert.Equal(New Date(2026, 3, 7), CDate(loaded.deliv_date))
                        ' An object filled only by LoadData can be saved back unchanged.
                        Assert.True(handler.UpdateData(loaded))
                    End Sub)
    End Sub

    <Fact>
    Public Sub ChecksAnOrderItsPhoneAndItsWorkshop()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        AddWorkLocation("W2B", "Workshop 2B", 2)
                        AddOrderRow("tbl_mst_brand", "brand_code,brand_name", "BR2", "Brand 2")
                        AddOrderRow("tbl_mst_model", "model_code,model_desc,brand_code", "MD1", "Model 1", "BR2")
                        Dim handler As New clsSerOrderHandler
                        Dim ordNo As String = BookOrder("S2B", "W2B", "SN2B1", 202)
                        ' ValidateOrder returns a DataSet in which the workshop name comes from
                        ' the location table. An unknown number gives an empty table rather than
                        ' an error.
                        Dim ds As DataSet = handler.ValidateOrder(ordNo)
                        Assert.Equal("Workshop 2B", ds.Tables(0).Rows(0)("loc_name"))
                        Assert.Equal(0, handler.ValidateOrder("NOSUCH").Tables(0).Rows.Count)
                        Assert.Equal("BR2", handler.getBrand(ordNo))
                        ' For the phone just booked, CheckClosedSO returns 1 and chekc_mobl_slno
                        ' returns True. A serial that was never booked gives False.
                        Assert.Equal(1, handler.CheckClosedSO("SN2B1"))
                        Assert.True(handler.chekc_mobl_slno("SN2B1"))
                        Assert.False(handler.chekc_mobl_slno("SN2B9"))
                        Assert.Equal(0, handler.CheckExists(ordNo))
                        ' CheckForUpdate returns 1 when the order's current status, 1 here, is in
                        ' the comma list, and 0 when it is not.
                        Assert.Equal(1, handler.CheckForUpdate(ordNo, "1,2"))
                        Assert.Equal(0, handler.CheckForUpdate(ordNo, "2,3"))
                        ' The workshop level is returned as a string, and an unknown location
                        ' gives "000" instead of Nothing.
                        Assert.Equal("2", handler.GetLocationWkspLevel("W2B"))
                        Assert.Equal("000", handler.GetLocationWkspLevel("W2Z"))
                    End Sub)
    End Sub

End Class

Public Class ServiceOrdersJobCardTests

    <Fact>
    Public Sub ShowsTheJobCardTechniciansAndLastLine()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        AddStaff("T3A", "W3A", "U006")
                        AddStaff("T3B", "W3A", "U006")
                        AddStaff("T3C", "W3A", "U010")
                        Dim handler As New clsSerOrderHandler
                        Dim ordNo As String = BookOrder("S3A", "W3A", "SN3A1", 301, 4, "T3A")
                        ' listSOTechnician returns an open SqlDataReader. The technician's name
                        ' comes from the staff row, fcc_set comes from the warranty BookOrder
                        ' wrote, and the last status and status count come from the order's
                        ' history.
                        Dim reader As SqlDataReader = handler.listSOTechnician(ordNo)
                        Assert.True(reader.Read())
                        Assert.Equal("Name T3A", reader("tech_name"))
                        Assert.Equal(4, reader("lastStatus"))
                        Assert.Equal(1, reader("statusCount"))
                        Assert.Equal("F1", reader("fcc_set"))
                        ' Each reader is closed before the next handler call, so only one reader
                        ' is open at a time.
                        reader.Close()
                        reader = handler.listSOTechnicianNOL(ordNo)
                        Assert.True(reader.Read())
                        ' BookOrder never sets wty_nol_start_dt, so the NOL view sees NULL.
                        Assert.Equal(DBNull.Value, reader("wty_nol_start_dt"))
                        reader.Close()
                        ' Only the two U006 staff are expected, not the U010 one, with T3B in the
                        ' second row.
                        Dim techs = handler.GetAyarTech("W3A").Tables(0)
                        Assert.Equal(2, techs.Rows.Count)
                        Assert.Equal("T3B", techs.Rows(1)("user_code"))
                        ' GetMaxLineNo gives the highest line number, not a count. It is 0 before
                        ' any estimate and 7 after the one line numbered 7 is saved.
                        Assert.Equal(0, handler.GetMaxLineNo(ordNo))
                        Dim line As clsSerOrdEstimateDet = Nothing
                        ' The two status arguments are the order's current status and the status
                        ' after saving, here 4 and 4, so the order stays where it is.
                        Assert.True(handler.InsertSOEstimateData(NewEstimate(ordNo, line, 7, "P3"), line, 4, 4, "Technician", "", ""))
                        Assert.Equal(7, handler.GetMaxLineNo(ordNo))
                    End Sub)
    End Sub

End Class

Public Class ServiceOrdersEstimateCheckTests

    <Fact>
    Public Sub ChecksEstimateLinesAndCctReferences()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        For Each g As String() In {New String() {"symp", "SY4A", "No power"}, New String() {"symp", "SY4B", "No sound"}, New String() {"faul", "FA4A", "Board"}}
                            AddOrderRow("tbl_mst_group", "gp_code_def,gp_code,gp_desc", g(0), g(1), g(2))
                        Next
                        AddOrderRow("tbl_mst_stock", "stk_code,cat_code,stk_desc,sel_price,upd_by,lty_per", "P4A", "02", "Charger IC", 3.5, "U1", 0)
                        AddOrderRow("tbl_gen_stock_on_hand", "loc_code,stk_code,mobile_type,qty", "W4A", "P4A", "N", 2)
                        AddOrderRow("tbl_ser_cct_ref", "model_code,stk_code,cct_ref,repair_module", "MD4", "P4A", "C100", "RM1")
                        AddOrderRow("tbl_ser_cct_ref", "model_code,stk_code,cct_ref,repair_module", "MD4", "P4A", "C200", "RM2")
                        Dim handler As New clsSerOrderHandler
                        ' Each argument is a comma list, and each result is a matching comma list
                        ' of Y or N by position. Faults: FA4A exists and FA4B does not, giving
                        ' "Y,N". Quantities: 2 fits the 2 on hand and 3 does not, giving "Y,N".
                        Dim result = handler.ValidateSODetails("SY4A,SY4B", "FA4A,FA4B", "P4A,P4A", "2,3", "W4A")
                        Assert.Equal("Y,Y", result.sSymptomCodeResult)
                        Assert.Equal("No power,No sound", result.sSymptomCodeDesc)
                        Assert.Equal("Y,N", result.sFaultCodeResult)
                        Assert.Equal("Y,Y", result.sPartCodeResult)
                        ' Prices come back with three decimals, so 3.5 becomes "3.500".
                        Assert.Equal("3.500,3.500", result.sPartCodePrice)
                        Assert.Equal("Y,N", result.sQtyResult)
                        ' sError is the text "True" or "False", not a Boolean. It is "True" here,
                        ' where some entries failed, and "False" for the all-valid call on the
                        ' next line.
                        Assert.Equal("True", result.sError)
                        Assert.Equal("False", handler.ValidateSODetails2("SY4A", "FA4A", "P4A", "1", "W4A").sError)
                        Dim cct As String = "", modules As String = ""
                        ' Both results come back through ByRef strings as comma lists in row
                        ' order: "C100,C200" and "RM1,RM2".
                        handler.GetCCTRepairModules("P4A", "MD4", cct, modules)
                        Assert.Equal("C100,C200", cct)
                        Assert.Equal("RM1,RM2", modules)
                        ' The same two ByRef strings are overwritten with Y or N. C200 is a known
                        ' reference for P4A on MD4, so the first becomes "Y"; RM9 is not a known
                        ' module, so the second becomes "N".
                        handler.ValidateCCTRepairModules("P4A", "MD4", "C200", "RM9", cct, modules)
                        Assert.Equal("Y", cct)
                        Assert.Equal("N", modules)
                    End Sub)
    End Sub

End Class

Public Class ServiceOrdersEstimateTests

    <Fact>
    Public Sub SavesChangesAndDeletesEstimateLinesAtBothLevels()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        Dim handler As New clsSerOrderHandler
                        Dim ordNo As String = BookOrder("S5A", "W5A", "SN5A1", 501, 4)
                        Dim line As clsSerOrdEstimateDet = Nothing
                        ' The two extra arguments are a flag and the phone serial. The Level2
                        ' variants also take an fcc_set value, "F5", which ends up in the phone's
                        ' warranty row.
                        Assert.True(handler.InsertSOEstimateData(NewEstimate(ordNo, line, 1, "P5A"), line, 4, 4, "Technician", "", "", "Y", "SN5A1"))
                        Assert.True(handler.RecInsertSOEstimateData(NewEstimate(ordNo, line, 2, "P5B"), line, 4, 4, "Technician", "", ""))
                        Assert.True(handler.InsertSOEstimateData_Level2(NewEstimate(ordNo, line, 3, "P5C"), line, 4, 4, "Technician", "", "", "F5", "N", "SN5A1"))
                        Assert.True(handler.RecInsertSOEstimateData_Level2(NewEstimate(ordNo, line, 4, "P5D"), line, 4, 4, "Technician", "", "", "F5", "N", "SN5A1"))
                        Assert.True(handler.InsertSOEstimateData_Level2_(NewEstimate(ordNo, line, 5, "P5E"), line, 4, 4, "Technician", "", "", "F5", "N", "SN5A1"))
                        Dim hdr As clsSerOrdEstimateHdr = NewEstimate(ordNo, line, 1, "P5F")
                        line.qty_estimate = "3"
                        Assert.True(handler.RecUpdateSOEstimateData(hdr, line, 4, 4, "Technician"))
                        Assert.True(handler.UpdateSOEstimateData_Level2(NewEstimate(ordNo, line, 6, "P5G"), line, 4, 4, "Technician"))
                        Assert.True(handler.RecUpdateSOEstimateData_Level2(NewEstimate(ordNo, line, 6, "P5H"), line, 4, 4, "Technician"))
                        hdr.tech_rmk = "Board and IC"
                        ' This update moves the order from 4 to 8. It also stores the new
                        ' technician remark and makes S5B the delivery location.
                        Assert.True(handler.UpdateSOEstimateData(hdr, line, 4, 8, "Technician", "", "", "", "", "Waiting approval", "S5B"))
                        hdr.tech_ime_rmk = "IMEI checked"
                        hdr.ime_status = "OK"
                        ' The IMEI save leaves the status at 8 and writes ime_status into the
                        ' estimate header.
                        Assert.True(handler.UpdateSOEstimateData_IME(hdr, 8, 8, "IME"))
                        Assert.Equal("OK", OrderValue("select ime_status from tbl_ser_ord_estimate_hdr where ord_no = @p0", ordNo))
                        Assert.True(handler.DeleteSOEstimateData(ordNo, "2", "T1"))
                        Assert.False(handler.DeleteSOEstimateData(ordNo, "2", "T1"))
                        handler.ClearPartCode(ordNo, "P5C", "1", "T1", "W5A")
                        Assert.Equal(1, handler.CheckForUpdate(ordNo, "8"))
                        Assert.Equal("P5F", OrderValue("select part_code from tbl_ser_ord_estimate_det where ord_no = @p0 and line_no = 1", ordNo))
                        Assert.Equal(3, OrderValue("select qty_estimate from tbl_ser_ord_estimate_det where ord_no = @p0 and line_no = 1", ordNo))
                        Assert.Equal("P5H", OrderValue("select part_code from tbl_ser_ord_estimate_det where ord_no = @p0 and line_no = 6", ordNo))
                        Assert.Equal("", OrderValue("select part_code from tbl_ser_ord_estimate_det where ord_no = @p0 and line_no = 3", ordNo))
                        Assert.Equal("N", OrderValue("select active from tbl_ser_ord_estimate_det where ord_no = @p0 and line_no = 2", ordNo))
                        Assert.Equal("Board and IC", OrderValue("select tech_rmk from tbl_ser_ord_estimate_hdr where ord_no = @p0", ordNo))
                        Assert.Equal("S5B", OrderValue("select loc_code_deliv from tbl_ser_order where ord_no = @p0", ordNo))
                        Assert.Equal("F5", OrderValue("select fcc_set from tbl_gen_warranty where mobile_slno = @p0", "SN5A1"))
                    End Sub)
    End Sub

    <Fact>
    Public Sub RefusesAnEstimateForAnOrderAtAnotherStatus()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        Dim handler As New clsSerOrderHandler
                        Dim ordNo As String = BookOrder("S5C", "W5C", "SN5C1", 502, 3)
                        Dim line As clsSerOrdEstimateDet = Nothing
                        Assert.False(handler.InsertSOEstimateData(NewEstimate(ordNo, line, 1, "P5A"), line, 4, 8, "Technician", "", ""))
                        Assert.Equal(0, handler.CheckExists(ordNo))
                        Assert.Equal(1, handler.CheckForUpdate(ordNo, "3"))
                    End Sub)
    End Sub

End Class

Public Class ServiceOrdersRepairPartsTests

    <Fact>
    Public Sub AddsAndDeletesTheRepairPartsOfAnOrder()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        Dim handler As New clsSerOrderHandler
                        handler.InsertRepairStocks("S6A0000001", New String() {"SY1,FA1,Y,P6A,C1,RM1", ",,,,,", "SY2,FA2,N,P6B,C2,RM2", ",,,,,", ",,,,,"}, "W6A")
                        Assert.Equal(2, OrderValue("select count(*) from tbl_ser_repair_parts where ord_no = @p0", "S6A0000001"))
                        Assert.Equal("P6B", OrderValue("select part_code from tbl_ser_repair_parts where ord_no = @p0 and line_no = 3", "S6A0000001"))
                        ' DeleteRepairStocks removes every repair-part row of the order.
                        handler.DeleteRepairStocks("S6A0000001")
                        Assert.Equal(0, OrderValue("select count(*) from tbl_ser_repair_parts where ord_no = @p0", "S6A0000001"))
                    End Sub)
    End Sub

End Class

Public Class ServiceOrdersWorkQueueTests

    <Fact>
    Public Sub ListsTheQueuesAndMovesOrders()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        AddWorkLocation("W7A", "Workshop 7A")
                        AddWorkLocation("W7B", "Workshop 7B")
                        AddStaff("T7A", "W7A", "U006")
                        AddStaff("T7B", "W7A", "U006")
                        Dim handler As New clsSerOrderHandler
                        Dim mine As String = BookOrder("S7A", "W7A", "SN7A1", 701, 4, "T7A")
                        Dim other As String = BookOrder("S7A", "W7A", "SN7A2", 701, 4, "T7B")
                        ' User SUP with type U001 sees both orders. T7A with type U006 sees only
                        ' the one assigned to T7A, with the workshop name joined in.
                        Assert.Equal(2, handler.listDataforUserStatus("SUP", "U001", 4, "W7A").Tables(0).Rows.Count)
                        Dim rows = handler.listDataforUserStatus("T7A", "U006", 4, "W7A").Tables(0).Rows
                        Assert.Equal(1, rows.Count)
                        Assert.Equal("Workshop 7A", rows(0)("loc_name"))
                        ' The SO variant limits the queue to one order number: T7B with type U051
                        ' finds T7B's own order but not T7A's.
                        Assert.Equal(1, handler.listDataforUserStatusSO("T7B", "U051", 4, "W7A", other).Tables(0).Rows.Count)
                        Assert.Equal(0, handler.listDataforUserStatusSO("T7B", "U051", 4, "W7A", mine).Tables(0).Rows.Count)
                        Dim hdr As New clsSerOrdEstimateHdr With {.ord_no = mine, .user_code = "T7A", .loc_code = "W7A"}
                        ' The move from 4 to 22 succeeds once. The same call then returns False
                        ' because the order is no longer at 4.
                        Assert.True(handler.UpdateStatus(hdr, 4, 22, "Technician"))
                        Assert.False(handler.UpdateStatus(hdr, 4, 22, "Technician"))
                        ' With empty filters, the general-spare list still includes the order now
                        ' at 22.
                        Assert.Equal(mine, handler.listDataforUserStatusForGeneralSpare("", "", 0, "").Tables(0).Select("ord_no = '" & mine & "'")(0)("ord_no"))
                        ' The logistics move from 22 to 21 records the department on the new
                        ' status row, and afterwards exactly one status row of the order has no
                        ' logout time.
                        Assert.True(handler.UpdateLogisticsStatus(hdr, 22, 21, "Logistics_Out"))
                        Assert.Equal("Logistics_Out", OrderValue("select department from tbl_ser_order_status where ord_no = @p0 and status = 21", mine))
                        Assert.Equal(mine, handler.listSOLogistics("", "W7A").Tables(0).Rows(0)("ord_no"))
                        Assert.Equal(1, OrderValue("select count(*) from tbl_ser_order_status where ord_no = @p0 and logout_dt is null", mine))
                        ' ChangeWorkshop returns "" on success, after which ValidateOrder shows
                        ' W7B. For an order number that does not exist it returns "NOT FOUND".
                        Assert.Equal("", handler.ChangeWorkshop(mine, "W7B", "SUP", "W7A"))
                        Assert.Equal("W7B", handler.ValidateOrder(mine).Tables(0).Rows(0)("wksp_code"))
                        Assert.Equal("NOT FOUND", handler.ChangeWorkshop("S7A9999999", "W7B", "SUP", "W7A"))
                    End Sub)
    End Sub

End Class

Public Class ServiceOrdersQualityTests

    <Fact>
    Public Sub PassesOrdersThroughTheQualityCheck()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        AddStaff("T8A", "W8A", "U006")
                        AddOrderRow("tbl_gen_stock_on_hand", "loc_code,stk_code,mobile_type,qty", "W8A", "P8A", "N", 2)
                        AddOrderRow("tbl_gen_stock_on_hand", "loc_code,stk_code,mobile_type,qty", "W8B", "P8A", "N", 3)
                        Dim handler As New clsSerOrderHandler
                        Dim ordNo As String = BookOrder("S8A", "W8A", "SN8A1", 801, 4, "T8A")
                        Dim line As clsSerOrdEstimateDet = Nothing
                        Dim hdr As clsSerOrdEstimateHdr = NewEstimate(ordNo, line, 1, "P8A")
                        handler.InsertSOEstimateData(hdr, line, 4, 4, "Technician", "", "")
                        hdr.user_code = "T8A"
                        ' The technician T8A sends the order from 4 to 20. In the quality queue
                        ' for Q8, user_name is that technician's name.
                        handler.UpdateStatus(hdr, 4, 20, "Quality")
                        Dim rows = handler.listSOQuality("Q8", "W8A").Tables(0).Rows
                        Assert.Equal(1, rows.Count)
                        Assert.Equal("Name T8A", rows(0)("user_name"))
                        ' A failed order stays in the queue of the quality user who failed it
                        hdr.user_code = "Q8"
                        ' A failed check moves the order from 20 to 11, saved as Q8.
                        Assert.True(handler.UpdateSOEstimateData_Quality(hdr, 20, 11, "Quality"))
                        Assert.Equal(1, handler.listSOQuality("Q8", "W8A").Tables(0).Rows.Count)
                        Assert.Equal(0, handler.listSOQuality("T8A", "W8A").Tables(0).Rows.Count)
                        hdr.qlty_rmk = "Passed"
                        hdr.qlty_approved_status = "Y"
                        hdr.sticker_Y_N = "Y"
                        ' The pass moves the order from 11 to 12 and copies qlty_approved_status
                        ' to the order row. A second identical call returns False because the
                        ' order is no longer at 11.
                        Assert.True(handler.UpdateSOEstimateData_Quality(hdr, 11, 12, "Quality"))
                        Assert.False(handler.UpdateSOEstimateData_Quality(hdr, 11, 12, "Quality"))
                        Assert.Equal("Passed", OrderValue("select qlty_rmk from tbl_ser_ord_estimate_hdr where ord_no = @p0", ordNo))
                        Assert.Equal("Y", OrderValue("select qlty_approved_status from tbl_ser_order where ord_no = @p0", ordNo))
                        ' A part not available at quality check is recorded as one general spare
                        ' request, whose asked_stk_code is the part.
                        Assert.Equal(1, handler.InsertNotAvailableParts_Quality(ordNo, "P8B"))
                        Assert.Equal("P8B", OrderValue("select asked_stk_code from tbl_ser_general_spare_request where asked_ord_no = @p0", ordNo))
                        Assert.Equal(5, handler.CheckSpareStockAvailability_Quality("P8A"))
                        ' A part with no stock rows gives 0 rather than NULL or an error.
                        Assert.Equal(0, handler.CheckSpareStockAvailability_Quality("P8Z"))
                    End Sub)
    End Sub

End Class

Public Class ServiceOrdersCallCenterTests

    <Fact>
    Public Sub ListsOrdersAwaitingApprovalAndRecordsTheAnswer()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        Dim handler As New clsSerOrderHandler
                        Dim ordNo As String = BookOrder("S9A", "W9A", "SN9A1", 901, 4)
                        Dim line As clsSerOrdEstimateDet = Nothing
                        Dim hdr As clsSerOrdEstimateHdr = NewEstimate(ordNo, line, 1, "P9A")
                        hdr.callcenter_rmk = "Customer called on Sunday, no answer yet"
                        handler.InsertSOEstimateData(hdr, line, 4, 8, "Technician", "", "")
                        Dim rows = handler.listDataforCallCenter(8, "W9A").Tables(0).Rows
                        Assert.Equal(1, rows.Count)
                        Assert.Equal("Customer 901", rows(0)("custm_name"))
                        Assert.Equal("mer called on Sunday, no answer yet", rows(0)("callcenter_rmk"))
                        ' The Upd_dt variant returns the same order with login_dt as a Date value.
                        rows = handler.listDataforCallCenterUpd_dt(8, "W9A").Tables(0).Rows
                        Assert.Equal(1, rows.Count)
                        Assert.IsType(Of Date)(rows(0)("login_dt"))
                        hdr.callcenter_rmk = "Approved by phone"
                        hdr.custm_approved = "Y"
                        hdr.user_code = "CC9"
                        ' This overload takes only the header and one string. It stores the
                        ' customer's approval without changing the status.
                        Assert.True(handler.UpdateSOEstimateData_CallCenter(hdr, ""))
                        Assert.Equal("Y", OrderValue("select custm_approved from tbl_ser_ord_estimate_hdr where ord_no = @p0", ordNo))
                        ' This overload moves the order from 8 back to 4 and sets the delivery
                        ' location to S9B. Repeating it fails because the order is no longer at 8,
                        ' and the status-8 list then comes back empty.
                        Assert.True(handler.UpdateSOEstimateData_CallCenter(hdr, 8, 4, "CallCenter", "S9B"))
                        Assert.False(handler.UpdateSOEstimateData_CallCenter(hdr, 8, 4, "CallCenter", "S9B"))
                        Assert.Equal(0, handler.listDataforCallCenter(8, "W9A").Tables(0).Rows.Count)
                        Assert.Equal("S9B", OrderValue("select loc_code_deliv from tbl_ser_order where ord_no = @p0", ordNo))
                    End Sub)
    End Sub

End Class

Public Class ServiceOrdersForwardLogisticsTests

    <Fact>
    Public Sub SendsOrdersFromTheShowroomToTheWorkshop()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        AddWorkLocation("W10A", "Workshop 10A")
                        AddWorkLocation("S10A", "Showroom 10A")
                        AddOrderRow("tbl_mst_driver", "drv_code,drv_name", "D10", "Driver 10")
                        Dim handler As New clsSerOrderHandler
                        Dim a As String = BookOrder("S10A", "W10A", "SN10A1", 1001)
                        Dim b As String = BookOrder("S10A", "W10A", "SN10A2", 1001)
                        Dim rows = handler.listDatatoallocDriverShowroom("S10A").Tables(0).Rows
                        Assert.Equal(2, rows.Count)
                        Assert.Equal("Workshop 10A", rows(0)("loc_name"))
                        ' Allocating driver D10 moves each order from 1 to 2. A repeat for b
                        ' returns False, and the list of orders waiting for a driver becomes
                        ' empty.
                        Assert.True(handler.updateAllocateDriverShowroom(a, 1, 2, "S10A", "U1", "D10"))
                        Assert.True(handler.updateAllocateDriverShowroom(b, 1, 2, "S10A", "U1", "D10"))
                        Assert.False(handler.updateAllocateDriverShowroom(b, 1, 2, "S10A", "U1", "D10"))
                        Assert.Equal(0, handler.listDatatoallocDriverShowroom("S10A").Tables(0).Rows.Count)
                        ' The order numbers are passed as one string joined by a quote-comma-quote
                        ' separator, "a','b", for the allocated-driver list.
                        rows = handler.listDatatoallocatedDriverShowroom(a & "','" & b).Tables(0).Rows
                        Assert.Equal(2, rows.Count)
                        Assert.Equal("Driver 10", rows(1)("drv_name"))
                        Assert.Equal(2, handler.listAllocatedForwardDrivers("S10A", "D10", Date.Today.ToString()).Tables(0).Rows.Count)
                        ' Sets a's allocation time to 14:00 today before the interval query, and
                        ' that query is expected to return a first.
                        SqlHelper.ExecuteNonQuery(OrdersDb(), CommandType.Text, "update tbl_ser_order set fwd_drv_alloc_dt = @p0 where ord_no = @p1", _
                            New SqlParameter("@p0", Date.Today.AddHours(14)), New SqlParameter("@p1", a))
                        rows = handler.listAllocatedForwardDriversInterval("S10A", "D10", Date.Today.ToString(), Date.Today.ToString()).Tables(0).Rows
                        Assert.Equal(a, rows(0)("ord_no"))
                        Assert.Equal(2, handler.listDatatoacceptDriverLogistics("W10A", "D10").Tables(0).Rows.Count)
                        ' Acceptance at the workshop moves a from 2 to 3 and stores the remark.
                        ' Only b is then left to accept, with the showroom name in column "sh".
                        Assert.True(handler.updateAcceptDriverLogistic(a, 2, 3, "W10A", "L10", "Box sealed"))
                        Assert.Equal("Box sealed", OrderValue("select logistic_rmk from tbl_ser_order where ord_no = @p0", a))
                        rows = handler.listDatatoacceptDriverLogistics("W10A", "D10").Tables(0).Rows
                        Assert.Equal(1, rows.Count)
                        Assert.Equal("Showroom 10A", rows(0)("sh"))
                    End Sub)
    End Sub

End Class

Public Class ServiceOrdersTechnicianTests

    <Fact>
    Public Sub AllocatesReallocatesAndAcceptsTechnicians()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        AddWorkLocation("W11A", "Workshop 11A")
                        AddOrderRow("tbl_mst_driver", "drv_code,drv_name", "D11", "Driver 11")
                        AddStaff("T11A", "W11A", "U006")
                        AddStaff("T11B", "W11A", "U006")
                        Dim handler As New clsSerOrderHandler
                        Dim a As String = BookOrder("S11A", "W11A", "SN11A1", 1101, 3)
                        Dim b As String = BookOrder("S11A", "W11A", "SN11A2", 1101, 3)
                        Dim c As String = BookOrder("S11A", "W11A", "SN11A3", 1101, 2)
                        ' The level-2 list holds the status-2 order c. The logistics list holds
                        ' the two status-3 orders.
                        Assert.Equal(c, handler.listDatatoAllocateTechnicianLevel2("W11A").Tables(0).Rows(0)("ord_no"))
                        Assert.Equal(2, handler.listDatatoAllocateTechnicianLogistics("W11A").Tables(0).Rows.Count)
                        Assert.True(handler.updateAllocateTechnicianLogistic(a, 3, 19, "W11A", "L11", "T11A", "PC11", New Date(2026, 5, 4)))
                        Assert.True(handler.RecupdateAllocateTechnicianLogistic(b, 3, 19, "W11A", "L11", "T11A", "PC11", New Date(2026, 5, 4)))
                        Dim allocated As String = "select l.product_code + ' ' + o.stk_code from tbl_ser_order_alloc l inner join tbl_ser_order o on o.ord_no = l.ord_no where l.ord_no = @p0"
                        Assert.Equal("PC11 STKSN11A1", OrderValue(allocated, a))
                        Assert.Equal("PC11 STKSN11A2", OrderValue(allocated, b))
                        ' The order at 2 can also be moved to 19. This call leaves out the date
                        ' argument.
                        Assert.True(handler.updateAllocateTechnicianLogistic(c, 2, 19, "W11A", "L11", "T11B", ""))
                        Assert.Equal(New Date(2026, 5, 4), OrderValue("select deliv_date from tbl_ser_order where ord_no = @p0", a))
                        Assert.Equal(2, handler.listDatatoAcceptTechnician("W11A", "T11A").Tables(0).Rows.Count)
                        Assert.Equal(3, handler.listDatatoReallocateTechnicianLogistics("W11A").Tables(0).Rows.Count)
                        ' Moving b to T11B keeps the status at 19. T11A's accept list drops from 2
                        ' to 1, and T11B can then find b.
                        Assert.True(handler.updateReallocateTechnicianLogistic(b, 19, 19, "W11A", "L11", "T11B", New Date(2026, 5, 6)))
                        Assert.Equal(1, handler.listDatatoAcceptTechnician("W11A", "T11A").Tables(0).Rows.Count)
                        Assert.Equal(1, handler.listDatatoAcceptTechnicianSO("W11A", "T11B", b).Tables(0).Rows.Count)
                        ' Accepting with "Y" moves a to status 4. Refusing b with "N" leaves it at
                        ' 5 even though 4 was passed, and marks its second allocation row with
                        ' tech_accept "R". A later accept for b returns False.
                        Assert.True(handler.updateAcceptTechnician(a, 19, 4, "W11A", "T11A", "Y", "Starting"))
                        Assert.True(handler.RecupdateAcceptTechnician(b, 19, 4, "W11A", "T11B", "N", "Not my model"))
                        Assert.False(handler.updateAcceptTechnician(b, 19, 4, "W11A", "T11B", "N", "Again"))
                        Assert.Equal(4, OrderValue("select status from tbl_ser_order where ord_no = @p0", a))
                        Assert.Equal(5, OrderValue("select status from tbl_ser_order where ord_no = @p0", b))
                        Assert.Equal("R", OrderValue("select tech_accept from tbl_ser_order_alloc where ord_no = @p0 and alloc_count = 2", b))
                        Assert.Equal(0, handler.listDatatoAcceptTechnician("W11A", "T11A").Tables(0).Rows.Count)
                        ' Sets driver D11 directly on a and c. The allocation view shows c, while
                        ' a, now at 4, is returned only when the extra argument "Y" is passed.
                        SqlHelper.ExecuteNonQuery(OrdersDb(), CommandType.Text, "update tbl_ser_order set fwd_drv = @p0 where ord_no in (@p1, @p2)", _
                            New SqlParameter("@p0", "D11"), New SqlParameter("@p1", a), New SqlParameter("@p2", c))
                        Assert.Equal("Driver 11", handler.listDatatoallocatedDriverAllocation(c).Tables(0).Rows(0)("drv_name"))
                        Assert.Equal(0, handler.listDatatoallocatedDriverAllocation(a).Tables(0).Rows.Count)
                        Assert.Equal(1, handler.listDatatoallocatedDriverAllocation(a, "Y").Tables(0).Rows.Count)
                    End Sub)
    End Sub

End Class

Public Class ServiceOrdersReturnLogisticsTests

    <Fact>
    Public Sub ReturnsRepairedOrdersToTheShowroom()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        AddWorkLocation("W12A", "Workshop 12A")
                        AddWorkLocation("S12A", "Showroom 12A")
                        AddOrderRow("tbl_mst_driver", "drv_code,drv_name", "D12", "Driver 12")
                        Dim handler As New clsSerOrderHandler
                        Dim a As String = BookOrder("S12A", "W12A", "SN12A1", 1201, 12)
                        Dim b As String = BookOrder("S12A", "W12A", "SN12A2", 1201, 12)
                        Dim rows = handler.listDatatoallocDriverLogistics("W12A").Tables(0).Rows
                        Assert.Equal(2, rows.Count)
                        Assert.Equal("Showroom 12A", rows(0)("del"))
                        ' Allocation moves each order from 12 to 13. The waybill argument is
                        ' optional, and a repeat for b returns False.
                        Assert.True(handler.updateAllocateDriverLogistic(a, 12, 13, "W12A", "L12", "D12", "AWB12"))
                        Assert.True(handler.updateAllocateDriverLogistic(b, 12, 13, "W12A", "L12", "D12"))
                        Assert.False(handler.updateAllocateDriverLogistic(b, 12, 13, "W12A", "L12", "D12"))
                        rows = handler.listDatatoallocatedDriverLogistic("W12A", a & "','" & b).Tables(0).Rows
                        Assert.Equal(2, rows.Count)
                        Assert.Equal("Customer 1201", rows(0)("custName"))
                        Assert.Equal(2, handler.listAllocatedReturnDrivers("W12A", "D12", Date.Today.ToString()).Tables(0).Rows.Count)
                        ' Gives b an out time of 21:00 and a one of 09:00. The interval query for
                        ' today is expected to return a first.
                        SqlHelper.ExecuteNonQuery(OrdersDb(), CommandType.Text, "update tbl_ser_order set logistic_out_dt = @p0 where ord_no = @p1", _
                            New SqlParameter("@p0", Date.Today.AddHours(21)), New SqlParameter("@p1", b))
                        SqlHelper.ExecuteNonQuery(OrdersDb(), CommandType.Text, "update tbl_ser_order set logistic_out_dt = @p0 where ord_no = @p1", _
                            New SqlParameter("@p0", Date.Today.AddHours(9)), New SqlParameter("@p1", a))
                        rows = handler.listAllocatedReturnDriversInterval("W12A", "D12", Date.Today.ToString(), Date.Today.ToString()).Tables(0).Rows
                        Assert.Equal(a, rows(0)("ord_no"))
                        Assert.Equal(2, handler.listDatatoacceptDriverShowroom("S12A", "D12").Tables(0).Rows.Count)
                        ' Accepting at the showroom moves both orders from 13 to 14. Both then
                        ' appear in the box-number list until update_boxno gives a its box, after
                        ' which b is first.
                        Assert.True(handler.updateAcceptDriverShowroom(a, 13, 14, "S12A", "U1"))
                        Assert.True(handler.updateAcceptDriverShowroom(b, 13, 14, "S12A", "U1"))
                        rows = handler.listDatatoChangeBoxNoDriverShowroom("S12A", "D12").Tables(0).Rows
                        Assert.Equal(2, rows.Count)
                        Assert.True(handler.update_boxno(a, "BX12"))
                        Assert.Equal(b, handler.listDatatoChangeBoxNoDriverShowroom("S12A", "D12").Tables(0).Rows(0)("ord_no"))
                    End Sub)
    End Sub

End Class

Public Class ServiceOrdersWaitingTests

    <Fact>
    Public Sub SetsAndReadsTheWaitingFlag()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        Dim handler As New clsSerOrderHandler
                        Assert.Equal("000", handler.getWaiting("S13A0000001"))
                        Assert.Equal(0, handler.setWaiting("S13A0000001", "Y"))
                        Assert.Equal("Y", handler.getWaiting("S13A0000001"))
                        handler.setWaiting("S13A0000001", "N")
                        Assert.Equal("N", handler.getWaiting("S13A0000001"))
                    End Sub)
    End Sub

End Class

Public Class ServiceOrdersAccessoryTests

    <Fact>
    Public Sub ExchangesTheAccessoryOfAnOrder()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ' Showroom S14A holds 4 of the accessory ACC14S and 0 of the order's own
                        ' stock code STKSN14A1.
                        AddOrderRow("tbl_gen_stock_on_hand", "loc_code,stk_code,mobile_type,qty", "S14A", "ACC14S", "N", 4)
                        AddOrderRow("tbl_gen_stock_on_hand", "loc_code,stk_code,mobile_type,qty", "S14A", "STKSN14A1", "N", 0)
                        Dim handler As New clsSerOrderHandler
                        Dim ordNo As String = BookOrder("S14A", "W14A", "SN14A1", 1401)
                        ' The exchange returns 1 and puts ACC14S on the order. Stock of ACC14S
                        ' goes from 4 to 3 and STKSN14A1 from 0 to 1. Repeating the same exchange
                        ' returns 0.
                        Assert.Equal(1, handler.adjust_ser_order_Acc("S14A", "ACC14S", "STKSN14A1", "SN14A1", ordNo))
                        Assert.Equal("ACC14S", OrderValue("select stk_code from tbl_ser_order where ord_no = @p0", ordNo))
                        Assert.Equal(3, OrderValue("select qty from tbl_gen_stock_on_hand where loc_code = 'S14A' and stk_code = @p0", "ACC14S"))
                        Assert.Equal(1, OrderValue("select qty from tbl_gen_stock_on_hand where loc_code = 'S14A' and stk_code = @p0", "STKSN14A1"))
                        Assert.Equal(0, handler.adjust_ser_order_Acc("S14A", "ACC14S", "STKSN14A1", "SN14A1", ordNo))
                    End Sub)
    End Sub

End Class

Public Class ServiceOrdersCorrectionTests

    <Fact>
    Public Sub CorrectsOpenOrdersOnly()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        Dim handler As New clsSerOrderHandler
                        Dim ordNo As String = BookOrder("S15A", "W15A", "SN15A1", 1501, 4)
                        Dim line As clsSerOrdEstimateDet = Nothing
                        handler.InsertSOEstimateData(NewEstimate(ordNo, line, 1, "P15"), line, 4, 4, "Technician", "", "")
                        Dim hdr As New clsSerOrdEstimateHdr With {.ord_no = ordNo, .user_code = "T1", .loc_code = "W15A"}
                        handler.UpdateStatus(hdr, 4, 20, "Quality")
                        handler.UpdateStatus(hdr, 20, 12, "Logistics_Out")
                        Assert.Equal("-1", handler.fixErrorsOrderCheck("S15A9999999").Tables(0).Rows(0)("result"))
                        Assert.Equal("1", handler.fixErrorsOrderCheck(ordNo).Tables(0).Rows(0)("result"))
                        ' Each fix call takes a raw SET fragment such as "remarks = 'Fixed'" along
                        ' with the user. The order row, its model and the estimate header change
                        ' as the assertions below show.
                        handler.fixErrorsOrder(ordNo, "remarks = 'Fixed'", "ADM")
                        handler.fixErrorsModelStock(ordNo, "model_code = 'MD15'", "ADM")
                        handler.fixErrorsEstimate(ordNo, "labour_charge = 7", "ADM")
                        Assert.Equal("Fixed", OrderValue("select remarks from tbl_ser_order where ord_no = @p0", ordNo))
                        Assert.Equal("MD15", OrderValue("select model_code from tbl_ser_order where ord_no = @p0", ordNo))
                        Assert.Equal(7D, CDec(OrderValue("select labour_charge from tbl_ser_ord_estimate_hdr where ord_no = @p0", ordNo)))
                        ' After forcing status 4, the highest event sequence number is 2 and only
                        ' one status row has no logout time.
                        handler.fixOrderStatus(ordNo, "4")
                        Assert.Equal(4, OrderValue("select status from tbl_ser_order where ord_no = @p0", ordNo))
                        Assert.Equal(2, OrderValue("select max(event_seq_no) from tbl_ser_order_status where ord_no = @p0", ordNo))
                        Assert.Equal(1, OrderValue("select count(*) from tbl_ser_order_status where ord_no = @p0 and logout_dt is null", ordNo))
                        handler.fixOrderStatus(ordNo, "14")
                        Assert.Equal(14, OrderValue("select status from tbl_ser_order where ord_no = @p0", ordNo))
                        ' Once the order is forced to status 15, the check returns "0" and
                        ' fixErrorsOrder leaves the remarks at "Fixed".
                        SqlHelper.ExecuteNonQuery(OrdersDb(), CommandType.Text, "update tbl_ser_order set status = 15 where ord_no = @p0", New SqlParameter("@p0", ordNo))
                        Assert.Equal("0", handler.fixErrorsOrderCheck(ordNo).Tables(0).Rows(0)("result"))
                        handler.fixErrorsOrder(ordNo, "remarks = 'Late'", "ADM")
                        Assert.Equal("Fixed", OrderValue("select remarks from tbl_ser_order where ord_no = @p0", ordNo))
                    End Sub)
    End Sub

End Class

Public Class ServiceOrdersReportTests

    <Fact>
    Public Sub ReportsChargesAndStockAuditTrail()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        Dim handler As New clsSerOrderHandler
                        Dim ordNo As String = BookOrder("S16A", "W16A", "SN16A1", 1601, 4)
                        Dim line As clsSerOrdEstimateDet = Nothing
                        handler.InsertSOEstimateData(NewEstimate(ordNo, line, 1, "P16"), line, 4, 4, "Technician", "", "")
                        Dim today As String = Date.Today.ToString("dd/MM/yyyy")
                        Dim row = handler.OrdersCharges(today, today).Tables(0).Select("ord_no = '" & ordNo & "'")(0)
                        Assert.Equal(17.5D, CDec(row("total_charge")))
                        ' The 2008 report for tomorrow to the day after does not include an order
                        ' booked today.
                        Assert.Equal(0, handler.OrdersCharges2008(Date.Today.AddDays(1).ToString("dd/MM/yyyy"), Date.Today.AddDays(2).ToString("dd/MM/yyyy")).Tables(0).Select("ord_no = '" & ordNo & "'").Length)
                        ' Three audit rows are added, from yesterday at 09:00, today at 10:00 and
                        ' five days ago. The range from yesterday to today should return the first
                        ' two, with today's quantity 5 in the first row.
                        AddOrderRow("audit_tbl_gen_stock_on_hand", "audit_changed,audit_log_type,audit_stk_code,audit_qty,audit_loc_code,audit_user", Date.Today.AddDays(-1).AddHours(9), "UPDATE", "P16", 3, "W16A", "U1")
                        AddOrderRow("audit_tbl_gen_stock_on_hand", "audit_changed,audit_log_type,audit_stk_code,audit_qty,audit_loc_code,audit_user", Date.Today.AddHours(10), "INSERT", "P16", 5, "W16A", "U1")
                        AddOrderRow("audit_tbl_gen_stock_on_hand", "audit_changed,audit_log_type,audit_stk_code,audit_qty,audit_loc_code,audit_user", Date.Today.AddDays(-5), "INSERT", "P16", 1, "W16A", "U1")
                        Dim rows = handler.auditReport("W16A", "P16", Date.Today.AddDays(-1).ToString("dd/MM/yyyy"), today).Tables(0).Rows
                        Assert.Equal(2, rows.Count)
                        Assert.Equal(5, rows(0)("audit_qty"))
                    End Sub)
    End Sub

End Class

Public Class ServiceOrdersEstimateViewTests

    <Fact>
    Public Sub ShowsTheEstimateHeaderAndLines()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        For Each g As String() In {New String() {"symp", "SY17", "No power"}, New String() {"faul", "FA17", "Board"}}
                            AddOrderRow("tbl_mst_group", "gp_code_def,gp_code,gp_desc", g(0), g(1), g(2))
                        Next
                        AddOrderRow("tbl_mst_stock", "stk_code,cat_code,stk_desc,upd_by,lty_per", "P17A", "02", "Charger IC", "U1", 0)
                        AddOrderRow("tbl_mst_stock", "stk_code,cat_code,stk_desc,upd_by,lty_per", "P17B", "02", "Speaker", "U1", 0)
                        Dim handler As New clsSerOrderHandler
                        Dim ordNo As String = BookOrder("S17A", "W17A", "SN17A1", 1701, 4)
                        Dim line As clsSerOrdEstimateDet = Nothing
                        For i As Integer = 1 To 2
                            Dim hdr As clsSerOrdEstimateHdr = NewEstimate(ordNo, line, i, If(i = 1, "P17A", "P17B"))
                            line.sympt_code = "SY17"
                            line.fault_code = "FA17"
                            line.qty_received = CStr(i)
                            handler.InsertSOEstimateData(hdr, line, 4, 4, "Technician", "", "")
                        Next
                        ' The header and detail readers are each closed before the next one opens.
                        ' The detail reader gives the group descriptions and exactly two rows.
                        Dim reader As SqlDataReader = New clsSerOrdEstimateHdrHandler().listdata(ordNo)
                        Assert.True(reader.Read())
                        Assert.Equal("Board", reader("tech_rmk"))
                        reader.Close()
                        reader = New clsSerOrdEstimateDetHandler().listdata(ordNo)
                        Assert.True(reader.Read())
                        Assert.Equal("No power", reader("sympt_desc"))
                        Assert.Equal("Board", reader("fault_Desc"))
                        Assert.True(reader.Read())
                        Assert.False(reader.Read())
                        reader.Close()
                        Dim rows = New clsSerOrdEstimateDetHandler().ListDataforSONum(ordNo).Tables(0).Rows
                        Assert.Equal(1, rows.Count)
                        Assert.Equal("Charger IC", rows(0)("stk_desc"))
                        Assert.Equal(1, rows(0)("qty_request"))
                    End Sub)
    End Sub

End Class

Public Class ServiceOrdersClosedRepairTests

    <Fact>
    Public Sub BooksAClosedRepairWithItsInvoice()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        Dim cso As New clsCSO With {.custm_name = "Walk-in 18", .custm_phone = "5551800", .mobile_slno = "SN18A1", .model_code = "MD1", _
                            .line_no = "1", .strSymptomCode = "SY1", .strFaultcode = "FA1", .strPartcode = "P18", .strQty = "1", .spares_charge = "4", _
                            .chargeable = "Y", .show_in_bill = "Y", .loc_code = "S18A", .wksp_code = "S18A", .shwLocCode = "S18A", .created_by = "U1", _
                            .user_code = "U1", .tech_code = "T18", .labor_cost = 3, .spares_total_cost = 4, .billing_type = "C"}
                        Dim handler As New clsCSOHandler
                        ' InsertData reports through the object itself: error_msg, strordno and
                        ' strinvno are filled in rather than returned.
                        handler.InsertData(cso)
                        Assert.Equal("", cso.error_msg)
                        Assert.Equal("S18A000001", cso.strordno)
                        Assert.Equal(15, OrderValue("select status from tbl_ser_order where ord_no = @p0", cso.strordno))
                        Assert.Equal(7D, CDec(OrderValue("select grand_total from tbl_ser_invoice_hdr where inv_no = @p0 and ord_no = @p1", cso.strinvno, cso.strordno)))
                        Assert.Equal("P18", OrderValue("select stk_code from tbl_ser_invoice_det where inv_no = @p0", cso.strinvno))
                        Assert.Equal("Walk-in 18", OrderValue("select c.custm_name from tbl_mst_customer c inner join tbl_ser_order o on o.custm_code = c.custm_code where o.ord_no = @p0", cso.strordno))
                    End Sub)
    End Sub

    <Fact>
    Public Sub RefusesAPhoneWithAnOpenOrder()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        BookOrder("S18B", "W18B", "SN18B1", 1801)
                        Dim cso As New clsCSO With {.custm_name = "Walk-in", .mobile_slno = "SN18B1", .line_no = "1", .strQty = "1", .spares_charge = "0", .shwLocCode = "S18B"}
                        Call New clsCSOHandler().InsertData(cso)
                        Assert.NotEqual("", cso.error_msg)
                        Assert.Equal("", cso.strordno)
                        Assert.Equal(1, OrderValue("select count(*) from tbl_ser_order where mobile_slno = @p0", "SN18B1"))
                    End Sub)
    End Sub

End Class

Public Class ServiceOrdersFollowUpTests

    <Fact>
    Public Sub RecordsTheFollowUpAndItsAnswers()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        Dim handler As New clsSerCCHdrHandler
                        Dim follow As New clsSerCCHdr With {.ord_no = "S19A0000001", .trn_dt = Date.Today, .custm_code = 1901, .cross_sel_access = "Case", _
                            .cross_sel_model = "MD2", .cross_sel_atchmt = "N", .cross_sel_remarks = "Wants a case", .loc_code = "S19A", .user_code = "CC1"}
                        Assert.Equal(0, handler.CheckExist("S19A0000001"))
                        Assert.True(handler.InsertData(follow, "Q1", "Good"))
                        Assert.True(handler.InsertData(follow, "Q2", "Fast"))
                        Assert.Equal(1, handler.CheckExist("S19A0000001"))
                        Assert.Equal(2, OrderValue("select count(*) from tbl_ser_cc_det where ord_no = @p0", "S19A0000001"))
                        Dim loaded As New clsSerCCHdr With {.ord_no = "S19A0000001"}
                        handler.LoadData(loaded)
                        Assert.Equal("Wants a case", loaded.cross_sel_remarks)
                        Assert.Equal(1901, loaded.custm_code)
                    End Sub)
    End Sub

End Class

Public Class ServiceOrdersSwapTests

    <Fact>
    Public Sub ListsThePoolAndSwapsAPhoneOnAnOrder()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        AddWorkLocation("W20A", "Workshop 20A")
                        For Each p As String() In {New String() {"SW20A", "BX1"}, New String() {"SW20B", ""}, New String() {"SW20C", ""}}
                            AddOrderRow("tbl_ser_swap_rec", "mobile_slno,loc_code,model_code,stk_code,box_no,repair_status_type", p(0), "W20A", "MD1", "STK20", p(1), "OK")
                        Next
                        AddOrderRow("tbl_mst_stock", "stk_code,cat_code,stk_desc,upd_by,lty_per", "P20", "02", "Antenna", "U1", 0)
                        Dim handler As New clsSwapTransationHandler
                        ' The plain pool list returns all three phones. The general-warranty list
                        ' with "N" returns 2, and list_swap_wks is cast to a DataSet.
                        Assert.Equal(3, handler.GetSwapPhoneList("W20A", "MD1", "OK", "", "").Tables(0).Rows.Count)
                        Assert.Equal(2, handler.GetSwapPhoneListGenWty("W20A", "", "", "N", "").Tables(0).Rows.Count)
                        Assert.Equal(3, CType(handler.list_swap_wks("OK", "MD1", "", "W"), DataSet).Tables(0).Rows.Count)
                        ' Updating an existing pool phone returns True, and an unknown serial
                        ' returns False. The detail for SW20B then shows the new box BX2 and the
                        ' location W20A.
                        Assert.True(handler.UpdateSwapRecord("SW20B", "BX2", "OK", "U1"))
                        Assert.True(handler.__UpdateSwapRecord("W20A", "SW20C", "", "REPAIR", "U1"))
                        Assert.False(handler.UpdateSwapRecord("SW20Z", "BX9", "OK", "U1"))
                        Dim detail = handler.GetSwapRecPhoneDetail("SW20B")
                        Assert.Equal("BX2", detail.strBoxNo)
                        Assert.Equal("W20A", detail.strLocCode)
                        Dim ordNo As String = BookOrder("S20A", "W20A", "SN20A1", 2001, 4)
                        Assert.Equal(1, CType(handler.list_swap_wks_order2008("4", "MD1", "W20A", "N"), DataSet).Tables(0).Rows.Count)
                        Assert.Equal("N", handler.GetServiceOrderDataForSwap(ordNo).strSwapStatus)
                        ' Swapping to an unknown pool phone returns False. Swapping to SW20A marks
                        ' the order with swap status "Y" and stores the remark. The faulty phone
                        ' SN20A1 gets a record with repaired status FAULTY, and SW20A's detail
                        ' then has an empty model code.
                        Assert.False(handler.SwappingMobiles(ordNo, "FAULTY", "SW20Z", "", "W20A", "U1"))
                        Assert.True(handler.SwappingMobiles(ordNo, "FAULTY", "SW20A", "Same model", "W20A", "U1"))
                        Assert.Equal("SW20A", New clsSerOrderHandler().GetMobSlNoAfterSwap(ordNo))
                        Dim data = handler.GetServiceOrderDataForSwap(ordNo)
                        Assert.Equal("Y", data.strSwapStatus)
                        Assert.Equal("SW20A", data.strSwappedMobileSlno)
                        Assert.Equal("Same model", data.strSwappedRemarks)
                        Assert.Equal("FAULTY", handler.GetSwapRecPhoneDetail("SN20A1").strRepairedStatus)
                        Assert.Equal("", handler.GetSwapRecPhoneDetail("SW20A").strModelCode)
                        Assert.Equal(1, CType(handler.list_swap_wks_order("4", "MD1", "W20A", "Y"), DataSet).Tables(0).Rows.Count)
                        ' A second swap, with a reason, replaces SW20A with SW20B. SW20A's record
                        ' becomes FAULTY, and the order now reports SW20B.
                        Assert.True(handler.SwappingMobilesReason(ordNo, "FAULTY", "SW20B", "", "W20A", "U1", "No parts", "Y"))
                        Assert.Equal("FAULTY", handler.GetSwapRecPhoneDetail("SW20A").strRepairedStatus)
                        Assert.Equal("SW20B", New clsSerOrderHandler().GetMobSlNoAfterSwap(ordNo))
                        Assert.True(handler.IsSparePart("P20"))
                        Assert.False(handler.IsSparePart("SW20B"))
                        Dim line As clsSerOrdEstimateDet = Nothing
                        ' An estimate must exist before ChangeSerLevelSerCode, which changes the
                        ' header's service code from SC1 to SC2.
                        Call New clsSerOrderHandler().InsertSOEstimateData(NewEstimate(ordNo, line, 1, "P20"), line, 4, 4, "Technician", "", "")
                        handler.ChangeSerLevelSerCode(ordNo, "2", "SC2")
                        Assert.Equal("SC2", OrderValue("select ser_code from tbl_ser_ord_estimate_hdr where ord_no = @p0", ordNo))
                    End Sub)
    End Sub

End Class
