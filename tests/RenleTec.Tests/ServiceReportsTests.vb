Imports System.Data.SqlClient

''' <summary>
''' Rows the service-report tests share. Service orders and their part lines are made by
''' parameterised INSERTs (the order jobs are another issue's); stock and models through the
''' product jobs (ProductsData).
''' </summary>
Friend Module ServiceReportsData

    Sub Location(ByVal code As String, ByVal type As String)
        ProductsData.Exec("insert into tbl_mst_location (loc_code, loc_name, loc_type) values (@p0, @p1, @p2)", code, code & " place", type)
    End Sub

    Sub User(ByVal code As String, ByVal type As String, ByVal loc As String)
        ProductsData.Exec("insert into tbl_mst_user (user_code, user_name, user_type, loc_code, active) values (@p0, @p1, @p2, @p3, 'Y')", code, code & " name", type, loc)
    End Sub

    ''' <summary>An order of a phone at a workshop, received by showroom shw on trn with a technician.</summary>
    Sub Order(ByVal ord As String, ByVal slno As String, ByVal model As String, ByVal wksp As String, ByVal status As Integer,
              ByVal tech As String, ByVal trn As Date, Optional ByVal shw As String = "", Optional ByVal billing As String = "W")
        ProductsData.Exec("insert into tbl_ser_order (ord_no, mobile_slno, model_code, wksp_code, status, tech_code, trn_dt, loc_code, billing_type, qlty_approved_status) " &
                          "values (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, 'P')", ord, slno, model, wksp, status, tech, trn, shw, billing)
    End Sub

    ''' <summary>Sets one column of an order.</summary>
    Sub SetOrder(ByVal ord As String, ByVal column As String, ByVal value As Object)
        ProductsData.Exec("update tbl_ser_order set " & column & " = @p1 where ord_no = @p0", ord, value)
    End Sub

    Sub Part(ByVal ord As String, ByVal line As Integer, ByVal part As String, ByVal qty As Integer, ByVal charge As Decimal, Optional ByVal billing As String = "W")
        ProductsData.Exec("insert into tbl_ser_ord_estimate_det (ord_no, line_no, part_code, qty_estimate, qty_received, spares_charge, chargeable, show_in_bill, billing_type, active) " &
                          "values (@p0, @p1, @p2, @p3, @p3, @p4, 'Y', 'Y', @p5, 'Y')", ord, line, part, qty, charge, billing)
    End Sub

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
                        ServiceReportsData.Order("RA1", "RA-SN1", "RAM1", "RA1W", 15, "", #3/2/2026 10:00:00 AM#)
                        ServiceReportsData.Order("RA2", "RA-SN2", "RAM1", "RA1W", 4, "", #3/5/2026 11:00:00 PM#)
                        ServiceReportsData.Order("RA3", "RA-SN3", "RAM2", "RA1W", 4, "", #3/5/2026#)
                        ServiceReportsData.Order("RA4", "RA-SN4", "RAM2", "RA1W", 4, "", #3/6/2026#)
                        Dim rows As DataTable = New clsSerReportHandler().GetWkspModelWiseRep("RA1W", #3/1/2026#, #3/5/2026#, "W").Tables(0)
                        Assert.Equal({"RAM1", "RAM2"}, ServiceReportsData.Column(rows, "model_code"))
                        Assert.Equal({"2", "1", "1"}, {CStr(rows.Rows(0)("total")), CStr(rows.Rows(0)("done")), CStr(rows.Rows(0)("pending"))})
                        Assert.Equal(1, CInt(rows.Rows(1)("total")))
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
                        ServiceReportsData.Order("RB1", "RB-SN1", "RBM", "RB1W", 15, "RBT1", #3/2/2026#)
                        ServiceReportsData.SetOrder("RB1", "wksp_rmk", "display")
                        ServiceReportsData.Order("RB2", "RB-SN1", "RBM", "RB1W", 4, "RBT2", #3/12/2026#)
                        ServiceReportsData.SetOrder("RB2", "sympt_code1", "S7")
                        ServiceReportsData.Order("RB3", "RB-SN2", "RBM", "RB1W", 15, "RBT2", #1/2/2026#)
                        ServiceReportsData.Order("RB4", "RB-SN2", "RBM", "RB1W", 4, "RBT1", #3/12/2026#)
                        Dim handler As New clsSerReportHandler
                        ' The old report writes its dates in the server's day-first culture and swaps them to month-first
                        Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
                        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-GB")
                        Dim old As DataRow
                        Try
                            old = Assert.Single(handler.GetBounceTechnicianReport("'RBT1','RBT2'", #3/1/2026#, #3/31/2026#).Tables(0).Rows)
                        Finally
                            Threading.Thread.CurrentThread.CurrentCulture = culture
                        End Try
                        Assert.Equal({"RB1", "RB2", "S7", "RB1W place", "RBT1 name", "display", "10"},
                                     {CStr(old("so")), CStr(old("sts_so")), CStr(old("sympt_code1")), CStr(old("ws")), CStr(old("tech")), CStr(old("wksp_rmk")), CStr(old("days"))})
                        Dim bounces As DataTable = handler.GetBounceTechnicianReportNew("'RBT1','RBT2'", "01/03/2026", "31/03/2026", "30").Tables(0)
                        Dim bounce As DataRow = Assert.Single(bounces.Rows)
                        Assert.Equal({"RB-SN1", "RB1", "RB2", "RBT1 name", "10"}, {CStr(bounce("slno")), CStr(bounce("so1")), CStr(bounce("sts_so")), CStr(bounce("bounceTech")), CStr(bounce("days"))})
                        Assert.Empty(handler.GetBounceTechnicianReportNew("'RBT1'", "01/03/2026", "31/03/2026", "5").Tables(0).Rows)
                        Using techs As SqlDataReader = handler.GetTech4Bounce("RBT2")
                            Assert.True(techs.Read())
                            Assert.Equal("RBT2 name", techs("user_name"))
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
                        ProductsData.Exec("insert into tbl_mst_driver (drv_code, drv_name, active) values ('RCD1', 'Driver one', 'Y'), ('RCD2', 'Driver two', 'N')")
                        ProductsData.NewModel("RCM1", "RC phone", "RCB")
                        ProductsData.NewStock("LRC-P1", "RCM1", "02", "3")
                        ProductsData.NewStock("RC-P2", "RCM1", "02", "4")
                        Dim handler As New clsSerReportHandler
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
                        Assert.Contains("RCD1", drivers)
                        Assert.DoesNotContain("RCD2", drivers)
                        Dim parts As DataTable = handler.GetSparePart().Tables(0)
                        Assert.Equal({"RC-P1: LRC-P1 item", "RC-P2: RC-P2 item"}, ServiceReportsData.Column(parts, "stk_desc", "stk_desc1 like '%RC-P%'"))
                    End Sub)
    End Sub

End Class
