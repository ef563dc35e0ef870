Imports System.Data.SqlClient

''' <summary>
''' Rows the service-report tests share. Service orders and their part lines are made by
''' parameterised INSERTs (the order jobs have tests of their own); stock and models through the
''' product jobs (ProductsData).
''' </summary>
Friend Module ServiceReportsData

    ''' <summary>
    ''' Inserts a location whose name is the code plus " place". Reports that print a workshop or
    ''' showroom name are checked against that text, for example "RB1W place". The type is stored as
    ''' given; these tests pass "W", "S" or "G".
    ''' </summary>
    Sub Location(ByVal code As String, ByVal type As String)
        ProductsData.Exec("insert into tbl_mst_location (loc_code, loc_name, loc_type) values (@p0, @p1, @p2)", code, code & " place", type)
    End Sub

    ''' <summary>
    ''' Inserts an active user named by the code plus " name" and tied to one location. The type
    ''' code decides which technician lists include the user: in the lookup test a "U006" user is
    ''' listed and a "U010" user at the same workshop is not.
    ''' </summary>
    Sub User(ByVal code As String, ByVal type As String, ByVal loc As String)
        ProductsData.Exec("insert into tbl_mst_user (user_code, user_name, user_type, loc_code, active) values (@p0, @p1, @p2, @p3, 'Y')", code, code & " name", type, loc)
    End Sub

    ''' <summary>An order of a phone at a workshop, received by showroom shw on trn with a technician.</summary>
    Sub Order(ByVal ord As String, ByVal slno As String, ByVal model As String, ByVal wksp As String, ByVal status As Integer,
              ByVal tech As String, ByVal trn As Date, Optional ByVal shw As String = "", Optional ByVal billing As String = "W")
        ' Quality-approval status is always 'P'. shw goes into loc_code and defaults to an empty
        ' string, not null. billing defaults to "W". The status number matters only to the report
        ' queries; across these tests, 15 counts as done and 4 as pending.
        ProductsData.Exec("insert into tbl_ser_order (ord_no, mobile_slno, model_code, wksp_code, status, tech_code, trn_dt, loc_code, billing_type, qlty_approved_status) " &
                          "values (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, 'P')", ord, slno, model, wksp, status, tech, trn, shw, billing)
    End Sub

    ''' <summary>Sets one column of an order.</summary>
    Sub SetOrder(ByVal ord As String, ByVal column As String, ByVal value As Object)
        ' The column name is pasted into the SQL text, so it must be a real column of
        ' tbl_ser_order. Only the value is sent as a parameter (@p1), with the order number as
        ' @p0.
        ProductsData.Exec("update tbl_ser_order set " & column & " = @p1 where ord_no = @p0", ord, value)
    End Sub

    ''' <summary>A part line of an order, issued at the order's workshop.</summary>
    Sub Part(ByVal ord As String, ByVal line As Integer, ByVal part As String, ByVal qty As Integer, ByVal charge As Decimal, Optional ByVal billing As String = "W")
        ' INSERT ... SELECT copies the workshop and model from the order row, so the order must be
        ' inserted first; if no order has that number, the SELECT yields nothing and no line is
        ' written. The one qty fills both the estimated and received quantity. Every line is
        ' chargeable, shown in the bill and active.
        ProductsData.Exec("insert into tbl_ser_ord_estimate_det (ord_no, line_no, part_code, qty_estimate, qty_received, spares_charge, chargeable, show_in_bill, billing_type, active, loc_code, model_code) " &
                          "select @p0, @p1, @p2, @p3, @p3, @p4, 'Y', 'Y', @p5, 'Y', wksp_code, model_code from tbl_ser_order where ord_no = @p0", ord, line, part, qty, charge, billing)
    End Sub

    ''' <summary>
    ''' Takes one column, as strings, from the rows that pass a DataTable.Select filter; an empty
    ''' filter keeps every row. Rows come back in the order the report filled the table, so equality
    ''' asserts also check the report's row order. A DBNull cell makes CStr throw.
    ''' </summary>
    Function Column(ByVal table As DataTable, ByVal name As String, Optional ByVal filter As String = "") As String()
        Return (From r As DataRow In table.Select(filter) Select CStr(r(name))).ToArray()
    End Function

End Module

Public Class ServiceReportsWorkshopModelTests

    <Fact>
    Public Sub CountsOrdersPerWorkshopAndModel()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ServiceReportsData.Location("RA1W", "W")
                        ' RA2 at 11 PM on 5 March must fall inside a range that ends #3/5/2026#,
                        ' so the end date has to cover the whole day. RA4 on 6 March falls
                        ' outside.
                        ServiceReportsData.Order("RA1", "RA-SN1", "RAM1", "RA1W", 15, "", #3/2/2026 10:00:00 AM#)
                        ServiceReportsData.Order("RA2", "RA-SN2", "RAM1", "RA1W", 4, "", #3/5/2026 11:00:00 PM#)
                        ServiceReportsData.Order("RA3", "RA-SN3", "RAM2", "RA1W", 4, "", #3/5/2026#)
                        ServiceReportsData.Order("RA4", "RA-SN4", "RAM2", "RA1W", 4, "", #3/6/2026#)
                        Dim rows As DataTable = New clsSerReportHandler().GetWkspModelWiseRep("RA1W", #3/1/2026#, #3/5/2026#, "W").Tables(0)
                        Assert.Equal({"RAM1", "RAM2"}, ServiceReportsData.Column(rows, "model_code"))
                        ' RAM1 holds RA1 (status 15) and RA2 (status 4), giving total 2, done 1
                        ' and pending 1.
                        Assert.Equal({"2", "1", "1"}, {CStr(rows.Rows(0)("total")), CStr(rows.Rows(0)("done")), CStr(rows.Rows(0)("pending"))})
                        ' RAM2 counts only RA3, because RA4 is a day past the range.
                        Assert.Equal(1, CInt(rows.Rows(1)("total")))
                        ' Every order here has billing "W" and the workshop has type "W"; with "G"
                        ' as the last argument, no rows are expected.
                        Assert.Empty(New clsSerReportHandler().GetWkspModelWiseRep("RA1W", #3/1/2026#, #3/5/2026#, "G").Tables(0).Rows)
                    End Sub)
    End Sub

End Class

Public Class ServiceReportsBounceTests

    <Fact>
    Public Sub ListsPhonesBackWithinTheBounceDays()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ServiceReportsData.Location("RB1W", "W")
                        ServiceReportsData.User("RBT1", "U006", "RB1W")
                        ServiceReportsData.User("RBT2", "U051", "RB1W")
                        ' RB-SN1 comes back on 12 March, 10 days after RB1, with a different
                        ' technician. RB-SN2 comes back the same day after an order on 2 January,
                        ' 69 days earlier.
                        ServiceReportsData.Order("RB1", "RB-SN1", "RBM", "RB1W", 15, "RBT1", #3/2/2026#)
                        ServiceReportsData.SetOrder("RB1", "wksp_rmk", "display")
                        ServiceReportsData.Order("RB2", "RB-SN1", "RBM", "RB1W", 4, "RBT2", #3/12/2026#)
                        ServiceReportsData.SetOrder("RB2", "sympt_code1", "S7")
                        ServiceReportsData.Order("RB3", "RB-SN2", "RBM", "RB1W", 15, "RBT2", #1/2/2026#)
                        ServiceReportsData.Order("RB4", "RB-SN2", "RBM", "RB1W", 4, "RBT1", #3/12/2026#)
                        Dim handler As New clsSerReportHandler
                        ' The date literals are month/day, so the range is 1 to 31 March. RB3 lies
                        ' before the range, so only the RB-SN1 pair is expected. The row mixes
                        ' both visits: both order numbers, the return's symptom S7, the first
                        ' visit's remark and technician, and the 10 days between them.
                        Dim old As DataRow = Assert.Single(handler.GetBounceTechnicianReport("'RBT1','RBT2'", #3/1/2026#, #3/31/2026#).Tables(0).Rows)
                        ' Both returns, RB2 and RB4, are dated 12 March, yet the 12-to-12 March
                        ' range is expected to give a single row.
                        Assert.Single(handler.GetBounceTechnicianReport2008("'RBT1','RBT2'", #3/12/2026#, #3/12/2026#).Tables(0).Rows)
                        Assert.Equal({"RB1", "RB2", "S7", "RB1W place", "RBT1 name", "display", "10"},
                                     {CStr(old("so")), CStr(old("sts_so")), CStr(old("sympt_code1")), CStr(old("ws")), CStr(old("tech")), CStr(old("wksp_rmk")), CStr(old("days"))})
                        ' The dates are day/month strings (1 to 31 March), and the bounce window
                        ' is a day count passed as a string. The RB-SN1 pair, 10 days apart, fits
                        ' inside 30 days; the RB-SN2 pair is 69 days apart and starts before the
                        ' range. bounceTech is RBT1, the technician of the first visit, even
                        ' though RBT2 handled the return.
                        Dim bounces As DataTable = handler.GetBounceTechnicianReportNew("'RBT1','RBT2'", "01/03/2026", "31/03/2026", "30").Tables(0)
                        Dim bounce As DataRow = Assert.Single(bounces.Rows)
                        Assert.Equal({"RB-SN1", "RB1", "RB2", "RBT1 name", "10"}, {CStr(bounce("slno")), CStr(bounce("so1")), CStr(bounce("sts_so")), CStr(bounce("bounceTech")), CStr(bounce("days"))})
                        ' With a 5-day window, the 10-day gap no longer qualifies, so only RBT1 is
                        ' asked for and nothing comes back.
                        Assert.Empty(handler.GetBounceTechnicianReportNew("'RBT1'", "01/03/2026", "31/03/2026", "5").Tables(0).Rows)
                        ' Returns an open SqlDataReader that the Using block closes. One
                        ' successful Read followed by a false Read proves there is exactly one
                        ' row.
                        Using techs As SqlDataReader = handler.GetTech4Bounce("RBT2")
                            Assert.True(techs.Read())
                            Assert.Equal("RBT2 name", techs("user_name"))
                            Assert.False(techs.Read())
                        End Using
                        ' The named argument skips the technician code. Both RB1W users, of types
                        ' U006 and U051, are expected.
                        Using techs As SqlDataReader = handler.GetTech4Bounce(strWkspLoc:="RB1W")
                            Assert.True(techs.Read() AndAlso techs.Read())
                            Assert.False(techs.Read())
                        End Using
                        ' With "S" as the third argument no row comes back, although RBT2 works at
                        ' RB1W, a type "W" location.
                        Using techs As SqlDataReader = handler.GetTech4Bounce("RBT2", "RB1W", "S")
                            Assert.False(techs.Read())
                        End Using
                    End Sub)
    End Sub

End Class

Public Class ServiceReportsLookupTests

    <Fact>
    Public Sub ListsTechniciansDriversAndSpareParts()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ServiceReportsData.Location("RC1W", "W")
                        ServiceReportsData.User("RCT1", "U006", "RC1W")
                        ServiceReportsData.User("RCT2", "U010", "RC1W")
                        ' RCD2 is inactive ('N'). Only RCD1 should appear in the driver list.
                        ProductsData.Exec("insert into tbl_mst_driver (drv_code, drv_name, active) values ('RCD1', 'Driver one', 'Y'), ('RCD2', 'Driver two', 'N')")
                        ProductsData.NewModel("RCM1", "RC phone", "RCB")
                        ' The first stock code has a leading L, which shows up in the description
                        ' check at the end.
                        ProductsData.NewStock("LRC-P1", "RCM1", "02", "3")
                        ProductsData.NewStock("RC-P2", "RCM1", "02", "4")
                        Dim handler As New clsSerReportHandler
                        ' Only RCT1 (type U006) is expected; RCT2 (type U010) at the same workshop
                        ' is not.
                        Using techs As SqlDataReader = handler.GetTech(strWkspLoc:="RC1W")
                            Assert.True(techs.Read())
                            Assert.Equal("RCT1", techs("user_code"))
                            Assert.False(techs.Read())
                        End Using
                        Dim drivers As New List(Of String)
                        Using reader As SqlDataReader = handler.GetDriver()
                            While reader.Read()
                                drivers.Add(CStr(reader("drv_code")))
                            End While
                        End Using
                        ' Checks membership only, so drivers elsewhere in the table do not break
                        ' the test. The inactive RCD2 must be absent.
                        Assert.Contains("RCD1", drivers)
                        Assert.DoesNotContain("RCD2", drivers)
                        Dim parts As DataTable = handler.GetSparePart().Tables(0)
                        ' The expected stk_desc takes the form "<code>: <stock code> item"; for
                        ' LRC-P1, the part before the colon lacks the leading L. The filter uses
                        ' DataTable expression syntax on stk_desc1 to keep only this test's two
                        ' parts.
                        Assert.Equal({"RC-P1: LRC-P1 item", "RC-P2: RC-P2 item"}, ServiceReportsData.Column(parts, "stk_desc", "stk_desc1 like '%RC-P%'"))
                    End Sub)
    End Sub

End Class

Public Class ServiceReportsTechnicianTests

    <Fact>
    Public Sub CountsAndListsTheOrdersOfTechnicians()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ServiceReportsData.Location("RD1W", "W")
                        ServiceReportsData.User("RDT1", "U006", "RD1W")
                        ServiceReportsData.User("RDT2", "U006", "RD1W")
                        ServiceReportsData.Order("RD1", "RD-SN1", "RDM1", "RD1W", 15, "RDT1", #4/1/2026#)
                        ServiceReportsData.Order("RD2", "RD-SN2", "RDM1", "RD1W", 4, "RDT1", #4/2/2026#)
                        ServiceReportsData.Order("RD3", "RD-SN3", "RDM2", "RD1W", 15, "RDT1", #4/2/2026#)
                        ServiceReportsData.Order("RD4", "RD-SN4", "RDM2", "RD1W", 15, "RDT2", #4/2/2026#)
                        ' Only RD3 gets an estimate header. Its total_spares_charge of 12 is read
                        ' back at the end.
                        ProductsData.Exec("insert into tbl_ser_ord_estimate_hdr (ord_no, labour_charge, total_spares_charge) values ('RD3', 5, 12)")
                        Dim handler As New clsSerReportHandler
                        ' Covers RDT1's orders on 1 and 2 April. RDM1 holds RD1 (15) and RD2 (4),
                        ' so total 2 and done 1; RDM2 holds only RD3, because RD4 belongs to RDT2.
                        Dim modelwise As DataTable = handler.GetTechModelwiseRep("RDT1", #4/1/2026#, #4/2/2026#).Tables(0)
                        Assert.Equal({"RDM1", "RDM2"}, ServiceReportsData.Column(modelwise, "model_code"))
                        Assert.Equal({"2", "1"}, {CStr(modelwise.Rows(0)("total")), CStr(modelwise.Rows(0)("done"))})
                        ' For 2 April alone, RDT1 has RD2 (pending) and RD3 (done), so the single
                        ' row reads 2, 1 and 1.
                        Dim tech As DataRow = Assert.Single(handler.GetTechnicianRep("RDT1", #4/2/2026#, #4/2/2026#).Tables(0).Rows)
                        Assert.Equal({"2", "1", "1"}, {CStr(tech("total")), CStr(tech("done")), CStr(tech("pending"))})
                        ' Takes yyyy-MM-dd strings and the technician's display name rather than
                        ' the code. RD1, dated 1 April, falls before the range.
                        Dim orders As DataTable = handler.get_tech_rpt_new("2026-04-02", "2026-04-30", "RDT1 name").Tables(0)
                        Assert.Equal({"RD2", "RD3"}, ServiceReportsData.Column(orders, "ord_no"))
                        ' The second row is RD3, carrying the 12 from its estimate header.
                        Assert.Equal(12D, CDec(orders.Rows(1)("total_spares_charge")))
                    End Sub)
    End Sub

End Class

Public Class ServiceReportsWorkshopDailyTests

    <Fact>
    Public Sub ReportsMaintenanceDailyAndOrderSummaries()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ServiceReportsData.Location("RE1W", "W")
                        ServiceReportsData.Location("RE1S", "S")
                        ' RE1 is full charge ("F") and done; RE2 is "W" and pending. Both are on 3
                        ' May and received by showroom RE1S; RE3 falls on 4 May.
                        ServiceReportsData.Order("RE1", "RE-SN1", "REM", "RE1W", 15, "", #5/3/2026 9:00:00 AM#, "RE1S", "F")
                        ServiceReportsData.Order("RE2", "RE-SN2", "REM", "RE1W", 4, "", #5/3/2026 3:00:00 PM#, "RE1S", "W")
                        ServiceReportsData.Order("RE3", "RE-SN3", "REM", "RE1W", 4, "", #5/4/2026#, "RE1S", "W")
                        ' RE1 goes out on 4 May, which the daily details for that day count as
                        ' sent out.
                        ServiceReportsData.SetOrder("RE1", "logistic_out_dt", #5/4/2026#)
                        ' For RE1, 5 + 1 + 10 + (-2) = 14. The discount is stored as a negative
                        ' number.
                        ProductsData.Exec("insert into tbl_ser_ord_estimate_hdr (ord_no, labour_charge, wksp_charge, total_spares_charge, maintenance_disc) values ('RE1', 5, 1, 10, -2)")
                        ProductsData.Exec("insert into tbl_gen_warranty (mobile_slno, fcc_set) values ('RE-SN1', 'Y'), ('RE-SN2', 'N')")
                        Dim handler As New clsSerReportHandler
                        ' 3 May holds RE1 and RE2, so exactly two rows are expected. The first row
                        ' read carries 14, which matches RE1's header.
                        Using maintenance As SqlDataReader = handler.GetMaintenanceDetails("RE1W", #5/3/2026#, #5/3/2026#)
                            Assert.True(maintenance.Read())
                            Assert.Equal(14D, CDec(maintenance("net_estimate")))
                            Assert.True(maintenance.Read())
                            Assert.False(maintenance.Read())
                        End Using
                        ' One row per day, as yyyy-MM-dd text. On 3 May: received 2, full_charge 1
                        ' (RE1, billing F) and done 1 (RE1, status 15).
                        Dim days As DataTable = handler.GetDailyMaintananceRep("RE1W", #5/3/2026#, #5/4/2026#, "RE1S").Tables(0)
                        Assert.Equal({"2026-05-03", "2026-05-04"}, ServiceReportsData.Column(days, "trn_day"))
                        Assert.Equal({"2", "1", "1"}, {CStr(days.Rows(0)("received")), CStr(days.Rows(0)("full_charge")), CStr(days.Rows(0)("done"))})
                        ' Scans every location and checks RE1W. On 4 May, RE3 was received and RE1
                        ' sent out, so each count is 1.
                        Using details As SqlDataReader = handler.GetdDailyDetails(#5/4/2026#, #5/4/2026#)
                            Dim found As Boolean
                            While details.Read()
                                If CStr(details("loc_code")) = "RE1W" Then found = True : Assert.Equal({1, 1}, {CInt(details("received")), CInt(details("sent_out"))})
                            End While
                            Assert.True(found)
                        End Using
                        ' Showroom RE1S, 1 to 3 May, holds RE1 and RE2: total 2, warranty 1 (RE2,
                        ' billing W), done 1 and pending 1.
                        Dim summary As DataRow = Assert.Single(handler.GetOrderSummaryRep("RE1S", "2026-05-01", "2026-05-03").Tables(0).Rows)
                        Assert.Equal({"2", "1", "1", "1"}, {CStr(summary("total")), CStr(summary("warranty")), CStr(summary("done")), CStr(summary("pending"))})
                        Dim sets As New List(Of String)
                        ' This overload returns a reader over all locations; only RE1S rows are
                        ' kept. The fcc_set values are sorted because the order of the two rows is
                        ' not asserted.
                        Using orders As SqlDataReader = handler.GetOrderDetails("2026-05-03", "2026-05-03")
                            While orders.Read()
                                If CStr(orders("loc_code")) = "RE1S" Then sets.Add(CStr(orders("fcc_set")))
                            End While
                        End Using
                        sets.Sort()
                        Assert.Equal({"N", "Y"}, sets.ToArray())
                    End Sub)
    End Sub

End Class

Public Class ServiceReportsVoidWarrantyTests

    <Fact>
    Public Sub ListsWarrantiesBySetVoidFlagAndDate()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ' SN1 (void Y) and SN3 (void N) are updated at 4 PM on 15 June through the
                        ' shared @p0; SN2 (void Y) on 20 June.
                        ProductsData.Exec("insert into tbl_gen_warranty (mobile_slno, fcc_set, void_wty, upd_dt) values ('RF-SN1', 'RFS', 'Y', @p0), ('RF-SN2', 'RFS', 'Y', @p1), ('RF-SN3', 'RFS', 'N', @p0)", #6/15/2026 4:00:00 PM#, #6/20/2026#)
                        Dim handler As New clsSerReportHandler
                        ' The arguments are set, void flag, from, to and serial. Empty date and
                        ' serial strings leave those filters off, so both void rows come back.
                        Assert.Equal({"RF-SN1", "RF-SN2"}, ServiceReportsData.Column(handler.serviceVoidWarranty("RFS", "Y", "", "", "").Tables(0), "mobile_slno"))
                        ' The day/month range 1 to 15 June keeps SN1, which was updated at 4 PM on
                        ' the last day, so the end date covers the whole day. SN2, from 20 June,
                        ' drops out.
                        Assert.Equal({"RF-SN1"}, ServiceReportsData.Column(handler.serviceVoidWarranty("RFS", "Y", "01/06/2026", "15/06/2026", "").Tables(0), "mobile_slno"))
                        ' With an empty void flag and a serial given, SN3 comes back although it
                        ' is not void.
                        Assert.Equal({"RF-SN3"}, ServiceReportsData.Column(handler.serviceVoidWarranty("RFS", "", "", "", "RF-SN3").Tables(0), "mobile_slno"))
                    End Sub)
    End Sub

End Class

Public Class ServiceReportsPendingTests

    <Fact>
    Public Sub ListsPendingDelayedWaitingAndDuePhones()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ServiceReportsData.Location("RG1W", "W")
                        ServiceReportsData.Location("RG1S", "S")
                        ServiceReportsData.User("RGT1", "U006", "RG1W")
                        ' RG1 is open (4) with technician RGT1; RG2 is done (15); RG3 has status
                        ' 5, no technician and a date of 2 July.
                        ServiceReportsData.Order("RG1", "RG-SN1", "RGM", "RG1W", 4, "RGT1", #7/1/2026#, "RG1S")
                        ServiceReportsData.Order("RG2", "RG-SN2", "RGM", "RG1W", 15, "RGT1", #7/1/2026#, "RG1S")
                        ServiceReportsData.Order("RG3", "RG-SN3", "RGM", "RG1W", 5, "", #7/2/2026#, "RG1S")
                        ' Due dates are relative to Today, so days_late stays 2 whenever the test
                        ' runs. RG3 is due three days ahead.
                        ServiceReportsData.SetOrder("RG1", "deliv_date", Today.AddDays(-2))
                        ServiceReportsData.SetOrder("RG3", "deliv_date", Today.AddDays(3))
                        ProductsData.Exec("update tbl_ser_order set custm_code = 9301 where ord_no = 'RG1'")
                        ProductsData.Exec("insert into tbl_mst_customer (custm_code, custm_name, phone1) values (9301, 'RG customer', '555')")
                        ' RG2 also gets a waiting row even though it is done; the waiting report
                        ' below excludes it.
                        ProductsData.Exec("insert into tbl_ser_order_waiting (ord_no, wait_status) values ('RG3', 'Y'), ('RG2', 'Y')")
                        Dim handler As New clsSerReportHandler
                        ' RG2, with status 15, is left out; RG1 and RG3 remain.
                        Assert.Equal({"RG1", "RG3"}, ServiceReportsData.Column(handler.GetPendingOrderRep("RG1S", "RG1W", #7/1/2026#, #7/2/2026#).Tables(0), "ord_no"))
                        ' RG3 has no technician and RG2 is done, so only RG1 is listed for RGT1.
                        Assert.Equal({"RG1"}, ServiceReportsData.Column(handler.GetPendingPhoneRep("RG1W", "RGT1").Tables(0), "ord_no"))
                        ' The customer is found through custm_code 9301, which is set only on RG1.
                        Assert.Equal({"RG customer"}, ServiceReportsData.Column(handler.GetPendingPhoneRepNew("RG1W", "RGT1").Tables(0), "custm_name"))
                        ' RG1 was due two days ago, so days_late is 2. RG3, due in the future, is
                        ' not listed.
                        Dim late As DataRow = Assert.Single(handler.GetDelayRep("RG1W", "All").Tables(0).Rows)
                        Assert.Equal({"RG1", "2"}, {CStr(late("ord_no")), CStr(late("days_late"))})
                        ' Only RG3 is listed; RG2's waiting row does not bring it in.
                        Assert.Equal({"RG3"}, ServiceReportsData.Column(handler.GetWaitingRep("RG1W", "").Tables(0), "ord_no"))
                        ' "N" gives the overdue RG1. "Y" adds RG3, which is due in three days.
                        Assert.Equal({"RG1"}, ServiceReportsData.Column(handler.GetDuePhoneRep("RG1W", "", "N").Tables(0), "ord_no"))
                        Assert.Equal({"RG1", "RG3"}, ServiceReportsData.Column(handler.GetDuePhoneRep("RG1W", "", "Y").Tables(0), "ord_no"))
                    End Sub)
    End Sub

End Class

Public Class ServiceReportsSpareOrderTests

    <Fact>
    Public Sub ListsOpenSparePurchaseOrdersAndChecksNumbers()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ProductsData.NewStock("RH-P1", "RHM", "02", "3")
                        ProductsData.NewStock("RH-P2", "RHM", "02", "3")
                        ' RH-P1 is ordered 10 with 4 received, leaving a balance of 6. RH-P2 is
                        ' fully received, 5 of 5.
                        ProductsData.Exec("insert into tbl_ser_pur_ord (pur_ord_no, stk_code, model_code, pur_ord_qty, total_rec_qty) values ('RH1', 'RH-P1', 'RHM', 10, 4), ('RH1', 'RH-P2', 'RHM', 5, 5)")
                        ' An order with an empty workshop, dated today. Only its number and serial
                        ' are looked up below.
                        ServiceReportsData.Order("RH9", "RH-SN1", "RHM", "", 4, "", Today)
                        ProductsData.Exec("insert into tbl_ser_swap_rec (mobile_slno) values ('RH-SW1')")
                        ProductsData.Exec("insert into tbl_mst_tool_equip_hdr (equip_no) values ('RH-EQ1')")
                        Dim handler As New clsSerReportHandler
                        ' The argument is an SQL fragment that starts with " and " and uses the
                        ' alias pu. Only RH-P1, with a balance of 6, stays open.
                        Dim open As DataRow = Assert.Single(handler.GetPendingSparesOrdRep(" and pu.pur_ord_no = 'RH1'").Tables(0).Rows)
                        Assert.Equal({"RH-P1", "RH-P1 item", "6"}, {CStr(open("stk_code")), CStr(open("stk_desc")), CStr(open("balqty"))})
                        ' Each call returns a count of matching rows. Purchase order RH1 has two
                        ' lines, so it gives 2. listCustNumber is given RH9's serial, RH-SN1.
                        Assert.Equal({1, 2, 1, 1, 1, 1}, {handler.listStockNumber("RH-P1"), handler.listPurNumber("RH1"), handler.listSerOrdNumber("RH9"),
                                                          handler.listCustNumber("RH-SN1"), handler.listSwapNumber("RH-SW1"), handler.listEqptNumber("RH-EQ1")})
                    End Sub)
    End Sub

    <Fact>
    Public Sub UnknownNumbersCountNone()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        Dim handler As New clsSerReportHandler
                        ' A code that matches nothing gives 0 from every one of the six calls.
                        Assert.Equal({0, 0, 0, 0, 0, 0}, {handler.listStockNumber("RH-NONE"), handler.listPurNumber("RH-NONE"), handler.listSerOrdNumber("RH-NONE"),
                                                          handler.listCustNumber("RH-NONE"), handler.listSwapNumber("RH-NONE"), handler.listEqptNumber("RH-NONE")})
                    End Sub)
    End Sub

End Class

Public Class ServiceReportsDispatchTests

    <Fact>
    Public Sub ListsOrdersSentOutWithADriver()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ServiceReportsData.Location("RI1W", "W")
                        ServiceReportsData.Location("RI1S", "S")
                        ProductsData.Exec("insert into tbl_mst_driver (drv_code, drv_name, active) values ('RID1', 'RI driver', 'Y'), ('RID2', 'RI other', 'Y')")
                        ServiceReportsData.Order("RI1", "RI-SN1", "RIM", "RI1W", 14, "", #8/1/2026#)
                        ServiceReportsData.Order("RI2", "RI-SN2", "RIM", "RI1W", 14, "", #8/1/2026#)
                        ServiceReportsData.Order("RI3", "RI-SN3", "RIM", "RI1W", 14, "", #8/1/2026#)
                        ' Each triple holds the order, the return driver and the out date as text.
                        ' RI1 goes out at 6 PM on 5 August.
                        For Each o As String() In {New String() {"RI1", "RID1", "2026-08-05 18:00"}, New String() {"RI2", "RID2", "2026-08-05"}, New String() {"RI3", "RID1", "2026-08-07"}}
                            ' CDate turns the date text into a Date before it is passed as @p2.
                            ' Every order is delivered to showroom RI1S.
                            ProductsData.Exec("update tbl_ser_order set ret_drv = @p1, logistic_out_dt = @p2, loc_code_deliv = 'RI1S' where ord_no = @p0", o(0), o(1), CDate(o(2)))
                        Next
                        ' For RID1 on 5 and 6 August, only RI1 qualifies: RI2 has the other driver
                        ' and RI3 leaves on 7 August.
                        Dim sent As DataRow = Assert.Single(New clsSerReportHandler().GetDispatchRep("RID1", "RI1W", #8/5/2026#, #8/6/2026#).Tables(0).Rows)
                        ' workshop and deliver_to come back as location names, not codes.
                        Assert.Equal({"RI1", "RI driver", "RI1W place", "RI1S place"}, {CStr(sent("ord_no")), CStr(sent("drv_name")), CStr(sent("workshop")), CStr(sent("deliver_to"))})
                    End Sub)
    End Sub

End Class

Public Class ServiceReportsSwapTests

    <Fact>
    Public Sub ReportsSwapHistoryModelsAndInventory()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ServiceReportsData.Location("RJ1W", "W")
                        ServiceReportsData.Order("RJ1", "RJ-SN1", "RJM1", "RJ1W", 15, "", #9/1/2026#)
                        ServiceReportsData.Order("RJ2", "RJ-SN2", "RJM1", "RJ1W", 15, "", #9/1/2026#)
                        ServiceReportsData.Order("RJ3", "RJ-SN3", "RJM2", "RJ1W", 15, "", #9/1/2026#)
                        ' @p2 (3 September) goes to RJ2 and @p1 (9 September) to RJ3, so the
                        ' parameters do not follow row order.
                        ProductsData.Exec("insert into tbl_ser_swap_isu (ord_no, ser_mobile_slno, swap_mobile_slno, swap_dt, swap_reason) values " &
                                          "('RJ1', 'RJ-SN1', 'RJ-NEW1', @p0, 'dead'), ('RJ2', 'RJ-SN2', 'RJ-NEW2', @p2, 'water'), ('RJ3', 'RJ-SN3', 'RJ-NEW3', @p1, 'dead')", #9/2/2026#, #9/9/2026#, #9/3/2026#)
                        ProductsData.Exec("insert into tbl_ser_ord_estimate_hdr (ord_no, labour_charge, wksp_charge, total_spares_charge, maintenance_disc) values ('RJ1', 3, 1, 6, 0)")
                        ProductsData.Exec("insert into tbl_ser_swap_rec (mobile_slno, loc_code, box_no, model_code, repair_status_type) values ('RJ-SW1', 'RJ1W', 'B1', 'RJM1', 'OK')")
                        Dim handler As New clsSerReportHandler
                        ' A fragment on the aliases ord and swap. RJ2, swapped for water, is
                        ' excluded.
                        Assert.Equal({"RJ1", "RJ3"}, ServiceReportsData.Column(handler.GetSwapHistoryRep(" and ord.wksp_code = 'RJ1W' and swap.swap_reason = 'dead'").Tables(0), "ord_no"))
                        ' RJ1 gives 3 + 1 + 6 + 0 = 10. RJ2 has no estimate header and must come
                        ' back as 0 rather than null, since CDec on DBNull throws.
                        Dim net As DataTable = handler.GetSwapHistoryRep2008withNetEstimate(" and swap.ord_no in ('RJ1', 'RJ2')").Tables(0)
                        Assert.Equal({10D, 0D}, (From r As DataRow In net.Rows Select CDec(r("net_estimate"))).ToArray())
                        ' At RJ1W from 1 to 5 September, RJ1 (2 September) and RJ2 (3 September)
                        ' give RJM1 a count of 2. RJ3 (9 September) falls outside, so there is no
                        ' RJM2 row. The fourth argument is an extra fragment, empty here.
                        Dim models As DataTable = handler.GetSwapModelwiseRep("RJ1W", #9/1/2026#, #9/5/2026#, "", "W").Tables(0)
                        Assert.Equal({"RJM1:2"}, (From r As DataRow In models.Rows Select r("model_code") & ":" & r("swaps")).ToArray())
                        ' "All" stands for every workshop; over the whole month, the fragment
                        ' narrows the rows to dead swaps of RJM2.
                        Assert.Equal({"RJM2"}, ServiceReportsData.Column(handler.GetSwapModelwiseRep("All", #9/1/2026#, #9/30/2026#, " and swap.swap_reason = 'dead' and ord.model_code = 'RJM2'", "W").Tables(0), "model_code"))
                        ' This fragment starts with " where " and uses the alias location.
                        Dim inventory As DataRow = Assert.Single(handler.GetSwapInventoryRep(" where location.loc_code = 'RJ1W'").Tables(0).Rows)
                        Assert.Equal({"RJ-SW1", "B1", "OK"}, {CStr(inventory("mobile_slno")), CStr(inventory("box_no")), CStr(inventory("repair_status_type"))})
                    End Sub)
    End Sub

End Class

Public Class ServiceReportsSpareStockTests

    <Fact>
    Public Sub ListsSpareStockCurrentAndAuditedByDate()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ServiceReportsData.Location("RK1W", "W")
                        ServiceReportsData.Location("RK1G", "G")
                        ServiceReportsData.Location("RK1S", "S")
                        ProductsData.NewStock("RK-P1", "RKM", "02", "3")
                        ProductsData.NewStock("RK-P2", "RKM", "02", "3")
                        ' RK-P1 stands at 4 in the workshop, 6 at RK1G and 9 in the showroom.
                        ' RK-P2 is held only at the workshop, with mobile types AD (2) and SL (0).
                        ProductsData.Exec("insert into tbl_gen_stock_on_hand (loc_code, stk_code, mobile_type, qty) values ('RK1W', 'RK-P1', 'SL', 4), ('RK1G', 'RK-P1', 'SL', 6), " &
                                          "('RK1S', 'RK-P1', 'SL', 9), ('RK1W', 'RK-P2', 'AD', 2), ('RK1W', 'RK-P2', 'SL', 0)")
                        ' Snapshots: RK1W at 8 PM on 1 October and RK1G on 2 October.
                        ProductsData.Exec("insert into tbl_str_snapshot (loc_code, stk_code, mobile_type, qty, created_dt) values ('RK1W', 'RK-P1', 'SL', 4, @p0), ('RK1G', 'RK-P1', 'SL', 6, @p1)", #10/1/2026 8:00:00 PM#, #10/2/2026#)
                        ServiceReportsData.Order("RK1", "RK-SN1", "RKM", "RK1W", 4, "", #10/5/2026#)
                        ' The part lines come after the order because Part copies the workshop and
                        ' model from it. RK1 estimates 2 of RK-P1 and 1 of RK-P2.
                        ServiceReportsData.Part("RK1", 1, "RK-P1", 2, 0)
                        ServiceReportsData.Part("RK1", 2, "RK-P2", 1, 0)
                        Dim handler As New clsSerReportHandler
                        ' The showroom's 9 is absent. The rows are sorted by loc_code in LINQ
                        ' because the report's own order is not asserted.
                        Assert.Equal({"RK1G:6", "RK1W:4"}, (From r As DataRow In handler.ListTotalSpares("RK-P1").Tables(0).Rows Order By CStr(r("loc_code")) Select r("loc_code") & ":" & r("qty")).ToArray())
                        ' The named model_code argument selects by model; three rows are expected
                        ' from the RKM stock.
                        Assert.Equal(3, handler.ListTotalSpares(model_code:="RKM").Tables(0).Rows.Count)
                        ' "01/10/2026" is day/month. It matches RK1W's snapshot taken at 8 PM that
                        ' day but not RK1G's from 2 October.
                        Assert.Equal({"RK1W"}, ServiceReportsData.Column(handler.ListTotalSparesAudit("RK-P1", "", "01/10/2026").Tables(0), "loc_code"))
                        ' RK1W holds three RKM stock rows; two rows are expected.
                        Assert.Equal(2, handler.ListTotalSpares2("RK1W", model_code:="RKM").Tables(0).Rows.Count)
                        ' The snapshot of RK1G on 2 October gives RK-P1 with qty 6.
                        Dim audited As DataRow = Assert.Single(handler.ListTotalSpares2Audit("RK1G", "", "RKM", "02/10/2026").Tables(0).Rows)
                        Assert.Equal({"RK-P1", "6"}, {CStr(audited("stk_code")), CStr(audited("qty"))})
                        ' Pairs the estimated 2 from RK1's part line with the 4 on hand at RK1W.
                        Dim estimated As DataRow = Assert.Single(handler.listTotalSparesQtyLoc("RK1W", "RK-P1", "2026-10-01", "2026-10-31", "W").Tables(0).Rows)
                        Assert.Equal({"2", "4"}, {CStr(estimated("qty_estimate")), CStr(estimated("qty_on_hand"))})
                    End Sub)
    End Sub

End Class

Public Class ServiceReportsConsumptionTests

    <Fact>
    Public Sub ReportsTheSparesOrdersConsumed()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ServiceReportsData.Location("RL1W", "W")
                        ServiceReportsData.Location("RL1S", "S")
                        ServiceReportsData.User("RLT1", "U006", "RL1W")
                        ProductsData.NewStock("RL-P1", "RLM", "02", "3")
                        ProductsData.NewStock("RL-P2", "RLM", "02", "3")
                        ' RL1 is open and "W", with RL-P1 x2 and RL-P2 x1, on 3 November. RL2 is
                        ' done and full charge ("F"), with RL-P1 x1 charged 4, and goes out at 5
                        ' PM on 15 November.
                        ServiceReportsData.Order("RL1", "RL-SN1", "RLM", "RL1W", 4, "RLT1", #11/3/2026#, "RL1S")
                        ServiceReportsData.Order("RL2", "RL-SN2", "RLM", "RL1W", 15, "RLT1", #11/14/2026 9:00:00 AM#, "RL1S", "F")
                        ServiceReportsData.Part("RL1", 1, "RL-P1", 2, 0)
                        ServiceReportsData.Part("RL1", 2, "RL-P2", 1, 0)
                        ServiceReportsData.Part("RL2", 1, "RL-P1", 1, 4, "F")
                        ServiceReportsData.SetOrder("RL2", "logistic_out_dt", #11/15/2026 5:00:00 PM#)
                        ProductsData.Exec("insert into tbl_ser_ord_estimate_hdr (ord_no, labour_charge, wksp_charge, total_spares_charge, maintenance_disc) values ('RL2', 2, 1, 4, 0)")
                        ProductsData.Exec("insert into tbl_gen_warranty (mobile_slno, fcc_set) values ('RL-SN2', 'Y')")
                        Dim handler As New clsSerReportHandler
                        ' Three part lines across two orders produce two part codes.
                        Assert.Equal({"RL-P1", "RL-P2"}, ServiceReportsData.Column(handler.GetTechSparesRep("RL1W", "RLT1").Tables(0), "part_code"))
                        ' Day/month strings covering November, part RL-P1 and "15" return RL2. RL1
                        ' also uses RL-P1 but has status 4.
                        Assert.Equal({"RL2"}, ServiceReportsData.Column(handler.GetDetailedConsumptionRep("RL1S", "RL1W", "01/11/2026", "30/11/2026", "RL-P1", "15", "W").Tables(0), "ord_no"))
                        ' On 3 November only RL1 qualifies, giving both of its parts. An empty
                        ' part string leaves that filter off.
                        Assert.Equal({"RL-P1", "RL-P2"}, ServiceReportsData.Column(handler.GetDetailedConsumptionWithRep("RL1S", "RL1W", #11/3/2026#, #11/3/2026#, "", "W").Tables(0), "part_code"))
                        ' RL-P1 is 2 + 1 = 3 across RL1 and RL2; RL-P2 is 1.
                        Dim consumed As DataTable = handler.GetSpareConsumedRep("RL1W", "2026-11-01", "2026-11-30", "W").Tables(0)
                        Assert.Equal({"RL-P1:3", "RL-P2:1"}, (From r As DataRow In consumed.Rows Select r("part_code") & ":" & r("qty")).ToArray())
                        ' The first row, RL-P1, shows 2 orders, qty 3 and charge 0 + 4 = 4,
                        ' formatted without decimals.
                        Dim statistics As DataRow = handler.GetSpareConsumedStatisticsRep("RL1W", "2026-11-01", "2026-11-30").Tables(0).Rows(0)
                        Assert.Equal({"RL-P1", "2", "3", "4"}, {CStr(statistics("part_code")), CStr(statistics("orders")), CStr(statistics("qty")), CDec(statistics("charge")).ToString("0")})
                        ' An empty part code lists both parts. A given code lists just that part,
                        ' with its description.
                        Assert.Equal(2, handler.GetSpareConsumedStatisticsRep2("RL1W", "", "2026-11-01", "2026-11-30").Tables(0).Rows.Count)
                        Assert.Equal({"RL-P2 item"}, ServiceReportsData.Column(handler.GetSpareConsumedStatisticsRep2("RL1W", "RL-P2", "2026-11-01", "2026-11-30").Tables(0), "stk_desc"))
                        ' Picks the RL-P1 row by filter. Full_Charge 1 is RL2's "F" line, Warranty
                        ' 2 is RL1's line, and Total is 1 + 2 = 3. Workshop and Showroom hold
                        ' location names.
                        Dim byPart As DataRow = handler.GetSpareConsumedRep2("RL1S", "RL1W", "14/11/2026", "14/11/2026", "S").Tables(0).Select("part_code = 'RL-P1'")(0)
                        Assert.Equal({"RL1W place", "RL1S place", "1", "2", "3"}, {CStr(byPart("Workshop")), CStr(byPart("Showroom")), CStr(byPart("Full_Charge")), CStr(byPart("Warranty")), CStr(byPart("Total"))})
                        ' 15 November matches RL2's out date at 5 PM. net_estimate is 2 + 1 + 4 +
                        ' 0 = 7. The wksp_code column holds the workshop name, not the code.
                        Dim line As DataRow = Assert.Single(handler.GetTechSpareConsumedRep("RL1W", #11/15/2026#, "F", "Y", "Y", "W").Tables(0).Rows)
                        Assert.Equal({"RL2", "RL1W place", "RLT1 name", "RL-P1", "7"}, {CStr(line("ord_no")), CStr(line("wksp_code")), CStr(line("user_name")), CStr(line("part_code")), CStr(line("net_estimate"))})
                        ' With "All" and empty filters, RL2 is still found among any other rows in
                        ' the table.
                        Assert.Single(handler.GetTechSpareConsumedRep("All", #11/15/2026#, "", "", "", "").Tables(0).Select("ord_no = 'RL2'"))
                    End Sub)
    End Sub

End Class

Public Class ServiceReportsNotInvoicedTests

    <Fact>
    Public Sub SumsSparesOfOrdersNotYetInvoiced()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ServiceReportsData.Location("RM1W", "W")
                        ProductsData.NewStock("RM-P1", "RMM", "02", "3")
                        ' The three orders carry statuses 13, 14 and 15.
                        ServiceReportsData.Order("RM1", "RM-SN1", "RMM", "RM1W", 13, "", #1/5/2026#)
                        ServiceReportsData.Order("RM2", "RM-SN2", "RMM", "RM1W", 14, "", #1/5/2026#)
                        ServiceReportsData.Order("RM3", "RM-SN3", "RMM", "RM1W", 15, "", #1/5/2026#)
                        ServiceReportsData.Part("RM1", 1, "RM-P1", 1, 0)
                        ServiceReportsData.Part("RM2", 1, "RM-P1", 2, 0)
                        ServiceReportsData.Part("RM3", 1, "RM-P1", 5, 0)
                        ' RM1's 1 plus RM2's 2 gives 3. RM3, with status 15 and qty 5, is not
                        ' counted.
                        Dim issued As DataRow = Assert.Single(New clsSerReportHandler().GetSparesNotInvoiced("RM-P1").Tables(0).Rows)
                        Assert.Equal({"RM1W", "RMM", "3"}, {CStr(issued("loc_code")), CStr(issued("model_code")), CStr(issued("issued_qty"))})
                    End Sub)
    End Sub

End Class

Public Class ServiceReportsReorderTests

    <Fact>
    Public Sub PlansReordersFromConsumptionAndTheBulletin()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ServiceReportsData.Location("RN1W", "W")
                        ProductsData.NewModel("RNM", "RN phone", "RNB")
                        ProductsData.NewStock("RN-P1", "RNM", "02", "3")
                        ' Dated a month before today, the order falls inside the two-month range
                        ' below on any run date.
                        ServiceReportsData.Order("RN1", "RN-SN1", "RNM", "RN1W", 15, "", Today.AddMonths(-1))
                        ServiceReportsData.Part("RN1", 1, "RN-P1", 3, 0)
                        ProductsData.Exec("insert into tbl_gen_stock_on_hand (loc_code, stk_code, mobile_type, qty) values ('RN1W', 'RN-P1', 'SL', 1)")
                        ' Rewrites the existing 'disDate' range row; its description is looked for
                        ' at the end.
                        ProductsData.Exec("update tbl_mst_ranges set description = 'RN discontinued', range1 = 1, range2 = 2, given_value = 3 where type_code = 'disDate'")
                        Dim handler As New clsSerReportHandler
                        ' Both uploads return 0. The min level of 5 expected below matches the
                        ' second upload.
                        Assert.Equal(0, handler.UploadBulletin("RN-P1", "2"))
                        Assert.Equal(0, handler.UploadBulletin("RN-P1", "5"))
                        Dim from As String = Today.AddMonths(-2).ToString("yyyy-MM-dd")
                        ' Expects consumed 3, on hand 1, min level 5 and an order quantity of 5 -
                        ' 1 = 4.
                        Dim plan As DataRow = Assert.Single(handler.GetSpareMinQty("RN1W", from, Today.ToString("yyyy-MM-dd")).Tables(0).Rows)
                        Assert.Equal({"3", "1", "5", "4"}, {CStr(plan("consumed")), CStr(plan("on_hand")), CStr(plan("min_level")), CStr(plan("order_qty"))})
                        ' Expects lastMonth 3, HOT and eval 5, and onHand-eval 1 - 5 = -4.
                        ' model_desc comes from the NewModel row.
                        Dim estimate As DataRow = handler.GetEstimateOrder().Tables(0).Select("stk_code = 'RN-P1'")(0)
                        Assert.Equal({"RN phone", "3", "5", "5", "-4"}, {CStr(estimate("model_desc")), CStr(estimate("lastMonth")), CStr(estimate("HOT")), CStr(estimate("eval")), CStr(estimate("onHand-eval"))})
                        ' This overload takes no arguments and returns a DataSet, unlike the
                        ' two-argument form, which returns a reader.
                        Assert.Single(handler.GetOrderDetails().Tables(0).Select("description = 'RN discontinued'"))
                    End Sub)
    End Sub

End Class

Public Class ServiceReportsLifetimeTests

    <Fact>
    Public Sub GivesThePhoneAgeAtEachOrder()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ServiceReportsData.Location("RP1W", "W")
                        ServiceReportsData.Order("RP1", "RP-SN1", "RPM", "RP1W", 15, "", #3/2/2026#)
                        ServiceReportsData.Order("RP2", "RP-SN1", "RPM", "RP1W", 15, "", #3/20/2026#)
                        ' The phone's warranty starts on 1 January.
                        ProductsData.Exec("insert into tbl_gen_warranty (mobile_slno, wty_start_dt) values ('RP-SN1', @p0)", #1/1/2026#)
                        ' From 1 January to 2 March is 31 + 28 + 1 = 60 days. RP2, on 20 March,
                        ' falls outside the range.
                        Dim orders As DataTable = New clsSerReportHandler().GetMobileLifetime("RP1W", #3/1/2026#, #3/2/2026#, "W").Tables(0)
                        Assert.Equal({"RP1:60"}, (From r As DataRow In orders.Rows Select r("ord_no") & ":" & r("lifetime_days")).ToArray())
                    End Sub)
    End Sub

End Class

Public Class ServiceReportsWorkshopChangeTests

    <Fact>
    Public Sub ListsOrdersMovedToAnotherWorkshop()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ServiceReportsData.Location("RQ1W", "W")
                        ServiceReportsData.Location("RQ2W", "W")
                        ' RQ1 has status 18 and billing C at RQ1W. RQ2 has the same serial at
                        ' RQ2W, and the next two lines link the two orders both ways.
                        ServiceReportsData.Order("RQ1", "RQ-SN1", "RQM", "RQ1W", 18, "", #12/1/2026#, billing:="C")
                        ServiceReportsData.Order("RQ2", "RQ-SN1", "RQM", "RQ2W", 4, "", #12/2/2026#)
                        ServiceReportsData.SetOrder("RQ1", "ord_no_new", "RQ2")
                        ServiceReportsData.SetOrder("RQ2", "ord_no_prev", "RQ1")
                        ' Status event 17 for RQ1 logs out at 6 PM on 2 December.
                        ProductsData.Exec("insert into tbl_ser_order_status (ord_no, event_seq_no, status, logout_dt) values ('RQ1', 1, 17, @p0)", #12/2/2026 6:00:00 PM#)
                        Dim handler As New clsSerReportHandler
                        ' 2 December gives one row, read by position: serial, old order, old
                        ' workshop name, new order, new workshop name. RQ1's own date, 1 December,
                        ' is before the range.
                        Dim moved As DataRow = Assert.Single(handler.GetWorkshopChangeRep(#12/2/2026#, #12/2/2026#, "W").Tables(0).Rows)
                        Assert.Equal({"RQ-SN1", "RQ1", "RQ1W place", "RQ2", "RQ2W place"}, {CStr(moved(1)), CStr(moved(2)), CStr(moved(3)), CStr(moved(4)), CStr(moved(5))})
                        ' billing_type is RQ1's "C".
                        Assert.Equal("C", Assert.Single(handler.GetWorkshopChangeRepNew(#12/1/2026#, #12/2/2026#, "W").Tables(0).Rows)("billing_type"))
                        ' 3 to 9 December lies after both events, so no rows are expected.
                        Assert.Empty(handler.GetWorkshopChangeRep(#12/3/2026#, #12/9/2026#, "W").Tables(0).Rows)
                    End Sub)
    End Sub

End Class

Public Class ServiceReportsCalibrationTests

    <Fact>
    Public Sub ListsEquipmentDueForCalibration()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ServiceReportsData.Location("RS1W", "W")
                        ProductsData.Exec("insert into tbl_mst_tool_equip_hdr (equip_no, equip_desc) values ('RS-EQ1', 'Oscilloscope'), ('RS-EQ2', 'Power supply')")
                        ProductsData.Exec("insert into tbl_mst_tool_equip_det (equip_no, equip_slno, loc_code, calib_due_dt) values ('RS-EQ1', 'S1', 'RS1W', @p0), ('RS-EQ2', 'S2', 'RS1W', @p1), ('RS-EQ1', 'S3', 'RS1W', @p2)",
                                          #2/28/2026 3:00:00 PM#, #2/10/2026#, #3/1/2026#)
                        Dim handler As New clsSerReportHandler
                        ' S2 (10 February) and S1 (3 PM, 28 February) are listed in due-date
                        ' order. S3 (1 March) falls outside, while 3 PM on the end day still
                        ' counts.
                        Dim due As DataTable = handler.GetCallibrationRep("RS1W", "", "2026-02-01", "2026-02-28").Tables(0)
                        Assert.Equal({"S2", "S1"}, ServiceReportsData.Column(due, "equip_slno"))
                        ' "All" workshops with equipment RS-EQ1 give only S1, with the description
                        ' from the header.
                        Assert.Equal({"Oscilloscope"}, ServiceReportsData.Column(handler.GetCallibrationRep("All", "RS-EQ1", "2026-02-01", "2026-02-28").Tables(0), "equip_desc"))
                    End Sub)
    End Sub

End Class

Public Class ServiceReportsCallCenterTests

    <Fact>
    Public Sub ShowsACustomersOrdersAndInvoices()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ProductsData.Exec("insert into tbl_mst_customer (custm_code, custm_name, phone1) values (9401, 'RT customer', '777')")
                        ServiceReportsData.Order("RT1", "RT-SN1", "RTM", "", 15, "", #1/10/2026#)
                        ServiceReportsData.Order("RT2", "RT-SN2", "RTM", "", 4, "", #1/12/2026#)
                        ProductsData.Exec("update tbl_ser_order set custm_code = 9401 where ord_no in ('RT1', 'RT2')")
                        ProductsData.Exec("insert into tbl_ser_invoice_hdr (inv_no, ord_no, custm_code, mobile_slno, model_code, pmt_amt) values ('RT-I1', 'RT1', 9401, 'RT-SN1', 'RTM', 12.5)")
                        ProductsData.Exec("insert into tbl_ser_invoice_det (inv_no, line_no, stk_code, stk_desc) values ('RT-I1', 1, 'RT-P1', 'Screen'), ('RT-I1', 2, 'RT-P2', 'Battery')")
                        Dim handler As New clsSerReportHandler
                        ' The customer code is passed as a string. Empty serial and status give
                        ' both orders, newest (RT2) first.
                        Dim history As DataTable = handler.GetCallCenterRep("9401", "", "").Tables(0)
                        Assert.Equal({"RT2", "RT1"}, ServiceReportsData.Column(history, "ord_no"))
                        Assert.Equal("RT customer", history.Rows(0)("custm_name"))
                        ' "P" with RT-SN2 gives RT2, which has status 4. The next line shows
                        ' RT-SN1, with status 15, giving nothing under "P".
                        Assert.Equal({"RT2"}, ServiceReportsData.Column(handler.GetCallCenterRep("9401", "RT-SN2", "P").Tables(0), "ord_no"))
                        Assert.Empty(handler.GetCallCenterRep("", "RT-SN1", "P").Tables(0).Rows)
                        ' An empty customer code with a serial lists that invoice's detail lines
                        ' in line order.
                        Assert.Equal({"Screen", "Battery"}, ServiceReportsData.Column(handler.GetCallCenterInvoiceRep("", "RT-SN1").Tables(0), "stk_desc"))
                        ' The customer code alone yields the invoice's two detail lines.
                        Assert.Equal(2, handler.GetCallCenterInvoiceRep("9401", "").Tables(0).Rows.Count)
                        Assert.Equal(12.5D, CDec(handler.GetCallCenterInvoiceRep("9401", "RT-SN1").Tables(0).Rows(0)("pmt_amt")))
                    End Sub)
    End Sub

End Class

Public Class ServiceReportsTechArgsTests

    <Fact>
    Public Sub ClearsAndFillsTheTechnicianScores()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ' Ranges: bounce 9000 to 9050 gives 10 and 9051 to 9100 gives 5; cs 9000
                        ' to 9100 gives 8.
                        ProductsData.Exec("insert into tbl_mst_ranges (type_code, range1, range2, given_value) values ('bounce', 9000, 9050, 10), ('bounce', 9051, 9100, 5), ('cs', 9000, 9100, 8)")
                        Dim handler As New clsSerReportHandler
                        ' Every argument is a string, and Fill and Clear are each expected to
                        ' return True. This first fill gives Clear a row to remove.
                        Assert.True(handler.FillTechArgs("RU0", "901", "901", "1", "N", ""))
                        Assert.True(handler.ClearTechArgs())
                        Assert.Equal(0, CInt(ProductsData.Scalar("select count(*) from tbl_mst_args_user")))
                        ' The expected bounce 5 is the given_value of the second bounce range; cs
                        ' 8 is that of the cs range.
                        Assert.True(handler.FillTechArgs("RU1", "907.5", "902", "2.5", "Y", "manual score"))
                        ' Joins the saved row's four columns into one string so that a single
                        ' assert checks them all.
                        Dim score As String = CStr(ProductsData.Scalar("select convert(varchar(10), bounce) + '/' + convert(varchar(10), cs) + '/' + manual + '/' + reason from tbl_mst_args_user where sahli_code = 'RU1'"))
                        Assert.Equal("5/8/Y/manual score", score)
                    End Sub)
    End Sub

End Class

Public Class ServiceReportsSerialReceiptTests

    <Fact>
    Public Sub FindsTheReceiptAndCustomsOfSerials()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ServiceReportsData.Location("RV1G", "G")
                        ProductsData.Exec("insert into tbl_str_receipt_hdr (rec_no, loc_code, trn_dt) values ('RV-R1', 'RV1G', @p0), ('RV-R2', 'RV1G', @p1)", #2/1/2026#, #2/5/2026#)
                        ProductsData.Exec("insert into tbl_str_receipt_det (rec_no, mobile_slno) values ('RV-R1', 'RV-SN1'), ('RV-R2', 'RV-SN2'), ('RV-R2', 'RV-SN3')")
                        ProductsData.Exec("insert into tbl_gen_warranty (mobile_slno, customs_info) values ('RV-SN1', 11), ('RV-SN2', 22), ('RV-SN3', 33)")
                        ' The argument is a parenthesised list of quoted serials. RV-SN3 shares
                        ' receipt RV-R2 but is not asked for.
                        Dim found As DataTable = New clsSerReportHandler().FillInfoBySn("('RV-SN1','RV-SN2')").Tables(0)
                        ' SN2, received on 5 February, comes before SN1, received on 1 February.
                        Assert.Equal({"RV-SN2", "RV-SN1"}, ServiceReportsData.Column(found, "mobile_slno"))
                        ' loc_name comes from the receipt's location, and customs_info is SN2's
                        ' 22.
                        Assert.Equal({"RV-R2", "RV1G place", "22"}, {CStr(found.Rows(0)("rec_no")), CStr(found.Rows(0)("loc_name")), CStr(found.Rows(0)("customs_info"))})
                    End Sub)
    End Sub

End Class

Public Class ServiceReportsRepairOrderTests

    <Fact>
    Public Sub ReportsRepairOrdersTheirPartsAndTheStsExtract()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ServiceReportsData.Location("RW1W", "W")
                        ServiceReportsData.User("RWT1", "U006", "RW1W")
                        ServiceReportsData.User("RWQ1", "U006", "RW1W")
                        ProductsData.NewStock("RW-P1", "RWM", "02", "3")
                        ProductsData.Exec("insert into tbl_mst_customer (custm_code, custm_name, phone1) values (9501, 'RW customer', '0965')")
                        ServiceReportsData.Order("RW1", "RW-SN1", "RWM", "RW1W", 15, "RWT1", #6/1/2026#)
                        ServiceReportsData.Order("RW2", "RW-SN2", "RWM", "RW1W", 18, "RWT1", #6/2/2026#)
                        ' Both orders get the customer, an in date of 3 June, and out and update
                        ' dates at 7 PM on 15 June. The next line clears RW2's out date.
                        ProductsData.Exec("update tbl_ser_order set custm_code = 9501, logistic_in_dt = @p0, logistic_out_dt = @p1, upd_dt = @p1 where ord_no in ('RW1', 'RW2')", #6/3/2026#, #6/15/2026 7:00:00 PM#)
                        ProductsData.Exec("update tbl_ser_order set logistic_out_dt = null where ord_no = 'RW2'")
                        ProductsData.Exec("insert into tbl_ser_ord_estimate_hdr (ord_no, ser_code, ser_level, labour_charge, tech_rmk) values ('RW1', 'SC1', 'L2', 4, 'fixed'), ('RW2', 'SC2', 'L1', 0, 'moved')")
                        ProductsData.Exec("insert into tbl_ser_order_alloc (ord_no, tech_code, product_code) values ('RW1', 'RWT1', 'PRD-1')")
                        ProductsData.Exec("insert into tbl_gen_warranty (mobile_slno, wty_start_dt, wty_nol_start_dt) values ('RW-SN1', @p0, @p0)", #1/2/2026#)
                        ProductsData.Exec("insert into tbl_ser_swap_isu (ord_no, ser_mobile_slno, swap_dt, swap_reason) values ('RW1', 'RW-NEW', @p0, 'dead')", #6/10/2026#)
                        ProductsData.Exec("insert into tbl_ser_invoice_hdr (inv_no, ord_no, grand_total, labour_charge) values ('RW-I1', 'RW1', 20, 4)")
                        ' Two status-11 events: RWT1 on 5 June, then RWQ1 on 6 June. The report
                        ' below names RWQ1 as QC technician.
                        ProductsData.Exec("insert into tbl_ser_order_status (ord_no, event_seq_no, status, user_code, login_dt) values ('RW1', 1, 11, 'RWT1', @p0), ('RW1', 2, 11, 'RWQ1', @p1)", #6/5/2026#, #6/6/2026#)
                        ServiceReportsData.Part("RW1", 1, "RW-P1", 1, 6)
                        ' Marks RW1's part line non-chargeable and gives it the symptom and fault
                        ' codes that the group rows resolve.
                        ProductsData.Exec("update tbl_ser_ord_estimate_det set chargeable = 'N', sympt_code = 'RWS', fault_code = 'RWF' where ord_no = 'RW1'")
                        ProductsData.Exec("insert into tbl_ser_repair_parts (ord_no, line_no, sympt_code, fault_code, part_code, qty) values ('RW1', 1, 'RWS', 'RWF', 'RW-P1', 1)")
                        ' gp_code_def 'symp' and 'faul' map the codes to the descriptions read by
                        ' the repaired-parts details.
                        ProductsData.Exec("insert into tbl_mst_group (gp_code_def, gp_code, gp_desc) values ('symp', 'RWS', 'No power'), ('faul', 'RWF', 'Board')")
                        ' A second handler class, reading the same tables.
                        Dim handler As New clsSerNokiaRepHandler
                        ' 15 June matches RW1's out date at 7 PM; RW2 has none. Columns by
                        ' position: order, service code, product from the allocation, order date
                        ' as dd/MM/yyyy, customer name, and 14, matching the days from 1 to 15
                        ' June.
                        Dim header As DataRow = Assert.Single(handler.ListDataHeader(#6/15/2026#, #6/15/2026#).Tables(0).Rows)
                        Assert.Equal({"RW1", "SC1", "PRD-1", "01/06/2026", "RW customer", "14"}, {CStr(header(0)), CStr(header(1)), CStr(header(5)), CStr(header(10)), CStr(header(16)), CStr(header(17))})
                        Dim nol As DataRow = Assert.Single(handler.ListDataHeaderNOL(#6/15/2026#, #6/15/2026#).Tables(0).Rows)
                        ' The last column is RW-SN1's warranty start, 2 January.
                        Assert.Equal(#1/2/2026#, nol(nol.Table.Columns.Count - 1))
                        Assert.Equal("dead", Assert.Single(handler.ListDataHeaderNOL2008(#6/15/2026#, #6/15/2026#).Tables(0).Rows)("swap_reason"))
                        ' 1 to 30 June. The non-chargeable line's charge of 6 appears as not
                        ' invoiced; the invoice total is 20.
                        Dim report As DataRow = Assert.Single(handler.ListDataHeaderNokiaReport(#6/1/2026#, #6/30/2026#).Tables(0).Rows)
                        Assert.Equal({"SR", "RWQ1 name", "RWT1 name", "6", "20", "25"}, {CStr(report("cust_type")), CStr(report("QC_tech")), CStr(report("tech_name")),
                                     CDec(report("spare_charge_total_not_invoiced")).ToString("0"), CDec(report("inv_amt")).ToString("0"), CStr(report("week_"))})
                        Assert.Equal("dead", Assert.Single(handler.ListDataHeaderNokiaReport2008(#6/1/2026#, #6/30/2026#).Tables(0).Rows)("swap_reason"))
                        ' For 15 June this variant returns RW2, the order left without an out
                        ' date.
                        Assert.Equal("RW2", Assert.Single(handler.ListDataHeaderNOLCloseForLannodex(#6/15/2026#, #6/15/2026#).Tables(0).Rows)("ord_no"))
                        Assert.Equal("RW-P1", Assert.Single(handler.ListDetails("RW1").Tables(0).Rows)("part_code"))
                        Assert.Equal(1, CInt(Assert.Single(handler.ListDetailsNokiaReport("RW1").Tables(0).Rows)("part_replaced")))
                        Dim repaired As DataRow = Assert.Single(handler.ListDetailsNew("RW1").Tables(0).Rows)
                        ' Symptom and fault descriptions come from tbl_mst_group, and part_desc
                        ' from the stock row.
                        Assert.Equal({"No power", "Board", "RW-P1 item"}, {CStr(repaired("sympt_desc")), CStr(repaired("fault_Desc")), CStr(repaired("part_desc"))})
                        ' Day/month strings. The row carries the allocation's product code and the
                        ' header's service level, L2.
                        Dim sts As DataRow = Assert.Single(handler.GetSTSData("15/06/2026", "15/06/2026").Tables(0).Rows)
                        Assert.Equal({"RW1", "PRD-1", "L2"}, {CStr(sts("ord_no")), CStr(sts("product_code")), CStr(sts("ser_level"))})
                    End Sub)
    End Sub

End Class
