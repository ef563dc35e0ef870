Imports System.Data.SqlClient

''' <summary>Rows the stores jobs need and have no job of their own here: stock codes, models, locations.</summary>
Friend Module StoresData

    ''' <summary>
    ''' Inserts one active stock master row whose description is the code plus " item" (for example
    ''' "V3PH item"), which later tests read back as stk_desc. When no model is given, DBNull.Value
    ''' is sent so the column gets SQL NULL; a parameter whose value is Nothing would count as not
    ''' supplied rather than as NULL.
    ''' </summary>
    Public Sub Stock(ByVal code As String, ByVal cat As String, Optional ByVal model As String = Nothing)
        SqlHelper.ExecuteNonQuery(SqlHelper.m_CONNECTIONSTRING, CommandType.Text, _
            "insert into tbl_mst_stock (stk_code, model_code, cat_code, active, stk_desc, upd_by, lty_per) values (@stk, @model, @cat, 'Y', @stk + ' item', 'T', 0)", _
            New SqlParameter("@stk", code), New SqlParameter("@model", If(model, CObj(DBNull.Value))), New SqlParameter("@cat", cat))
    End Sub

    ''' <summary>
    ''' Inserts an active model row whose description is the code plus " model". The item check test
    ''' reads this back as "I5M model".
    ''' </summary>
    Public Sub Model(ByVal code As String)
        SqlHelper.ExecuteNonQuery(SqlHelper.m_CONNECTIONSTRING, CommandType.Text, _
            "insert into tbl_mst_model (model_code, model_desc, active) values (@model, @model + ' model', 'Y')", New SqlParameter("@model", code))
    End Sub

    ''' <summary>
    ''' Inserts an active location named "Store " plus the code. Header, AWB and print tests compare
    ''' against names built this way, such as "Store N4B".
    ''' </summary>
    Public Sub Location(ByVal code As String)
        SqlHelper.ExecuteNonQuery(SqlHelper.m_CONNECTIONSTRING, CommandType.Text, _
            "insert into tbl_mst_location (loc_code, loc_name, loc_type, active) values (@loc, 'Store ' + @loc, 'G', 'Y')", New SqlParameter("@loc", code))
    End Sub

    ''' <summary>
    ''' Thin pass-through that returns the raw first column of the first row. Each caller does its
    ''' own conversion with CInt, CStr, CDate or ToString, so a missing row or a NULL has to be
    ''' handled by that caller.
    ''' </summary>
    Public Function Scalar(ByVal sql As String, ByVal ParamArray params() As SqlParameter) As Object
        Return SqlHelper.ExecuteScalar(SqlHelper.m_CONNECTIONSTRING, CommandType.Text, sql, params)
    End Function

    ''' <summary>Quantity on hand of a stock code at a location (mobile type SL unless given).</summary>
    Public Function OnHand(ByVal loc As String, ByVal stk As String, Optional ByVal type As String = "SL") As Integer
        ' isnull(sum(qty), 0) turns "no stock rows at all" into 0, so a location that never held
        ' the code reads as 0 instead of NULL. Filtering on mobile_type keeps normal (SL), used
        ' (US) and stolen (ST) stock counted apart; the adjustment test relies on this when one
        ' phone moves from SL to ST.
        Return CInt(Scalar("select isnull(sum(qty), 0) from tbl_gen_stock_on_hand where loc_code = @loc and stk_code = @stk and mobile_type = @type", _
            New SqlParameter("@loc", loc), New SqlParameter("@stk", stk), New SqlParameter("@type", type)))
    End Function

    ''' <summary>
    ''' Reads the location recorded for a serial on its warranty row. A NULL loc_code becomes ""
    ''' through DBNull.ToString, which is how the tests recognise a phone that has left every
    ''' location (adjusted out or handed to a partner).
    ''' </summary>
    Public Function LocationOf(ByVal serial As String) As String
        Return Scalar("select loc_code from tbl_gen_warranty where mobile_slno = @sn", New SqlParameter("@sn", serial)).ToString()
    End Function

    ''' <summary>Phones received at a location through the receipt job, and accessories when given.</summary>
    Public Sub Receive(ByVal loc As String, ByVal serials As String, ByVal stk As String, Optional ByVal accCodes As String = "", Optional ByVal accQtys As String = "")
        ' Builds a stock code list parallel to the serials, one entry per serial, so the receipt
        ' job gets matching positions: "T1S1,T1S2,T1S3" with "T1PH" gives "T1PH,T1PH,T1PH".
        Dim stocks As String = String.Join(",", Array.ConvertAll(serials.Split(","c), Function(s) stk))
        ' Phones are received only when serials are given, and accessories only when codes are
        ' given. Each job must return a non-empty number, so a setup that is refused fails here
        ' and not in the assertions that follow.
        If serials <> "" Then Assert.NotEqual("", New clsStoreBusinessRulesHandler().GenerateReceiptNo("U1", "R", serials, stocks, "in", loc, "U1", 0, "UT0").strReceiptNo)
        If accCodes <> "" Then Assert.NotEqual("", New clsStoreAcc_Trn().GenerateAccReceiptNo("U1", "R", accCodes, accQtys, "in", loc, "U1"))
    End Sub

End Module

''' <summary>
''' Covers the phone and accessory transfer jobs of clsStoreAcc_Trn, including their variants for
''' accessories, third parties, spares and a given transfer number. Each test uses its own code
''' prefix so its rows stay apart from other tests' rows.
''' </summary>
Public Class StoresTransferTests

    <Fact>
    Public Sub TransfersPhonesAndAccessories()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        StoresData.Location("T1A") : StoresData.Location("T1B")
                        StoresData.Stock("T1PH", "01", "T1M") : StoresData.Stock("T1AC", "03")
                        ' Setup: three phones and five accessory units are put at T1A, so the
                        ' transfer below takes two of each and leaves known remainders.
                        StoresData.Receive("T1A", "T1S1,T1S2,T1S3", "T1PH", "T1AC", "5")
                        Dim trn = New clsStoreAcc_Trn()
                        ' Serials and mobile types are parallel comma lists, and so are accessory
                        ' codes and quantities. Here two phones and two accessory units go from
                        ' T1A to T1B.
                        Dim res = trn.GenerateTransferNo("U1", "R", "T1S1,T1S2", "SL,SL", "T1AC", "2", "Y1", "two phones", "", "T1A", "T1B", "T1A", "U1", "UT0")
                        ' An empty refused-serial list together with a TR-prefixed number means
                        ' the whole transfer was accepted.
                        Assert.Equal("", res.strMobileSrNoResult)
                        Assert.StartsWith("TR", res.strTransferNo)
                        ' The moved phone T1S2 is now at T1B, while T1S3, which was not named,
                        ' stays at T1A.
                        Assert.Equal("T1B", StoresData.LocationOf("T1S2"))
                        Assert.Equal("T1A", StoresData.LocationOf("T1S3"))
                        ' Phones at T1A: 3 received − 2 moved = 1; T1B holds the 2. Accessories at
                        ' T1A: 5 − 2 = 3; T1B holds 2.
                        Assert.Equal(1, StoresData.OnHand("T1A", "T1PH"))
                        Assert.Equal(2, StoresData.OnHand("T1B", "T1PH"))
                        Assert.Equal(3, StoresData.OnHand("T1A", "T1AC"))
                        Assert.Equal(2, StoresData.OnHand("T1B", "T1AC"))
                        ' One detail row per phone serial (2) plus one row for the accessory code
                        ' carrying its quantity (1) gives 3 rows under the transfer number.
                        Assert.Equal(3, CInt(StoresData.Scalar("select count(*) from tbl_str_transfer_det where trf_no = @no", New SqlParameter("@no", res.strTransferNo))))
                    End Sub)
    End Sub

    ''' <summary>
    ''' Shows that a transfer with any bad line is refused as a whole and that the refused items
    ''' come back in the result fields.
    ''' </summary>
    <Fact>
    Public Sub RefusesPhonesNotAtTheIssuingLocationAndShortStock()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        StoresData.Location("T2A") : StoresData.Location("T2B")
                        StoresData.Stock("T2PH", "01") : StoresData.Stock("T2AC", "03")
                        ' Only T2S1 and one accessory unit exist at T2B. T2XX was never received,
                        ' and the request below asks for 4 accessory units.
                        StoresData.Receive("T2B", "T2S1", "T2PH", "T2AC", "1")
                        ' T2B is both the issuing location and the holder of T2S1, so only the
                        ' unknown serial and the quantity shortfall can cause the refusal.
                        Dim res = New clsStoreAcc_Trn().GenerateTransferNo("U1", "R", "T2S1,T2XX", "SL,SL", "T2AC", "4", "", "", "", "T2B", "T2A", "T2B", "U1", "UT0")
                        ' No transfer number is issued. The result lists only the failing serial
                        ' (T2S1 is not listed), along with the short accessory code and the
                        ' quantity asked for.
                        Assert.Equal("", res.strTransferNo)
                        Assert.Equal("T2XX", res.strMobileSrNoResult)
                        Assert.Equal("T2AC", res.strStockCodesResult)
                        Assert.Equal("4", res.strQtyResult)
                        ' Nothing moved: T2S1 is still at T2B and the single accessory unit is
                        ' still on hand, so a refusal writes no partial transfer.
                        Assert.Equal("T2B", StoresData.LocationOf("T2S1"))
                        Assert.Equal(1, StoresData.OnHand("T2B", "T2AC"))
                    End Sub)
    End Sub

    ''' <summary>
    ''' Walks one clsStoreAcc_Trn instance through each transfer variant in turn. Later steps depend
    ''' on stock left behind by earlier ones, so the steps cannot be reordered.
    ''' </summary>
    <Fact>
    Public Sub MovesThirdPartyAndAccessoryTransfers()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        For Each loc As String In New String() {"T3A", "T3B", "T3C", "T3D"}
                            StoresData.Location(loc)
                        Next
                        ' The phone and the accessory share model T3M. The spare has no model and
                        ' is received on its own serial further down.
                        StoresData.Stock("T3PH", "01", "T3M") : StoresData.Stock("T3AC", "03", "T3M") : StoresData.Stock("T3SP", "02")
                        ' Links accessory T3AC to model T3M. GetModelAcc and GetModelAccByModel
                        ' below find the accessory through this row.
                        SqlHelper.ExecuteNonQuery(SqlHelper.m_CONNECTIONSTRING, CommandType.Text, "insert into tbl_model_acc (stk_code, model_code) values ('T3AC', 'T3M')")
                        StoresData.Receive("T3A", "T3S1,T3S2,T3S3,T3S4", "T3PH")
                        ' Puts spare serial T3SPS1 at T3C, ready for the spare-serial transfers
                        ' near the end of the test.
                        Assert.NotEqual("", New clsStoreAcc_Trn().GenerateAccReceiptNoWithSerials("U1", "R", "T3SP", "1", "", "T3C", "U1", "T3SPS1"))
                        Dim trn = New clsStoreAcc_Trn()
                        Dim qtys As String = Nothing
                        ' Looks up the accessory codes for a phone serial through its model and
                        ' fills qtys ByRef with the matching quantities ("1" here). That qtys
                        ' string is passed straight into the next transfer.
                        Assert.Equal("T3AC", trn.GetModelAcc("T3S1", qtys))
                        Assert.Equal("1", qtys)
                        ' Same lookup, but keyed by the phone's stock code instead of a serial.
                        Assert.Equal("T3AC", trn.GetModelAccByModel("T3PH", qtys))
                        ' T3A holds no T3AC at this point, yet the accessory ends up on hand at
                        ' T3B. The result carries two comma-joined numbers, a TR transfer and an
                        ' RC receipt, so the accessory arrives at the destination through a
                        ' receipt and is not taken from T3A.
                        Dim withAcc = trn.GenerateTransferNoWithAcc("U1", "R", "T3S1", "SL", "", "", "", "", "", "T3A", "T3B", "T3A", "U1", "T3AC", qtys, "UT0")
                        Dim nos = withAcc.strTransferNo.Split(","c)
                        Assert.StartsWith("TR", nos(0)) : Assert.StartsWith("RC", nos(1))
                        ' After the transfer: T3B has 1 accessory unit (from the receipt) and T3A
                        ' still has 0.
                        Assert.Equal(1, StoresData.OnHand("T3B", "T3AC"))
                        Assert.Equal(0, StoresData.OnHand("T3A", "T3AC"))
                        ' Receives one accessory unit at T3A, so the accessory-transfer variant
                        ' below has stock to issue.
                        Assert.NotEqual("", trn.GenerateAccReceiptNo("U1", "R", "T3AC", "1", "", "T3A", "U1"))
                        ' This variant also returns a comma-joined pair. Its second number is a TR
                        ' transfer whose detail row sends the accessory to T3B.
                        Dim accTrf = trn.GenerateTransferNoWithAccTransfer("U1", "R", "T3S2", "SL", "", "", "", "", "", "T3A", "T3B", "T3A", "U1", "T3AC", "1", "UT0")
                        nos = accTrf.strTransferNo.Split(","c)
                        Assert.StartsWith("TR", nos(1))
                        Assert.Equal("T3B", CStr(StoresData.Scalar("select to_loc_code from tbl_str_transfer_det where trf_no = @no", New SqlParameter("@no", nos(1)))))
                        ' Third-party transfer: T3S3 physically ends at T3D, while the header
                        ' records T3B as the receiving location.
                        Dim third = trn.GenerateTransferNo3thParty("U1", "R", "T3S3", "SL", "", "", "", "", "", "T3A", "T3B", "T3A", "U1", "T3A", "T3D", "UT0")
                        Assert.Equal("T3D", StoresData.LocationOf("T3S3"))
                        Assert.Equal("T3B", CStr(StoresData.Scalar("select receive_loc_code from tbl_str_transfer_hdr where trf_no = @no", New SqlParameter("@no", third.strTransferNo))))
                        ' Spare-only third-party move. The spare serial list is the last argument
                        ' and pairs with stock code T3SP and quantity "1"; the spare leaves T3C
                        ' for T3D.
                        trn.GenerateTransferNo3thPartyWithSpareSerials("U1", "R", "", "", "T3SP", "1", "", "", "", "T3C", "T3D", "T3C", "U1", "", "", "UT0", "T3SPS1")
                        Assert.Equal("T3D", StoresData.LocationOf("T3SPS1"))
                        ' T3D now holds the one T3SP unit that came with the serial.
                        Assert.Equal(1, StoresData.OnHand("T3D", "T3SP"))
                        ' The caller supplies the transfer number ("T3MANUAL"), and it is used
                        ' unchanged as the result number.
                        Dim byNo = trn.GenerateTransferNoByTrnNo("U1", "R", "T3S4", "SL", "", "", "T3MANUAL", "", "", "T3A", "T3C", "T3A", "U1", "UT0")
                        Assert.Equal("T3MANUAL", byNo.strTransferNo)
                        ' Moves the same spare serial back from T3D to T3C, identified only by its
                        ' serial.
                        Dim spare = trn.GenerateTransferNoWithSerialSpare("U1", "R", "T3SPS1", "SL", "", "", "", "", "", "T3D", "T3C", "T3D", "U1", "UT0")
                        Assert.Equal("T3C", StoresData.LocationOf("T3SPS1"))
                    End Sub)
    End Sub

