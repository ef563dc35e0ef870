Imports System.Configuration
Imports System.Data.SqlClient

''' <summary>
''' Rows the warranty tests need and no job of the project makes: locations, stock on hand, orders,
''' invoice and receipt lines. Stock goes in through clsStockMasterHandler.InsertData, serials through
''' clsgenWarrantyHandler.InsertData.
''' </summary>
Public MustInherit Class WarrantyRows

    Protected Shared Sub Insert(ByVal table As String, ByVal columns As String, ByVal ParamArray values() As Object)
        Dim names() As String = columns.Split(","c)
        Dim prms(names.Length - 1) As SqlParameter
        For i As Integer = 0 To names.Length - 1
            names(i) = "@" & names(i).Trim()
            prms(i) = New SqlParameter(names(i), values(i))
        Next
        SqlHelper.ExecuteNonQuery(ConfigurationSettings.AppSettings.Get(HttpContext.Current.Session("DBConnection").ToString()), CommandType.Text,
            "INSERT INTO " & table & " (" & columns & ") VALUES (" & String.Join(",", names) & ")", prms)
    End Sub

    ''' <summary>
    ''' Inserts a stock master row through the project's handler and fails the test if it returns
    ''' False. The description is always "Phone " plus the code, which later tests read back as
    ''' stk_desc. The category code matters to other tests: "00" and "01" count as mobile stock
    ''' codes, "02" does not, and the search tests tie categories to a user type.
    ''' </summary>
    Protected Shared Sub AddStock(ByVal stk As String, ByVal model As String, ByVal cat As String)
        Assert.True(New clsStockMasterHandler().InsertData(New clsStockMaster With {.stk_code = stk, .stk_desc = "Phone " & stk,
            .cat_code = cat, .model_code = model, .sel_price = "100", .prmt_code = "0", .gp_price = "0", .active = "Y", .upd_by = "tester",
            .upd_dt = Now, .created_by = "tester", .created_dt = Now, .lty_per = 0D, .sel_price2 = "90", .sel_price3 = "80", .source = "M",
            .shelf_price = "100"}))
    End Sub

    ''' <summary>
    ''' Writes the location row directly because, as the class comment notes, no project job inserts
    ''' it. Tests join on it for loc_name.
    ''' </summary>
    Protected Shared Sub AddLocation(ByVal loc As String, ByVal name As String, ByVal type As String, ByVal priceGroup As String)
        Insert("tbl_mst_location", "loc_code, loc_name, loc_type, price_group", loc, name, type, priceGroup)
    End Sub

    ''' <summary>
    ''' Returns an unsaved warranty object with fixed flags, a one-year warranty and invoice INV1.
    ''' It serves both as the row to insert and as the full payload for UpdateData and
    ''' UpdateDataNOL. Callers that need other values, such as the NOL dates, set them on the
    ''' returned object.
    ''' </summary>
    Protected Shared Function NewSerial(ByVal slno As String, ByVal loc As String, ByVal stk As String, ByVal model As String, ByVal type As String) As clsgenWarranty
        Dim serial As New clsgenWarranty
        serial.mobile_slno = slno
        serial.loc_code = loc
        serial.stk_code = stk
        serial.model_code = model
        serial.mobile_type = type
        serial.fcc_set = "N"
        serial.void_wty = "N"
        serial.wty_start_dt = #3/7/2014#
        serial.wty_end_dt = #3/7/2015#
        serial.last_sal_inv_no = "INV1"
        serial.upd_by = "tester"
        serial.upd_dt = #3/7/2014#
        Return serial
    End Function

    ''' <summary>
    ''' Inserts through clsgenWarrantyHandler and asserts success. No stock row is required first,
    ''' since several tests add serials for stock codes they never create.
    ''' </summary>
    Protected Shared Sub AddSerial(ByVal slno As String, ByVal loc As String, ByVal stk As String, ByVal model As String, ByVal type As String)
        Assert.True(New clsgenWarrantyHandler().InsertData(NewSerial(slno, loc, stk, model, type)))
    End Sub

End Class

Public Class WarrantyRegisterTests
    Inherits WarrantyRows

    <Fact>
    Public Sub InsertsUpdatesLoadsAndDeletesSerials()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        AddStock("WR-STK", "WR-MOD", "00")
                        AddSerial("WR-SN1", "WR-L1", "WR-STK", "WR-MOD", "SL")
                        AddSerial("WR-SN2", "WR-L1", "WR-STK", "WR-MOD", "SL")
                        Dim handler As New clsgenWarrantyHandler
                        ' UpdateData matches on mobile_slno and moves SN1 from WR-L1 to WR-L2 and
                        ' from type SL to DM. The dates are unchanged because NewSerial always
                        ' sets the same ones.
                        Assert.True(handler.UpdateData(NewSerial("WR-SN1", "WR-L2", "WR-STK", "WR-MOD", "DM")))

                        Dim serial As New clsgenWarranty
                        serial.mobile_slno = "WR-SN1"
                        ' LoadData fills the object from the row keyed by mobile_slno, so only the
                        ' serial needs to be set beforehand.
                        Assert.True(handler.LoadData(serial))
                        Assert.Equal("WR-L2", serial.loc_code)
                        Assert.Equal("DM", serial.mobile_type)
                        Assert.Equal(#3/7/2015#, serial.wty_end_dt)
                        Dim before As New clsgenWarranty
                        before.mobile_slno = "WR-SN1"
                        ' LoadHistoryData is expected to return the values as they were before
                        ' UpdateData, which are the original WR-L1 location and SL type.
                        Assert.True(handler.LoadHistoryData(before))
                        Assert.Equal("WR-L1", before.loc_code)
                        Assert.Equal("SL", before.mobile_type)

                        ' GetWarrantyData joins the stock master, so stk_desc is the "Phone " text
                        ' that AddStock wrote.
                        Dim data As DataTable = handler.GetWarrantyData("WR-SN2").Tables(0)
                        Assert.Equal("Phone WR-STK", data.Rows(0)("stk_desc"))
                        ' DataTable.Select uses * as the LIKE wildcard, which matches both WR-SN
                        ' serials. After the delete, only WR-SN2 is left, so the count drops from
                        ' 2 to 1.
                        Assert.Equal(2, handler.listData().Tables(0).Select("mobile_slno LIKE 'WR-SN*'").Length)
                        ' Deletes using the object that LoadData filled, which is keyed by WR-SN1.
                        Assert.True(handler.DeleteData(serial))
                        Assert.Equal(1, handler.listData().Tables(0).Select("mobile_slno LIKE 'WR-SN*'").Length)
                    End Sub)
    End Sub

    <Fact>
    Public Sub UnknownSerialIsNeitherUpdatedNorInHistory()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        Dim handler As New clsgenWarrantyHandler
                        Assert.False(handler.UpdateData(NewSerial("WR-NONE", "WR-L1", "WR-STK", "WR-MOD", "SL")))
                        Assert.False(handler.DeleteData(NewSerial("WR-NONE", "WR-L1", "WR-STK", "WR-MOD", "SL")))
                        Dim serial As New clsgenWarranty
                        serial.mobile_slno = "WR-NONE"
                        Assert.False(handler.LoadHistoryData(serial))
                    End Sub)
    End Sub

End Class

Public Class WarrantyNolTests
    Inherits WarrantyRows

    <Fact>
    Public Sub SetsAndReadsNolDates()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        AddSerial("WN-SN1", "WN-L1", "WN-STK", "WN-MOD", "SL")
                        Dim serial As clsgenWarranty = NewSerial("WN-SN1", "WN-L1", "WN-STK", "WN-MOD", "SL")
                        serial.wty_nol_start_dt = #4/1/2014#
                        serial.wty_nol_end_dt = #4/1/2016#
                        Dim handler As New clsgenWarrantyHandler
                        ' UpdateDataNOL returns a row count, not a Boolean: 1 when the serial
                        ' exists, and 0 after the serial is changed to an unknown one.
                        Assert.Equal(1, handler.UpdateDataNOL(serial))
                        ' GetWarrantyDataNOL returns a DataSet whose first row holds the two NOL
                        ' dates for the serial.
                        Dim row As DataRow = handler.GetWarrantyDataNOL("WN-SN1").Tables(0).Rows(0)
                        Assert.Equal(#4/1/2014#, row("wty_nol_start_dt"))
                        Assert.Equal(#4/1/2016#, row("wty_nol_end_dt"))
                        serial.mobile_slno = "WN-NONE"
                        Assert.Equal(0, handler.UpdateDataNOL(serial))
                    End Sub)
    End Sub

End Class

Public Class WarrantyLoanerTests
    Inherits WarrantyRows

    <Fact>
    Public Sub FindsLoanerPhonesInStockAndIssued()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        AddSerial("WO-SN1", "WO-L1", "WO-STK", "WO-MOD1", "LO")
                        AddSerial("WO-SN2", "WO-L1", "WO-STK", "WO-MOD2", "LI")
                        Dim handler As New clsgenWarrantyHandler
                        Assert.Equal("WO-MOD1", handler.CheckLoanerExists("WO-SN1", "WO-L1"))
                        Assert.Equal("WO-MOD2", handler.CheckLoanerIssued("WO-SN2", "WO-L1"))
                    End Sub)
    End Sub

    <Fact>
    Public Sub IssuedLoanerOrOtherLocationIsNoLoanerInStock()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        AddSerial("WO-SN3", "WO-L1", "WO-STK", "WO-MOD1", "LI")
                        Dim handler As New clsgenWarrantyHandler
                        Assert.Equal("", handler.CheckLoanerExists("WO-SN3", "WO-L1"))
                        Assert.Equal("", handler.CheckLoanerIssued("WO-SN3", "WO-L2"))
                    End Sub)
    End Sub

End Class

Public Class WarrantyPsnTests
    Inherits WarrantyRows

    <Fact>
    Public Sub WritesAndReadsPsnAndVerificationCode()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        AddSerial("WP-SN1", "WP-L1", "WP-STK", "WP-MOD", "SL")
                        ' The verification code is keyed by order number, so this order row links
                        ' WP-O1 to the serial before the update.
                        Insert("tbl_ser_order", "ord_no, mobile_slno", "WP-O1", "WP-SN1")
                        Dim handler As New clsgenWarrantyHandler
                        ' Serial and PSN are passed padded with spaces. The stored PSN comes back
                        ' trimmed, and a lookup with a trailing space still finds the serial.
                        handler.UpdateMobilePSN(" WP-SN1 ", " PSN000001 ", "tester")
                        Assert.Equal("PSN000001", handler.GetMobilePSN("WP-SN1 "))
                        ' The Rec variant overwrites the PSN already written, here changing
                        ' PSN000001 to PSN000002.
                        handler.RecUpdateMobilePSN("WP-SN1", "PSN000002", "tester")
                        Assert.Equal("PSN000002", handler.GetMobilePSN("WP-SN1"))

                        ' The padded " 1234 " is read back as "1234".
                        handler.UpdateMobileVerification("WP-O1", " 1234 ", "tester")
                        Assert.Equal("1234", handler.GetMobileVerification("WP-O1"))
                        handler.RecUpdateMobileVerification("WP-O1", "5678", "tester")
                        Assert.Equal("5678", handler.GetMobileVerification("WP-O1"))
                    End Sub)
    End Sub

    <Fact>
    Public Sub UnknownSerialOrOrderGivesEmptyCode()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        Dim handler As New clsgenWarrantyHandler
                        Assert.Equal("", handler.GetMobilePSN("WP-NONE"))
                        Assert.Equal("", handler.GetMobileVerification("WP-NONE"))
                    End Sub)
    End Sub

End Class

Public Class WarrantyRemarkTests
    Inherits WarrantyRows

    <Fact>
    Public Sub SetsAndReadsRemarksOfSeveralSerials()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        AddSerial("WM-SN1", "WM-L1", "WM-STK", "WM-MOD", "SL")
                        AddSerial("WM-SN2", "WM-L1", "WM-STK", "WM-MOD", "SL")
                        Dim handler As New clsgenWarrantyHandler
                        Assert.Equal("Done", handler.setMobileRemark("WM-SN1 ", "screen cracked"))
                        Assert.Equal("Done", handler.setMobileRemark("WM-SN2", "no box"))
                        ' getMobileRemark takes one comma-separated string of serials. The test
                        ' expects one row per serial, returned in the order the serials were
                        ' listed.
                        Dim rows As DataRowCollection = handler.getMobileRemark("WM-SN1,WM-SN2").Tables(0).Rows
                        Assert.Equal(2, rows.Count)
                        Assert.Equal("screen cracked", rows(0)("remarks"))
                        Assert.Equal("no box", rows(1)("remarks"))
                    End Sub)
    End Sub

    <Fact>
    Public Sub RemarkOnUnknownSerialIsRefused()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        Assert.Equal("Invalid serial number", New clsgenWarrantyHandler().setMobileRemark("WM-NONE", "lost"))
                    End Sub)
    End Sub

End Class

Public Class WarrantyLoadTests
    Inherits WarrantyRows

    <Fact>
    Public Sub LoadsRecordAndSkipsTransitLocations()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        AddLocation("WL-T", "wl transit", "S", "1")
                        AddLocation("WL-S", "WL showroom", "S", "1")
                        AddSerial("WL-SN1", "WL-T", "WL-STK", "WL-MOD", "SL")
                        AddSerial("WL-SN2", "WL-S", "WL-STK", "WL-MOD", "SL")
                        Dim handler As New clsWarrantyMasterHandler
                        Dim record As New clsWarrantyMaster
                        ' Lower-case keys are used here and still match the upper-case rows that
                        ' were inserted.
                        record.mobile_slno = "wl-sn2"
                        record.model_code = "wl-mod"
                        Assert.True(handler.LoadDataAll(record))
                        Assert.Equal("WL-S", record.loc_code)
                        Assert.Equal(#3/7/2015#, record.wty_end_dt)
                        record.mobile_type = "SL"
                        ' LoadDataNew also needs mobile_type set before it is called.
                        Assert.True(handler.LoadDataNew(record))

                        Dim transit As New clsWarrantyMaster
                        transit.mobile_slno = "WL-SN1"
                        ' The serial at WL-T is not returned by either lookup, even though its row
                        ' exists.
                        Assert.False(handler.LoadDataAll(transit))
                        Assert.False(handler.LoadDataNew(transit))
                        transit.loc_code = "WL-T"
                        transit.mobile_type = "SL"
                        ' LoadData matches on serial, location and type, and it does find the WL-T
                        ' serial. Changing the type to DM makes the same lookup fail.
                        Assert.True(handler.LoadData(transit))
                        Assert.Equal("WL-STK", transit.stk_code)
                        transit.mobile_type = "DM"
                        Assert.False(handler.LoadData(transit))
                    End Sub)
    End Sub

End Class

Public Class WarrantySerialInfoTests
    Inherits WarrantyRows

    <Fact>
    Public Sub ListsSerialDetailsForServiceAndSale()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        AddStock("WI-STK", "WI-MOD", "00")
                        AddLocation("WI-L1", "WI shop", "S", "1")
                        AddSerial("WI-SN1", "WI-L1", "WI-STK", "WI-MOD", "SL")
                        ' There are two invoice lines for the same serial, priced 95 and 85.
                        ' ListSlnoInfoSale is expected to return both.
                        Insert("tbl_sal_invoice_det", "inv_no, stk_code, mobile_slno, price", "WI-I1", "WI-STK", "WI-SN1", 95D)
                        Insert("tbl_sal_invoice_det", "inv_no, stk_code, mobile_slno, price", "WI-I2", "WI-STK", "WI-SN1", 85D)
                        ' The receipt header supplies trn_dt, which ListSlnoInfoSaleExtended
                        ' returns through the receipt detail line for the serial.
                        Insert("tbl_str_receipt_hdr", "rec_no, trn_dt", "WI-R1", #3/1/2014#)
                        Insert("tbl_str_receipt_det", "rec_no, stk_code, mobile_slno", "WI-R1", "WI-STK", "WI-SN1")
                        Dim handler As New clsWarrantyMasterHandler
                        ' Both queries are expected to return exactly one identical row.
                        ' wty_start_dt comes back as a day-first string, so the NewSerial start
                        ' date of March 7 reads "07/03/2014". Each reader is closed before the
                        ' next one is used.
                        For Each reader As SqlDataReader In {handler.ListSlnoInfo("u", "r", "WI-SN1"), handler.ListSlnoInfo2008("u", "r", "WI-SN1")}
                            Assert.True(reader.Read())
                            Assert.Equal("WI shop", reader("loc_name"))
                            Assert.Equal("07/03/2014", reader("wty_start_dt"))
                            Assert.Equal("Phone WI-STK", reader("stk_desc"))
                            Assert.False(reader.Read())
                            reader.Close()
                        Next

                        Dim prices As New List(Of Decimal)
                        Dim sale As SqlDataReader = handler.ListSlnoInfoSale("u", "r", "WI-SN1")
                        While sale.Read()
                            prices.Add(sale("price"))
                        End While
                        sale.Close()
                        ' Sorted because the test does not rely on the order of the sale rows.
                        prices.Sort()
                        Assert.Equal({85D, 95D}, prices.ToArray())

                        Dim extended As SqlDataReader = handler.ListSlnoInfoSaleExtended("WI-SN1", "WI-L1")
                        Assert.True(extended.Read())
                        ' The price here is 100, which matches the selling and shelf price that
                        ' AddStock sets, not either invoice price.
                        Assert.Equal(100D, CDec(extended("price")))
                        Assert.Equal(#3/1/2014#, extended("trn_dt"))
                        extended.Close()
                    End Sub)
    End Sub

End Class

Public Class WarrantyCorrectionTests
    Inherits WarrantyRows

    <Fact>
    Public Sub ChangesStockCodeAndTypeAndMovesStockOnHand()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        AddStock("WC-OLD", "WC-MOD", "00")
                        AddStock("WC-NEW", "WC-MOD", "01")
                        AddLocation("WC-G", "WC store", "G", "1")
                        AddSerial("WC-SN1", "WC-G", "WC-OLD", "WC-MOD", "SL")
                        ' Starts with 3 units of the old code at WC-G.
                        Insert("tbl_gen_stock_on_hand", "loc_code, stk_code, mobile_type, qty", "WC-G", "WC-OLD", "SL", 3)
                        Dim handler As New clsWarrantyMasterHandler
                        ' checkStkCodeMobilesOnly returns 1 for category "01" here and 0 for "02"
                        ' in the next test.
                        Assert.Equal(1, handler.checkStkCodeMobilesOnly("WC-NEW"))
                        Assert.Equal(1, handler.checkMobSerialNo("WC-SN1"))
                        ' The second argument is a raw SQL fragment appended to the serial lookup.
                        Assert.Equal(1, handler.CheckSlNo("WC-SN1", " AND loc_code = 'WC-G'"))
                        Assert.Equal(0, handler.checkStkCodeInLocOrNot("WC-NEW", "WC-G"))

                        ' UpdateGenWarranty takes SET-clause text plus the serial.
                        ' InsertWarrantyLog receives the same text.
                        Assert.True(handler.UpdateGenWarranty("stk_code = 'WC-NEW', wty_end_dt = '03/07/2016'", "WC-SN1"))
                        Assert.True(handler.InsertWarrantyLog("stk_code = 'WC-NEW', wty_end_dt = '03/07/2016'"))
                        ' With flag 0 there is no row yet for the new code, so one unit moves: the
                        ' old code goes from 3 to 2 and a new row is created at 1. With flag 1 the
                        ' existing new row goes from 1 to 2.
                        Assert.True(handler.UpdateStockOnHand("WC-OLD", "WC-NEW", "WC-G", 0, "tester"))
                        Assert.Equal(2, handler.checkQuantity("WC-OLD", "WC-G", "SL"))
                        Assert.Equal(1, handler.checkQuantity("WC-NEW", "WC-G", "SL"))
                        Assert.True(handler.UpdateStockOnHand("WC-OLD", "WC-NEW", "WC-G", 1, "tester"))
                        Assert.Equal(2, handler.checkQuantity("WC-NEW", "WC-G", "SL"))
                        ' Moves one unit of the same code from type SL to ST: SL goes from 2 to 1
                        ' and ST starts at 1. Flag 0 is used because no ST row existed yet.
                        Assert.True(handler.UpdateStockOnHandForMobType("WC-NEW", "WC-NEW", "WC-G", 0, "SL", "ST", "tester"))
                        Assert.Equal(1, handler.checkQuantity("WC-NEW", "WC-G", "SL"))
                        Assert.Equal(1, handler.checkQuantity("WC-NEW", "WC-G", "ST"))

                        ' The joined read shows the corrected stock code, the location name, and
                        ' the new end date in day-first form.
                        Dim reader As SqlDataReader = handler.ListDataForUpDate("WC-SN1")
                        Assert.True(reader.Read())
                        Assert.Equal("WC-NEW", reader("stk_code"))
                        Assert.Equal("WC store", reader("loc_name"))
                        Assert.Equal("07/03/2016", reader("wty_end_dt"))
                        reader.Close()
                    End Sub)
    End Sub

    <Fact>
    Public Sub UnknownSerialOrAccessoryCodeIsRefused()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        AddStock("WC-ACC", "WC-MOD", "02")
                        Dim handler As New clsWarrantyMasterHandler
                        Assert.Equal(0, handler.checkStkCodeMobilesOnly("WC-ACC"))
                        Assert.Equal(0, handler.checkMobSerialNo("WC-NONE"))
                        Assert.False(handler.UpdateGenWarranty("fcc_set = 'Y'", "WC-NONE"))
                    End Sub)
    End Sub

End Class

Public Class WarrantyStockListTests
    Inherits WarrantyRows

    <Fact>
    Public Sub ListsStockOnHandByLocationAndDates()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        Insert("tbl_gen_stock_on_hand", "loc_code, stk_code, mobile_type, qty, upd_dt", "WT-L1", "WT-A", "SL", 4, #3/7/2014#)
                        Insert("tbl_gen_stock_on_hand", "loc_code, stk_code, mobile_type, qty, upd_dt", "WT-L1", "WT-B", "SL", 2, #3/9/2014 4:00:00 PM#)
                        Insert("tbl_gen_stock_on_hand", "loc_code, stk_code, mobile_type, qty, upd_dt", "WT-L2", "WT-A", "SL", 1, #3/7/2014#)
                        Dim handler As New clsWarrantyMasterHandler
                        Dim filter As New clsStockOnHandMaster
                        ' A lower-case location filter still returns both WT-L1 rows and excludes
                        ' WT-L2.
                        filter.loc_code = "wt-l1"
                        Assert.Equal(2, handler.ListData(filter).Tables(0).Rows.Count)
                        ' Dates are day-first strings. The range from the 8th to the 9th returns
                        ' WT-B even though it was updated at 4 PM on the 9th, so the end date
                        ' covers that whole day.
                        Dim rows As DataRowCollection = handler.ListData(filter, "08/03/2014", "09/03/2014").Tables(0).Rows
                        Assert.Equal(1, rows.Count)
                        Assert.Equal("WT-B", rows(0)("stk_code"))
                        ' With one date, only the WT-L1 row updated on that day, WT-A, is
                        ' returned.
                        Assert.Equal(1, handler.ListData(filter, "07/03/2014").Tables(0).Rows.Count)

                        ' The count matches on stock code, location and mobile type together, so
                        ' DM finds nothing.
                        Assert.Equal(0, handler.checkStkOnHandRecords("WT-A", "WT-L1", "DM"))
                        Assert.Equal(1, handler.checkStkOnHandRecords("WT-A", "WT-L1", "SL"))
                    End Sub)
    End Sub

End Class

Public Class WarrantySearchTests
    Inherits WarrantyRows

    <Fact>
    Public Sub SearchesSerialsWithinTheUserTypesCategories()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        Insert("tbl_umt_usertype_category", "user_type, cat_code", "WSU", "WS1")
                        AddStock("WS-A", "WS-M", "WS1")
                        AddStock("WS-B", "WS-M", "WS2")
                        AddSerial("WS-SN1", "WS-L", "WS-A", "WS-M", "SL")
                        AddSerial("WS-SN2", "WS-L", "WS-A", "WS-M", "SL")
                        AddSerial("WS-SN3", "WS-L", "WS-B", "WS-M", "SL")
                        AddSerial("WS-SN4", "WS-L", "WS-A", "WS-N", "SL")
                        Dim handler As New clsWarrantyMasterHandler
                        ' With model WS-M, only SN1 and SN2 match. SN3 is excluded because its
                        ' stock is in category WS2, and SN4 because its serial model is WS-N.
                        Dim rows As DataTable = handler.SearchData("u", "r", "WS-L", "WS-M", "SL", "WSU").Tables(0)
                        Assert.Equal(2, rows.Rows.Count)
                        Assert.Equal(2, rows.Select("mobile_slno IN ('WS-SN1','WS-SN2')").Length)
                        ' "all" drops the model filter, giving SN1, SN2 and SN4.
                        Assert.Equal(3, handler.SearchData("u", "r", "WS-L", "all", "SL", "WSU").Tables(0).Rows.Count)
                        ' Searching by stock WS-A gives the same three serials. WS-B gives none
                        ' because its category is not linked to WSU.
                        Assert.Equal(3, handler.SearchDataByStock("u", "r", "WS-L", "WS-A", "SL", "WSU").Tables(0).Rows.Count)
                        Assert.Equal(0, handler.SearchDataByStock("u", "r", "WS-L", "WS-B", "SL", "WSU").Tables(0).Rows.Count)
                    End Sub)
    End Sub

    <Fact>
    Public Sub UserTypeWithoutCategoriesFindsNothing()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        AddStock("WS-C", "WS-M", "WS1")
                        AddSerial("WS-SN5", "WS-K", "WS-C", "WS-M", "SL")
                        Assert.Equal(0, New clsWarrantyMasterHandler().SearchData("u", "r", "WS-K", "all", "SL", "WS-NONE").Tables(0).Rows.Count)
                    End Sub)
    End Sub

End Class
