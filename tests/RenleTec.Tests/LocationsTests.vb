Imports System.Data.SqlClient

''' <summary>Helpers of the location tests. Rows no job of the project makes (zones, ranges, stock on hand, invoices, orders) go in through parameterised INSERTs.</summary>
Public MustInherit Class LocationsData

    ''' <summary>Runs text with its values bound as @p0, @p1, …</summary>
    Protected Shared Sub Sql(ByVal text As String, ByVal ParamArray values() As Object)
        ' Builds one parameter per value, named by its index. For example, Sql("... values (@p0,
        ' @p1)", "A", "B") binds @p0 to "A" and @p1 to "B". A placeholder may appear more than
        ' once in the text and still binds one value.
        Dim params As New List(Of SqlParameter)
        For i As Integer = 0 To values.Length - 1
            params.Add(New SqlParameter("@p" & i, values(i)))
        Next
        ' Runs against the shared connection string and discards the affected-row count. A
        ' statement that matches no rows therefore passes silently; callers that need a count use
        ' Scalar instead.
        SqlHelper.ExecuteNonQuery(SqlHelper.m_CONNECTIONSTRING, CommandType.Text, text, params.ToArray())
    End Sub

    Protected Shared Function Scalar(ByVal text As String, ByVal ParamArray values() As Object) As Object
        Dim params As New List(Of SqlParameter)
        For i As Integer = 0 To values.Length - 1
            params.Add(New SqlParameter("@p" & i, values(i)))
        Next
        Return SqlHelper.ExecuteScalar(SqlHelper.m_CONNECTIONSTRING, CommandType.Text, text, params.ToArray())
    End Function

    ''' <summary>Adds a location through the location master.</summary>
    Protected Shared Sub AddLocation(ByVal code As String, ByVal name As String, ByVal type As String, Optional ByVal type2 As String = "", _
                           Optional ByVal level As Integer = 0, Optional ByVal workshop As String = "", Optional ByVal province As String = "", _
                           Optional ByVal active As String = "Y")
        ' Fills every field the tests don't vary with fixed values, so callers pass only what a
        ' test checks. The phone is derived from the code: "M7W" gives "2200M7W".
        Dim location As New clsLocationMaster
        location.loc_code = code
        location.loc_name = name
        location.loc_type = type
        location.loc_type2 = type2
        location.wksp_level = level
        location.wksp_shw = workshop
        location.province_code = province
        location.active = active
        location.cost_center = "CC7"
        location.phone = "2200" & code
        location.allow_update_price = "N"
        location.addr2 = ""
        location.manager = "U7"
        location.supervisor = "U7"
        location.upd_by = "U7"
        location.created_by = "U7"
        location.upd_dt = Now
        ' Asserting on the insert result makes a failed setup stop the test here, not at a later,
        ' less telling assertion.
        Assert.True(New clsLocationMasterHandler().InsertData(location))
    End Sub

    ''' <summary>Cluster > branch > province > region, each coded prefix & "C" / "B" / "P" / "R".</summary>
    Protected Shared Sub AddZones(ByVal prefix As String, Optional ByVal salesRep As String = Nothing)
        ' Inserts top-down so each child's parent code already exists when the child row goes in.
        ' Prefix "U7A" yields cluster U7AC, branch U7AB, province U7AP and region U7AR, and the
        ' tests refer to these derived codes directly.
        Sql("insert into tbl_mst_cluster (cluster_code, cluster_name) values (@p0, @p1)", prefix & "C", prefix & " cluster")
        Sql("insert into tbl_mst_branch (branch_code, branch_name, cluster_code) values (@p0, @p1, @p2)", prefix & "B", prefix & " branch", prefix & "C")
        Sql("insert into tbl_mst_province (province_code, province_name, branch_code) values (@p0, @p1, @p2)", prefix & "P", prefix & " province", prefix & "B")
        ' If(salesRep, ...) replaces Nothing with DBNull.Value, so a region without a rep stores
        ' NULL. CObj gives both operands the Object type the If operator needs.
        Sql("insert into tbl_mst_region (region_code, region_name, province_code, salesrep_code) values (@p0, @p1, @p2, @p3)", _
            prefix & "R", prefix & " region", prefix & "P", If(salesRep, CObj(DBNull.Value)))
    End Sub

    ''' <summary>The codes of the rows the filter keeps, in their order, comma-separated.</summary>
    Protected Shared Function Codes(ByVal table As DataTable, ByVal filter As String, Optional ByVal column As String = "loc_code", Optional ByVal sort As String = "") As String
        ' DataTable.Select with an empty filter keeps every row, and with an empty sort it applies
        ' no ordering. Assertions that pass no sort therefore depend on the order the handler
        ' returned. Example: rows M7S and M7W with filter "loc_code in ('M7S','M7W')" give
        ' "M7S,M7W".
        Return String.Join(",", table.Select(filter, sort).Select(Function(r) CStr(r(column))).ToArray())
    End Function

    ''' <summary>The first column of every row a reader gives that starts with prefix, comma-separated; closes the reader.</summary>
    Protected Shared Function ReaderCodes(ByVal reader As SqlDataReader, ByVal prefix As String) As String
        ' Only codes starting with the prefix count, so rows from seed data or other tests don't
        ' change the result.
        Dim found As New List(Of String)
        While reader.Read()
            If CStr(reader(0)).StartsWith(prefix) Then found.Add(CStr(reader(0)))
        End While
        ' Closes the reader after reading it through, so callers can pass a handler's reader
        ' straight in without closing it themselves.
        reader.Close()
        Return String.Join(",", found.ToArray())
    End Function

    ''' <summary>A user through the user master, given locations through the role master's location job.</summary>
    Protected Shared Sub AddUser(ByVal code As String, ByVal name As String, ByVal ParamArray locations() As String)
        ' Blank strings fill every text field this setup doesn't use. After the user row, each
        ' listed location is linked through InsertLocationData, which must report exactly one row.
        ' With no locations given, only the user row is made; the tests use this for sales reps
        ' whose names are joined into results.
        Dim user As New clsUserMaster
        user.user_code = code
        user.user_name = name
        user.user_type = "U"
        user.loc_code = ""
        user.civil_id = ""
        user.addr1 = ""
        user.addr2 = ""
        user.phone = ""
        user.email_id = ""
        user.pwd = ""
        user.upd_by = "U7"
        user.upd_dt = Now
        user.created_by = "U7"
        user.created_dt = Now
        user.active = "Y"
        user.m_level = "1"
        Assert.True(New clsUserMasterHandler().InsertData(user))
        For Each location As String In locations
            Assert.Equal(1, New clsRoleMasterHandler().InsertLocationData(code, location))
        Next
    End Sub

    ''' <summary>A stock code through the stock master.</summary>
    Protected Shared Sub AddStock(ByVal stk As String, ByVal model As String, ByVal cat As String, ByVal shelfPrice As String)
        ' The one shelfPrice value is used for sel_price, sel_price2, sel_price3 and shelf_price.
        ' Tests tell stock rows apart by model and category instead.
        Assert.True(New clsStockMasterHandler().InsertData(New clsStockMaster With {.stk_code = stk, .stk_desc = "Item " & stk,
            .cat_code = cat, .model_code = model, .sel_price = shelfPrice, .prmt_code = "0", .gp_price = "0", .active = "Y", .upd_by = "U7",
            .upd_dt = Now, .created_by = "U7", .created_dt = Now, .lty_per = 0D, .sel_price2 = shelfPrice, .sel_price3 = shelfPrice, .source = "M",
            .shelf_price = shelfPrice}))
    End Sub

    ''' <summary>A customer group through the group master.</summary>
    Protected Shared Sub AddGroup(ByVal def As String, ByVal code As String, ByVal desc As String)
        ' The def value goes into gp_code_def. The category test tells "cust" groups from "cus2"
        ' groups by this field.
        Dim group As New clsGroupMaster
        group.gp_code_def = def
        group.gp_code = code
        group.gp_desc = desc
        group.created_by = "U7"
        group.created_dt = Now
        group.upd_by = "U7"
        group.upd_dt = Now
        group.active = "Y"
        Assert.True(New clsGroupMasterHandler().InsertData(group))
    End Sub

    ''' <summary>Adds a wholesale customer through the customer master; gives its code.</summary>
    Protected Shared Function AddWholesaleCustomer(ByVal name As String, ByVal phone As String, ByVal region As String, _
                                         Optional ByVal customerClass As Integer = 0, Optional ByVal subRegion As String = "") As Integer
        ' Returns the code InsertWholesalesCustomer hands back. Shop name and the phone-derived
        ' code are built from the arguments: phone "96007201" yields "NK96007201", which the
        ' wholesale test reads back. Region may be Nothing, as the code-check test passes.
        Dim customer As New clsCustomerMaster
        customer.custm_name = name
        customer.phone1 = phone
        customer.sex = "M"
        customer.reg_dt = #3/1/2014#
        customer.upd_by = "U7"
        customer.created_by = "U7"
        customer.lty_per_mult = 1
        customer.region_code = region
        customer.custm_class = customerClass
        customer.subRegion = subRegion
        customer.shopName = name & " shop"
        customer.Nokia_code = "NK" & phone
        Return New clsCustomerMasterHandler().InsertWholesalesCustomer(customer)
    End Function