End Class

''' <summary>
''' Covers receiving bought-back phones as used stock and handing them out of every location.
''' </summary>
Public Class StoresUsedPhoneTransferTests

    <Fact>
    Public Sub HandsUsedPhonesToAPartner()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        StoresData.Location("U2A") : StoresData.Stock("U2PH", "01")
                        Dim rules As New clsStoreBusinessRulesHandler
                        ' Used-phone receipts file the serials under mobile type US, so the normal
                        ' SL count used elsewhere does not include them.
                        Assert.StartsWith("RC", rules.GenerateReceiptNoUsedPhone("U2S1,U2S2", "U2PH,U2PH", "bought back", "U2A", "U1", 0))
                        Assert.Equal(2, StoresData.OnHand("U2A", "U2PH", "US"))
                        Dim trn As New clsStoreAcc_Trn
                        ' Hands both US phones out. Afterwards each serial has an empty location
                        ' and the US count at U2A is back to 0.
                        Dim no As String = trn.GenerateTransferNoUsedPhone("U2S1,U2S2", "US,US", "Y2", "to partner", "U2A", "U2A", "U1")
                        Assert.StartsWith("TR", no)
                        Assert.Equal("", StoresData.LocationOf("U2S1"))
                        Assert.Equal(0, StoresData.OnHand("U2A", "U2PH", "US"))
                        ' Transferring U2S1 a second time gives "", because the phone is no longer
                        ' at U2A.
                        Assert.Equal("", trn.GenerateTransferNoUsedPhone("U2S1", "US", "Y2", "again", "U2A", "U2A", "U1"))
                    End Sub)
    End Sub

End Class

''' <summary>
''' Covers the pre-transfer check, the preview reader and the per-serial transfer flag.
''' </summary>
Public Class StoresTransferCheckTests

    <Fact>
    Public Sub ChecksAndPreviewsATransfer()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        StoresData.Location("V3A") : StoresData.Location("G073") : StoresData.Stock("V3PH", "01")
                        StoresData.Receive("V3A", "V3S1,V3S2", "V3PH")
                        Dim trn As New clsStoreAcc_Trn
                        ' ValidateStrTransferData returns Object, so it is cast to the result
                        ' structure. A strTransferNo of "1" marks failure, and the refused serials
                        ' (V3XX here) are listed.
                        Dim bad = CType(trn.ValidateStrTransferData("U1", "R", "V3S1,V3XX", "", "", "V3A", "G073"), clsStoreAcc_Trn.StructStrTransResult)
                        Assert.Equal("1", bad.strTransferNo)
                        Assert.Equal("V3XX", bad.strMobileSrNoResult)
                        ' With every serial held at V3A, strTransferNo comes back empty, meaning
                        ' the check passed.
                        Dim good = CType(trn.ValidateStrTransferData("U1", "R", "V3S1,V3S2", "", "", "V3A", "G073"), clsStoreAcc_Trn.StructStrTransResult)
                        Assert.Equal("", good.strTransferNo)
                        Dim rows As New List(Of String)
                        ' The preview reader gives one row per serial together with its stock
                        ' description, in the order shown.
                        Using reader = trn.GetStrTransMobileData("V3S1,V3S2")
                            While reader.Read()
                                rows.Add(reader("mobile_slno").ToString() & "|" & reader("stk_desc").ToString())
                            End While
                        End Using
                        Assert.Equal(New String() {"V3S1|V3PH item", "V3S2|V3PH item"}, rows.ToArray())
                        ' IsNotTransfer is True for a serial no transfer has taken yet and turns
                        ' False once one does. V3S2 was left out of the transfer, so it stays
                        ' True.
                        Assert.True(trn.IsNotTransfer("V3S1"))
                        trn.GenerateTransferNo("U1", "R", "V3S1", "SL", "", "", "", "", "", "V3A", "G073", "V3A", "U1", "UT0")
                        Assert.False(trn.IsNotTransfer("V3S1"))
                        Assert.True(trn.IsNotTransfer("V3S2"))
                    End Sub)
    End Sub

