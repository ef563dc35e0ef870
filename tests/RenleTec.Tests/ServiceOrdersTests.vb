Imports System.Data.SqlClient

''' <summary>
''' Rows the service-order jobs read that no job of theirs writes (customers, locations, users,
''' drivers, groups, stock), parameterised inserts; and an order booked through the showroom's own
''' booking job, as the booking page fills it.
''' </summary>
Friend Module ServiceOrderRows

    Function Connection() As String
        Return System.Configuration.ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString())
    End Function

    Sub Insert(ByVal table As String, ByVal columns As String, ByVal ParamArray values() As Object)
        Dim names As New List(Of String)
        Dim parameters As New List(Of SqlParameter)
        For i As Integer = 0 To values.Length - 1
            names.Add("@p" & i)
            parameters.Add(New SqlParameter("@p" & i, values(i)))
        Next
        SqlHelper.ExecuteNonQuery(Connection(), CommandType.Text, _
            "insert into " & table & " (" & columns & ") values (" & String.Join(",", names) & ")", parameters.ToArray())
    End Sub

    ''' <summary>A value read back with a parameterised query.</summary>
    Function Value(ByVal sql As String, ByVal ParamArray values() As Object) As Object
        Dim parameters As New List(Of SqlParameter)
        For i As Integer = 0 To values.Length - 1
            parameters.Add(New SqlParameter("@p" & i, values(i)))
        Next
        Return SqlHelper.ExecuteScalar(Connection(), CommandType.Text, sql, parameters.ToArray())
    End Function

    Sub Location(ByVal code As String, ByVal name As String, Optional ByVal level As Integer = 1)
        Insert("tbl_mst_location", "loc_code,loc_name,loc_type,wksp_level", code, name, code.Substring(0, 1), level)
    End Sub

    Sub User(ByVal code As String, ByVal loc As String, ByVal type As String)
        Insert("tbl_mst_user", "user_code,user_name,loc_code,user_type,active", code, "Name " & code, loc, type, "Y")
    End Sub

    ''' <summary>Books an order through InsertData and brings it to the status given.</summary>
    Function Book(ByVal shw As String, ByVal wksp As String, ByVal serial As String, ByVal custm As Integer, _
                  Optional ByVal status As Integer = 1, Optional ByVal tech As String = "") As String
        If CInt(Value("select count(*) from tbl_mst_customer where custm_code = @p0", custm)) = 0 Then
            Insert("tbl_mst_customer", "custm_code,custm_name,phone1,phone2", custm, "Customer " & custm, "555" & custm, "")
        End If
        Dim order As New clsSerOrder
        For Each p As Reflection.PropertyInfo In GetType(clsSerOrder).GetProperties()
            If p.PropertyType Is GetType(String) AndAlso p.CanWrite Then p.SetValue(order, "", Nothing)
        Next
        order.custm_code = custm
        order.billing_type = "W"
        order.stk_code = "STK" & serial
        order.mobile_slno = serial
        order.model_code = "MD1"
        order.estimate = "0"
        order.rpt_problem = "No power"
        order.loc_code_deliv = shw
        order.wksp_code = wksp
        order.atchmt = "N"
        order.tech_code = tech
        order.status = 1
        order.loc_code = shw
        order.user_code = "U1"
        order.created_by = "U1"
        order.backupreq = "N"
        order.deliv_date = Date.Today.AddDays(3).ToString()
        Dim warranty As New clsgenWarranty
        warranty.fcc_set = "F1"
        warranty.void_wty = "N"
        warranty.upd_by = "U1"
        warranty.upd_dt = Date.Now
        warranty.wty_pop = "12:00:00 AM"
        Dim first As New clsSerOrderStatus
        first.department = "Showroom"
        first.event_seq_no = 1
        first.login_dt = Date.Now
        Dim handler As New clsSerOrderHandler
        Dim ordNo As String = handler.InsertData(order, warranty, first)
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
    Function Estimate(ByVal ordNo As String, ByRef line As clsSerOrdEstimateDet, ByVal lineNo As Integer, ByVal part As String) As clsSerOrdEstimateHdr
        Dim hdr As New clsSerOrdEstimateHdr
        hdr.ord_no = ordNo
        hdr.ser_code = "SC1"
        hdr.ser_level = "1"
        hdr.labour_charge = 5
        hdr.total_spares_charge = 12.5
        hdr.custm_approved = "N"
        hdr.qlty_approved_status = "N"
        hdr.tech_rmk = "Board"
        hdr.loc_code = "W9"
        hdr.user_code = "T1"
        line = New clsSerOrdEstimateDet
        line.line_no = lineNo.ToString()
        line.sympt_code = "SY1"
        line.fault_code = "FA1"
        line.part_code = part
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

    <Fact>
    Public Sub BooksOrdersAtAShowroomAReceptionAndAyarWithWarrantyAndFirstStatus()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        Dim handler As New clsSerOrderHandler
                        Assert.Equal("S1B0000001", handler.GetNextServiceOrderNumber("S1B"))
                        Dim first As String = Book("S1B", "W1B", "SN1B1", 101)
                        Assert.Equal("S1B0000001", first)
                        Dim order As New clsSerOrder With {.ord_no = first}
                        handler.LoadData(order)
                        Dim warranty As New clsgenWarranty With {.fcc_set = "F2", .void_wty = "Y", .upd_by = "U2", .upd_dt = Date.Now, .wty_pop = "12:00:00 AM"}
                        Dim status As New clsSerOrderStatus With {.department = "Reception", .event_seq_no = 1, .login_dt = Date.Now}
                        order.ord_no = ""
                        order.mobile_slno = "SN1B2"
                        order.deliv_date = Date.Today.ToString()
                        Assert.Equal("S1B0000002", handler.RecInsertData(order, warranty, status))
                        order.mobile_slno = "SN1B3"
                        Assert.Equal("S1B0000003", handler.InsertDataAyar(order, warranty, status))
                        Assert.Equal("S1B0000004", handler.GetNextServiceOrderNumber("S1B"))
                        Assert.Equal("F2", Value("select fcc_set from tbl_gen_warranty where mobile_slno = @p0", "SN1B3"))
                        Assert.Equal("S1B0000003", Value("select last_ser_ord_no from tbl_gen_warranty where mobile_slno = @p0", "SN1B3"))
                        Assert.Equal("Reception", Value("select department from tbl_ser_order_status where ord_no = @p0 and event_seq_no = 1", "S1B0000002"))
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
                        Dim ordNo As String = Book("S2A", "W2A", "SN2A1", 201)
                        Dim order As New clsSerOrder With {.ord_no = ordNo}
                        Assert.True(handler.LoadData(order))
                        Assert.Equal("SN2A1", order.mobile_slno)
                        order.remarks = "Screen cracked"
                        order.fwd_drv_alloc_dt = Date.Now
                        order.logistic_in_dt = Date.Now
                        order.logistic_out_dt = Date.Now
                        Assert.True(handler.UpdateData(order))
                        Assert.True(handler.update_deliv_date(ordNo, New Date(2026, 3, 7).ToString()))
                        Assert.Equal(1, handler.ChangeBillingType(ordNo, "C"))
                        Dim row = handler.listData().Tables(0).Select("ord_no = '" & ordNo & "'")(0)
                        Assert.Equal("Screen cracked", row("remarks"))
                        Assert.Equal("C", row("billing_type"))
                        handler.LoadData(order)
                        Assert.Equal(New Date(2026, 3, 7), CDate(order.deliv_date))
                    End Sub)
    End Sub

    <Fact>
    Public Sub ChecksAnOrderItsPhoneAndItsWorkshop()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        Location("W2B", "Workshop 2B", 2)
                        Insert("tbl_mst_brand", "brand_code,brand_name", "BR2", "Brand 2")
                        Insert("tbl_mst_model", "model_code,model_desc,brand_code", "MD1", "Model 1", "BR2")
                        Dim handler As New clsSerOrderHandler
                        Dim ordNo As String = Book("S2B", "W2B", "SN2B1", 202)
                        Dim ds As DataSet = handler.ValidateOrder(ordNo)
                        Assert.Equal("Workshop 2B", ds.Tables(0).Rows(0)("loc_name"))
                        Assert.Equal(0, handler.ValidateOrder("NOSUCH").Tables(0).Rows.Count)
                        Assert.Equal("BR2", handler.getBrand(ordNo))
                        Assert.Equal(1, handler.CheckClosedSO("SN2B1"))
                        Assert.True(handler.chekc_mobl_slno("SN2B1"))
                        Assert.False(handler.chekc_mobl_slno("SN2B9"))
                        Assert.Equal(0, handler.CheckExists(ordNo))
                        Assert.Equal(1, handler.CheckForUpdate(ordNo, "1,2"))
                        Assert.Equal(0, handler.CheckForUpdate(ordNo, "2,3"))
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
                        User("T3A", "W3A", "U006")
                        User("T3B", "W3A", "U006")
                        User("T3C", "W3A", "U010")
                        Dim handler As New clsSerOrderHandler
                        Dim ordNo As String = Book("S3A", "W3A", "SN3A1", 301, 4, "T3A")
                        Dim reader As SqlDataReader = handler.listSOTechnician(ordNo)
                        Assert.True(reader.Read())
                        Assert.Equal("Name T3A", reader("tech_name"))
                        Assert.Equal(4, reader("lastStatus"))
                        Assert.Equal(1, reader("statusCount"))
                        Assert.Equal("F1", reader("fcc_set"))
                        reader.Close()
                        reader = handler.listSOTechnicianNOL(ordNo)
                        Assert.True(reader.Read())
                        Assert.Equal(DBNull.Value, reader("wty_nol_start_dt"))
                        reader.Close()
                        Dim techs = handler.GetAyarTech("W3A").Tables(0)
                        Assert.Equal(2, techs.Rows.Count)
                        Assert.Equal("T3B", techs.Rows(1)("user_code"))
                        Assert.Equal(0, handler.GetMaxLineNo(ordNo))
                        Dim line As clsSerOrdEstimateDet = Nothing
                        Assert.True(handler.InsertSOEstimateData(Estimate(ordNo, line, 7, "P3"), line, 4, 4, "Technician", "", ""))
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
                            Insert("tbl_mst_group", "gp_code_def,gp_code,gp_desc", g(0), g(1), g(2))
                        Next
                        Insert("tbl_mst_stock", "stk_code,cat_code,stk_desc,sel_price,upd_by,lty_per", "P4A", "02", "Charger IC", 3.5, "U1", 0)
                        Insert("tbl_gen_stock_on_hand", "loc_code,stk_code,mobile_type,qty", "W4A", "P4A", "N", 2)
                        Insert("tbl_ser_cct_ref", "model_code,stk_code,cct_ref,repair_module", "MD4", "P4A", "C100", "RM1")
                        Insert("tbl_ser_cct_ref", "model_code,stk_code,cct_ref,repair_module", "MD4", "P4A", "C200", "RM2")
                        Dim handler As New clsSerOrderHandler
                        Dim result = handler.ValidateSODetails("SY4A,SY4B", "FA4A,FA4B", "P4A,P4A", "2,3", "W4A")
                        Assert.Equal("Y,Y", result.sSymptomCodeResult)
                        Assert.Equal("No power,No sound", result.sSymptomCodeDesc)
                        Assert.Equal("Y,N", result.sFaultCodeResult)
                        Assert.Equal("Y,Y", result.sPartCodeResult)
                        Assert.Equal("3.500,3.500", result.sPartCodePrice)
                        Assert.Equal("Y,N", result.sQtyResult)
                        Assert.Equal("True", result.sError)
                        Assert.Equal("False", handler.ValidateSODetails2("SY4A", "FA4A", "P4A", "1", "W4A").sError)
                        Dim cct As String = "", modules As String = ""
                        handler.GetCCTRepairModules("P4A", "MD4", cct, modules)
                        Assert.Equal("C100,C200", cct)
                        Assert.Equal("RM1,RM2", modules)
                        handler.ValidateCCTRepairModules("P4A", "MD4", "C200", "RM9", cct, modules)
                        Assert.Equal("Y", cct)
                        Assert.Equal("N", modules)
                    End Sub)
    End Sub

End Class