End Class

''' <summary>
''' Location master round trip. Codes start with M7 so list filters can isolate this test's rows.
''' </summary>
Public Class LocationsMasterTests
    Inherits LocationsData

    <Fact>
    Public Sub AddsLoadsChangesListsAndDeletesLocations()
        ' Every test ensures the database first, then passes its body to Harness.Run as a lambda.
        ' Each test's rows carry their own code prefix, so filters such as "loc_code like 'K7%'"
        ' separate them from any other rows the tables hold.
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ' The workshop is added first because the showroom added next names M7W as
                        ' its workshop.
                        AddLocation("M7W", "Main workshop", "W", level:=1)
                        AddLocation("M7S", "City showroom", "S", "R", workshop:="M7W", province:="P1")
                        Dim handler As New clsLocationMasterHandler
                        Dim location As New clsLocationMaster
                        location.loc_code = "M7S"
                        ' LoadData looks the row up by the loc_code already set on the object and
                        ' fills the remaining fields.
                        Assert.True(handler.LoadData(location))
                        Assert.Equal("City showroom", location.loc_name)
                        Assert.Equal("M7W", location.wksp_shw)
                        Assert.Equal("P1", location.province_code)
                        location.loc_name = "Mall showroom"
                        location.active = "N"
                        ' Renames and deactivates the showroom. Later list calls rely on M7S being
                        ' inactive.
                        Assert.True(handler.UpdateData(location))
                        ' The test expects False for M7W, which M7S names as its workshop, and
                        ' True for M7S, which no location names. True therefore means nothing is
                        ' allocated to the code.
                        Assert.False(handler.CheckAllocatedToWorkshop("M7W"))
                        Assert.True(handler.CheckAllocatedToWorkshop("M7S"))
                        ' check_loc_type gives the second type ("R") for a known code and an empty
                        ' string for an unknown one.
                        Assert.Equal("R", New clsStockMasterHandler().check_loc_type("M7S"))
                        Assert.Equal("", New clsStockMasterHandler().check_loc_type("M7X"))
                        ' listData still lists M7S after it was deactivated, so this list includes
                        ' inactive rows.
                        Assert.Equal("M7S,M7W", Codes(handler.listData().Tables(0), "loc_code in ('M7S','M7W')"))
                        ' listDataNew and listDataCombo both leave out the deactivated M7S.
                        Assert.Equal(0, handler.listDataNew().Tables(0).Select("loc_code = 'M7S'").Length)
                        Assert.Equal(0, handler.listDataCombo().Tables(0).Select("loc_code = 'M7S'").Length)
                        ' The first argument is raw where-clause text using the L alias. In the
                        ' result, wksp_shw carries the workshop's name ("Main workshop") instead
                        ' of its code.
                        Dim named = handler.listDatawithworkshopname(" where L.loc_code = 'M7S'", "").Tables(0)
                        Assert.Equal("Mall showroom", named.Rows(0)("loc_name"))
                        Assert.Equal("Main workshop", named.Rows(0)("wksp_shw"))
                        location = New clsLocationMaster
                        location.loc_code = "M7W"
                        ' DeleteData returns a status string. The test expects "In use" for M7W
                        ' while M7S still names it as its workshop, so M7W is tried first.
                        Assert.Equal("In use", handler.DeleteData(location))
                        location.loc_code = "M7S"
                        Assert.Equal("Deleted", handler.DeleteData(location))
                        ' After "Deleted", LoadData finds no row and returns False.
                        Assert.False(handler.LoadData(location))
                    End Sub)
    End Sub

    <Fact>
    Public Sub FindsATakenCode()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ' CheckDuplicate returns False for a code already taken and True for a
                        ' free one, so True means the code can be used.
                        AddLocation("M7D", "Depot", "G")
                        Dim handler As New clsLocationMasterHandler
                        Assert.False(handler.CheckDuplicate("M7D"))
                        Assert.True(handler.CheckDuplicate("M7X"))
                    End Sub)
    End Sub

End Class

Public Class LocationsUserListsTests
    Inherits LocationsData

    <Fact>
    Public Sub ListsTheUsersActiveLocationsByProvinceAndZone()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ' Two zone trees, so zone and province filters have something to leave
                        ' out.
                        AddZones("U7A")
                        AddZones("U7B")
                        ' Of these locations, the user is linked to U7S1, U7G1 and the inactive
                        ' U7S2. U7S3 is never linked, and U7G2 is reached only through the
                        ' parent/child row below.
                        AddLocation("U7S1", "Alpha showroom", "S", "R", province:="U7AP")
                        AddLocation("U7G1", "Beta store", "G", province:="U7BP")
                        AddLocation("U7G2", "Beta back store", "G", province:="U7BP")
                        AddLocation("U7S2", "Closed showroom", "S", "R", province:="U7AP", active:="N")
                        AddLocation("U7S3", "Other showroom", "S", "R", province:="U7AP")
                        AddUser("U7USER", "Area user", "U7S1", "U7G1", "U7S2")
                        Sql("insert into tbl_Rel_Loc (parent, child) values (@p0, @p1)", "U7G1", "U7G2")
                        ' With blank type filters, only the user's active linked locations come
                        ' back. The inactive U7S2, the unlinked U7S3 and the related child U7G2
                        ' are all left out.
                        Assert.Equal("U7S1,U7G1", Codes(clsLocationMasterHandler.ListLocations("", "", "U7USER").Tables(0), ""))
                        ' Type "S" with second type "R" narrows the list to the user's active
                        ' showroom.
                        Assert.Equal("U7S1", Codes(clsLocationMasterHandler.ListLocations_arranged_province("S", "R", "U7USER").Tables(0), ""))
                        Assert.Equal("U7G1", Codes(New clsLocationMasterHandler().listLocation("G", "U7USER").Tables(0), ""))
                        ' Cluster U7AC holds U7S1, U7S2 and U7S3. Only U7S1 is both linked to the
                        ' user and active.
                        Assert.Equal("U7S1", Codes(clsLocationMasterHandler.ListLocationsZone("U7AC", "", "", "U7USER").Tables(0), ""))
                        Assert.Equal("U7G1", Codes(clsLocationMasterHandler.ListLocationsProvince("U7BP", "", "", "U7USER").Tables(0), ""))
                        ' This call lists provinces, not locations, so Codes reads province_code.
                        ' Province U7BP holds the user's active G location.
                        Assert.Equal("U7BP", Codes(clsLocationMasterHandler.ListLocationsProvinceType2("G", "", "U7USER").Tables(0), "", "province_code"))
                        ' The reader may carry other rows, so ReaderCodes keeps only U7 codes. The
                        ' expected pair matches the ListLocations result above.
                        Assert.Equal("U7S1,U7G1", ReaderCodes(clsLocationMasterHandler.GetTransferLocationGSV("", "", "U7USER"), "U7"))
                        ' The third argument is a location code, not a user. Among U7 rows, the
                        ' test expects only U7G1.
                        Assert.Equal("U7G1", Codes(clsLocationMasterHandler.GetTransferLocationOnlyMain("", "", "U7S1", "").Tables(0), "loc_code like 'U7%'"))
                    End Sub)
    End Sub

End Class

Public Class LocationsPickListsTests
    Inherits LocationsData

    <Fact>
    Public Sub ListsActiveShowroomsStoresAndWorkshops()
        ' Five locations vary type, level, active flag and the workshop field, so each pick list
        ' below keeps a different subset.
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        AddLocation("K7S1", "Kay showroom", "S", "R")
                        AddLocation("K7W1", "Kay workshop", "W", level:=1)
                        AddLocation("K7W2", "Kay care", "W", level:=2, workshop:="K7S1")
                        AddLocation("K7W3", "Kay closed", "W", level:=1, active:="N")
                        AddLocation("K7G1", "Kay store", "G")
                        Dim handler As New clsLocationMasterHandler
                        Dim stores As DataTable = handler.getWorkshopsStores().Tables(0)
                        ' An explicit sort on loc_code keeps the expectation independent of query
                        ' order. The inactive K7W3 and the showroom K7S1 are missing from the
                        ' list.
                        Assert.Equal("K7G1,K7W1,K7W2", Codes(stores, "loc_code like 'K7%'", sort:="loc_code"))
                        ' The list also carries one placeholder row with code '0' and name
                        ' 'Select'.
                        Assert.Equal(1, stores.Select("loc_code = '0' and loc_name = 'Select'").Length)
                        ' A level argument of 1 leaves only the active level-1 workshop. The store
                        ' and the level-2 workshop drop out.
                        Assert.Equal("K7W1", Codes(handler.getWorkshopsStores(1).Tables(0), "loc_code like 'K7%'"))
                        ' For showroom K7S1, the test expects the active level-1 workshop together
                        ' with the level-2 workshop whose workshop field names K7S1.
                        Assert.Equal("K7W1,K7W2", Codes(handler.getWorkshopsLevel2("K7S1").Tables(0), "loc_code like 'K7%'", sort:="loc_code"))
                        ' The type is passed as quoted SQL literal text, "'W'", not a bare code.
                        Assert.Equal("K7W2", Codes(handler.getWorkshops("'W'", 2).Tables(0), "loc_code like 'K7%'"))
                        ' No filter is needed here: the whole result is K7W2, the workshop
                        ' attached to K7S1.
                        Assert.Equal("K7W2", Codes(handler.GetWorkshopsCare("K7S1").Tables(0), ""))
                        Assert.Equal("K7W1", Codes(handler.getlocationlevel("W", "1").Tables(0), "loc_code like 'K7%'"))
                        Assert.Equal("K7S1", Codes(handler.ListShowrooms("R").Tables(0), "loc_code like 'K7%'"))
                        Assert.Equal("K7G1", Codes(clsLocationMasterHandler.listStores().Tables(0), "loc_code like 'K7%'"))
                        ' Reader order isn't fixed, so the codes are split and sorted before
                        ' comparing. The inactive K7W3 is the only K7 location missing.
                        Assert.Equal(New String() {"K7G1", "K7S1", "K7W1", "K7W2"}, ReaderCodes(clsLocationMasterHandler.GetLocationReader(), "K7").Split(","c).OrderBy(Function(c) c).ToArray())
                        ' tbl_all_showrooms holds three name and phone pairs per row. Index 2 is
                        ' Loc2, which here holds "Jay".
                        Sql("insert into tbl_all_showrooms (Loc1, Phone1, Loc2, Phone2, Loc3, Phone3) values (@p0, @p1, @p2, @p3, @p4, @p5)", "Kay", "1", "Jay", "2", "Lay", "3")
                        Dim all As DataTable = clsLocationMasterHandler.ListAllShowroom().Tables(0)
                        Assert.Equal(6, all.Columns.Count)
                        Assert.Contains("Jay", all.Rows.Cast(Of DataRow)().Select(Function(r) CStr(r(2))))
                    End Sub)
    End Sub

End Class

Public Class LocationsAttributeTests
    Inherits LocationsData

    <Fact>
    Public Sub GivesPriceGroupAddressAndGeneralSpareLocation()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        AddLocation("A7S1", "Attr showroom", "S", "R")
                        Sql("update tbl_mst_location set price_group = @p0 where loc_code = @p1", "B", "A7S1")
                        Sql("insert into tbl_mst_IPLocations (loc_code, loc_ip) values (@p0, @p1)", "A7S1", "10.1.2.3")
                        Sql("insert into tbl_mst_ranges (type_code, description) values ('general spare', @p0)", "A7W1")
                        Dim handler As New clsLocationMasterHandler
                        Assert.Equal("B", handler.GetPriceGroup("A7S1").Tables(0).Rows(0)("price_group"))
                        ' A stored IP comes back as is, and an unknown code gives the "*.*.*.*"
                        ' pattern.
                        Assert.Equal("10.1.2.3", clsLocationMasterHandler.GetIPLocation("A7S1"))
                        Assert.Equal("*.*.*.*", clsLocationMasterHandler.GetIPLocation("A7XX"))
                        ' Other 'general spare' rows may exist, so the test checks only that the
                        ' returned code matches exactly one such row, not that it is A7W1.
                        Dim spare As String = handler.GetGeneralSpareLocCode()
                        Assert.Equal(1, Scalar("select count(*) from tbl_mst_ranges where type_code = 'general spare' and description = @p0", spare))
                        ' The setting has one row: other areas' jobs read it as a single value
                        Sql("delete from tbl_mst_ranges where type_code = 'general spare' and description = @p0", "A7W1")
                    End Sub)
    End Sub

End Class

Public Class LocationsChargeLevelTests
    Inherits LocationsData

    <Fact>
    Public Sub PricesRepairLevelsAndSoftwareByModelOrStock()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        AddLocation("C7W1", "Charge workshop", "W", level:=1)
                        ' Three 'service' ranges. Only the software row sets given_value and
                        ' range2.
                        Sql("insert into tbl_mst_ranges (type_code, description, range1) values ('service', 'Level 1', 100)")
                        Sql("insert into tbl_mst_ranges (type_code, description, range1) values ('service', 'Level 2', 250)")
                        Sql("insert into tbl_mst_ranges (type_code, description, range1, given_value, range2) values ('service', 'software', 50, 0.1, 300)")
                        AddStock("C7STK1", "C7MOD", "00", "2000")
                        AddStock("C7STK2", "C7MOD", "09", "4000")
                        Dim handler As New clsLocationMasterHandler
                        ' A blank stock code with a model code asks by model. The call below
                        ' passes a stock code with "F" instead.
                        Dim byModel As DataTable = handler.GetAllChargeLevelsAndSoftware("", "C7MOD").Tables(0)
                        Assert.Equal("Level 1,Level 2,software", Codes(byModel, "", "description", "description"))
                        ' The values are read in description order, the same order the names are
                        ' checked in on the line before. The test pins by model: Level 1 300,
                        ' Level 2 800, software 300.
                        Assert.Equal(New Decimal() {300D, 800D, 300D}, byModel.Select("", "description").Select(Function(r) CDec(r("range1"))).ToArray())
                        Dim byStock As DataTable = handler.GetAllChargeLevelsAndSoftware("C7STK1", "F").Tables(0)
                        ' For stock C7STK1 alone the levels come to 200 and 500. Software stays at
                        ' 300 in both lookups.
                        Assert.Equal(New Decimal() {200D, 500D, 300D}, byStock.Select("", "description").Select(Function(r) CDec(r("range1"))).ToArray())
                        ' The workshop's charge levels leave out the software row.
                        Assert.Equal("Level 1,Level 2", Codes(handler.GetLocChargeLevels("C7W1").Tables(0), "", "description"))
                    End Sub)
    End Sub

End Class

Public Class LocationsTargetTests
    Inherits LocationsData

    <Fact>
    Public Sub SetsShowroomTargetsAndWorkshopThresholds()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        AddLocation("T7S1", "Target showroom", "S", "R")
                        AddLocation("T7W1", "Target workshop", "W", level:=1)
                        Dim handler As New clsLocationMasterHandler
                        ' v holds "1" through "36", so each column's stored value shows which
                        ' argument position filled it.
                        Dim v As String() = Enumerable.Range(1, 36).Select(Function(i) CStr(i)).ToArray()
                        Assert.Equal(1, handler.UpdateLocationsTargetNew("T7S1", "U7", v(0), v(1), v(2), v(3), v(4), v(5), v(6), v(7), v(8), v(9), v(10), v(11), v(12), v(13), v(14), v(15), v(16), v(17), v(18), v(19), v(20), v(21), v(22), v(23), v(24), v(25), v(26), v(27), v(28), v(29), v(30), v(31), v(32), v(33), v(34), v(35)))
                        ' The last argument, v(35) = "36", lands in internet_cards.
                        Assert.Equal(36D, CDec(Scalar("select internet_cards from tbl_mst_location_target where loc_code = @p0", "T7S1")))
                        ' This overload finds the row by location name and takes no user argument.
                        ' Its second argument, "11", is expected in low.
                        Assert.Equal(1, handler.UpdateLocationsTarget("Target showroom", "11", v(1), v(2), v(3), v(4), v(5), v(6), v(7), v(8), v(9), v(10), v(11), v(12), v(13), v(14), v(15), v(16), v(17), v(18), v(19), v(20), v(21), v(22), v(23), v(24), v(25), v(26), v(27), v(28), v(29), v(30), v(31), v(32), v(33), v(34), v(35)))
                        Assert.Equal(11D, CDec(Scalar("select low from tbl_mst_location_target where loc_code = @p0", "T7S1")))
                        ' After this call the test expects low to read 12, which is the fifth
                        ' argument.
                        Assert.Equal(1, handler.UpdateTargetNokia("T7S1", "U7", "1", "2", "12", "22", "32", "4", "5"))
                        Assert.Equal(12D, CDec(Scalar("select low from tbl_mst_location_target where loc_code = @p0", "T7S1")))
                        Assert.Equal(1, handler.UpdateTargetOther("T7S1", "00", "NOK", "500", "U7"))
                        ' A second call for the same location and codes replaces the first value:
                        ' the sum is 600, not 1100.
                        Assert.Equal(1, handler.UpdateTargetOther("T7S1", "00", "NOK", "600", "U7"))
                        Assert.Equal(600D, CDec(Scalar("select sum(target) from tbl_mst_target where loc_code = @p0", "T7S1")))
                        Assert.Equal(1, handler.updateShowroomAccMinValues("3", "T7S1", "4", "5", "6", "7", "8", "9"))
                        ' The last value, "9", lands in int8.
                        Assert.Equal(9, Scalar("select int8 from tbl_mst_location where loc_code = @p0", "T7S1"))
                        Assert.Equal(1, handler.updateBounceValues("2", "T7W1", "15"))
                        Assert.Equal(1, handler.updateClaimValues("7", "T7W1"))
                        ' The three values 2, 15 and 7 from the two calls add to 24. The sum
                        ' checks all three columns without pinning which one holds which.
                        Assert.Equal(24, Scalar("select int2 + int3 + claim from tbl_mst_location where loc_code = @p0", "T7W1"))
                    End Sub)
    End Sub

    <Fact>
    Public Sub ChangesNothingForAnUnknownShowroomOrTheWrongType()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        AddLocation("T7S2", "Other target showroom", "S", "R")
                        Dim handler As New clsLocationMasterHandler
                        Dim v As String() = Enumerable.Range(1, 36).Select(Function(i) CStr(i)).ToArray()
                        ' No location has this name, so the update changes nothing and returns 0.
                        Assert.Equal(0, handler.UpdateLocationsTarget("No such showroom", v(0), v(1), v(2), v(3), v(4), v(5), v(6), v(7), v(8), v(9), v(10), v(11), v(12), v(13), v(14), v(15), v(16), v(17), v(18), v(19), v(20), v(21), v(22), v(23), v(24), v(25), v(26), v(27), v(28), v(29), v(30), v(31), v(32), v(33), v(34), v(35)))
                        ' T7S2 is a showroom. Bounce values on it change no row.
                        Assert.Equal(0, handler.updateBounceValues("2", "T7S2", "15"))
                    End Sub)
    End Sub

End Class

Public Class LocationsSnapshotTests
    Inherits LocationsData

    <Fact>
    Public Sub CopiesStockOnHandWithoutCategoryTen()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        AddLocation("N7S1", "Snap showroom", "S", "R")
                        ' Each triple is stock code, category and quantity. The rows cover a
                        ' normal item (qty 5), a category 10 item and a zero-quantity item.
                        For Each stock As Object() In {New Object() {"N7STK1", "00", 5}, New Object() {"N7STK2", "10", 3}, New Object() {"N7STK3", "09", 0}}
                            AddStock(CStr(stock(0)), "N7MOD", CStr(stock(1)), "10")
                            ' @p1 appears twice, so qty and qtyFullStock both take the one bound
                            ' quantity.
                            Sql("insert into tbl_gen_stock_on_hand (loc_code, stk_code, mobile_type, qty, qtyFullStock) values ('N7S1', @p0, '1', @p1, @p1)", stock(0), stock(2))
                        Next
                        ' Call is needed because VB can't start a statement with a New expression.
                        Call New clsLocationMasterHandler().Snapshot()
                        Dim rows As DataTable = SqlHelper.ExecuteDataset(SqlHelper.m_CONNECTIONSTRING, CommandType.Text, "select stk_code, qty, cat_code, created_by from tbl_str_snapshot where loc_code = 'N7S1'").Tables(0)
                        ' Only N7STK1 is copied: the category 10 item and the zero-quantity item
                        ' are both left out.
                        Assert.Equal(1, rows.Rows.Count)
                        Assert.Equal("N7STK1", rows.Rows(0)("stk_code"))
                        Assert.Equal(5, rows.Rows(0)("qty"))
                        ' The snapshot job stamps its rows with "system", not a user code.
                        Assert.Equal("system", rows.Rows(0)("created_by"))
                    End Sub)
    End Sub

End Class

Public Class LocationsCustomerTests
    Inherits LocationsData

    <Fact>
    Public Sub AddsLoadsChangesListsSearchesAndDeletesCustomers()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        Dim handler As New clsCustomerMasterHandler
                        Dim added As New List(Of Integer)
                        ' Two plain customers, inserted in order, so their returned codes can be
                        ' compared.
                        For Each entry As String() In {New String() {"Cust7 Alpha", "96007001"}, New String() {"Cust7 Beta", "96007002"}}
                            Dim customer As New clsCustomerMaster
                            customer.custm_name = entry(0)
                            customer.phone1 = entry(1)
                            customer.sex = "F"
                            customer.reg_dt = #3/1/2014#
                            customer.upd_by = "U7"
                            customer.created_by = "U7"
                            customer.lty_per_mult = 2
                            added.Add(handler.InsertData(customer))
                        Next
                        ' The second insert must return a larger code than the first.
                        Assert.True(added(0) > 1 AndAlso added(1) > added(0))
                        Dim loaded As New clsCustomerMaster
                        loaded.phone1 = "96007002"
                        ' The "P" argument looks the customer up by phone1 instead of by code.
                        Assert.True(handler.LoadData(loaded, "P"))
                        Assert.Equal(added(1), loaded.custm_code)
                        loaded.custm_name = "Cust7 Gamma"
                        loaded.email_id = "gamma@example.com"
                        Assert.True(handler.UpdateData(loaded))
                        Dim again As New clsCustomerMaster
                        again.custm_code = added(1)
                        ' Called without a mode, LoadData looks up by custm_code. lty_per_mult
                        ' keeps 2 through the update.
                        Assert.True(handler.LoadData(again))
                        Assert.Equal("Cust7 Gamma", again.custm_name)
                        Assert.Equal("gamma@example.com", again.email_id)
                        Assert.Equal(2, again.lty_per_mult)
                        Assert.Equal(2, handler.listData().Tables(0).Select("custm_name like 'Cust7%'").Length)
                        ' SearchData takes where-clause text. Sorting on custm_name gives Alpha
                        ' before the renamed Gamma.
                        Assert.Equal("Cust7 Alpha,Cust7 Gamma", Codes(handler.SearchData(" where custm_name like 'Cust7%'").Tables(0), "", "custm_name", "custm_name"))
                        Assert.True(handler.DeleteData(again))
                        ' After DeleteData, a lookup by the same code fails.
                        Assert.False(handler.LoadData(again))
                    End Sub)
    End Sub

    <Fact>
    Public Sub ChecksCodePhoneOpenOrdersAndCodeLength()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        Dim handler As New clsCustomerMasterHandler
                        Dim code As Integer = AddWholesaleCustomer("Check7 Shop", "96007011", Nothing)
                        ' CheckCustCode returns a match count: 1 for the new code and 0 for an
                        ' unused one.
                        Assert.Equal(1, handler.CheckCustCode(CStr(code)))
                        Assert.Equal(0, handler.CheckCustCode("987654"))
                        Assert.Equal(1, handler.CheckTelephoneNum("96007011"))
                        Assert.Equal(0, handler.CheckTelephoneNum("96007019"))
                        ' Orders with status 15 and 18 don't make custm_ser_order_exist true.
                        Sql("insert into tbl_ser_order (ord_no, custm_code, status) values ('O7A', @p0, 15)", code)
                        Sql("insert into tbl_ser_order (ord_no, custm_code, status) values ('O7B', @p0, 18)", code)
                        Assert.False(handler.custm_ser_order_exist(CStr(code)))
                        Sql("insert into tbl_ser_order (ord_no, custm_code, status) values ('O7C', @p0, 3)", code)
                        ' Adding a status-3 order for the same customer makes it true.
                        Assert.True(handler.custm_ser_order_exist(CStr(code)))
                        Sql("insert into tbl_gen_transaction_def (trn_type, next_no) values ('CUST7', 1000001)")
                        Sql("insert into tbl_gen_transaction_def (trn_type, next_no) values ('CUST7S', 99)")
                        ' The test expects True for a type whose next number has seven digits,
                        ' False for a two-digit next number, and False for a type that has no row.
                        Assert.True(handler.checkCodeLength("CUST7"))
                        Assert.False(handler.checkCodeLength("CUST7S"))
                        Assert.False(handler.checkCodeLength("CUST7X"))
                    End Sub)
    End Sub

End Class

Public Class LocationsCounterCustomerTests
    Inherits LocationsData

    <Fact>
    Public Sub FindsTheCustomerByPhoneOrAddsOne()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ' The zone rows give region W7R, which the regional insert below names and
                        ' SearchDataWC reads back.
                        AddZones("W7")
                        Dim handler As New clsCustomerMasterHandler
                        Dim customer As New clsCustomerMaster
                        customer.custm_name = "Walk7 In"
                        customer.phone1 = "96007101"
                        customer.reg_dt = #3/1/2014#
                        customer.created_by = "U7"
                        customer.lty_per_mult = 1
                        ' With no customer on this phone, a new row is added. Its code is returned
                        ' and also written into customer.custm_code.
                        Dim code As Integer = handler.UpdateInsertCustomer(customer)
                        Assert.True(code > 1)
                        Assert.Equal(code, customer.custm_code)
                        customer.custm_name = "Walk7 Again"
                        ' The same phone matches the existing row: the same code comes back and
                        ' the name is updated, not duplicated.
                        Assert.Equal(code, handler.UpdateInsertCustomer(customer))
                        Assert.Equal("Walk7 Again", handler.SearchData(" where phone1 = '96007101'").Tables(0).Rows(0)("custm_name"))
                        Dim regional As New clsCustomerMaster
                        regional.custm_name = "Sara7"
                        regional.email_id = "sara@example.com"
                        regional.phone1 = "96007102"
                        regional.reg_dt = #3/1/2014#
                        regional.created_by = "U7"
                        regional.region_code = "W7R"
                        ' The regional variant also adds a new row, with a code above the first
                        ' one.
                        Dim second As Integer = handler.UpdateInsertCustomerRegion(regional)
                        Assert.True(second > code)
                        Dim found As DataRow = handler.SearchDataWC(" where phone1 = '96007102'").Tables(0).Rows(0)
                        ' The name column comes back as the name, a comma, then the email.
                        Assert.Equal("Sara7,sara@example.com", found("custm_name"))
                        Assert.Equal("W7 region", found("region_name"))
                    End Sub)
    End Sub

End Class

Public Class LocationsWholesaleCustomerTests
    Inherits LocationsData

    <Fact>
    Public Sub AddsLoadsChangesListsAndSearchesShops()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ' Region H7R gets sales rep H7REP. The user row is added next so rep
                        ' searches can join the rep's name.
                        AddZones("H7", "H7REP")
                        AddUser("H7REP", "Rep Seven")
                        Dim code As Integer = AddWholesaleCustomer("Shop7 One", "96007201", "H7R", subRegion:="North")
                        Dim handler As New clsCustomerMasterHandler
                        Dim loaded As New clsCustomerMaster
                        loaded.custm_code = code
                        ' LoadDataWC reads the wholesale fields, including shop name and region,
                        ' back by custm_code.
                        Assert.True(handler.LoadDataWC(loaded))
                        Assert.Equal("Shop7 One shop", loaded.shopName)
                        Assert.Equal("H7R", loaded.region_code)
                        Assert.Equal("NK96007201", loaded.Nokia_code)
                        loaded.shopName = "Shop Uno"
                        Assert.True(handler.UpdateDataWC(loaded))
                        ' listDataWC rows carry the region's name from the zone tables.
                        Dim listed As DataRow = handler.listDataWC().Tables(0).Select("custm_code = " & code)(0)
                        Assert.Equal("H7 region", listed("region_name"))
                        Assert.Equal("NK96007201", listed("nokia_code"))
                        Assert.Equal("H7 region", handler.SearchDataWC(" where custm_name like 'Shop7%'").Tables(0).Rows(0)("region_name"))
                        ' Filtering by rep code returns the rep's user_name beside the shop.
                        Dim byRep As DataTable = handler.SearchDataWC_SalesRep(" where custm_name like 'Shop7%'", "H7REP").Tables(0)
                        Assert.Equal("Rep Seven", byRep.Rows(0)("user_name"))
                        Assert.Equal("Shop Uno", byRep.Rows(0)("shopName"))
                        ' "all" matches every rep. A rep who owns no region of these shops, U7,
                        ' gets no rows.
                        Assert.Equal(1, handler.SearchDataWC_SalesRep(" where custm_name like 'Shop7%'", "all").Tables(0).Rows.Count)
                        Assert.Equal(0, handler.SearchDataWC_SalesRep(" where custm_name like 'Shop7%'", "U7").Tables(0).Rows.Count)
                    End Sub)
    End Sub

End Class

Public Class LocationsCustomerCategoryTests
    Inherits LocationsData

    <Fact>
    Public Sub ListsCustomerGroupsLeavingOutThoseGiven()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ' Two groups use def "cust" and one uses "cus2". The two category lists
                        ' below split on this field.
                        AddGroup("cust", "G7A", "Gold")
                        AddGroup("cust", "G7B", "Silver")
                        AddGroup("cus2", "G7C", "Corporate")
                        Dim handler As New clsCustomerMasterHandler
                        Dim all As DataTable = handler.getCategoryData("all").Tables(0)
                        Assert.Equal("G7A,G7B", Codes(all, "gp_code like 'G7%'", "gp_code", "gp_code"))
                        ' The list also carries a placeholder row with code '0' and description
                        ' "--Select--".
                        Assert.Equal("--Select--", all.Select("gp_code = '0'")(0)("gp_desc"))
                        ' The argument names codes to leave out. With "G7A/X", G7A is dropped and
                        ' G7B stays.
                        Assert.Equal("G7B", Codes(handler.getCategoryData("G7A/X").Tables(0), "gp_code like 'G7%'", "gp_code"))
                        ' getCategory2Data lists the "cus2" group.
                        Assert.Equal("G7C", Codes(handler.getCategory2Data("all").Tables(0), "gp_code like 'G7%'", "gp_code"))
                    End Sub)
    End Sub

End Class

Public Class LocationsDiscountClassTests
    Inherits LocationsData

    <Fact>
    Public Sub ClassesShopsByTheirPurchasesInThePeriod()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        Sql("insert into tbl_mst_customer_class (clsId, class) values (71, 'Class A7')")
                        Sql("insert into tbl_mst_customer_class (clsId, class) values (72, 'Class B7')")
                        ' The purchase range 100 to 999.999 maps to class 72, and 1000 upward to
                        ' class 71.
                        Sql("insert into tbl_mst_ranges (type_code, range1, range2, given_value) values ('customer class', 100, 999.999, 72)")
                        Sql("insert into tbl_mst_ranges (type_code, range1, range2, given_value) values ('customer class', 1000, 999999, 71)")
                        AddZones("D7")
                        Dim big As Integer = AddWholesaleCustomer("Disc7 Big", "96007301", "D7R")
                        Dim small As Integer = AddWholesaleCustomer("Disc7 Small", "96007302", "D7R")
                        ' Big buys 1500 inside the period. Small buys 200 on the evening of the
                        ' period's last day and 5000 after the period ends.
                        For Each invoice As Object() In {New Object() {"D7INV1", #3/10/2014#, big, 1500}, New Object() {"D7INV2", #3/31/2014 6:00:00 PM#, small, 200}, New Object() {"D7INV3", #4/2/2014#, small, 5000}}
                            ' Passing the Object array itself as the ParamArray binds its four
                            ' elements as @p0 to @p3.
                            Sql("insert into tbl_sal_invoice_hdr (inv_no, trn_dt, custm_code, total_final_price) values (@p0, @p1, @p2, @p3)", invoice)
                        Next
                        Dim handler As New clsCustomerMasterHandler
                        ' The period bounds are passed as day-first text. The whole last day
                        ' counts: Small's evening invoice is included.
                        handler.UpdateCustDiscountClass("01/03/2014", "31/03/2014")
                        Dim report As DataTable = handler.GetCustDiscountClassReport().Tables(0)
                        Assert.Equal("Class A7", report.Select("custm_code = " & big)(0)("class"))
                        ' Only Small's 200 falls inside the period, putting it in the 100 to
                        ' 999.999 range, class 72. The 5000 invoice after the period doesn't
                        ' count.
                        Assert.Equal("Class B7", report.Select("custm_code = " & small)(0)("class"))
                        Assert.Equal("71,72", Codes(handler.GetCustDiscountClass().Tables(0), "clsId in (71, 72)", "clsId"))
                    End Sub)
    End Sub

End Class

Public Class LocationsBranchReportTests
    Inherits LocationsData

    <Fact>
    Public Sub CountsShopsAndSalesOfABranch()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ' Both shops sit in region R7R under branch R7B, which the report is asked
                        ' for.
                        AddZones("R7")
                        Dim buyer As Integer = AddWholesaleCustomer("Branch7 Buyer", "96007401", "R7R")
                        AddWholesaleCustomer("Branch7 Idle", "96007402", "R7R")
                        Sql("insert into tbl_sal_invoice_hdr (inv_no, trn_dt, custm_code, total_final_price) values ('R7INV1', @p0, @p1, 100)", #3/5/2014#, buyer)
                        Sql("insert into tbl_sal_invoice_hdr (inv_no, trn_dt, custm_code, total_final_price) values ('R7INV2', @p0, @p1, 900)", #4/5/2014#, buyer)
                        Dim handler As New clsCustomerMasterHandler
                        Dim shops As DataRow = handler.getShopsCounts("R7B", "01/03/2014", "31/03/2014").Tables(0).Rows(0)
                        Assert.Equal("R7R", shops("region_code"))
                        ' Both shops in the region are counted, but only the one with an invoice
                        ' in the period counts as buying.
                        Assert.Equal(2, CInt(shops("shops")))
                        Assert.Equal(1, CInt(shops("buying_shops")))
                        Dim sales As DataTable = handler.getBranchsales("R7B", "01/03/2014", "31/03/2014").Tables(0)
                        Assert.Equal(1, sales.Rows.Count)
                        ' The 900 invoice falls after the period, so branch sales are 100.
                        Assert.Equal(100D, CDec(sales.Rows(0)("sales")))
                    End Sub)
    End Sub

End Class

Public Class LocationsDriverTests
    Inherits LocationsData

    <Fact>
    Public Sub AddsLoadsChangesListsAndDeletesDrivers()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        Dim handler As New clsDriverMasterHandler
                        ' Two drivers, one active and one inactive, so lists that keep only active
                        ' drivers can be told apart.
                        For Each entry As String() In {New String() {"D7A", "Driver Ali", "Y"}, New String() {"D7B", "Driver Badr", "N"}}
                            Dim driver As New clsDriverMaster
                            driver.drv_code = entry(0)
                            driver.drv_name = entry(1)
                            driver.active = entry(2)
                            driver.civil_id = "CIV" & entry(0)
                            driver.Phone = "555"
                            driver.upd_by = "U7"
                            driver.created_by = "U7"
                            driver.upd_dt = Now
                            ' The handler's calls take a user code and a role string before the
                            ' driver.
                            Assert.True(handler.InsertData("U7", "admin", driver))
                        Next
                        Dim loaded As New clsDriverMaster
                        loaded.drv_code = "D7A"
                        Assert.True(handler.LoadData("U7", "admin", loaded))
                        Assert.Equal("CIVD7A", loaded.civil_id)
                        loaded.drv_name = "Driver Ahmad"
                        Assert.True(handler.UpdateData("U7", "admin", loaded))
                        Assert.Equal("Driver Ahmad,Driver Badr", Codes(handler.listDatawithsearch("U7", "admin", " where drv_code like 'D7%'").Tables(0), "", "drv_name"))
                        ' listData returns both drivers, inactive included.
                        Assert.Equal(2, handler.listData().Tables(0).Select("drv_code like 'D7%'").Length)
                        ' GetDriverList yields only the active D7A.
                        Assert.Equal("D7A", ReaderCodes(handler.GetDriverList(), "D7"))
                        Dim combo As SqlDataReader = handler.GetDriverListCombo()
                        Dim names As New List(Of String)
                        While combo.Read()
                            names.Add(CStr(combo("drv_name")))
                        End While
                        combo.Close()
                        ' The combo's drv_name column joins the code and the name with " : ".
                        Assert.Contains("D7A : Driver Ahmad", names)
                        loaded.drv_code = "D7B"
                        Assert.True(handler.DeleteData("U7", "admin", loaded))
                        Assert.False(handler.LoadData("U7", "admin", loaded))
                    End Sub)
    End Sub

    <Fact>
    Public Sub FindsATakenCode()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        Dim driver As New clsDriverMaster
                        driver.drv_code = "D7C"
                        driver.drv_name = "Driver Cyrus"
                        driver.upd_dt = Now
                        Dim handler As New clsDriverMasterHandler
                        ' As with locations, True means the code is still free and False means it
                        ' is taken.
                        Assert.True(handler.CheckDuplicate("U7", "admin", "D7C"))
                        ' The insert's result isn't asserted. The check that follows shows whether
                        ' the row went in.
                        handler.InsertData("U7", "admin", driver)
                        Assert.False(handler.CheckDuplicate("U7", "admin", "D7C"))
                    End Sub)
    End Sub

End Class

Public Class LocationsZoneUserListsTests
    Inherits LocationsData

    <Fact>
    Public Sub ListsTheZonesOfTheUsersLocations()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ' Only tree Z7A gets a sales rep and locations, so the Z7B zones must stay
                        ' out of every list.
                        AddZones("Z7A", "Z7REP")
                        AddZones("Z7B")
                        AddUser("Z7REP", "Zone rep")
                        AddLocation("Z7S1", "Zone showroom", "S", "R", province:="Z7AP")
                        ' Z7S2 has second type "F", which the showroom list below filters out.
                        AddLocation("Z7S2", "Zone franchise", "S", "F", province:="Z7AP")
                        AddUser("Z7USER", "Zone manager", "Z7S1", "Z7S2")
                        ' The shop in region Z7AR supplies the "Hills" sub-region.
                        AddWholesaleCustomer("Zone7 Shop", "96007501", "Z7AR", subRegion:="Hills")
                        Dim handler As New clsZoneHandler
                        ' Zones are reached through the user's linked locations, so Z7USER sees
                        ' only the Z7A tree.
                        Assert.Equal("Z7AC", Codes(handler.GetClusterList("Z7USER").Tables(0), "", "cluster_code"))
                        Assert.Equal("Z7AC", Codes(handler.GetManagerClusterList("Z7USER").Tables(0), "", "cluster_code"))
                        Assert.Equal("Z7AB", Codes(handler.GetBranchList("Z7USER").Tables(0), "", "branch_code"))
                        Assert.Equal("Z7AP", Codes(handler.GetProvinceList("Z7USER").Tables(0), "", "province_code"))
                        Assert.Equal("Z7AR", Codes(handler.GetRegionList("Z7USER").Tables(0), "", "region_code"))
                        Assert.Equal("Hills", Codes(handler.GetSubRegionList("Z7USER").Tables(0), "", "subRegion"))
                        ' The rep comes from region Z7AR, which lies under the user's locations.
                        Assert.Equal("Z7REP", Codes(handler.GetManagerSalesRepList("Z7USER", "").Tables(0), "", "user_code"))
                        ' Type "R" keeps Z7S1 and drops the "F" franchise Z7S2.
                        Assert.Equal("Z7S1", Codes(handler.GetManagerShowroomList("Z7USER", "R").Tables(0), ""))
                        ' The rep has no linked locations, so the rep's own branch list is empty.
                        Assert.Equal(0, handler.GetBranchList("Z7REP").Tables(0).Rows.Count)
                    End Sub)
    End Sub

End Class

Public Class LocationsZoneDrillDownTests
    Inherits LocationsData

    <Fact>
    Public Sub ListsTheZonesUnderAParentZone()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        AddZones("Y7A", "Y7REP")
                        ' A second province and region under the same branch, with its own rep, so
                        ' the drill-down lists have two children to return.
                        Sql("insert into tbl_mst_province (province_code, province_name, branch_code) values ('Y7AQ', 'Y7A second', 'Y7AB')")
                        Sql("insert into tbl_mst_region (region_code, region_name, province_code, salesrep_code) values ('Y7AS', 'Y7A second region', 'Y7AQ', 'Y7REP2')")
                        AddUser("Y7REP", "Rep A7")
                        AddUser("Y7REP2", "Rep B7")
                        Dim handler As New clsZoneHandler
                        ' The first argument names the parent's zone type and the second its code.
                        ' Each list returns everything under that zone.
                        Assert.Equal("Y7AB", Codes(handler.GetBranchList("CLUSTER", "Y7AC").Tables(0), "", "branch_code"))
                        Assert.Equal("Y7AP,Y7AQ", Codes(handler.GetProvinceList("CLUSTER", "Y7AC").Tables(0), "", "province_code"))
                        Assert.Equal("Y7AP,Y7AQ", Codes(handler.GetProvinceList("BRANCH", "Y7AB").Tables(0), "", "province_code"))
                        Assert.Equal("Y7AR,Y7AS", Codes(handler.GetRegionList("CLUSTER", "Y7AC").Tables(0), "", "region_code"))
                        Assert.Equal("Y7AR,Y7AS", Codes(handler.GetRegionList("BRANCH", "Y7AB").Tables(0), "", "region_code"))
                        Assert.Equal("Y7AS", Codes(handler.GetRegionList("PROVINCE", "Y7AQ").Tables(0), "", "region_code"))
                        ' For a SALESREP parent, the list gives the regions that rep covers.
                        Assert.Equal("Y7AR", Codes(handler.GetRegionList("SALESREP", "Y7REP").Tables(0), "", "region_code"))
                        Assert.Equal("Y7REP,Y7REP2", Codes(handler.GetSalesRepList("CLUSTER", "Y7AC").Tables(0), "", "user_code"))
                        Assert.Equal("Y7REP,Y7REP2", Codes(handler.GetSalesRepList("BRANCH", "Y7AB").Tables(0), "", "user_code"))
                        ' Narrowing to province Y7AQ or region Y7AS leaves only that region's rep.
                        Assert.Equal("Y7REP2", Codes(handler.GetSalesRepList("PROVINCE", "Y7AQ").Tables(0), "", "user_code"))
                        Assert.Equal("Y7REP2", Codes(handler.GetSalesRepList("REGION", "Y7AS").Tables(0), "", "user_code"))
                    End Sub)
    End Sub

    <Fact>
    Public Sub GivesNothingForAZoneTypeWithoutChildren()
        Harness.EnsureDatabase()
        Harness.Run(Sub()
                        ' Nothing is inserted here. The result depends only on the zone type
                        ' argument.
                        Dim handler As New clsZoneHandler
                        ' When the named type has no children of the requested kind, the handler
                        ' returns Nothing rather than an empty result.
                        Assert.Null(handler.GetBranchList("BRANCH", "Y7AB"))
                        Assert.Null(handler.GetProvinceList("REGION", "Y7AR"))
                        Assert.Null(handler.GetRegionList("REGION", "Y7AR"))
                    End Sub)
    End Sub

End Class