End Class

''' <summary>
''' Covers editing a transfer's remark and reading back its header and detail lines.
''' </summary>
Public Class StoresTransferNoteTests

    <Fact>
    Public Sub ShowsTheNoteAndChangesItsRemark()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        StoresData.Location("N4A") : StoresData.Location("N4B") : StoresData.Stock("N4PH", "01") : StoresData.Stock("N4AC", "03")
                        StoresData.Receive("N4A", "N4S1", "N4PH", "N4AC", "3")
                        Dim trn As New clsStoreAcc_Trn
                        ' One phone and three accessory units move. The remark "first" is replaced
                        ' straight after.
                        Dim no As String = trn.GenerateTransferNo("U1", "R", "N4S1", "SL", "N4AC", "3", "", "first", "", "N4A", "N4B", "N4A", "U1", "UT0").strTransferNo
                        ' Only the remark changes. The header read below shows the new text along
                        ' with location names built by StoresData.Location.
                        trn.UpdateRemarkTransfer(no, "changed")
                        Dim hdr = trn.GetTransferNoHdrInfo(no)
                        Assert.Equal("changed", hdr.strRemarks)
                        Assert.Equal("Store N4A", hdr.strIssueLocationName)
                        Assert.Equal("Store N4B", hdr.strReceiveLocationName)
                        ' strTrn_dt is a Date; only its day part is compared, since the time of
                        ' the insert varies between runs.
                        Assert.Equal(Date.Today, hdr.strTrn_dt.Date)
                        Dim lines As New List(Of String)
                        Using reader = trn.GetTransferNoDetails(no)
                            While reader.Read()
                                lines.Add(reader("stk_code").ToString() & ":" & reader("qty").ToString())
                            End While
                        End Using
                        ' The detail reader lists the phone line (qty 1) before the accessory line
                        ' (qty 3).
                        Assert.Equal(New String() {"N4PH:1", "N4AC:3"}, lines.ToArray())
                    End Sub)
    End Sub

End Class

''' <summary>
''' Covers the row-level checks used before accessory, spare and unit lines are accepted.
''' </summary>
Public Class StoresItemCheckTests

    <Fact>
    Public Sub ChecksAccessoryUnitAndSpareLines()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        StoresData.Location("I5A") : StoresData.Stock("I5AC", "03") : StoresData.Stock("I5SP", "02") : StoresData.Model("I5M")
                        Dim trn As New clsStoreAcc_Trn
                        ' Codes, quantities and serials are parallel lists. The empty first serial
                        ' belongs to accessory I5AC (2 units) and I5SN1 to spare I5SP (1 unit).
                        trn.GenerateAccReceiptNoWithSerials("U1", "R", "I5AC,I5SP", "2,1", "", "I5A", "U1", ",I5SN1")
                        Dim codes As New List(Of String)
                        ' The reader returns only the codes that pass. The unknown I5XX is left
                        ' out and shows up in the refused set read next.
                        Using reader = trn.GetAccessoriesValidateData("U1", "R", "I5AC,I5XX", "1,1", "UT0")
                            While reader.Read() : codes.Add(reader("stk_code").ToString()) : End While
                        End Using
                        Assert.Equal(New String() {"I5AC"}, codes.ToArray())
                        ' GetAccessoriesUnValidateData takes no arguments and reports what the
                        ' preceding validation call on this instance refused, with the failing
                        ' code in error_code.
                        Assert.Equal("I5XX", trn.GetAccessoriesUnValidateData().Tables(0).Rows(0)("error_code"))
                        codes.Clear()
                        ' Checks quantities against I5A: 5 of I5AC is asked for but only 2 are on
                        ' hand, so I5AC is refused. The 1 I5SP asked for matches the 1 held, so it
                        ' passes with qty_on_hand 1.
                        Using reader = trn.GetAccessoriesValidateDataWithCheckQty("U1", "R", "I5AC,I5SP", "5,1", "I5A")
                            While reader.Read() : codes.Add(reader("stk_code").ToString() & ":" & reader("qty_on_hand").ToString()) : End While
                        End Using
                        Assert.Equal(New String() {"I5SP:1"}, codes.ToArray())
                        Assert.Equal("I5AC", trn.GetAccessoriesUnValidateData().Tables(0).Rows(0)("error_code"))
                        ' Both calls get the same arguments and each returns a reader holding only
                        ' the known serial I5SN1 (I5SN9 was never received). They sit outside a
                        ' Using block, so each reader is closed by hand before the next one is
                        ' read.
                        For Each reader In New SqlDataReader() {trn.GetAccessoriesValidateDataWithSerial("U1", "R", "I5SP,I5SP", "1,1", "UT0", "I5SN1,I5SN9"), _
                                                                trn.GenerateTransferNo3thParty("U1", "R", "I5SP,I5SP", "1,1", "UT0", "I5SN1,I5SN9")}
                            Assert.True(reader.Read())
                            Assert.Equal("I5SN1", reader("mobile_slno"))
                            Assert.False(reader.Read())
                            reader.Close()
                        Next
                        ' Unit check by model: known I5M returns one row with its model
                        ' description, and unknown I5N returns none.
                        Using reader = trn.GetUnitValidateData("U1", "R", "I5M,I5N", "4,1", "UT0")
                            Assert.True(reader.Read())
                            Assert.Equal("I5M model", reader("model_desc"))
                            Assert.False(reader.Read())
                        End Using
                        ' CheckSpareSerial matches only when the serial belongs to the given stock
                        ' code: one row for I5SP, zero for I5AC.
                        Assert.Equal(1, trn.CheckSpareSerial("I5SN1", "I5SP").Tables(0).Rows.Count)
                        Assert.Equal(0, trn.CheckSpareSerial("I5SN1", "I5AC").Tables(0).Rows.Count)
                        Assert.Equal("Store I5A", trn.CheckSpareSerialInLocation("I5SN1").Tables(0).Rows(0)("loc_name"))
                    End Sub)
    End Sub

End Class

''' <summary>
''' Covers adjustments that take stock out and put it back, including the variant that moves phones
''' into stolen stock.
''' </summary>
Public Class StoresAdjustmentTests

    <Fact>
    Public Sub AdjustsPhonesAndAccessoriesOutAndIn()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        StoresData.Location("A6A") : StoresData.Stock("A6PH", "01") : StoresData.Stock("A6AC", "03")
                        ' Two phones and five accessory units are received at A6A before any
                        ' adjustment.
                        StoresData.Receive("A6A", "A6S1,A6S2", "A6PH", "A6AC", "5")
                        Dim trn As New clsStoreAcc_Trn
                        ' An empty strAdjNo from validation means every line passed.
                        Assert.Equal("", trn.ValidateStrAdjData("A6S1", "A6AC", "2", "O", "A6A").strAdjNo)
                        ' Type "O" takes A6S1 and 2 accessory units out of A6A: phones 2 → 1,
                        ' accessories 5 → 3, and the phone's location is cleared.
                        Dim out = trn.GenerateAdjustmentNo("U1", "R", "A6S1", "", "A6AC", "2", "O", "lost", "A6A", "U1")
                        Assert.StartsWith("AD", out.strAdjNo)
                        Assert.Equal("", StoresData.LocationOf("A6S1"))
                        Assert.Equal(1, StoresData.OnHand("A6A", "A6PH"))
                        Assert.Equal(3, StoresData.OnHand("A6A", "A6AC"))
                        ' Type "I" brings A6S1 back to A6A. The second argument "12" becomes the
                        ' warranty span, as the month difference checked next shows.
                        Dim back = trn.GenerateAdjustmentNo("U1", "R", "A6S1", "12", "", "", "I", "found", "A6A", "U1")
                        Assert.Equal("A6A", StoresData.LocationOf("A6S1"))
                        Assert.Equal(12, CInt(StoresData.Scalar("select datediff(mm, wty_start_dt, wty_end_dt) from tbl_gen_warranty where mobile_slno = 'A6S1'")))
                        ' Serials and warranty values are parallel lists; the preview rows come
                        ' back in the given order.
                        Using reader = trn.GetStrAdjMobileData("U1", "R", "A6S1,A6S2", "12,0", "UT0")
                            Assert.True(reader.Read()) : Assert.Equal("12", reader("warranty"))
                            Assert.True(reader.Read()) : Assert.Equal("A6S2", reader("mobile_slno"))
                        End Using
                        ' Stolen adjustment: A6S2 leaves normal SL stock and is counted as ST
                        ' instead. SL goes from 2 (after the return of A6S1) to 1, and ST goes
                        ' from 0 to 1.
                        Assert.Equal("", trn.ValidateStrAdjDataStolen("A6S2", "", "", "O", "A6A").strAdjNo)
                        Assert.StartsWith("AD", trn.GenerateAdjustmentNoStolen("U1", "R", "A6S2", "", "", "", "O", "stolen", "A6A", "U1").strAdjNo)
                        Assert.Equal(1, StoresData.OnHand("A6A", "A6PH", "ST"))
                        Assert.Equal(1, StoresData.OnHand("A6A", "A6PH"))
                    End Sub)
    End Sub

    ''' <summary>
    ''' Shows that adjustment validation reports unknown phones and stock shortfalls, and that the
    ''' generator refuses a shortfall.
    ''' </summary>
    <Fact>
    Public Sub RefusesAnUnknownPhoneAndAShortfall()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        StoresData.Location("A6B") : StoresData.Stock("A6BAC", "03")
                        Dim trn As New clsStoreAcc_Trn
                        ' A6BXX does not exist and A6B holds no A6BAC, so strAdjNo is "1" and both
                        ' the failing serial and the failing code are returned.
                        Dim res = trn.ValidateStrAdjData("A6BXX", "A6BAC", "1", "O", "A6B")
                        Assert.Equal("1", res.strAdjNo)
                        Assert.Equal("A6BXX", res.strMobileSrNoResult)
                        Assert.Equal("A6BAC", res.strStockCodesResult)
                        Assert.Equal("1", trn.ValidateStrAdjDataStolen("A6BXX", "", "", "I", "A6B").strAdjNo)
                        ' Taking 1 unit out of a location with 0 on hand issues no number; the
                        ' quantity asked for comes back in strQtyResult.
                        Dim made = trn.GenerateAdjustmentNo("U1", "R", "", "", "A6BAC", "1", "O", "", "A6B", "U1")
                        Assert.Equal("", made.strAdjNo)
                        Assert.Equal("1", made.strQtyResult)
                    End Sub)
    End Sub

