Imports System.Data.SqlClient

''' <summary>Rows the stores jobs need and have no job of their own here: stock codes, models, locations.</summary>
Friend Module StoresData

    Public Sub Stock(ByVal code As String, ByVal cat As String, Optional ByVal model As String = Nothing)
        SqlHelper.ExecuteNonQuery(SqlHelper.m_CONNECTIONSTRING, CommandType.Text, _
            "insert into tbl_mst_stock (stk_code, model_code, cat_code, active, stk_desc, upd_by, lty_per) values (@stk, @model, @cat, 'Y', @stk + ' item', 'T', 0)", _
            New SqlParameter("@stk", code), New SqlParameter("@model", If(model, CObj(DBNull.Value))), New SqlParameter("@cat", cat))
    End Sub

    Public Sub Model(ByVal code As String)
        SqlHelper.ExecuteNonQuery(SqlHelper.m_CONNECTIONSTRING, CommandType.Text, _
            "insert into tbl_mst_model (model_code, model_desc, active) values (@model, @model + ' model', 'Y')", New SqlParameter("@model", code))
    End Sub

    Public Sub Location(ByVal code As String)
        SqlHelper.ExecuteNonQuery(SqlHelper.m_CONNECTIONSTRING, CommandType.Text, _
            "insert into tbl_mst_location (loc_code, loc_name, loc_type, active) values (@loc, 'Store ' + @loc, 'G', 'Y')", New SqlParameter("@loc", code))
    End Sub

    Public Function Scalar(ByVal sql As String, ByVal ParamArray params() As SqlParameter) As Object
        Return SqlHelper.ExecuteScalar(SqlHelper.m_CONNECTIONSTRING, CommandType.Text, sql, params)
    End Function

    ''' <summary>Quantity on hand of a stock code at a location (mobile type SL unless given).</summary>
    Public Function OnHand(ByVal loc As String, ByVal stk As String, Optional ByVal type As String = "SL") As Integer
        Return CInt(Scalar("select isnull(sum(qty), 0) from tbl_gen_stock_on_hand where loc_code = @loc and stk_code = @stk and mobile_type = @type", _
            New SqlParameter("@loc", loc), New SqlParameter("@stk", stk), New SqlParameter("@type", type)))
    End Function

    Public Function LocationOf(ByVal serial As String) As String
        Return Scalar("select loc_code from tbl_gen_warranty where mobile_slno = @sn", New SqlParameter("@sn", serial)).ToString()
    End Function

    ''' <summary>Phones received at a location through the receipt job, and accessories when given.</summary>
    Public Sub Receive(ByVal loc As String, ByVal serials As String, ByVal stk As String, Optional ByVal accCodes As String = "", Optional ByVal accQtys As String = "")
        Dim stocks As String = String.Join(",", Array.ConvertAll(serials.Split(","c), Function(s) stk))
        If serials <> "" Then Assert.NotEqual("", New clsStoreBusinessRulesHandler().GenerateReceiptNo("U1", "R", serials, stocks, "in", loc, "U1", 0, "UT0").strReceiptNo)
        If accCodes <> "" Then Assert.NotEqual("", New clsStoreAcc_Trn().GenerateAccReceiptNo("U1", "R", accCodes, accQtys, "in", loc, "U1"))
    End Sub

End Module

Public Class StoresTransferTests

    <Fact>
    Public Sub TransfersPhonesAndAccessories()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        StoresData.Location("T1A") : StoresData.Location("T1B")
                        StoresData.Stock("T1PH", "01", "T1M") : StoresData.Stock("T1AC", "03")
                        StoresData.Receive("T1A", "T1S1,T1S2,T1S3", "T1PH", "T1AC", "5")
                        Dim trn = New clsStoreAcc_Trn()
                        Dim res = trn.GenerateTransferNo("U1", "R", "T1S1,T1S2", "SL,SL", "T1AC", "2", "Y1", "two phones", "", "T1A", "T1B", "T1A", "U1", "UT0")
                        Assert.Equal("", res.strMobileSrNoResult)
                        Assert.StartsWith("TR", res.strTransferNo)
                        Assert.Equal("T1B", StoresData.LocationOf("T1S2"))
                        Assert.Equal("T1A", StoresData.LocationOf("T1S3"))
                        Assert.Equal(1, StoresData.OnHand("T1A", "T1PH"))
                        Assert.Equal(2, StoresData.OnHand("T1B", "T1PH"))
                        Assert.Equal(3, StoresData.OnHand("T1A", "T1AC"))
                        Assert.Equal(2, StoresData.OnHand("T1B", "T1AC"))
                        Assert.Equal(3, CInt(StoresData.Scalar("select count(*) from tbl_str_transfer_det where trf_no = @no", New SqlParameter("@no", res.strTransferNo))))
                    End Sub)
    End Sub

    <Fact>
    Public Sub RefusesPhonesNotAtTheIssuingLocationAndShortStock()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        StoresData.Location("T2A") : StoresData.Location("T2B")
                        StoresData.Stock("T2PH", "01") : StoresData.Stock("T2AC", "03")
                        StoresData.Receive("T2B", "T2S1", "T2PH", "T2AC", "1")
                        Dim res = New clsStoreAcc_Trn().GenerateTransferNo("U1", "R", "T2S1,T2XX", "SL,SL", "T2AC", "4", "", "", "", "T2B", "T2A", "T2B", "U1", "UT0")
                        Assert.Equal("", res.strTransferNo)
                        Assert.Equal("T2XX", res.strMobileSrNoResult)
                        Assert.Equal("T2AC", res.strStockCodesResult)
                        Assert.Equal("4", res.strQtyResult)
                        Assert.Equal("T2B", StoresData.LocationOf("T2S1"))
                        Assert.Equal(1, StoresData.OnHand("T2B", "T2AC"))
                    End Sub)
    End Sub

    <Fact>
    Public Sub MovesThirdPartyAndAccessoryTransfers()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        For Each loc As String In New String() {"T3A", "T3B", "T3C", "T3D"}
                            StoresData.Location(loc)
                        Next
                        StoresData.Stock("T3PH", "01", "T3M") : StoresData.Stock("T3AC", "03", "T3M") : StoresData.Stock("T3SP", "02")
                        SqlHelper.ExecuteNonQuery(SqlHelper.m_CONNECTIONSTRING, CommandType.Text, "insert into tbl_model_acc (stk_code, model_code) values ('T3AC', 'T3M')")
                        StoresData.Receive("T3A", "T3S1,T3S2,T3S3,T3S4", "T3PH")
                        Assert.NotEqual("", New clsStoreAcc_Trn().GenerateAccReceiptNoWithSerials("U1", "R", "T3SP", "1", "", "T3C", "U1", "T3SPS1"))
                        Dim trn = New clsStoreAcc_Trn()
                        Dim qtys As String = Nothing
                        Assert.Equal("T3AC", trn.GetModelAcc("T3S1", qtys))
                        Assert.Equal("1", qtys)
                        Assert.Equal("T3AC", trn.GetModelAccByModel("T3PH", qtys))
                        Dim withAcc = trn.GenerateTransferNoWithAcc("U1", "R", "T3S1", "SL", "", "", "", "", "", "T3A", "T3B", "T3A", "U1", "T3AC", qtys, "UT0")
                        Dim nos = withAcc.strTransferNo.Split(","c)
                        Assert.StartsWith("TR", nos(0)) : Assert.StartsWith("RC", nos(1))
                        Assert.Equal(1, StoresData.OnHand("T3B", "T3AC"))
                        Assert.Equal(0, StoresData.OnHand("T3A", "T3AC"))
                        Assert.NotEqual("", trn.GenerateAccReceiptNo("U1", "R", "T3AC", "1", "", "T3A", "U1"))
                        Dim accTrf = trn.GenerateTransferNoWithAccTransfer("U1", "R", "T3S2", "SL", "", "", "", "", "", "T3A", "T3B", "T3A", "U1", "T3AC", "1", "UT0")
                        nos = accTrf.strTransferNo.Split(","c)
                        Assert.StartsWith("TR", nos(1))
                        Assert.Equal("T3B", CStr(StoresData.Scalar("select to_loc_code from tbl_str_transfer_det where trf_no = @no", New SqlParameter("@no", nos(1)))))
                        Dim third = trn.GenerateTransferNo3thParty("U1", "R", "T3S3", "SL", "", "", "", "", "", "T3A", "T3B", "T3A", "U1", "T3A", "T3D", "UT0")
                        Assert.Equal("T3D", StoresData.LocationOf("T3S3"))
                        Assert.Equal("T3B", CStr(StoresData.Scalar("select receive_loc_code from tbl_str_transfer_hdr where trf_no = @no", New SqlParameter("@no", third.strTransferNo))))
                        trn.GenerateTransferNo3thPartyWithSpareSerials("U1", "R", "", "", "T3SP", "1", "", "", "", "T3C", "T3D", "T3C", "U1", "", "", "UT0", "T3SPS1")
                        Assert.Equal("T3D", StoresData.LocationOf("T3SPS1"))
                        Assert.Equal(1, StoresData.OnHand("T3D", "T3SP"))
                        Dim byNo = trn.GenerateTransferNoByTrnNo("U1", "R", "T3S4", "SL", "", "", "T3MANUAL", "", "", "T3A", "T3C", "T3A", "U1", "UT0")
                        Assert.Equal("T3MANUAL", byNo.strTransferNo)
                        Dim spare = trn.GenerateTransferNoWithSerialSpare("U1", "R", "T3SPS1", "SL", "", "", "", "", "", "T3D", "T3C", "T3D", "U1", "UT0")
                        Assert.Equal("T3C", StoresData.LocationOf("T3SPS1"))
                    End Sub)
    End Sub

End Class