End Class

''' <summary>
''' Covers accessory and spare receipts, with and without spare serials.
''' </summary>
Public Class StoresAccessoryReceiptTests

    <Fact>
    Public Sub ReceivesAccessoriesAndSpares()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        StoresData.Location("R7A") : StoresData.Stock("R7AC", "03") : StoresData.Stock("R7SP", "02")
                        Dim trn As New clsStoreAcc_Trn
                        ' An empty result means no code was refused for user type UT0.
                        Assert.Equal("", trn.ValidateAccReceiptData("U1", "R", "R7AC,R7SP", "UT0"))
                        Dim no As String = trn.GenerateAccReceiptNo("U1", "R", "R7AC,R7SP", "4,2", "stock in", "R7A", "U1")
                        Assert.StartsWith("RC", no)
                        Assert.Equal(4, StoresData.OnHand("R7A", "R7AC"))
                        Assert.Equal(2, StoresData.OnHand("R7A", "R7SP"))
                        ' A spare received with a serial gets a location for that serial, raises
                        ' on hand from 2 to 3, and stores the serial on the receipt detail row.
                        Dim withSerial As String = trn.GenerateAccReceiptNoWithSerials("U1", "R", "R7SP", "1", "", "R7A", "U1", "R7SN1")
                        Assert.Equal("R7A", StoresData.LocationOf("R7SN1"))
                        Assert.Equal(3, StoresData.OnHand("R7A", "R7SP"))
                        Assert.Equal("R7SN1", StoresData.Scalar("select mobile_slno from tbl_str_receipt_det where rec_no = @no", New SqlParameter("@no", withSerial)))
                    End Sub)
    End Sub

    ''' <summary>
    ''' Shows that receipt codes are checked against the categories allowed for a user type.
    ''' </summary>
    <Fact>
    Public Sub RefusesCodesOutsideTheUserTypeCategories()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        StoresData.Location("R7B") : StoresData.Stock("R7BAC", "03") : StoresData.Stock("R7BSP", "02")
                        ' Allows only category "03" for user type UT7, so R7BSP (category "02") is
                        ' refused, and so is R7BXX, which does not exist.
                        SqlHelper.ExecuteNonQuery(SqlHelper.m_CONNECTIONSTRING, CommandType.Text, "insert into tbl_umt_usertype_category (user_type, cat_code) values ('UT7', '03')")
                        ' Refused codes come back comma-joined in input order. The bulk class
                        ' gives the same answer for the same rule.
                        Assert.Equal("R7BSP,R7BXX", New clsStoreAcc_Trn().ValidateAccReceiptData("U1", "R", "R7BAC,R7BSP,R7BXX", "UT7"))
                        Assert.Equal("R7BSP", New clsStoreBulk_Trn().ValidateAccReceiptData("U1", "R", "R7BAC,R7BSP", "UT7"))
                        ' One unknown code stops the whole receipt: no number is issued and R7BAC,
                        ' though valid, is not received.
                        Assert.Equal("", New clsStoreAcc_Trn().GenerateAccReceiptNo("U1", "R", "R7BAC,R7BXX", "1,1", "", "R7B", "U1"))
                        Assert.Equal(0, StoresData.OnHand("R7B", "R7BAC"))
                    End Sub)
    End Sub

End Class

''' <summary>
''' Covers receipts counted by model instead of by serial.
''' </summary>
Public Class StoresUnitReceiptTests

    <Fact>
    Public Sub ReceivesUnitsByModel()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        StoresData.Location("R8A") : StoresData.Model("R8M1") : StoresData.Model("R8M2")
                        Dim trn As New clsStoreAcc_Trn
                        ' Validation returns the unknown model codes; an empty string means all of
                        ' them exist.
                        Assert.Equal("R8MX", trn.ValidateUnitReceiptData("U1", "R", "R8M1,R8MX"))
                        Assert.Equal("", trn.ValidateUnitReceiptData("U1", "R", "R8M1,R8M2"))
                        Dim no As String = trn.GenerateUnitReceiptNo("U1", "R", "R8M1,R8M2", "3,1", "", "R8A", "U1")
                        Assert.StartsWith("RC", no)
                        ' Unit quantities are recorded on hand under the model code itself, so
                        ' OnHand with "R8M1" reads back the 3 received.
                        Assert.Equal(3, StoresData.OnHand("R8A", "R8M1"))
                        ' A receipt that names only an unknown model issues no number.
                        Assert.Equal("", trn.GenerateUnitReceiptNo("U1", "R", "R8MX", "1", "", "R8A", "U1"))
                    End Sub)
    End Sub

End Class

''' <summary>
''' Covers new-phone receipts with accessories, the cash update and stolen receipts.
''' </summary>
Public Class StoresPhoneReceiptTests

    <Fact>
    Public Sub ReceivesNewPhonesWithAccessoriesAndCash()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        StoresData.Location("P9A") : StoresData.Stock("P9PH", "01", "P9M") : StoresData.Stock("P9AC", "03")
                        Dim rules As New clsStoreBusinessRulesHandler
                        ' Each accepted serial becomes one "serial|stock|model|description" entry
                        ' in arrMobileReceipt, in input order; index 1 is the second serial.
                        Dim check = rules.ValidateMobileReceiptData("U1", "R", "P9S1,P9S2", "P9PH,P9PH", "UT0")
                        Assert.Equal("P9S2|P9PH|P9M|P9PH item", check.arrMobileReceipt(1))
                        ' The 3 passed here ends up in customs_info on each phone's warranty row,
                        ' and the accessories get their own receipt number in strAccReceiptNo.
                        Dim res = rules.GenerateReceiptNoWithAcc("U1", "R", "P9S1,P9S2", "P9PH,P9PH", "new", "P9A", "U1", 3, "P9AC", "2", "UT0")
                        Assert.StartsWith("RC", res.strReceiptNo)
                        Assert.Equal(2, StoresData.OnHand("P9A", "P9PH"))
                        Assert.Equal(2, StoresData.OnHand("P9A", "P9AC"))
                        Assert.Equal("P9AC", StoresData.Scalar("select stk_code from tbl_str_receipt_det where rec_no = @no", New SqlParameter("@no", res.strAccReceiptNo)))
                        Assert.Equal(3, CInt(StoresData.Scalar("select customs_info from tbl_gen_warranty where mobile_slno = 'P9S2'")))
                        ' UpdateCashValue returns 1 for this single receipt and stores the text
                        ' "12.5" as the decimal 12.5 in the cash column.
                        Assert.Equal(1, rules.UpdateCashValue(res.strReceiptNo, "12.5"))
                        Assert.Equal(12.5D, CDec(StoresData.Scalar("select cash from tbl_str_receipt_hdr where rec_no = @no", New SqlParameter("@no", res.strReceiptNo))))
                        ' Stolen receipts file the phone under mobile type ST, not SL.
                        Dim stolen = rules.GenerateReceiptNoStolen("U1", "R", "P9S3", "P9PH", "", "P9A", "U1", 0, "UT0")
                        Assert.StartsWith("RC", stolen.strReceiptNo)
                        Assert.Equal(1, StoresData.OnHand("P9A", "P9PH", "ST"))
                    End Sub)
    End Sub

    ''' <summary>
    ''' Shows how receipt validation reports serials already held, repeated serials and unknown
    ''' stock codes.
    ''' </summary>
    <Fact>
    Public Sub RefusesSerialsAlreadyInStock()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        StoresData.Location("P9B") : StoresData.Stock("P9BPH", "01")
                        StoresData.Receive("P9B", "P9BS1", "P9BPH")
                        Dim rules As New clsStoreBusinessRulesHandler
                        ' P9BS1 is already at P9B and P9BS2 appears twice, so both serials are
                        ' reported; P9BXX is reported as an unknown stock code. With any failure,
                        ' arrMobileReceipt is left Nothing.
                        Dim check = rules.ValidateMobileReceiptData("U1", "R", "P9BS1,P9BS2,P9BS2", "P9BPH,P9BXX,P9BPH", "UT0")
                        Assert.Null(check.arrMobileReceipt)
                        Assert.Equal("P9BS1,P9BS2", check.strMobileSnoResult)
                        Assert.Equal("P9BXX", check.strStockCodeResult)
                        ' Neither the normal receipt nor the used-phone receipt accepts a serial
                        ' already in stock, and the on-hand count stays at 1.
                        Assert.Equal("", rules.GenerateReceiptNo("U1", "R", "P9BS1", "P9BPH", "", "P9B", "U1", 0, "UT0").strReceiptNo)
                        Assert.Equal("", rules.GenerateReceiptNoUsedPhone("P9BS1", "P9BPH", "", "P9B", "U1", 0))
                        Assert.Equal(1, StoresData.OnHand("P9B", "P9BPH"))
                    End Sub)
    End Sub

End Class

''' <summary>
''' Covers file-style receipts in clsStoreBulk_Trn. One receipt number is reserved first and then
''' filled by several calls, each passing the running line count.
''' </summary>
Public Class StoresBulkReceiptTests

    <Fact>
    Public Sub ReceivesASerialFileInPartsAndAStockFile()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        StoresData.Location("B10A") : StoresData.Stock("B10PH", "01") : StoresData.Stock("B10AC", "03")
                        Dim bulk As New clsStoreBulk_Trn
                        Assert.Equal("01", bulk.GetCatCode("B10PH"))
                        Assert.True(bulk.IsActive("B10PH"))
                        ' The result is the number of failing lines as text; "0" means the whole
                        ' file passed.
                        Assert.Equal("0", bulk.ValidateBulkMobileReceiptData("U1", "R", "B10S1,B10S2", "B10PH", 2, "UT0"))
                        Dim no As String = bulk.Generate_ReceiptNo("B10A")
                        Assert.StartsWith("RC", no)
                        ' The integer before "UT0" is the count of lines already written under the
                        ' number (0 here). The return is the new total, 0 + 2 = "2".
                        Assert.Equal("2", bulk.GenerateBulkMobilReceiptNo("U1", "R", no, "B10S1,B10S2", "B10PH", 2, "", "B10A", "U1", 0, 0, "UT0"))
                        ' Generates the given number of new AUT-prefixed serials as a comma-joined
                        ' list.
                        Dim auto As String = bulk.GetSerialNumbers(2)
                        Assert.Equal(2, auto.Split(","c).Length)
                        Assert.StartsWith("AUT", auto)
                        ' Continues the same receipt from 2 lines: 2 + 2 = "4". All four phones
                        ' are on hand and counted as detail rows under one number.
                        Assert.Equal("4", bulk.GenerateBulkMobilReceiptNoAutoSLNO("U1", "R", no, auto, "B10PH", 2, "", "B10A", "U1", 2, 0, "UT0"))
                        Assert.Equal(4, StoresData.OnHand("B10A", "B10PH"))
                        Assert.Equal(4, CInt(StoresData.Scalar("select count(*) from tbl_str_receipt_det where rec_no = @no", New SqlParameter("@no", no))))
                        ' The stock file uses "code|quantity" entries: 6 units of B10AC as one
                        ' line, so the call returns "1".
                        Assert.Equal("0", bulk.ValidateBulkStockReceiptData("U1", "R", "B10AC|6", "UT0"))
                        Dim stockNo As String = bulk.Generate_ReceiptNo("B10A")
                        Assert.Equal("1", bulk.GenerateBulkStockReceiptNo("U1", "R", stockNo, "B10AC|6", "", "B10A", "U1", 0, "UT0"))
                        Assert.Equal(6, StoresData.OnHand("B10A", "B10AC"))
                    End Sub)
    End Sub

    ''' <summary>
    ''' Shows how the bulk validators count failures and how a mismatched count is reported.
    ''' </summary>
    <Fact>
    Public Sub CountsWhatFailsInAFile()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        StoresData.Location("B10B") : StoresData.Stock("B10BPH", "01")
                        StoresData.Receive("B10B", "B10BS1", "B10BPH")
                        Dim bulk As New clsStoreBulk_Trn
                        ' A declared count of 3 for a list of 2 serials gives "-1", a separate
                        ' signal from a count of failing lines.
                        Assert.Equal("-1", bulk.ValidateBulkMobileReceiptData("U1", "R", "B10BS2,B10BS3", "B10BPH", 3, "UT0"))
                        ' B10BS1 is already in stock, so one line fails.
                        Assert.Equal("1", bulk.ValidateBulkMobileReceiptData("U1", "R", "B10BS1,B10BS2", "B10BPH", 2, "UT0"))
                        ' Unknown code B10BXX and the zero quantity on B10BPH are each counted,
                        ' giving "2".
                        Assert.Equal("2", bulk.ValidateBulkStockReceiptData("U1", "R", "B10BXX|1,B10BPH|0", "UT0"))
                        Dim no As String = bulk.Generate_ReceiptNo("B10B")
                        ' The generator also returns "-1" when a serial is already held, and
                        ' nothing is added (on hand stays 1).
                        Assert.Equal("-1", bulk.GenerateBulkMobilReceiptNo("U1", "R", no, "B10BS1,B10BS2", "B10BPH", 2, "", "B10B", "U1", 0, 0, "UT0"))
                        Assert.Equal(1, StoresData.OnHand("B10B", "B10BPH"))
                    End Sub)
    End Sub

End Class

''' <summary>
''' Covers spare receipts, first by quantity and then one serial at a time.
''' </summary>
Public Class StoresBulkSpareReceiptTests

    <Fact>
    Public Sub ReceivesSparesWithAndWithoutSerials()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        StoresData.Location("B11A") : StoresData.Stock("B11SP", "02")
                        Dim bulk As New clsStoreBulk_Trn
                        Assert.Equal("", bulk.ValidateAccReceiptData("U1", "R", "B11SP", "UT0"))
                        Dim no As String = bulk.Generate_ReceiptNo("B11A")
                        ' Adds 5 spares as one line, so the running count goes 0 → "1".
                        Assert.Equal("1", bulk.GenerateBulkSpareReceiptNo("U1", "R", no, "B11SP", 5, "", "B11A", "U1", 0, 0))
                        Dim serials As String() = bulk.GetSerialNumbersSpares(2).Split(","c)
                        Assert.StartsWith("SPR", serials(0))
                        ' Each call adds one serialised spare and passes the previous count: 1 →
                        ' "2", then 2 → "3".
                        Assert.Equal("2", bulk.GenerateBulkSpareReceiptNoWithSpare("U1", "R", no, "B11SP", "", "B11A", "U1", 1, 0, serials(0)))
                        Assert.Equal("3", bulk.GenerateBulkSpareReceiptNoWithSpare("U1", "R", no, "B11SP", "", "B11A", "U1", 2, 0, serials(1)))
                        ' Receiving serials(1) a second time returns "-1", and the count does not
                        ' advance.
                        Assert.Equal("-1", bulk.GenerateBulkSpareReceiptNoWithSpare("U1", "R", no, "B11SP", "", "B11A", "U1", 3, 0, serials(1)))
                        ' On hand: 5 by quantity + 2 serialised = 7. The second serial is located
                        ' at B11A.
                        Assert.Equal(7, StoresData.OnHand("B11A", "B11SP"))
                        Assert.Equal("B11A", StoresData.LocationOf(serials(1)))
                    End Sub)
    End Sub

End Class

''' <summary>
''' Covers file-style transfers of serials, stock lines and spares under one reserved transfer
''' number.
''' </summary>
Public Class StoresBulkTransferTests

    <Fact>
    Public Sub TransfersSerialStockAndSpareFiles()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        StoresData.Location("B12A") : StoresData.Location("B12B")
                        StoresData.Stock("B12PH", "01") : StoresData.Stock("B12AC", "03") : StoresData.Stock("B12SP", "02")
                        ' Three phones, 4 accessory units and 3 spares are received at B12A, with
                        ' codes and quantities given as parallel lists.
                        StoresData.Receive("B12A", "B12S1,B12S2,B12S3", "B12PH", "B12AC,B12SP", "4,3")
                        Dim bulk As New clsStoreBulk_Trn
                        Assert.Equal("0", bulk.ValidateBulkMobileTransferData("U1", "R", "B12S1,B12S2", "B12PH", 2, "B12A", "UT0"))
                        ' B12XX is not at B12A, so one line fails.
                        Assert.Equal("1", bulk.ValidateBulkMobileTransferData("U1", "R", "B12S1,B12XX", "B12PH", 2, "B12A", "UT0"))
                        Assert.Equal("0", bulk.ValidateBulkMobileTransferData_v2("U1", "R", "B12S3", 1, "B12A", "B12B"))
                        ' Asks for 9 B12AC while only 4 are held, so the line fails.
                        Assert.Equal("1", bulk.ValidateBulkStockTransferData("U1", "R", "B12AC|9", "", 0, "B12A", "UT0"))
                        Dim no As String = bulk.Generate_TransferNo("B12A")
                        ' Running line count under one transfer number: 0 + 2 phones = "2", then +
                        ' 1 phone = "3", + 1 stock line = "4", + 1 spare line = "5".
                        Assert.Equal("2", bulk.GenerateBulkMobileTransferNo("U1", "R", no, "B12S1,B12S2", "B12PH", 2, "SL", "B12A", "B12B", "", "Y12", "bulk", "B12A", "U1", 0))
                        Assert.Equal("3", bulk.GenerateBulkMobileTransferNo_v2(no, "B12S3", 1, "SL", "B12A", "B12B", "", "Y12", "bulk", "B12A", "U1", 2))
                        Assert.Equal("4", bulk.GenerateBulkStockTransferNo("U1", "R", no, "B12AC|4", "", 0, "SL", "B12A", "B12B", "", "Y12", "bulk", "B12A", "U1", 3))
                        Assert.Equal("5", bulk.GenerateTransferNoSpare(no, "B12SP", 2, "B12A", "B12B", "", "Y12", "bulk", "B12A", "U1", 4))
                        ' The first spare transfer already took 2 of the 3 spares, so a second
                        ' transfer of 2 is refused with "-1" and 1 spare stays at B12A.
                        Assert.Equal("-1", bulk.GenerateTransferNoSpare(no, "B12SP", 2, "B12A", "B12B", "", "Y12", "bulk", "B12A", "U1", 5))
                        Assert.Equal(3, StoresData.OnHand("B12B", "B12PH"))
                        Assert.Equal(4, StoresData.OnHand("B12B", "B12AC"))
                        Assert.Equal(1, StoresData.OnHand("B12A", "B12SP"))
                        ' Returns the source and destination locations comma-joined.
                        Assert.Equal("B12A,B12B", bulk.GetSourceDestLocBuTrnNo(no))
                        ' Returns header fields comma-joined; the last field is empty, hence the
                        ' trailing comma.
                        Assert.Equal("Y12,bulk,", bulk.GettransferHdrByNo(no))
                        Assert.Equal(5, bulk.GettransferDetByNo(no).Tables(0).Rows.Count)
                    End Sub)
    End Sub

End Class

''' <summary>
''' Covers file-style adjustments out and back in under one adjustment number.
''' </summary>
Public Class StoresBulkAdjustmentTests

    <Fact>
    Public Sub AdjustsASerialFile()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        StoresData.Location("B13A") : StoresData.Stock("B13PH", "01") : StoresData.Stock("B13OT", "01")
                        StoresData.Receive("B13A", "B13S1,B13S2", "B13PH")
                        StoresData.Receive("B13A", "B13S3", "B13OT")
                        Dim bulk As New clsStoreBulk_Trn
                        ' B13S3 belongs to stock code B13OT, not the B13PH named for the file, so
                        ' one line fails.
                        Assert.Equal("1", bulk.ValidateBulkMobileAdjData("U1", "R", "B13S1,B13S3", "B13PH", 2, "O", "B13A", "UT0"))
                        Assert.Equal("0", bulk.ValidateBulkMobileAdjData("U1", "R", "B13S1,B13S2", "B13PH", 2, "O", "B13A", "UT0"))
                        Dim no As String = bulk.Generate_AdjNo("B13A")
                        Assert.StartsWith("AD", no)
                        ' Type "O" takes both phones out, so on hand drops from 2 to 0.
                        Assert.Equal("2", bulk.GenerateBulkMobileAdjNo("U1", "R", no, "B13S1,B13S2", "B13PH", "", "O", 2, "", "B13A", "U1", 0))
                        Assert.Equal(0, StoresData.OnHand("B13A", "B13PH"))
                        ' Type "I" brings B13S1 back under the same adjustment number with "6" in
                        ' the warranty position. Detail rows total 2 out + 1 in = 3.
                        Assert.Equal("1", bulk.GenerateBulkMobileAdjNo("U1", "R", no, "B13S1", "B13PH", "6", "I", 1, "", "B13A", "U1", 0))
                        Assert.Equal("B13A", StoresData.LocationOf("B13S1"))
                        Assert.Equal(3, CInt(StoresData.Scalar("select count(*) from tbl_str_adjustment_det where adj_no = @no", New SqlParameter("@no", no))))
                    End Sub)
    End Sub

End Class

''' <summary>
''' Covers loading a purchase policy and the invoice lines under it.
''' </summary>
Public Class StoresImportPurchaseTests

    <Fact>
    Public Sub UploadsAPolicyAndItsPurchase()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        StoresData.Stock("I14A", "01") : StoresData.Stock("I14B", "03")
                        Dim bulk As New clsStoreBulk_Trn
                        ' The first insert gives "OK"; inserting the same policy again returns a
                        ' message naming it and does not fail with an exception.
                        Assert.Equal("OK", bulk.insertPolicy("U1", "POL14", 120, 80))
                        Assert.Equal("Policy POL14 already exists", bulk.insertPolicy("U1", "POL14", 1, 1))
                        ' Stock codes, quantities and the two numeric lists are parallel, so I14B
                        ' gets quantity 20. The date text is read day first, as the stored invoice
                        ' date checked next shows.
                        Assert.Equal("OK", bulk.insertPurchase("U1", "POL14", "14001", 500, "15/03/2026", "I14A,I14B", "10,20", "5.5,1", "55,20"))
                        Assert.Equal(#3/15/2026#, CDate(StoresData.Scalar("select aub_date from tbl_pur_invoice_hdr where aub_no = '14001'")))
                        Assert.Equal(20, CInt(StoresData.Scalar("select qty from tbl_pur_invoice_det where aub_no = '14001' and stk_code = 'I14B'")))
                        ' Unknown codes are reported by name. A purchase whose policy does not
                        ' exist is refused with the policy named.
                        Assert.Equal("Unknown stock codes: I14X", bulk.insertPurchase("U1", "POL14", "14002", 0, "15/03/2026", "I14A,I14X", "1,1", "1,1", "1,1"))
                        Assert.Equal("Unknown policy POL99", bulk.insertPurchase("U1", "POL99", "14003", 0, "15/03/2026", "I14A", "1", "1", "1"))
                    End Sub)
    End Sub

End Class

''' <summary>
''' Follows transfers as they are packed into a box and the box is shipped on an air waybill.
''' </summary>
Public Class StoresShippingTests

    <Fact>
    Public Sub BoxesTransfersAndShipsThemOnAnAirWaybill()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        StoresData.Location("S15A") : StoresData.Location("S15B") : StoresData.Stock("S15PH", "01")
                        ' Registers a cargo company row that GetCargoCo lists.
                        SqlHelper.ExecuteNonQuery(SqlHelper.m_CONNECTIONSTRING, CommandType.Text, "insert into tbl_mst_ranges (description, type_code) values ('Fast Cargo', 'Cargo')")
                        StoresData.Receive("S15A", "S15S1,S15S2", "S15PH")
                        Dim trn As New clsStoreAcc_Trn
                        Dim t1 As String = trn.GenerateTransferNo("U1", "R", "S15S1", "SL", "", "", "", "", "", "S15A", "S15B", "S15A", "U1", "UT0").strTransferNo
                        Dim t2 As String = trn.GenerateTransferNo("U1", "R", "S15S2", "SL", "", "", "", "", "", "S15A", "S15B", "S15A", "U1", "UT0").strTransferNo
                        Dim bulk As New clsStoreBulk_Trn
                        Assert.Equal(1, bulk.GetCargoCo().Tables(0).Select("description = 'Fast Cargo'").Length)
                        ' Both new transfers from S15A are still unboxed. Each row's desc starts
                        ' with the transfer number followed by " : ".
                        Dim open = bulk.GetTransferWithoutBox("S15A").Tables(0)
                        Assert.Equal(2, open.Rows.Count)
                        Assert.StartsWith(t1 & " : ", open.Rows(0)("desc").ToString())
                        Dim today As String = "15/03/2026"
                        ' Boxes both transfers at once from a comma list. Afterwards none are
                        ' unboxed and the box appears among boxes without a waybill.
                        Dim box As String = bulk.InsertBox(today, t1 & "," & t2, "fragile")
                        Assert.Equal(0, bulk.GetTransferWithoutBox("S15A").Tables(0).Rows.Count)
                        Assert.Equal(box, bulk.GetBoxWithoutPolicy("S15A").Tables(0).Rows(0)(0).ToString())
                        ' Attaching the waybill removes the box from the list of boxes without
                        ' one.
                        bulk.InsertAWB("AWB15", today, "Fast Cargo", box)
                        Assert.Equal(0, bulk.GetBoxWithoutPolicy("S15A").Tables(0).Rows.Count)
                        ' The box details and the waybill header are linked here through trn_dt,
                        ' which both got from the same date text.
                        Assert.Equal(#3/15/2026#, CDate(StoresData.Scalar("select min(d.trn_dt) from tbl_str_box_det d inner join tbl_str_AWB_hdr h on h.trn_dt = d.trn_dt where h.policyNo = 'AWB15'")))
                        ' The waybill listing has one row per shipped serial, each with its
                        ' receiving location name, and the report listing carries the box notes.
                        Dim serials = bulk.GetAWB("S15A").Tables(0).Select("policyNo = 'AWB15'")
                        Assert.Equal(2, serials.Length)
                        Assert.Equal("Store S15B", serials(0)("loc_name"))
                        Dim report = bulk.GetAWBForReports("S15A").Tables(0).Select("policyNo = 'AWB15'")
                        Assert.Equal(2, report.Length)
                        Assert.Equal("fragile", report(0)("notes"))
                        Assert.Equal(1, bulk.GetPolicyBoxNo("S15A").Tables(0).Select("policyNo = 'AWB15'").Length)
                    End Sub)
    End Sub

End Class

''' <summary>
''' Covers searching for an adjustment and reading its header, detail and print data.
''' </summary>
Public Class StoresAdjustmentInquiryTests

    <Fact>
    Public Sub FindsAndPrintsAnAdjustment()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        StoresData.Location("Q16A") : StoresData.Stock("Q16PH", "01", "Q16M") : StoresData.Stock("Q16AC", "03")
                        StoresData.Receive("Q16A", "Q16S1", "Q16PH", "Q16AC", "5")
                        ' Takes phone Q16S1 and 2 accessory units out of Q16A with remark "count".
                        Dim no As String = New clsStoreAcc_Trn().GenerateAdjustmentNo("U1", "R", "Q16S1", "", "Q16AC", "2", "O", "count", "Q16A", "U1").strAdjNo
                        Dim inquiry As New clsStrAdjInquiryHandler
                        ' The search and header methods take and return dates as dd/MM/yyyy text,
                        ' formatted with the invariant culture so the test does not depend on the
                        ' machine's culture.
                        Dim today As String = Date.Today.ToString("dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture)
                        Dim found = inquiry.GetAdjInqSrhResult("U1", "R", "", "O", today, today, "Q16S1", "", "", "Q16A").Tables(0)
                        Assert.Equal(1, found.Rows.Count)
                        Assert.Equal(no, found.Rows(0)("adj_no"))
                        ' The same search with type "I" finds nothing, so the type filter applies.
                        Assert.Equal(0, inquiry.GetAdjInqSrhResult("U1", "R", "", "I", today, today, "Q16S1", "", "", "Q16A").Tables(0).Rows.Count)
                        ' The header is looked up by number and location. A location that does not
                        ' match gives a record count of 0 instead of an error.
                        Dim hdr = inquiry.GetAdjHdrDetail(no, "Q16A")
                        Assert.Equal(1, hdr.intRecordCount)
                        Assert.Equal("count", hdr.strRemarks)
                        Assert.Equal("O"c, hdr.strAdjType)
                        Assert.Equal(Date.Today.ToString("dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture), hdr.strTrnDate)
                        Assert.Equal(0, inquiry.GetAdjHdrDetail(no, "ZZZ").intRecordCount)
                        Dim print = inquiry.GetAdjHdrPrint(no)
                        ' Trimmed before comparing, since the print values may carry padding.
                        Assert.Equal("U1", print.strCreatedBy.Trim())
                        Assert.Equal("Q16A", print.strLocCode.Trim())
                        Dim lines As New List(Of String)
                        Using reader = inquiry.GetAdjNoDetails(no, "Q16A", "")
                            While reader.Read() : lines.Add(reader("stk_code").ToString() & ":" & reader("qty").ToString()) : End While
                        End Using
                        ' Outgoing lines come back as negative quantities (−2 accessory units, −1
                        ' phone), listed in stock code order.
                        Assert.Equal(New String() {"Q16AC:-2", "Q16PH:-1"}, lines.ToArray())
                        lines.Clear()
                        Using reader = inquiry.GetAdjNoDetailsPrint(no)
                            While reader.Read() : lines.Add(reader("mobile_slno").ToString() & ":" & reader("descp").ToString()) : End While
                        End Using
                        Assert.Contains("Q16S1:Q16PH item", lines)
                        Using reader = inquiry.GetLocationReader()
                            Assert.True(reader.Read())
                        End Using
                    End Sub)
    End Sub

End Class

''' <summary>
''' Covers checking, previewing and creating a showroom requisition, then reading its status.
''' </summary>
Public Class StoresRequisitionTests

    <Fact>
    Public Sub ChecksPreviewsAndMakesARequisition()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        StoresData.Location("Q17S") : StoresData.Location("Q17G") : StoresData.Stock("Q17AC", "03") : StoresData.Stock("Q17PH", "01")
                        StoresData.Receive("Q17G", "Q17S1", "Q17PH")
                        Dim req As New clsShowroomCreate_Trn
                        ' Both checks return the unknown items: stock codes for the first and
                        ' serials for the second.
                        Assert.Equal("Q17XX", req.ValidateReqReceiptData("Q17AC,Q17XX"))
                        Assert.Equal("Q17XX", req.ValidateReqReceiptDataBySL("Q17S1,Q17XX"))
                        ' Codes, quantities and remarks are parallel lists. "urgent," gives the
                        ' first line "urgent" and the second line an empty remark.
                        Using reader = req.GetRequestValidateData("Q17AC,Q17PH", "3,1", "urgent,")
                            Assert.True(reader.Read())
                            Assert.Equal("urgent", reader("remarks"))
                            Assert.Equal(3, CInt(reader("qty")))
                        End Using
                        ' A requisition by serial reports where the serial currently is (Q17G) as
                        ' the from location.
                        Using reader = req.GetRequestValidateDataBySl("Q17S1", "Q17S", "for display")
                            Assert.True(reader.Read())
                            Assert.Equal("Q17G", reader("from_loc_code"))
                        End Using
                        Dim no As String = req.GenerateReqReceiptNo("Q17AC,Q17PH", "3,1", "urgent,", "Q17S", "U1", "Q17G", "U1")
                        Assert.StartsWith("RQ", no)
                        ' listData takes its date as MM/dd/yyyy, unlike the dd/MM/yyyy text used
                        ' by the adjustment inquiry.
                        Dim today As String = Date.Today.ToString("MM/dd/yyyy", Globalization.CultureInfo.InvariantCulture)
                        ' Rows are sorted by stock code so Q17AC comes first, and it carries the
                        ' quantity of 3 that was asked for.
                        Dim rows = New clsShwReqStatus().listData(today, "Q17S", "Q17G").Tables(0).Select("", "stk_code")
                        Assert.Equal(2, rows.Length)
                        Assert.Equal(3, CInt(rows(0)("qty")))
                        ' A requisition naming an unknown code issues no number.
                        Assert.Equal("", req.GenerateReqReceiptNo("Q17XX", "1", "", "Q17S", "U1", "Q17G", "U1"))
                    End Sub)
    End Sub

End Class

''' <summary>
''' Shows that the stock list is limited to the categories allowed for a user type.
''' </summary>
Public Class StoresRequisitionStatusTests

    <Fact>
    Public Sub ListsTheStockOfTheUserTypeCategories()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        StoresData.Stock("Q18AC", "Q3") : StoresData.Stock("Q18PH", "Q1")
                        SqlHelper.ExecuteNonQuery(SqlHelper.m_CONNECTIONSTRING, CommandType.Text, "insert into tbl_umt_usertype_category (user_type, cat_code) values ('UT18', 'Q3')")
                        ' UT18 may use only category Q3, so of the two Q18 codes only Q18AC is
                        ' listed.
                        Dim codes = New clsShwReqStatus().getStkList("U1", "R", "", "UT18").Tables(0).Select("stk_code like 'Q18%'")
                        Assert.Equal(1, codes.Length)
                        Assert.Equal("Q18AC", codes(0)("stk_code"))
                    End Sub)
    End Sub

End Class

''' <summary>
''' Runs the stores reports over one receipt and one transfer made today.
''' </summary>
Public Class StoresReportTests

    <Fact>
    Public Sub ReportsTransfersReceiptsAndStock()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        StoresData.Location("Q19A") : StoresData.Location("Q19B") : StoresData.Stock("Q19PH", "Q9P", "Q19M") : StoresData.Stock("Q19AC", "Q9A")
                        Dim categories As New clsCategoryMasterHandler
                        ' Creates the categories the two stock codes were given, so reports that
                        ' join on category can find them.
                        categories.InsertData("Q9P", "Phones", "U1") : categories.InsertData("Q9A", "Accessories", "U1")
                        StoresData.Receive("Q19A", "Q19S1,Q19S2", "Q19PH", "Q19AC", "4")
                        ' Two phones and 3 of the 4 accessory units go from Q19A to Q19B.
                        Dim no As String = New clsStoreAcc_Trn().GenerateTransferNo("U1", "R", "Q19S1,Q19S2", "SL,SL", "Q19AC", "3", "Q19Y", "", "", "Q19A", "Q19B", "Q19A", "U1", "UT0").strTransferNo
                        Dim today As Date = Date.Today
                        ' Issue view ("I") at Q19A: 2 phone lines + 1 accessory line = 3 rows.
                        ' Q19A received nothing by transfer, so "R" gives 0. At Q19B, the category
                        ' filter Q9A leaves only the accessory line.
                        Assert.Equal(3, clsStoreReportsHandler.transferReport("U1", "R", today, today, "Q19A", "", "I").Tables(0).Rows.Count)
                        Assert.Equal(0, clsStoreReportsHandler.transferReport("U1", "R", today, today, "Q19A", "", "R").Tables(0).Rows.Count)
                        Assert.Equal(1, clsStoreReportsHandler.transferReport("U1", "R", today, today, "Q19B", "Q9A", "R").Tables(0).Rows.Count)
                        ' This report takes its categories as a list already wrapped in SQL quotes
                        ' ("'Q9P'"), giving the 2 phone rows.
                        Assert.Equal(2, clsStoreReportsHandler.transferReportNew("U1", "R", today, today, "Q19B", "'Q9P'", "R", "All").Tables(0).Rows.Count)
                        Assert.Equal(0, clsStoreReportsHandler.transferReportShowrooms("U1", "R", today, today, "Q19B", "", "R").Tables(0).Rows.Count)
                        ' Totals are sorted by stock code: Q19AC 3, then Q19PH 2.
                        Dim totals = clsStoreReportsHandler.TotaltransferReport(today, today, "Q19B", "", "R").Tables(0).Select("", "stk_code")
                        Assert.Equal(3, CInt(totals(0)("qty")))
                        Assert.Equal(2, CInt(totals(1)("qty")))
                        ' Takes the year as text along with the value passed as "Q19Y" at transfer
                        ' time, and returns the same 3 issued lines.
                        Assert.Equal(3, clsStoreReportsHandler.transferReportSnWise("U1", "R", CStr(today.Year), "Q19Y", "Q19A", "", "I").Tables(0).Rows.Count)
                        SqlHelper.ExecuteNonQuery(SqlHelper.m_CONNECTIONSTRING, CommandType.Text, "insert into tbl_umt_usertype_category (user_type, cat_code) values ('UT19', 'Q9P')")
                        ' Returns Object and is cast to DataSet. UT19 allows category Q9P only, so
                        ' the 2 phone lines of model Q19M are returned.
                        Dim byModel = CType(clsStoreReportsHandler.modelTransferReport("U1", "R", "Q19M", "All", "Q19A", "I", today, today, "UT19"), DataSet)
                        Assert.Equal(2, byModel.Tables(0).Rows.Count)
                        ' Receipt rows at Q19A: 2 phone serials + 1 accessory line = 3.
                        Assert.Equal(3, clsStoreReportsHandler.receiptReport("U1", "R", today, today, "Q19A", "").Tables(0).Rows.Count)
                        Assert.Equal(4, CInt(clsStoreReportsHandler.receivedStocksReport(today).Tables(0).Select("loc_code = 'Q19A' and stk_code = 'Q19AC'")(0)("qty")))
                        Assert.Equal(2, clsStoreReportsHandler.newStocksReport(today).Tables(0).Select("stk_code like 'Q19%'").Length)
                        ' Main store stock of the accessory at Q19A: 4 received − 3 transferred =
                        ' 1.
                        Assert.Equal(1, CInt(clsStoreReportsHandler.mainStoresStocks().Tables(0).Select("loc_code = 'Q19A' and stk_code = 'Q19AC'")(0)("qty")))
                        Dim print = clsStoreReportsHandler.printOutput(no).Tables(0)
                        Assert.Equal(3, print.Rows.Count)
                        Assert.Equal("Store Q19B", print.Rows(0)("receive_loc_name"))
                    End Sub)
    End Sub

End Class

''' <summary>
''' Checks the daily transaction export lists in both variants.
''' </summary>
Public Class StoresTransactionExportTests

    <Fact>
    Public Sub ListsTheTransactionsOfADay()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ' Two headers share one day and a third falls on another day, so only X20A
                        ' and X20B should fall inside a single-day range.
                        For Each row As String() In New String()() {New String() {"X20A", "2026-03-03"}, New String() {"X20B", "2026-03-03"}, New String() {"X20C", "2026-04-03"}}
                            SqlHelper.ExecuteNonQuery(SqlHelper.m_CONNECTIONSTRING, CommandType.Text, _
                                "insert into tbl_fcc_export_trn_hdr (trn_no, trn_dt, custm_code, ware_code, cost_center) values (@no, @dt, 7, 'W1', 'CC1')", _
                                New SqlParameter("@no", row(0)), New SqlParameter("@dt", Date.Parse(row(1), Globalization.CultureInfo.InvariantCulture)))
                            SqlHelper.ExecuteNonQuery(SqlHelper.m_CONNECTIONSTRING, CommandType.Text, _
                                "insert into tbl_fcc_export_trn_det (trn_no, line_no, stk_code, qty, net_value) values (@no, 1, 'X20STK', 2, 10)", New SqlParameter("@no", row(0)))
                        Next
                        Dim export As New clsExportTransactionHandler
                        ' Both header variants return the same two numbers; sorting by trn_no
                        ' makes the comparison independent of query order.
                        For Each hdr In New DataSet() {export.listDataTrnHdr(#3/3/2026#, #3/3/2026#), export.listDataTrnHdr2008(#3/3/2026#, #3/3/2026#)}
                            Assert.Equal(New String() {"X20A", "X20B"}, hdr.Tables(0).Select("trn_no like 'X20%'", "trn_no").Select(Function(r) r("trn_no").ToString()).ToArray())
                        Next
                        For Each det In New DataSet() {export.listDataTrnDet(#3/3/2026#, #3/3/2026#), export.listDataTrnDet2008(#3/3/2026#, #3/3/2026#)}
                            ' Detail rows are joined to their header, so each carries the header's
                            ' warehouse code W1.
                            Dim rows = det.Tables(0).Select("stk_code = 'X20STK'")
                            Assert.Equal(2, rows.Length)
                            Assert.Equal("W1", rows(0)("ware_code"))
                        Next
                    End Sub)
    End Sub

End Class

''' <summary>
''' Checks that a single-day range covers the whole of that day.
''' </summary>
Public Class StoresTransferExportTests

    <Fact>
    Public Sub ListsTheTransfersOfADay()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ' Two rows fall on the same day, one of them in the afternoon, and a third
                        ' falls a month later.
                        For Each dt As Date In New Date() {#5/5/2026#, #5/5/2026 3:00:00 PM#, #6/5/2026#}
                            SqlHelper.ExecuteNonQuery(SqlHelper.m_CONNECTIONSTRING, CommandType.Text, _
                                "insert into tbl_fcc_export_transfer (trn_dt, stk_code, loc_code_from, loc_code_to, qty) values (@dt, 'X21STK', 'X21A', 'X21B', 1)", _
                                New SqlParameter("@dt", dt))
                        Next
                        ' With the same start and end day, both same-day rows come back, including
                        ' the afternoon one.
                        Dim rows = New clsExportTransferHandler().listData(#5/5/2026#, #5/5/2026#).Tables(0).Select("stk_code = 'X21STK'")
                        Assert.Equal(2, rows.Length)
                        Assert.Equal("X21B", rows(0)("loc_code_to"))
                    End Sub)
    End Sub

End Class

''' <summary>
''' Checks the service invoice export, which maps workshop and showroom codes to external store,
''' customer and account codes.
''' </summary>
Public Class StoresServiceInvoiceExportTests

    <Fact>
    Public Sub ListsTheServiceInvoicesOfAWorkshop()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ' A small local helper for inserts that need no parameters.
                        Dim run = Sub(sql As String) SqlHelper.ExecuteNonQuery(SqlHelper.m_CONNECTIONSTRING, CommandType.Text, sql)
                        ' Three mapping rows: the workshop maps to a store code, the showroom to a
                        ' customer code, and the showroom-workshop pair to an account code.
                        run("insert into tbl_sahli_store (loc_code, sahli_store_code) values ('W22', 'ST22')")
                        run("insert into tbl_sahli_customer (loc_code, sahli_customer_code) values ('S22', 'CU22')")
                        run("insert into tbl_sahli_account (shw_code, wksp_code, sahli_account_code, service_project_code) values ('S22', 'W22', 'AC22', 'PR22')")
                        ' Each order gets one invoice numbered "I" plus the order number, with one
                        ' chargeable spare line.
                        For Each no As String In New String() {"O22A", "O22B"}
                            SqlHelper.ExecuteNonQuery(SqlHelper.m_CONNECTIONSTRING, CommandType.Text, _
                                "insert into tbl_ser_order (ord_no, wksp_code, loc_code, loc_code_deliv) values (@no, 'W22', 'S22', 'S22')", New SqlParameter("@no", no))
                            SqlHelper.ExecuteNonQuery(SqlHelper.m_CONNECTIONSTRING, CommandType.Text, _
                                "insert into tbl_ser_invoice_hdr (inv_no, ord_no, trn_dt, loc_code, cash, labour_charge) values (@inv, @no, @dt, 'S22', 5, 3)", _
                                New SqlParameter("@inv", "I" & no), New SqlParameter("@no", no), New SqlParameter("@dt", #7/7/2026#))
                            SqlHelper.ExecuteNonQuery(SqlHelper.m_CONNECTIONSTRING, CommandType.Text, _
                                "insert into tbl_ser_invoice_det (inv_no, line_no, stk_code, qty, price, chargeable) values (@inv, 1, 'SP22', 1, 2.5, 'Y')", _
                                New SqlParameter("@inv", "I" & no))
                        Next
                        Dim integration As New clsIntegration
                        ' Both variants return one row per invoice, carrying the mapped codes and
                        ' the line's stock code.
                        For Each ds In New DataSet() {integration.GetServiceInvoicesToSahli(#7/1/2026#, #7/31/2026#, "W22"), integration.GetServiceInvoicesToSahli2008(#7/1/2026#, #7/31/2026#, "W22")}
                            Dim rows = ds.Tables(0).Select("", "inv_no")
                            Assert.Equal(2, rows.Length)
                            Assert.Equal("IO22A", rows(0)("inv_no"))
                            Assert.Equal("ST22", rows(0)("sahli_store_code"))
                            Assert.Equal("AC22", rows(0)("sahli_account_code"))
                            Assert.Equal("CU22", rows(0)("sahli_customer_code"))
                            Assert.Equal("SP22", rows(1)("stk_code"))
                        Next
                        ' A range outside the invoice month returns nothing.
                        Assert.Equal(0, integration.GetServiceInvoicesToSahli(#8/1/2026#, #8/31/2026#, "W22").Tables(0).Rows.Count)
                        ' A rate of 0.3 on the invoice day lets the dollar variant convert the
                        ' labour charge: 3 / 0.3 = 10.
                        run("insert into tbl_mst_dolar_history_ser (dolarValue, created_dt) values (0.3, '2026-07-07')")
                        Dim dollars As DataRow = integration.GetServiceInvoicesToSahli2008DollarValue(#7/1/2026#, #7/31/2026#, "W22").Tables(0).Select("", "inv_no")(0)
                        Assert.Equal(10.0, CDbl(dollars("labour_charge")), 3)
                    End Sub)
    End Sub

End Class
